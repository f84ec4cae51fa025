' Lets the user pick station and data type pairs for one dataset and turns the picks into series
' ids. The work starts on Timer1's first tick after Load. It builds stations query URLs from the
' chosen locations and data types and runs them through a download job behind a modal progress
' dialog. It then loads the returned pairs into stationsDataTable, which is keyed by StationId and
' DataTypeId, and shows that table one page at a time through a cloned page table. Ticks in the
' grid are copied back into the full table by key, so check state survives paging, filtering and
' sorting. Select reads the full table, optionally asks for a date range, adds series entries to
' the parent filter form and closes the parent.
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports System.ComponentModel
Imports System.Runtime.Serialization.Formatters.Binary
Imports EViews.Edx


Public Class uoPickStationDataTypes
    ''' <summary>
    ''' Used both as the limit parameter of each stations query and as the number of rows shown per
    ''' grid page.
    ''' </summary>
    Private Const Limit As Integer = 1000
    Public datasetId As String
    Private datasetName As String
    ''' <summary>
    ''' Each entry is a "param=value" string; the code uses the text after the last "=" as the id.
    ''' </summary>
    Public locationIdsList As List(Of String)
    Private locationNamesList As List(Of String)
    ''' <summary>
    ''' Each Key is a data type id; the Keys are what go into the datatypeid query parameters and
    ''' the crumb text.
    ''' </summary>
    Public dataTypeIdslist As List(Of KeyValuePair(Of String, String))

    Dim parser As clsJsonResponseReader
    Dim mPrefs As NOAADatabaseMgr.NOAAPrefs
    Public mlocationCategoryId As String
    Private mlocationCategoryName As String
    Dim mfrmParent As Form
    ''' <summary>
    ''' Holds "datatypeid=X" parts joined by "&amp;", built in LoadStationsList; an empty string
    ''' means no data types were passed, and the queries then carry no datatypeid.
    ''' </summary>
    Dim mdatatypeIds As String = ""
    ''' <summary>
    ''' The full result set and the record of check state; btnSelect, UpdateLabel and
    ''' RestoreSelectAllCB all read this table, never the page table.
    ''' </summary>
    Private ReadOnly stationsDataTable As New DataTable("StationsTable")
    ''' <summary>
    ''' Filled by jobDownloadStationData with CollInfo items and drained by LoadDataIntoTable; an
    ''' empty collection after the job makes PerformAction return False.
    ''' </summary>
    Dim mColl2 As New Collection
    Dim miWorkUnits As Integer = 1
    Dim mdataTypesPerStation As New Hashtable
    Dim stationsHT As New Hashtable
    Dim dataTypesHT As New Hashtable 'names are KVPs datasetid, stationid
    ''' <summary>
    ''' View over the current page table dtn, bound to the grid.
    ''' </summary>
    Dim mdv As DataView
    ''' <summary>
    ''' Page table: a clone of stationsDataTable holding at most Limit imported rows, rebuilt on
    ''' each page change.
    ''' </summary>
    Dim dtn As New DataTable("CloneTable")
    ''' <summary>
    ''' Once loaded, Tables(0) is stationsDataTable itself (renamed "AllTable"), so code reading
    ''' mds.Tables(0) sees every row, not one page.
    ''' </summary>
    Dim mds As New DataSet
    ''' <summary>
    ''' When True, non-station queries are built one per matching data type from
    ''' mAllDataTypesForStationsHT instead of one combined query per location.
    ''' </summary>
    Dim mbSelectedAll As Boolean
    ''' <summary>
    ''' Maps data type id to dataTypeInfo; a type is queried for a location only when its
    ''' datatypeNotes contains that location id.
    ''' </summary>
    Dim mAllDataTypesForStationsHT As New Hashtable
    ''' <summary>
    ''' Grid rows saved on left mouse down in the check column, keyed by row index, so CellBeginEdit
    ''' can restore the multi-row selection.
    ''' </summary>
    Dim mSelectedRows As New Collection
    Dim mdatasetAttributes As Hashtable
    ''' <summary>
    ''' Crumb pieces longer than this are cut to their first five items plus "...".
    ''' </summary>
    Dim maxInfoLength As Integer = 100

    'used to prevent CheckChange event from firing while I manually change the value of CheckBox1 so that Check will remain unchanged for rest of table.
    Dim mbSkipCheckChange As Boolean
    ''' <summary>
    ''' pageNumber is 1-based; offset is the 1-based index in stationsDataTable of the first row on
    ''' the page, e.g. page 2 starts at offset 1001.
    ''' </summary>
    Dim pageNumber As Integer = 1
    Dim totalPages As Integer = 1
    Dim offset As Integer = 1

    ''' <summary>
    ''' Only stores state; nothing is downloaded here. datasetAttributes must hold "name", and for
    ''' Select also "yrsPerQuery", "mindate" and "maxdate"; it is kept by reference, so the start
    ''' and end dates written in btnSelect_Click reach the caller's table.
    ''' </summary>
    Public Sub New(frmParent As Form, vparser As clsJsonResponseReader, ByRef rPrefs As NOAADatabaseMgr.NOAAPrefs, vDatasetId As String, datasetAttributes As Hashtable, vLocationIds As List(Of String), vDataTypesList As List(Of KeyValuePair(Of String, String)), vLocationCategoryId As String, vLocationCategoryName As String, vlocationNames As List(Of String), bAllDataTypes As Boolean, allDataTypesForStationsHT As Hashtable)
        ' This call is required by the designer.
        InitializeComponent()
        StationsDataGridView.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells
        parser = vparser
        mPrefs = rPrefs
        datasetId = vDatasetId
        locationIdsList = vLocationIds
        'The following item may be "all" so I cannot use this to get the actual datatypes to use. I need to send in the checked datatypes only
        dataTypeIdslist = vDataTypesList
        mlocationCategoryId = vLocationCategoryId
        mlocationCategoryName = vLocationCategoryName
        locationNamesList = vlocationNames
        mdatasetAttributes = datasetAttributes
        datasetName = mdatasetAttributes("name")
        mfrmParent = frmParent
        mbSelectedAll = bAllDataTypes
        mAllDataTypesForStationsHT = allDataTypesForStationsHT
        mbSkipCheckChange = False

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Load only arms Timer1, so the crumb and download run on the first tick rather than inside
    ''' Load.
    ''' </summary>
    Private Sub uoPickStationDataTypes_Load(sender As Object, e As EventArgs) Handles Me.Load
        Timer1.Enabled = True
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' Disabled first so the tick's work runs once.
        Timer1.Enabled = False

        ' Set before any rows exist; UpdateLabel overwrites it only once the full table has been
        ' added to mds.
        SelectionsLabel.Text = "0 / " & StationsDataGridView.RowCount & " item(s) selected."

        ' Build crumb string
        Dim dataTypesIds = New List(Of String)
        For Each kvp In dataTypeIdslist
            dataTypesIds.Add(kvp.Key)
        Next

        Dim tmpLocationsStr As String = ""
        ' With no names, ids are shown instead with their query prefix stripped, e.g.
        ' "stationid=ABC" becomes "ABC".
        If locationNamesList.Count = 0 Then 'This means that I have locationIds and not names, i.e. more than pageLimit were selected in the previous dialog.
            Dim locationIds = New List(Of String) 'Need to strip off the paramName and the "="
            For Each it As String In locationIdsList
                it = it.Replace("stationid=", "")
                it = it.Replace("locationid=", "")
                locationIds.Add(it)
            Next
            tmpLocationsStr = mlocationCategoryName + ": " + String.Join(", ", locationIds.ToArray())
            ' If the joined ids exceed maxInfoLength (100), only the first five are joined and
            ' "..." is appended; that shorter text may itself still exceed 100.
            If tmpLocationsStr.Length > maxInfoLength Then
                tmpLocationsStr = mlocationCategoryName + ": " + String.Join(", ", locationIds.ToArray().Take(5)) + "..."
            End If

        Else
            ' Names are shown under the plural form of the category name; the same five-item cut
            ' applies below.
            tmpLocationsStr = clsUtil.MakePluralLocationCategoryName(mlocationCategoryName) & ": " & String.Join(", ", locationNamesList.ToArray())
            If tmpLocationsStr.Length > maxInfoLength Then
                tmpLocationsStr = clsUtil.MakePluralLocationCategoryName(mlocationCategoryName) & ": " & String.Join(", ", locationNamesList.ToArray().Take(5)) & "..."
            End If
        End If

        Dim tmpDataTypesStr As String = String.Join(", ", dataTypesIds.ToArray())
        If tmpDataTypesStr.Length > maxInfoLength Then
            tmpDataTypesStr = String.Join(", ", dataTypesIds.ToArray().Take(5)) + "..."
        End If


        ' The crumb has four lines: the heading, the dataset name with its id, the locations, and
        ' the data type ids.
        CrumbLabel.Text = "Select Stations:" & vbNewLine & vbNewLine & "Dataset: " & datasetName & " (" & datasetId & ")" & vbNewLine & tmpLocationsStr & vbNewLine & "Data Types: " & tmpDataTypesStr

        LoadStationsList()

    End Sub

    Private Sub LoadStationsList()
        Dim baseUrl = mPrefs.ServerURL
        Me.Cursor = Cursors.WaitCursor
        ' Lets the wait cursor paint before the URL building and the modal job start.
        Application.DoEvents()

        Dim vStr As String
        'This vStr is locationcategoryid=value, i.e. locationids. I need only the value stuff. If it is a station, I can directly go to the stations catalog to get the stationid info for each station.
        vStr = String.Join("&", locationIdsList.ToArray)


        Dim dataTypeParams As New List(Of String)
        For Each kvp In dataTypeIdslist
            dataTypeParams.Add("datatypeid=" & kvp.Key)
        Next

        ' For example, ids A and B give "datatypeid=A&datatypeid=B"; no ids give "", which picks
        ' the query form without datatypeid below.
        mdatatypeIds = String.Join("&", dataTypeParams.ToArray)

        ' Column order matters: grid and table code index cells by position (0 check, 1 station
        ' id, 2 station name, 3 location id, 4 data type id, 5 data type name).
        stationsDataTable.Columns.Clear()
        stationsDataTable.Columns.Add("MyCheck", GetType(Boolean)).ReadOnly = False
        stationsDataTable.Columns.Add("StationId").ReadOnly = True
        stationsDataTable.Columns.Add("StationName").ReadOnly = True
        stationsDataTable.Columns.Add("LocationId").ReadOnly = True
        stationsDataTable.Columns.Add("DataTypeId").ReadOnly = True
        stationsDataTable.Columns.Add("DataTypeName").ReadOnly = True

        ' The key lets Rows.Find map grid cells 1 and 4 back to the full-table row, and
        ' LoadDataIntoTable looks a pair up before adding it, so a pair returned by several
        ' queries is stored once.
        Dim pk(1) As DataColumn '  'set the primary key to be a stationid,datatypeid pair, they cannot be simultaneously used.
        pk(0) = stationsDataTable.Columns("StationId")
        pk(1) = stationsDataTable.Columns("DataTypeId")
        stationsDataTable.PrimaryKey = pk

        Dim allQueries As New List(Of String)
        ' For the stations category each selected station becomes its own /stations/{id} URL, with
        ' no dataset or data type filter in the URL.
        If mlocationCategoryId.Equals("stations") Then
            For Each loca As String In locationIdsList
                ' Text after the last "=" is the id; if there is no "=", LastIndexOf gives -1 and
                ' the whole string is used.
                Dim pos1 As Integer = loca.LastIndexOf("=")
                Dim stationid As String = loca.Substring(pos1 + 1)
                Dim getStationUrl As String = mPrefs.ServerURL
                getStationUrl += "/stations/" & stationid
                allQueries.Add(getStationUrl)
            Next
        Else 'have a non-station choice, need to loop over datatypes, when there are any
            For Each loca As String In locationIdsList
                Dim pos1 As Integer = loca.LastIndexOf("=")
                Dim locationid As String = loca.Substring(pos1 + 1)
                Dim query As String
                If mdatatypeIds <> "" Then
                    ' In this mode one query is made per data type whose notes mention this
                    ' location, so a location that no type mentions produces no query at all.
                    If mbSelectedAll Then
                        Dim mdatatypeids2 As New List(Of KeyValuePair(Of String, String))
                        Dim myEnumerator As IDictionaryEnumerator = mAllDataTypesForStationsHT.GetEnumerator()
                        While myEnumerator.MoveNext()
                            Dim item = myEnumerator.Current
                            Dim theDataTypeId As String = item.key
                            Dim dta As New dataTypeInfo
                            dta = item.Value
                            If dta.datatypeNotes.Contains(locationid) Then
                                mdatatypeids2.Add(New KeyValuePair(Of String, String)(theDataTypeId, dta.datatypeName))
                                query = mPrefs.ServerURL & "/stations?limit=" & Limit.ToString & "&locationid=" + locationid + "&" & "datatypeid=" & item.Key & "&datasetid=" & datasetId
                                allQueries.Add(query)
                            End If
                        End While

                    Else
                        ' Otherwise all selected data types go into a single query per location.
                        query = mPrefs.ServerURL & "/stations?limit=" & Limit.ToString & "&locationid=" + locationid + "&" & mdatatypeIds + "&" + "datasetid=" + datasetId
                        allQueries.Add(query)
                    End If
                Else
                    ' With no data types, the query filters by location and dataset only.
                    query = mPrefs.ServerURL & "/stations?limit=" & Limit.ToString & "&locationid=" + locationid + "&" + "datasetid=" + datasetId
                    allQueries.Add(query)
                End If
            Next

        End If

        Me.Cursor = Cursors.Default


        Me.Cursor = Cursors.WaitCursor
        Application.DoEvents()
        ' One work unit per query URL; the same count is passed to the job below.
        miWorkUnits = allQueries.Count
        ' The job fills mColl2 from the query list, using the parser's registration key and the
        ' data type map.
        Dim job As IJob = New jobDownloadStationData(mColl2, allQueries.Count, "Getting station results", mlocationCategoryId, parser, mPrefs, datasetId, dataTypeIdslist, allQueries, parser.GetRegistrationKey(), mAllDataTypesForStationsHT)

        ' Rows are loaded only when the dialog ended OK and produced results; otherwise the table
        ' keeps its columns, gets no rows and is never added to mds.
        If PerformAction(job) Then
            LoadDataIntoTable()
        End If

        ' Every loaded row starts checked, so the select-all box is set to match; the flag stops
        ' CheckBox1_CheckedChanged from looping over the rows again.
        mbSkipCheckChange = True
        CheckBox1.Checked = True
        mbSkipCheckChange = False
        Me.Cursor = Cursors.Default
        UpdateLabel()
    End Sub

    ''' <summary>
    ''' Shows the job in a modal FrmJobProgress centred on this control. The result is True only for
    ''' an OK dialog with items in mColl2; Cancel or any other result gives False. An error message
    ''' is shown but does not by itself make the result False. rJob must be a BaseJob for the cast.
    ''' </summary>
    Public Function PerformAction(ByRef rJob As IJob) As Boolean
        ' Pops up job dialog and starts.
        Dim pJob As BaseJob = rJob
        Dim frmJob As FrmJobProgress = New FrmJobProgress(pJob)
        rJob = pJob
        frmJob.StartPosition = FormStartPosition.CenterParent
        Dim rv As DialogResult = frmJob.ShowDialog(Me)

        If rv = DialogResult.Cancel Then
            Return False
        End If

        If rv = DialogResult.OK Then
            If rJob.GetErrorMsg().Length > 0 Then
                MessageBox.Show(rJob.GetErrorMsg())
            End If

            If mColl2.Count = 0 Then
                Return False
            End If

            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Counts ticks across the full table, e.g. 2500 rows with 3 unchecked shows "2497 / 2500
    ''' item(s) selected."; it does nothing before a table is loaded.
    ''' </summary>
    Private Sub UpdateLabel()
        Dim selectedCount As Integer = 0
        If mds.Tables.Count > 0 Then
            For Each row As DataRow In mds.Tables(0).Rows
                If row("MyCheck") Then
                    selectedCount += 1
                End If
            Next


            Dim total As Integer = mds.Tables(0).Rows.Count

            SelectionsLabel.Text = selectedCount & " / " & total & " item(s) selected."

        End If
    End Sub

    Private Sub StationsDataGridView_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles StationsDataGridView.CellContentClick
        ' Committing on click makes CellValueChanged fire at once instead of when the cell loses
        ' focus.
        StationsDataGridView.CommitEdit(DataGridViewDataErrorContexts.Commit)
    End Sub

    Private Sub StationsDataGridView_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles StationsDataGridView.CellValueChanged
        ' Timer2 defers RestoreSelectAllCB until after the current edit events finish.
        Timer2.Enabled = True
        ' A committed tick reaches the full table too; under Mono CellMouseUp comes before the toggle.
        If e.ColumnIndex = 0 AndAlso e.RowIndex > -1 Then CopyTickToTable(e.RowIndex)
    End Sub


    ''' <summary>
    ''' Filters a fresh view of the full table, so matches come from every page; the paging buttons
    ''' call this again while search text is present.
    ''' </summary>
    Private Sub FilterByText()
        If mds.Tables.Count = 0 Then Exit Sub
        Dim theView As DataView
        theView = New DataView(mds.Tables(0))
        If FindTextBox.TextLength > 0 Then

            ' Doubling single quotes keeps the RowFilter literal valid, e.g. a'b becomes a''b.
            Dim findText As String = FindTextBox.Text.Replace("'", "''")
            Dim thefilter As String = String.Format("StationId like '%{0}%' Or StationName like '%{0}%'  Or DataTypeId like '%{0}%' Or DataTypeName like '%{0}%'", findText)

            theView.RowFilter = thefilter 'Apply the filter
        End If

        ' With empty text the view covers every row of the full table, not one page.
        StationsDataGridView.DataSource = theView

        If FindTextBox.TextLength > 0 Then
            TotalDisplayedLabel.Text = StationsDataGridView.RowCount & " item(s) found"
        Else
            TotalDisplayedLabel.Text = ""
        End If

        ' Rebinding can change which rows are shown, so the select-all box is rechecked on the
        ' timer.
        Timer2.Enabled = True
    End Sub

    Private Sub btnSelect_Click(sender As Object, e As EventArgs) Handles btnSelect.Click
        Dim okToContinue As MsgBoxResult = MsgBoxResult.Ok

        Dim itemFound As Boolean = False

        For Each row As DataRow In stationsDataTable.Rows
            ' Every row of the table is examined, on every page and whatever the filter shows.
            If row(0) Then
                itemFound = True
                Exit For
            End If
        Next


        ' The search stops at the first checked row; one is enough to go on.
        If Not itemFound Then
            MsgBox("You must select at least one row.", MsgBoxStyle.Critical)
            Exit Sub
        End If


        ' yrsPerQuery is the span above which the user is asked for a date range; the dates are
        ' parsed with Date.Parse under the current culture.
        Dim userSpecifiedYears As Integer = mdatasetAttributes("yrsPerQuery")
        Dim maxDate As Date = Date.Parse(mdatasetAttributes("maxdate"))
        Dim minDate As Date = Date.Parse(mdatasetAttributes("mindate"))
        ' Only calendar years are compared, e.g. mindate 1990-06-01 and maxdate 2020-01-01 give
        ' 30.
        Dim maxAvailYears As Integer = maxDate.Year - minDate.Year
        Dim enddate As Date
        Dim startdate As Date

        Dim databaseStartDate As String = ""
        Dim databaseEndDate As String = ""
        Dim sSeries As New List(Of String)

        If maxAvailYears > userSpecifiedYears Then
            Dim tmpForm As New frmSelectDateRange(mdatasetAttributes)
            Dim dr As DialogResult

            If Not mfrmParent Is Nothing Then
                tmpForm.StartPosition = FormStartPosition.CenterParent
                dr = tmpForm.ShowDialog(mfrmParent)
            Else
                tmpForm.StartPosition = FormStartPosition.CenterScreen
                dr = tmpForm.ShowDialog()
            End If

            ' Any result other than OK abandons the selection, so the OK test below always holds
            ' when reached.
            If dr <> DialogResult.OK Then
                Exit Sub
            End If

            Dim isChecked As Boolean
            isChecked = tmpForm.CheckBox1.Checked

            If (dr = DialogResult.OK) Then

                ' When the box is unchecked, the end date is the dataset's max date and series ids
                ' carry no end part.
                If isChecked Then
                    enddate = tmpForm.EndDatePicker.Value
                Else
                    enddate = maxDate
                End If

                If isChecked Then
                    databaseEndDate = enddate.ToString("yyyyMMdd")
                Else
                    databaseEndDate = ""
                End If

                startdate = tmpForm.StartDatePicker.Value
                databaseStartDate = startdate.ToString("yyyyMMdd")

            End If
            tmpForm.Close()

            ' Cancel in this warning sets okToContinue to Cancel, which skips adding series and
            ' leaves the parent open.
            If (enddate.Year - startdate.Year > userSpecifiedYears) Then okToContinue = MsgBox("Querying NOAA database for more than " & userSpecifiedYears & " years might take a long time. Annual and Monthly data is limited to a ten year range while all other data is limted to a one year range.", MsgBoxStyle.OkCancel Or MsgBoxStyle.Information)

        Else
            ' The span is small enough, so the whole dataset range is used; databaseEndDate stays
            ' "" and ids carry only a start date.
            startdate = minDate
            enddate = maxDate
            databaseStartDate = minDate.ToString("yyyyMMdd")
        End If


        Dim frmFilter As frmSelectFilter
        ' The parent must be a frmSelectFilter, whose seriesSelected dictionary collects the picks
        ' by series id.
        frmFilter = mfrmParent
        If (okToContinue = MsgBoxResult.Ok) Then
            ' Reads the full table, so checked rows on other pages or hidden by the filter are
            ' included.
            For Each row As DataRow In stationsDataTable.Rows
                If row(0) Then
                    Dim station As String = row(1)
                    Dim datatype As String = row(4)
                    Dim location As String = row(3)

                    Dim seriesid As String
                    'get the id for seriesSelection
                    If databaseEndDate = "" Then
                        ' For example station S, type T, dataset D, location L, start 20100101 and
                        ' end 20151231 give "S.T.D.L.20100101.20151231"; an empty location drops
                        ' that segment, and no end date drops the last one.
                        If location.Length > 0 Then 'enddate is not defined
                            seriesid = station + "." + datatype + "." + datasetId + "." + location + "." + databaseStartDate
                        Else
                            seriesid = station + "." + datatype + "." + datasetId + "." + databaseStartDate
                        End If
                    Else
                        If location.Length > 0 Then
                            seriesid = station + "." + datatype + "." + datasetId + "." + location + "." + databaseStartDate + "." + databaseEndDate
                        Else
                            seriesid = station + "." + datatype + "." + datasetId + "." + databaseStartDate + "." + databaseEndDate
                        End If

                    End If

                    ' An id already present is skipped, so the entry added first keeps its
                    ' attributes.
                    If Not frmFilter.seriesSelected.ContainsKey(seriesid) Then
                        Dim sa As New SeriesAttributes With {
                        .Dataset = String.Format("{0} ({1})", datasetName, datasetId),
                        .Station = String.Format("{0} ({1})", CStr(row(1)), CStr(row(2))), ' stationid (stationname)
                        .Location = String.Format("{0}", location), ' locationid
                        .DataType = String.Format("{0} ({1})", CStr(row(4)), CStr(row(5))), ' datatypeid(datatypename)
                        .DateStart = startdate.ToShortDateString(),
                        .DateEnd = enddate.ToShortDateString(),
                        .datasetId = datasetId,
                        .seriesId = seriesid
                                }
                        frmFilter.seriesSelected.Add(seriesid, sa)
                    End If

                End If
            Next
            ' Written back as current-culture strings into the shared attributes table.
            mdatasetAttributes("startdate") = startdate.ToString
            mdatasetAttributes("enddate") = enddate.ToString

            ' Closing the parent ends the picking dialog.
            mfrmParent.Close()
        End If

    End Sub


    ''' <summary>
    ''' Select-all handler: writes the box state into the visible grid rows by index and into every
    ''' full-table row.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        If mbSkipCheckChange OrElse mds.Tables.Count = 0 Then
            Exit Sub
        End If

        Dim row As Integer
        For row = 0 To mds.Tables(0).Rows.Count - 1
            ' The grid shows at most one page or one filter result, so only indexes that exist in
            ' the grid are written; setting a grid cell also raises CellValueChanged, which copies
            ' the same value into the table.
            If (row < StationsDataGridView.Rows.Count) Then
                StationsDataGridView.Rows(row).Cells(0).Value = CheckBox1.Checked
            End If
            mds.Tables(0).Rows(row).Item("MyCheck") = CheckBox1.Checked
        Next row
        UpdateLabel()
    End Sub

    ''' <summary>
    ''' Hides this control and shows the uoPickDataTypes sibling whose category, dataset, location
    ''' list and data type list all match these; if none matches, nothing is shown.
    ''' </summary>
    Private Sub btnBack_Click(sender As Object, e As EventArgs) Handles btnBack.Click
        Me.Hide()
        Dim ctr As Control
        For Each ctr In mfrmParent.Controls()
            If TypeOf ctr Is uoPickDataTypes Then
                Dim tmp As uoPickDataTypes
                tmp = CType(ctr, uoPickDataTypes)
                If tmp.locationCategoryId.Equals(mlocationCategoryId) And tmp.datasetId.Equals(datasetId) And String.Join(",", locationIdsList.ToArray).Equals(String.Join(",", tmp.mlocationsList.ToArray)) And String.Join(",", dataTypeIdslist.ToArray).Equals(String.Join(",", tmp.mdataTypesSelectedList.ToArray)) Then
                    ctr.Show()
                    Exit For
                End If
            End If
        Next
    End Sub

    Private Sub btnFilter_Click(sender As Object, e As EventArgs) Handles btnFilter.Click
        FilterByText()
    End Sub

    ''' <summary>
    ''' The skipped row lets the grid toggle the clicked row itself when called from CellBeginEdit.
    ''' </summary>
    Private Sub ToggleCheckbox(vbChecked As Boolean, Optional viRowToSkip As Integer = -1)
        ' Toggles current cell checkbox (even if not checkbox column).
        ' Also toggles associated rows.

        If StationsDataGridView.SelectedRows.Count = 0 Then Exit Sub

        For Each row As DataGridViewRow In StationsDataGridView.SelectedRows
            If row.Index <> viRowToSkip Then
                row.Cells(0).Value = vbChecked
                Dim stationid As String = StationsDataGridView.Rows(row.Index).Cells(1).Value
                Dim datatypeid As String = StationsDataGridView.Rows(row.Index).Cells(4).Value
                ' Finding the row by its station and data type key keeps the full table in step
                ' whatever page or sort the grid shows; rows not found are left alone.
                Dim dr As DataRow = stationsDataTable.Rows.Find(New Object() {stationid, datatypeid})
                If dr IsNot Nothing Then
                    dr.Item("MyCheck") = vbChecked
                End If
            End If
        Next

        UpdateLabel()
    End Sub


    Private Sub StationsDataGridView_CellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs) Handles StationsDataGridView.CellBeginEdit
        ' When the clicked row was part of the saved selection, the selection is restored and
        ' every other selected row gets the clicked row's inverted value; the grid toggles the clicked
        ' row itself.
        If e.RowIndex <> -1 AndAlso mSelectedRows.Contains(e.RowIndex) Then
            For Each it As DataGridViewRow In mSelectedRows
                it.Selected = True
            Next
            ' Read before the grid flips the clicked cell, so the inverted value is what that row
            ' is about to get, e.g. an unchecked click sets every saved row to True.
            Dim newval As Boolean = Not StationsDataGridView.Rows(e.RowIndex).Cells(0).Value
            ToggleCheckbox(newval, e.RowIndex)
        End If

        UpdateLabel()
    End Sub

    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
        ' Disabled first so each arming runs the check once.
        Timer2.Enabled = False
        RestoreSelectAllCB()

    End Sub

    ''' <summary>
    ''' Relies on mds holding the full table; both places that arm Timer2 reach it only once the
    ''' grid or table has data.
    ''' </summary>
    Private Sub RestoreSelectAllCB()
        Dim isAllChecked As Boolean = False
        Dim selectCount As Integer = 0
        ' Loop through rows in mds and see if all checked. If so check checkbox.
        For Each row As DataRow In mds.Tables(0).Rows
            If row("MyCheck") Then
                selectCount += 1
            End If
        Next

        ' Checked only when every full-table row is ticked and the grid has rows, e.g. 2500 rows
        ' with one unticked clears the box.
        If mds.Tables(0).Rows.Count = selectCount AndAlso StationsDataGridView.RowCount > 0 Then
            isAllChecked = True
        End If

        ' The flag keeps the select-all handler from pushing this value back onto every row.
        mbSkipCheckChange = True
        CheckBox1.Checked = isAllChecked


        mbSkipCheckChange = False
        UpdateLabel()
    End Sub

    ''' <summary>
    ''' Moves downloaded items into the full table, each checked; a repeated station and data type
    ''' pair is dropped, so the first item wins.
    ''' </summary>
    Private Sub LoadDataIntoTable()
        Dim oItem As jobDownloadStationData.CollInfo
        For Each v In mColl2
            oItem = v
            Dim newRow As DataRow = stationsDataTable.NewRow
            ' 1 is stored as True in the Boolean column.
            newRow("MyCheck") = 1
            newRow.Item("StationId") = oItem.StationID
            newRow.Item("StationName") = oItem.StationNm
            newRow.Item("DataTypeId") = oItem.DataTypeID
            newRow.Item("DataTypeName") = oItem.DataTypeNm
            newRow.Item("LocationId") = oItem.LocationID
            Dim skey As Object() = {oItem.StationID, oItem.DataTypeID}
            Dim findrow As DataRow = stationsDataTable.Rows.Find(skey)
            If findrow Is Nothing Then
                stationsDataTable.Rows.Add(newRow)
            End If


        Next

        ' Cleared so a later load does not re-add the same items.
        mColl2.Clear()

        If Not mds Is Nothing Then
            ' The full table is added to mds only once, making it Tables(0).
            If mds.Tables.Count = 0 Then
                stationsDataTable.TableName = "AllTable"
                mds.Tables.Add(stationsDataTable)
            End If
            ' Paging buttons are enabled only for more than one page; otherwise they keep their
            ' designer state.
            If stationsDataTable.Rows.Count > Limit Then
                NextPage.Enabled = True
                FirstPage.Enabled = True
                PreviousPage.Enabled = True
                LastPage.Enabled = True
            End If
            If stationsDataTable.Rows.Count > 0 Then
                dtn = stationsDataTable.Clone
                dtn.TableName = "Clone"
                Dim iOffset As Integer = 0
                ' For example 2500 rows copy indexes 0 to 999 into the page table; 300 rows copy 0
                ' to 299.
                If stationsDataTable.Rows.Count > Limit Then
                    iOffset = Limit - 1
                Else
                    iOffset = stationsDataTable.Rows.Count - 1
                End If

                For index As Integer = 0 To iOffset
                    dtn.ImportRow(stationsDataTable.Rows(index))
                Next

                Dim foundCloneTable As Boolean = False
                ' Only the first clone is added to mds; later page tables live only in dtn.
                For Each dt As DataTable In mds.Tables
                    If dt.TableName.Contains("Clone") Then
                        foundCloneTable = True
                    End If
                Next
                If Not foundCloneTable Then
                    mds.Tables().Add(dtn)
                End If

                Dim dv As New DataView(dtn)
                mdv = dv
                StationsDataGridView.DataSource = dv

                Dim tmpStr As String = ""
                For Each col As DataGridViewColumn In (StationsDataGridView.Columns)
                    tmpStr = tmpStr & col.Name & vbCrLf

                    ' The check column gets a blank header and is frozen so it stays visible when
                    ' scrolling sideways.
                    If col.Name = "MyCheck" Then
                        col.HeaderText = "  "
                        col.Frozen = True
                    End If
                Next
            End If
            ' Ceiling division, e.g. 2500 rows give 3 pages, 2000 give 2 and 0 give 1.
            If stationsDataTable.Rows.Count Mod Limit > 0 Then
                totalPages = (stationsDataTable.Rows.Count \ Limit) + 1
            ElseIf stationsDataTable.Rows.Count = 0 Then
                totalPages = 1
            Else
                totalPages = stationsDataTable.Rows.Count \ Limit
            End If
            TotalPagesTB.Text = pageNumber & "/" & totalPages

        End If

    End Sub

    ''' <summary>
    ''' Space applies the first selected row's inverted value to every selected row; with no
    ''' selection ToggleCheckbox exits.
    ''' </summary>
    Private Sub StationsDataGridView_KeyPress(sender As Object, e As KeyPressEventArgs) Handles StationsDataGridView.KeyPress
        ' Toggle checkbox on spacebar.
        If e.KeyChar = " "c Then
            Dim newval As Boolean = False
            If StationsDataGridView.SelectedRows.Count > 0 Then
                newval = Not StationsDataGridView.SelectedRows(0).Cells(0).Value
            End If
            ToggleCheckbox(newval, -1)
        End If
    End Sub

    ''' <summary>
    ''' With search text present the paging buttons re-apply the filter instead of moving pages.
    ''' </summary>
    Private Sub NextPage_Click(sender As Object, e As EventArgs) Handles NextPage.Click
        If FindTextBox.TextLength = 0 Then
            If pageNumber < totalPages Then
                ' For example page 1 at offset 1 moves to page 2 at offset 1001.
                offset = offset + Limit
                pageNumber = pageNumber + 1
                CreateNextPageView(offset)
            End If
        Else
            btnFilter_Click(sender, e)
        End If
    End Sub

    Private Sub LastPage_Click(sender As Object, e As EventArgs) Handles LastPage.Click
        If FindTextBox.TextLength = 0 Then
            ' For example 3 pages give offset 2001.
            offset = ((totalPages - 1) * Limit) + 1
            pageNumber = totalPages
            CreateNextPageView(offset)
        Else
            btnFilter_Click(sender, e)
        End If
    End Sub

    Private Sub PreviousPage_Click(sender As Object, e As EventArgs) Handles PreviousPage.Click
        If FindTextBox.TextLength = 0 Then
            If pageNumber > 1 Then
                pageNumber = pageNumber - 1
                If pageNumber = 1 Then
                    ' Page 1 is reset to offset 1 outright rather than derived by subtraction.
                    offset = 1
                Else
                    offset = offset - Limit
                End If
                CreateNextPageView(offset)
            End If
        Else
            btnFilter_Click(sender, e)
        End If
    End Sub

    Private Sub FirstPage_Click(sender As Object, e As EventArgs) Handles FirstPage.Click
        If FindTextBox.TextLength = 0 Then
            offset = 1
            pageNumber = 1
            CreateNextPageView(offset)
        Else
            btnFilter_Click(sender, e)
        End If
    End Sub
    ''' <summary>
    ''' The parameter shadows the offset field. The page table is rebuilt from the full table, so
    ''' ticks on the page show the table's state.
    ''' </summary>
    Private Sub CreateNextPageView(ByVal offset As Integer)
        dtn.Clear()
        dtn = stationsDataTable.Clone()
        Dim maxoffset As Integer = 0

        ' Ceiling division again, e.g. 2500 rows give 3.
        Dim pageCount As Integer = stationsDataTable.Rows.Count \ Limit
        If stationsDataTable.Rows.Count Mod Limit > 0 Then
            pageCount = pageCount + 1
        End If

        ' Before the last page the range ends at pageNumber*Limit-1; on the last page it ends at
        ' the last row, e.g. page 3 of 2500 rows copies indexes 2000 to 2499.
        If pageCount > pageNumber Then
            maxoffset = pageNumber * Limit - 1
        Else
            maxoffset = stationsDataTable.Rows.Count - 1
        End If

        If stationsDataTable.Rows.Count > 0 Then
            dtn.TableName = "Clone"
            ' offset is 1-based, so rows offset-1 through maxoffset are copied, e.g. page 2 copies
            ' 1000 to 1999.
            For index As Integer = offset - 1 To maxoffset
                dtn.ImportRow(stationsDataTable.Rows(index))
            Next

            If dtn.Rows.Count <= Limit Then
                Dim dv As New DataView(dtn)
                mdv = dv
                StationsDataGridView.DataSource = dv
                Dim tmpStr As String = ""

                For Each col As DataGridViewColumn In (StationsDataGridView.Columns)
                    tmpStr = tmpStr & col.Name & vbCrLf
                    If col.Name = "MyCheck" Then
                        col.HeaderText = "  "
                        col.Frozen = True
                    End If
                Next
            End If
        End If
        TotalPagesTB.Text = pageNumber & "/" & totalPages

    End Sub

    ''' <summary>
    ''' The saved rows are restored in CellBeginEdit and then get the inverted value.
    ''' </summary>
    Private Sub StationsDataGridView_CellMouseDown(sender As Object, e As DataGridViewCellMouseEventArgs) Handles StationsDataGridView.CellMouseDown
        ' Toggle checkbox on click if click on a checkbox cell
        If e.Button = MouseButtons.Left AndAlso e.ColumnIndex = 0 Then

            ' Inverting because about to get CellBeginEdit
            ' Need to save off the selected rows so they can be reselected during the cell edit
            ' because CellBeginEdit clears the selection

            ' Save off selected rows
            mSelectedRows.Clear()
            For Each row As DataGridViewRow In StationsDataGridView.SelectedRows
                ' Keyed by row index so CellBeginEdit can ask whether the clicked row was part of
                ' the selection.
                mSelectedRows.Add(row, row.Index)
            Next

        End If
    End Sub
    Private Sub StationsDataGridView_DataSourceChanged(sender As Object, e As EventArgs) Handles StationsDataGridView.DataSourceChanged
        ' Rows saved from an earlier page or view are no longer in the grid; under Mono
        ' CellBeginEdit comes before CellMouseDown and would reselect them.
        mSelectedRows.Clear()
    End Sub
    ''' <summary>
    ''' Copies the clicked row's tick into the full table once the click ends.
    ''' </summary>
    Private Sub StationsDataGridView_CellMouseUp(sender As Object, e As DataGridViewCellMouseEventArgs) Handles StationsDataGridView.CellMouseUp
        ' Toggle checkbox on click if click on a checkbox cell
        If e.Button = MouseButtons.Left AndAlso e.ColumnIndex = 0 AndAlso e.RowIndex > -1 Then
            CopyTickToTable(e.RowIndex)
        End If
    End Sub
    ''' <summary>
    ''' Reads grid cells 0, 1 and 4 and writes the tick to the full-table row with that station and
    ''' data type key; a row with no match is ignored.
    ''' </summary>
    Private Sub CopyTickToTable(rowIndex As Integer)
        ' Need to update the stationsDataTable because it is updated when grid is sorted, 
        ' but grid is not updated when stationsDataTable is sorted (??)
        Dim isChecked As Boolean = StationsDataGridView.Rows(rowIndex).Cells(0).Value
        Dim station As String = StationsDataGridView.Rows(rowIndex).Cells(1).Value

        Dim dtype As String = StationsDataGridView.Rows(rowIndex).Cells(4).Value
        Dim row As DataRow = stationsDataTable.Rows.Find(New Object() {station, dtype})
        If Not row Is Nothing Then
            row.Item("MyCheck") = isChecked
        End If
    End Sub
End Class

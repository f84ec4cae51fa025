' Lets the user pick data types for a chosen dataset and set of stations or locations, as one
' screen in a chain of sibling controls hosted on a parent form. The Load event fills the
' breadcrumb text and starts a one-shot timer, whose tick loads the selected tab: the shared list
' comes from one web query for all locations together, and the full list comes from a
' progress-dialog job that fills mColl per location. Both tabs keep their rows in DataSets (mds1
' shared, mds2 all) behind DataGridViews, and filter, select-all and count helpers work on those
' tables. Next builds the selection from mColl, replaces any matching next screen, and adds a new
' uoPickStationDataTypes to the parent; Back shows the earlier picker again.
Option Explicit On
Imports System.Text
Imports vb = Microsoft.VisualBasic

Public Class uoPickDataTypes
    Dim mPrefs As NOAADatabaseMgr.NOAAPrefs


    Public datasetId As String
    Dim datasetName As String

    Public locationCategoryId As String
    Dim locationCategoryName As String
    Dim parser As clsJsonResponseReader
    ''' <summary>
    ''' Sent as the limit query parameter, so the shared-types request asks for at most this many
    ''' rows in one page.
    ''' </summary>
    Const Limit As Integer = 1000
    Dim mfrmParent As Form
    Dim mdv1 As DataView
    Dim mdv2 As DataView
    Dim allSelected As Boolean = False
    ''' <summary>
    ''' Entries are query fragments with a "stationid=" or "locationid=" prefix; they are joined
    ''' with "&amp;" straight into the request URL and stripped of the prefix wherever they are
    ''' shown.
    ''' </summary>
    Public mlocationsList As List(Of String) = New List(Of String) 'stationids / locationids
    Public mlocationNames As List(Of String) = New List(Of String)
    Dim miWorkUnits As Integer = 1
    ''' <summary>
    ''' Maps data type id to a dataTypeInfo holding the name and the locations that offer it. It is
    ''' filled either by LoadCommonDataTypes or by the download job, and Next keeps only selected
    ''' ids that are found here.
    ''' </summary>
    Dim mColl As New Hashtable
    Dim dataTypesHT As New Hashtable
    ''' <summary>
    ''' Snapshot of the grid rows that were selected when a checkbox cell was pressed, keyed by the
    ''' row index as text, so CellBeginEdit can reselect them and check them all together.
    ''' </summary>
    Dim mSelectedRows As Microsoft.VisualBasic.Collection = New Microsoft.VisualBasic.Collection()
    Public mdataTypesSelectedList As List(Of KeyValuePair(Of String, String)) 'dataypeid, availableFOr
    Dim mds1 As DataSet = New DataSet()
    Dim mds2 As DataSet = New DataSet()
    ''' <summary>
    ''' Longest breadcrumb location text before it is cut down to the first five names followed by
    ''' "...".
    ''' </summary>
    Dim maxInfoLength As Integer = 160
    Dim mdatasetAttributes As Hashtable
    ''' <summary>
    ''' Set while code changes a select-all checkbox, so its CheckedChanged handler does not
    ''' overwrite every row's check.
    ''' </summary>
    Dim mbSkipCheckChange As Boolean
    Dim allDataTypesLoaded As Boolean = False
    Dim commonDataTypesLoaded As Boolean = False

    ''' <summary>
    ''' Only stores the inputs; nothing is downloaded until the Load timer fires. datasetAttributes
    ''' must carry a "name" entry, which becomes the dataset name shown in messages and the
    ''' breadcrumb.
    ''' </summary>
    Public Sub New(frmParent As Form, vparser As clsJsonResponseReader, ByRef rPrefs As NOAADatabaseMgr.NOAAPrefs, vDatasetId As String, datasetAttributes As Hashtable, vLocationIds As List(Of String), locationNames As List(Of String), vLocationCategoryId As String, vLocationCategoryName As String)

        ' This call is required by the designer.
        InitializeComponent()
        DataGridViewAll.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells
        DataGridViewCommon.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells
        ' Add any initialization after the InitializeComponent() call.
        parser = vparser
        mPrefs = rPrefs
        datasetId = vDatasetId
        locationCategoryId = vLocationCategoryId
        locationCategoryName = vLocationCategoryName
        datasetName = CStr(datasetAttributes("name"))
        mdatasetAttributes = datasetAttributes
        mfrmParent = frmParent
        mlocationsList = vLocationIds
        mlocationNames = locationNames
        mbSkipCheckChange = False
    End Sub

    Private Sub uoPickDataTypes_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The tick handler calls LoadDataTypes, so the blocking download starts only after the
        ' control has been shown.
        Timer1.Enabled = True 'let screen load first on screen before populating grid

        'Populate CrumbLabel
        Dim infoText As String = ""

        Dim aliases As List(Of String) = New List(Of String)
        ' With no location names, the bare ids are shown instead: "stationid=A" becomes "A".
        If mlocationNames.Count = 0 Then
            For Each locationId In mlocationsList
                locationId = locationId.Replace("stationid=", "")
                locationId = locationId.Replace("locationid=", "")
                aliases.Add(locationId)
            Next
            infoText = "Stations: " & String.Join(", ", aliases.ToArray())
            If infoText.Length > maxInfoLength Then
                infoText = "Stations: " & String.Join(", ", (aliases.ToArray.Take(5))) & "..."
            End If
        Else
            infoText = clsUtil.MakePluralLocationCategoryName(locationCategoryName) & ": " & String.Join(", ", mlocationNames.ToArray())
            If infoText.Length > maxInfoLength Then
                infoText = clsUtil.MakePluralLocationCategoryName(locationCategoryName) & ": " & String.Join(", ", (mlocationNames.ToArray.Take(5))) & "..."
            End If
        End If

        ' aliases is only filled when there are no names, so this is true when at most one
        ' location was picked either way. Shared and all types are then the same set, so the All
        ' tab is dropped and the Common tab is renamed.
        If (aliases.Count <= 1) And (mlocationNames.Count <= 1) Then
            DataTypesTabControl.TabPages.Remove(AllTab)
            CommonTab.Text = "All Available"
            DescLabel.Text = "Showing all available data types for the specified " & LCase(locationCategoryName) & "."
        End If

        CrumbLabel.Text = "Select Data Types:" & vbCrLf & vbCrLf & "Dataset: " & datasetName & " (" & datasetId & ")" & vbCrLf & infoText

    End Sub


    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False
        LoadDataTypes()
    End Sub

    ''' <summary>
    ''' Loads only the tab that is visible; the other tab loads on first selection through
    ''' SelectedIndexChanged. A failed shared load sends the user back to the previous screen.
    ''' </summary>
    Private Sub LoadDataTypes()
        If DataTypesTabControl.SelectedTab Is AllTab Then
            LoadAllDataTypes()
            'UpdateLabel here to ensure the label text is current when screen opens for the 1st time on the AllTab
            UpdateLabel()
            Exit Sub
        ElseIf DataTypesTabControl.SelectedTab Is CommonTab Then
            If LoadCommonDataTypes() = False Then
                GoToPreviousScreen()
                Exit Sub
            End If

            commonDataTypesLoaded = True
            UpdateLabel()
        End If


    End Sub

    ''' <summary>
    ''' Builds one request for all locations, e.g. base
    ''' "/datatypes?limit=1000&amp;sortfield=name&amp;sortorder=asc&amp;stationid=A&amp;stationid=B&amp;datasetid=X",
    ''' and shows the returned types as unchecked rows. Returns False when the user cancels, when an
    ''' error message comes back, or when the reply is empty or "{}".
    ''' </summary>
    Private Function LoadCommonDataTypes() As Boolean
        mColl.Clear()
        Dim url As String = mPrefs.ServerURL
        Dim jsonString As String = ""
        Dim errMsg As String = ""
        Dim errorNum As String = ""
        Dim dataTypesHT As Hashtable = New Hashtable
        Dim dataTable = New DataTable("DataTypes")
        dataTable.Columns.Add("MyCheck", GetType(Boolean))
        dataTable.Columns.Add("DataTypeId")
        dataTable.Columns.Add("DataTypeName")

        Dim locationIds = String.Join("&", mlocationsList.ToArray())
        url = url & "/datatypes?limit=" & Limit.ToString & "&sortfield=name&sortorder=asc&" & locationIds

        If datasetId <> "" Then
            url = url & "&datasetid=" & datasetId
        End If

        jsonString = parser.DownloadData(Nothing, url, errMsg, "DataTypes", errorNum, True)
        ' DownloadData signals a cancelled download by returning this exact text instead of JSON.
        If jsonString.Equals("User cancelled") Then
            Return False
        End If

        If errMsg.Length > 0 Then
            MsgBox(errMsg, vbCritical, "NOAA Database Error")
            Return False
        End If

        ' Prefix-free ids used as the availability notes for every shared type; each dataTypeInfo
        ' gets a reference to this same list.
        Dim stationids As List(Of String) = New List(Of String)
        For Each locationId In mlocationsList
            locationId = locationId.Replace("stationid=", "")
            locationId = locationId.Replace("locationid=", "")
            stationids.Add(locationId)
        Next

        ' An empty reply and an empty JSON object "{}" are both treated as no shared types.
        If jsonString.Length > 0 And jsonString.Equals("{}") = False Then
            dataTypesHT = parser.ParseResultsArrayResponse(jsonString, Nothing)

            ' Two tab pages means several locations were picked, so the list really is the
            ' intersection across them.
            If DataTypesTabControl.TabPages.Count = 2 Then
                DescLabel.Text = "Showing data types that are shared between all specified " & LCase(clsUtil.MakePluralLocationCategoryName(locationCategoryName)) & "."
            End If
            Me.Text = "Filter Data Types (Total Count= " & CStr(dataTypesHT.Count) & " )"

            For Each datatypekv As DictionaryEntry In dataTypesHT 'key=datatypeid, value = datatypename
                Dim datatypeid As String = CStr(datatypekv.Key)
                Dim datatypename As String = CStr(datatypekv.Value)
                Dim row As DataRow = dataTable.NewRow
                row("MyCheck") = 0
                row("DataTypeId") = datatypeid
                row("DataTypeName") = datatypename

                Dim dataTypeInfo As New dataTypeInfo
                dataTypeInfo.datatypeName = datatypename
                dataTypeInfo.datatypeNotes = stationids
                mColl.Add(datatypeid, dataTypeInfo)
                dataTable.Rows.Add(row)
            Next

            ' The DataView and its sort on DataTypeId are created only the first time a table is
            ' added to mds1.
            If mds1.Tables.Count = 0 Then
                mds1.Tables.Add(dataTable)
                mdv1 = New DataView(mds1.Tables(0))
                mdv1.Sort = "DataTypeId"
            End If

            DataGridViewCommon.DataSource = mdv1

            DataGridViewCommon.Columns(0).ReadOnly = False
            DataGridViewCommon.Columns(1).ReadOnly = True
            DataGridViewCommon.Columns(2).ReadOnly = True
            Dim ColumnsVisible As String = ""
            ' ColumnsVisible is only built up here; the loop's effect is to narrow and freeze the
            ' checkbox column so it stays in view while scrolling.
            For Each col As DataGridViewColumn In DataGridViewCommon.Columns
                ColumnsVisible &= col.Name & vbCrLf
                If col.Name = "MyCheck" Then
                    col.HeaderText = "  " ' in order to make MyCheck column narrower
                    col.Frozen = True
                End If
            Next
            DataGridViewCommon.Columns(2).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            DataGridViewCommon.Columns(1).MinimumWidth = 150

        Else
            MsgBox("There are no shared datatypes for " & datasetName & ". You can select a different Dataset on previous screen.")
            Return False
        End If

        Return True
    End Function

    Private Sub LoadAllDataTypes()
        ' The job gets mColl and the location list and fills mColl per location; PerformAction
        ' runs it in a modal progress dialog and returns whether it finished without being
        ' cancelled.
        Dim job As IJob = New jobDownloadStationDataTypes(mColl, mlocationsList.Count, "Getting data type results", locationCategoryId, parser, mPrefs, datasetId, mlocationsList, parser.GetRegistrationKey())
        allDataTypesLoaded = PerformAction(job)

    End Sub
    ''' <summary>
    ''' Shows the job's progress dialog, then builds the All tab's table from whatever mColl holds,
    ''' even after a cancel. With no entries it warns and returns to the previous screen. It returns
    ''' False on an empty result or a cancel, so the tab reloads the next time it is selected.
    ''' </summary>
    Function PerformAction(ByRef rJob As Object) As Boolean
        Dim dataTable = New DataTable("DataTypes")
        dataTable.Columns.Add("MyCheck", GetType(Boolean))
        dataTable.Columns.Add("DataTypeId")
        dataTable.Columns.Add("DataTypeName")
        dataTable.Columns.Add("AvailableFor")
        Dim result As DialogResult
        Dim job As BaseJob
        Dim frmJob As FrmJobProgress

        job = CType(rJob, BaseJob)
        frmJob = New FrmJobProgress(job)
        rJob = job
        frmJob.StartPosition = FormStartPosition.CenterParent
        result = frmJob.ShowDialog(Me)

        Desc2Label.Text = "Showing all available data types for the specified " & LCase(clsUtil.MakePluralLocationCategoryName(locationCategoryName)) & "."
        Me.Text = "Filter Data Types (Total Count= " & CStr(mColl.Count) & " )"

        ' Number of locations picked, counted from the names when they exist, used to tell when a
        ' type is available everywhere.
        Dim locationCount As Integer = 0
        If mlocationNames.Count = 0 Then
            locationCount = mlocationsList.Count
        Else
            locationCount = mlocationNames.Count
        End If

        If mColl.Count = 0 Then
            MsgBox("There are no available datatypes for " & datasetName & ". Select a different Dataset.")
            GoToPreviousScreen()
            Return False
        End If

        For Each de As DictionaryEntry In mColl
            Dim datatypeId As String = CStr(de.Key)
            Dim dataTypeInfo As dataTypeInfo = CType(de.Value, dataTypeInfo)
            Dim datatypeName As String = dataTypeInfo.datatypeName
            Dim avail = String.Join(", ", dataTypeInfo.datatypeNotes.ToArray())
            ' Long lists are shortened only when both limits are passed: 8 locations joined to 70
            ' characters keep the first five, while 4 long ids are kept whole.
            If avail.Length > 50 And dataTypeInfo.datatypeNotes.Count > 5 Then
                avail = String.Join(", ", (dataTypeInfo.datatypeNotes.ToArray.Take(5)))
            End If
            ' A type found at every location shows "<All>": with 3 locations and 3 notes, the list
            ' is replaced.
            If locationCount = dataTypeInfo.datatypeNotes.Count Then
                avail = "<All>"
            End If
            Dim row As DataRow = dataTable.NewRow
            row("MyCheck") = 0
            row("DataTypeId") = datatypeId
            row("DataTypeName") = datatypeName
            row("AvailableFor") = avail
            dataTable.Rows.Add(row)
        Next

        ' Each run's table replaces the last one, so a run after a cancelled one shows its own results.
        mds2.Tables.Clear()
        mds2.Tables.Add(dataTable)
        mdv2 = New DataView(mds2.Tables(0))
        mdv2.Sort = "DataTypeId"

        DataGridViewAll.DataSource = mdv2

        DataGridViewAll.Columns(0).ReadOnly = False
        DataGridViewAll.Columns(1).ReadOnly = True
        DataGridViewAll.Columns(2).ReadOnly = True
        DataGridViewAll.Columns(3).ReadOnly = True
        Dim ColumnsVisible As String = ""
        For Each col As DataGridViewColumn In DataGridViewAll.Columns
            ColumnsVisible &= col.Name & vbCrLf
            If col.Name = "MyCheck" Then
                col.HeaderText = "  " ' in order to make MyCheck column narrower
                col.Frozen = True
            End If
        Next
        DataGridViewAll.Columns(3).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        DataGridViewAll.Columns(3).MinimumWidth = 300

        ' The grid is filled before this check, so a cancelled run still shows the partial results
        ' it gathered.
        If result = DialogResult.Cancel Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Each tab switch syncs that tab's select-all box and count first, then loads the tab if it
    ''' has not loaded yet; UpdateLabel then recounts from the table behind the selected tab.
    ''' </summary>
    Private Sub DataTypesTabControl_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DataTypesTabControl.SelectedIndexChanged
        If DataTypesTabControl.SelectedTab Is AllTab Then
            RestoreSelectAllCB()
            If allDataTypesLoaded = False Then
                LoadAllDataTypes()
            End If
        ElseIf DataTypesTabControl.SelectedTab Is CommonTab Then
            RestoreSelectAllCommonCB()
            If commonDataTypesLoaded = False Then
                LoadCommonDataTypes()
            End If
        End If

        UpdateLabel()
    End Sub

    Private Sub btnBack_Click(sender As Object, e As EventArgs) Handles btnBack.Click
        GoToPreviousScreen()
    End Sub
    ''' <summary>
    ''' Hides this screen and shows the first matching sibling on the parent: the stations picker
    ''' for the "stations" category, or otherwise the locations picker whose category id equals this
    ''' one. If none matches, nothing is shown.
    ''' </summary>
    Private Sub GoToPreviousScreen()
        Me.Hide()

        For Each ctrl As Control In mfrmParent.Controls
            If locationCategoryId.Equals("stations") Then
                If TypeOf (ctrl) Is uoPickStations Then
                    ctrl.Show()
                    Return
                End If
            Else
                If TypeOf (ctrl) Is uoPickLocations Then
                    Dim pickLocations As uoPickLocations = CType(ctrl, uoPickLocations)

                    If pickLocations.locationCategoryId.Equals(locationCategoryId) Then
                        ctrl.Show()
                        Return
                    End If


                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Checks or clears every visible row of the All grid to match the box; skipped while
    ''' mbSkipCheckChange is set by RestoreSelectAllCB.
    ''' </summary>
    Private Sub AlllstCB_CheckedChanged(sender As Object, e As EventArgs) Handles AlllstCB.CheckedChanged
        If mbSkipCheckChange = True Then Exit Sub
        For Each row As DataGridViewRow In DataGridViewAll.Rows
            row.Cells(0).Value = AlllstCB.Checked
        Next
        UpdateLabel()
    End Sub

    Private Sub SharedlstCB_CheckedChanged(sender As Object, e As EventArgs) Handles SharedlstCB.CheckedChanged
        If mbSkipCheckChange = True Then Exit Sub
        For Each row As DataGridViewRow In DataGridViewCommon.Rows
            row.Cells(0).Value = SharedlstCB.Checked
        Next
        UpdateLabel()
    End Sub
    ''' <summary>
    ''' Counts checked rows in the Common grid's current view, so an active filter limits the count,
    ''' and ticks the select-all box only when that view has rows and all are checked. The flag
    ''' keeps the box change from rewriting every row.
    ''' </summary>
    Private Sub RestoreSelectAllCommonCB()
        Dim allChecked As Boolean = False
        Dim checkedCount As Integer = 0
        For Each row As DataGridViewRow In DataGridViewCommon.Rows
            If row.Cells(0).Value = "1" Then
                checkedCount += 1
            End If
        Next
        If DataGridViewCommon.RowCount = checkedCount AndAlso DataGridViewCommon.RowCount > 0 Then
            allChecked = True
        End If
        mbSkipCheckChange = True
        SharedlstCB.Checked = allChecked
        mbSkipCheckChange = False

        SelectionsLabel.Text = CStr(checkedCount) & " / " & CStr(DataGridViewCommon.RowCount) & " item(s) selected."
    End Sub

    ''' <summary>
    ''' Same sync as RestoreSelectAllCommonCB, for the All grid and its select-all box.
    ''' </summary>
    Private Sub RestoreSelectAllCB()
        Dim allChecked As Boolean = False
        Dim checkedCount As Integer = 0
        For Each row As DataGridViewRow In DataGridViewAll.Rows
            If row.Cells(0).Value = "1" Then
                checkedCount += 1
            End If
        Next
        If DataGridViewAll.RowCount = checkedCount AndAlso DataGridViewAll.RowCount > 0 Then
            allChecked = True
        End If
        mbSkipCheckChange = True
        AlllstCB.Checked = allChecked
        mbSkipCheckChange = False

        SelectionsLabel.Text = CStr(checkedCount) & " / " & CStr(DataGridViewAll.RowCount) & " item(s) selected."
    End Sub

    ''' <summary>
    ''' Makes user text literal inside a DataView LIKE pattern: the bracket and wildcard characters
    ''' are wrapped in brackets and a single quote is doubled for the quoted string, so "a*b"
    ''' becomes "a[*]b" and "it's" becomes "it''s".
    ''' </summary>
    Private Function EscapeLikeValue(value As String) As String
        Dim sb As New StringBuilder()
        For Each c As Char In value
            Select Case c
                Case "["c, "]"c, "%"c, "*"c
                    sb.Append("[").Append(c).Append("]")
                Case "'"c
                    sb.Append("''")
                Case Else
                    sb.Append(c)
            End Select
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Binds a new, unsorted view of the All table, filtered when text is given, so "abc" matches
    ''' rows whose id, name or availability contains "abc". Timer3 then refreshes the select-all box
    ''' and count for the filtered rows.
    ''' </summary>
    Private Sub FilterAllByText()
        ' Throws if the All tab has never been loaded, since mds2 then holds no table.
        Dim dtview As DataView = New DataView(mds2.Tables(0))

        If FindTextBox.TextLength > 0 Then
            Dim selectText As String =
              String.Format("DataTypeId like '%{0}%' Or DataTypeName like '%{0}%'  Or AvailableFor like '%{0}%'", EscapeLikeValue(FindTextBox.Text))
            dtview.RowFilter = selectText
        End If

        DataGridViewAll.DataSource = dtview
        If FindTextBox.TextLength > 0 Then
            TotalFoundLabel.Text = CStr(DataGridViewAll.RowCount) & " item(s) " & "found"
        Else
            TotalFoundLabel.Text = ""
        End If
        Timer3.Enabled = True
    End Sub

    ''' <summary>
    ''' Same as FilterAllByText for the Common table, which has no availability column; Timer2
    ''' refreshes its select-all box.
    ''' </summary>
    Private Sub FilterCommonByText()
        Dim dtview As DataView = New DataView(mds1.Tables(0))

        If FindSharedTextBox.TextLength > 0 Then
            Dim selectText As String =
              String.Format("DataTypeId like '%{0}%' Or DataTypeName like '%{0}%'", EscapeLikeValue(FindSharedTextBox.Text))
            dtview.RowFilter = selectText
        End If

        DataGridViewCommon.DataSource = dtview
        If FindSharedTextBox.TextLength > 0 Then
            TotalFoundLabel.Text = CStr(DataGridViewCommon.RowCount) & " item(s) " & "found"
        Else
            TotalFoundLabel.Text = ""
        End If
        Timer2.Enabled = True
    End Sub

    Private Sub btnFilterCommon_Click(sender As Object, e As EventArgs) Handles btnFilterCommon.Click
        FilterCommonByText()
    End Sub


    Private Sub btnFilterAll_Click(sender As Object, e As EventArgs) Handles btnFilterAll.Click
        FilterAllByText()
    End Sub


    ''' <summary>
    ''' Collects checked rows from the visible tab, keeps those present in mColl as (id, name) pairs
    ''' for the next screen, and replaces any earlier next screen built for the same category,
    ''' dataset, locations and selection. bAllDataTypesSelected records whether the selection came
    ''' from the All tab.
    ''' </summary>
    Private Sub btnNext_Click(sender As Object, e As EventArgs) Handles btnNext.Click
        Dim selectedRows As List(Of KeyValuePair(Of String, String)) = New List(Of KeyValuePair(Of String, String))
        mdataTypesSelectedList = New List(Of KeyValuePair(Of String, String))
        Dim bAllDataTypesSelected As Boolean
        If DataTypesTabControl.SelectedTab Is AllTab Then
            bAllDataTypesSelected = True
            ' Checked state is read from the DataTable, not the grid, so rows hidden by a filter
            ' still count if they were checked.
            For Each row As DataRow In mds2.Tables(0).Rows
                If CBool(row("MyCheck")) = True Then
                    Dim kvp As New KeyValuePair(Of String, String)(CStr(row("DataTypeId")), CStr(row("AvailableFor")))
                    selectedRows.Add(kvp) 'key and value
                End If
            Next
        ElseIf DataTypesTabControl.SelectedTab Is CommonTab Then
            bAllDataTypesSelected = False
            For Each row As DataRow In mds1.Tables(0).Rows
                If CBool(row("MyCheck")) = True Then
                    ' Shared types exist at every location, so their availability is always
                    ' "<All>".
                    Dim kvp As New KeyValuePair(Of String, String)(CStr(row("DataTypeId")), "<All>")
                    selectedRows.Add(kvp) 'key and value
                End If
            Next
        End If

        If selectedRows.Count = 0 Then
            MsgBox("You must select at least one Data Type.", vbCritical)
            Exit Sub
        End If

        Dim selectedDataTypes As Hashtable = New Hashtable
        If mColl.Count > 0 Then
            'Finalize the hashtab by only including the items that are selected.
            For Each row As KeyValuePair(Of String, String) In selectedRows
                Dim key As String = row.Key 'datatypeId
                If mColl.Contains(key) Then
                    Dim dataTypeInfo As New dataTypeInfo
                    dataTypeInfo = CType(mColl.Item(key), dataTypeInfo)
                    mdataTypesSelectedList.Add(New KeyValuePair(Of String, String)(key, dataTypeInfo.datatypeName))
                    If selectedDataTypes.Contains(key) = False Then
                        selectedDataTypes.Add(key, dataTypeInfo)
                    End If
                End If
            Next
        End If

        Me.Hide()

        'Remove the existing screen from memory if it exists
        For Each ctrl As Control In mfrmParent.Controls
            If TypeOf (ctrl) Is uoPickStationDataTypes Then
                Dim sDataTypesFrm As uoPickStationDataTypes = CType(ctrl, uoPickStationDataTypes)
                If sDataTypesFrm.mlocationCategoryId.Equals(locationCategoryId) And sDataTypesFrm.datasetId.Equals(datasetId) And
                    String.Join(",", mlocationsList.ToArray()).Equals(String.Join(",", sDataTypesFrm.locationIdsList.ToArray())) And
                    String.Join(",", mdataTypesSelectedList.ToArray()).Equals(String.Join(",", sDataTypesFrm.dataTypeIdslist.ToArray())) Then
                    mfrmParent.Controls.Remove(ctrl)
                    Exit For
                End If
            End If
        Next


        Dim frm As uoPickStationDataTypes = New uoPickStationDataTypes(mfrmParent, parser, mPrefs, datasetId, mdatasetAttributes, mlocationsList, mdataTypesSelectedList, locationCategoryId, locationCategoryName, mlocationNames, bAllDataTypesSelected, selectedDataTypes)
        mfrmParent.Controls.Add(frm)

    End Sub

    ''' <summary>
    ''' One-shot deferral: the box and count are synced after the grid has finished applying the
    ''' checkbox change.
    ''' </summary>
    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
        Timer2.Enabled = False 'once
        RestoreSelectAllCommonCB()
    End Sub

    Private Sub Timer3_Tick(sender As Object, e As EventArgs) Handles Timer3.Tick
        Timer3.Enabled = False 'once
        RestoreSelectAllCB()
    End Sub

    ''' <summary>
    ''' When the pressed checkbox row was in the selection saved on mouse down, the selection is
    ''' restored and every other saved row gets the value the pressed row is about to take. Example:
    ''' rows 2-4 selected and row 3 unchecked, so rows 2 and 4 become checked and the grid's own
    ''' edit checks row 3.
    ''' </summary>
    Private Sub DataGridViewAll_CellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs) Handles DataGridViewAll.CellBeginEdit
        If e.RowIndex <> -1 AndAlso mSelectedRows.Contains(CStr(e.RowIndex)) Then
            For Each selectedRow As DataGridViewRow In mSelectedRows
                selectedRow.Selected = True
            Next
            Dim vbChecked As Boolean = CBool(Not DataGridViewAll.Rows(e.RowIndex).Cells(0).Value)
            ToggleAllGridViewCheckbox(vbChecked, e.RowIndex)
        End If
    End Sub

    Private Sub DataGridViewAll_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridViewAll.CellContentClick

        ' Commits the checkbox edit at once, so the new value reaches the DataTable and
        ' CellValueChanged fires without leaving the cell.
        Me.DataGridViewAll.CommitEdit(DataGridViewDataErrorContexts.Commit)
    End Sub

    ''' <summary>
    ''' A left press on the checkbox column records the current selection before the click can
    ''' change it.
    ''' </summary>
    Private Sub DataGridViewAll_CellMouseDown(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridViewAll.CellMouseDown
        If e.Button = MouseButtons.Left AndAlso e.ColumnIndex = 0 Then
            mSelectedRows.Clear()
            For Each selectedRow As DataGridViewRow In Me.DataGridViewAll.SelectedRows
                mSelectedRows.Add(selectedRow, CStr(selectedRow.Index))
            Next
        End If
    End Sub

    Private Sub DataGridViewAll_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridViewAll.CellValueChanged
        Timer3.Enabled = True
    End Sub

    ''' <summary>
    ''' Sets the checkbox of every selected row, except the row the grid is already toggling itself.
    ''' </summary>
    Private Sub ToggleAllGridViewCheckbox(vbChecked As Boolean, Optional viRowToSkip As Integer = -1)
        If Me.DataGridViewAll.SelectedRows.Count = 0 Then
            Exit Sub
        End If
        For Each row As DataGridViewRow In Me.DataGridViewAll.SelectedRows
            If row.Index = viRowToSkip Then 'already toggled
                Continue For
            End If
            row.Cells(0).Value = vbChecked
        Next
    End Sub

    ''' <summary>
    ''' Space toggles all selected rows to the opposite of the first selected row's current value.
    ''' </summary>
    Private Sub DataGridViewAll_KeyPress(sender As Object, e As KeyPressEventArgs) Handles DataGridViewAll.KeyPress
        If e.KeyChar = CChar(" ") Then
            Dim vbChecked As Boolean = False
            If Me.DataGridViewAll.SelectedRows.Count > 0 Then
                vbChecked = CBool(Not Me.DataGridViewAll.SelectedRows(0).Cells(0).Value)
            End If
            ToggleAllGridViewCheckbox(vbChecked)
        End If
    End Sub

    ''' <summary>
    ''' Counts checked rows from the whole table behind the selected tab, ignoring any filter, so it
    ''' can differ from the counts written by the Restore helpers. It throws if that tab's DataSet
    ''' has no table yet.
    ''' </summary>
    Private Sub UpdateLabel()
        If DataTypesTabControl.SelectedTab Is AllTab Then
            Dim myCount As Integer = 0
            For Each row As DataRow In mds2.Tables(0).Rows
                If CBool(row("MyCheck")) = True Then
                    myCount += 1
                End If
            Next
            SelectionsLabel.Text = CStr(myCount) & " / " & CStr(mds2.Tables(0).Rows.Count) & " item(s) selected."

        ElseIf DataTypesTabControl.SelectedTab Is CommonTab Then
            Dim myCount As Integer = 0
            For Each row As DataRow In mds1.Tables(0).Rows
                If CBool(row("MyCheck")) = True Then
                    myCount += 1
                End If
            Next
            SelectionsLabel.Text = CStr(myCount) & " / " & CStr(mds1.Tables(0).Rows.Count) & " item(s) selected."
        End If
    End Sub

    ''' <summary>
    ''' Same multi-row checkbox toggling as the All grid, using the shared mSelectedRows snapshot.
    ''' </summary>
    Private Sub DataGridViewCommon_CellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs) Handles DataGridViewCommon.CellBeginEdit
        If e.RowIndex <> -1 AndAlso mSelectedRows.Contains(CStr(e.RowIndex)) Then
            For Each selectedRow As DataGridViewRow In mSelectedRows
                selectedRow.Selected = True
            Next
            Dim vbChecked As Boolean = CBool(Not DataGridViewCommon.Rows(e.RowIndex).Cells(0).Value)
            ToggleCommonGridViewCheckbox(vbChecked, e.RowIndex)
        End If
    End Sub

    Private Sub DataGridViewCommon_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridViewCommon.CellContentClick
        Me.DataGridViewCommon.CommitEdit(DataGridViewDataErrorContexts.Commit)
    End Sub

    ''' <summary>
    ''' The snapshot is cleared and refilled here, so it always holds the selection from the latest
    ''' checkbox press on either grid.
    ''' </summary>
    Private Sub DataGridViewCommon_CellMouseDown(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridViewCommon.CellMouseDown
        If e.Button = MouseButtons.Left AndAlso e.ColumnIndex = 0 Then
            mSelectedRows.Clear()
            For Each selectedRow As DataGridViewRow In Me.DataGridViewCommon.SelectedRows
                mSelectedRows.Add(selectedRow, CStr(selectedRow.Index))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Deferred through Timer2 so the select-all box is synced after the edit completes.
    ''' </summary>
    Private Sub DataGridViewCommon_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridViewCommon.CellValueChanged
        Timer2.Enabled = True
    End Sub

    Private Sub ToggleCommonGridViewCheckbox(vbChecked As Boolean, Optional viRowToSkip As Integer = -1)
        If Me.DataGridViewCommon.SelectedRows.Count = 0 Then
            Exit Sub
        End If
        For Each row As DataGridViewRow In Me.DataGridViewCommon.SelectedRows
            If row.Index = viRowToSkip Then 'already toggled
                Continue For
            End If
            row.Cells(0).Value = vbChecked
        Next
    End Sub

    Private Sub DataGridViewCommon_KeyPress(sender As Object, e As KeyPressEventArgs) Handles DataGridViewCommon.KeyPress
        If e.KeyChar = CChar(" ") Then
            Dim vbChecked As Boolean = False
            If Me.DataGridViewCommon.SelectedRows.Count > 0 Then
                vbChecked = CBool(Not Me.DataGridViewCommon.SelectedRows(0).Cells(0).Value)
            End If
            ToggleCommonGridViewCheckbox(vbChecked)
        End If
    End Sub
End Class

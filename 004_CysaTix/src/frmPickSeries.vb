Imports System.ComponentModel

Public Class frmPickSeries
    Private mfrmParent As frmMain ' Form that called this one
    Public mPrefs As BEADatabaseMgr.BEAPrefs
    Public parser As clsJsonResponseReader
    Private mdsInfo As DataSetInfo
    Private msServerUrl As String = "" ' API url
    Private mbSkipCheckChange As Boolean
    Public mParamFilters As String ' Param filters (exclude ALL filters)
    Private mds As DataSet = New DataSet ' Source for datagridview
    Private mCodeListInfo As Hashtable = New Hashtable ' HashTable of codelist info, maps parameter to codelist name
    Private mSelectedRows As Collection = New Collection ' Collection of highlighted rows {row (datagridviewrow), rowIdx (string)}
    Public mParamsList As SortedList ' list of DatasetParameters
    Private mColl As Hashtable = New Hashtable
    Private seriesInfo As List(Of String) = Nothing
    Dim mparamInfoHT As Hashtable = New Hashtable
    Public Sub New(frmParent As Form,
                   ByRef rPrefs As BEADatabaseMgr.BEAPrefs,
                   ByRef rdsInfo As DataSetInfo,
                   ByRef filterQryStr As String,
                   ByRef dimensList As SortedList,
                   ByRef paramInfoHT As Hashtable)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        mfrmParent = frmParent
        mPrefs = rPrefs
        mdsInfo = rdsInfo
        parser = mPrefs.parser
        msServerUrl = mPrefs.ServerURL
        mbSkipCheckChange = False
        mParamFilters = filterQryStr
        mParamsList = dimensList
        mparamInfoHT = paramInfoHT
    End Sub

    ''' <summary>
    ''' Any teardown of the window handle leaves the result as Cancel.
    ''' </summary>
    Private Sub frmPickSeries_HandleDestroyed(sender As Object, e As EventArgs) Handles Me.HandleDestroyed
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Public Function PerformAction(ByRef rJob As IJob)
        Dim baseJob As BaseJob = CType(rJob, BaseJob)
        Dim frm As New FrmJobProgress(baseJob)
        rJob = baseJob
        frm.StartPosition = FormStartPosition.CenterParent
        frm.ShowDialog(Me)
        ' Blocks until the progress dialog closes and returns True whatever the job's outcome.
        Return True
    End Function

    Private Sub frmPickSeries_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim dtbl As DataTable = New DataTable("SeriesTable")

        Me.Text = "Bureau of Economic Analysis"
        CrumbLabel.Text = "Select Series:" & vbCrLf & vbCrLf & "Dataset: " & mdsInfo.dsDescription & " (" & mdsInfo.dsName & ")"

        Dim urlStr As String = mPrefs.ServerURL & "?UserID=" & mPrefs.APIKey &
            "&method=GetData&datasetname=" & mdsInfo.dsName & "&" & mParamFilters & "&Year=ALL&resultformat=json"
        Dim results As String = ""
        Dim retMsg As String = ""
        Dim resultsInfo As String = ""
        results = parser.DownloadData(mfrmParent, urlStr, retMsg, "Data Attributes", resultsInfo)
        If results.Equals("User cancelled") Then
            Return
        End If
        ' A non-empty retMsg means the download failed; nothing is built.
        If (retMsg.Length > 0) Then
            MsgBox(retMsg, MsgBoxStyle.Critical, "BEA Database Error")
            Return
        End If
        ' We have a set of data downloaded. Now demultiplex it to get the col headers
        Dim colHeadingsList As List(Of String) = Nothing
        ' Extract the user parameters and search for "ALL" and set the boolean flag
        Dim userParams() As String = mParamFilters.Split("&")
        Dim filterList As List(Of String) = New List(Of String)
        Dim keysList As List(Of String) = New List(Of String)
        For Each parm In userParams
            ' each parameter should be of the form "Param=Value" split on "=" sign
            Dim listOfParm() As String = parm.Split("=")
            ' Every "&"-separated part of mParamFilters must contain "="; a part without it,
            ' including an empty filter string, makes listOfParm(1) throw.
            Dim paramId As String = listOfParm(0)
            Dim paramVal As String = listOfParm(1)
            keysList.Add(paramId)
            ' Only parameters set to ALL go in filterList, upper-cased; keysList keeps every id in
            ' its original case.
            If paramVal.ToUpper().Equals("ALL") Then
                filterList.Add(paramId.ToUpper())
            End If
        Next
        Dim apiErr As APIErrorInfo = Nothing
        Dim seriesInfo As List(Of String) = parser.ParseDataForParams(results, colHeadingsList, filterList, keysList, apiErr)
        If (apiErr IsNot Nothing) Then
            MsgBox(IIf(apiErr.errorDetailDescr = Nothing, apiErr.errorDescription, apiErr.errorDetailDescr),
                    MsgBoxStyle.Critical, "BEA Database Error")
            ' The timer runs Back_Cmd after Load has returned, instead of hiding the form while it
            ' is still loading. Load carries on and builds the grid meanwhile.
            Timer3.Interval = 200
            Timer3.Enabled = True
        End If
        ' With no series the grid is still built, empty, before the timer goes back a step.
        If (seriesInfo.Count = 0) Then
            MsgBox("No results found. Please make a different selection", MsgBoxStyle.Critical, "BEA Database Error")
            Timer3.Interval = 100
            Timer3.Enabled = True
        End If
        ' MyCheck must stay the first column; the grid code reads and writes the checkbox as
        ' Cells(0) and hit-tests column 0.
        Dim myCheckColumn As DataColumn = dtbl.Columns.Add("MyCheck", GetType(Boolean))
        myCheckColumn.ReadOnly = False

        For Each heading In colHeadingsList
            ' Headings are upper-cased so that row(paramId.ToUpper()) below finds them.
            Dim colName As String = heading.ToUpper()
            Dim col As DataColumn = dtbl.Columns.Add(colName)
            col.ReadOnly = True
        Next
        ' Note: capitalization as written in parameters file
        dtbl.Columns.Add("Series_Name")
        If (mds.Tables.Count = 0) Then
            mds.Tables.Add(dtbl)
            ' The grid is bound through a DataView so ApplyFilter can swap views while checks stay
            ' in the DataRows.
            ShowSeriesView(New DataView(mds.Tables(0)))
        End If
        For Each serie In seriesInfo
            Dim row As DataRow = dtbl.NewRow()
            ' Each series string is "Key=Value" pairs joined by "."; for example "A=1.B=2" fills
            ' column A with 1 and column B with 2. Parts without "=" are skipped.
            Dim rowVals() As String = serie.Split(".")
            For Each val As String In rowVals
                Dim idvals() As String = val.Split("=")
                If (idvals.Count >= 2) Then
                    Dim paramId As String = idvals(0)
                    Dim paramIdUpper As String = paramId.ToUpper()
                    Dim paramIdx As Integer = mParamsList.IndexOfKey(paramIdUpper)
                    If (paramIdx >= 0) Then
                        Dim dataPrm As DatasetParameter = mParamsList.GetByIndex(paramIdx)
                        Dim codePrmId As String = idvals(1)
                        Dim codePrmDescrn As String = ""
                        ' find the code description this ID maps to
                        Dim paramInfo As List(Of KeyValuePair(Of String, String)) = DirectCast(mparamInfoHT.Item(paramId.ToUpper()), List(Of KeyValuePair(Of String, String)))
                        If (paramInfo IsNot Nothing) Then
                            For Each pair In paramInfo
                                Dim prmID As String = pair.Key
                                Dim prmDesc As String = pair.Value
                                If (prmID.Equals(codePrmId)) Then
                                    codePrmDescrn = prmDesc
                                    Exit For
                                End If
                            Next
                        End If
                        If (codePrmDescrn.Equals("")) Then
                            row(paramId.ToUpper()) = codePrmId
                        Else
                            ' Parameters whose upper-cased name contains "ID" show the raw code
                            ' even when a description exists.
                            If (paramId.ToUpper().Contains("ID")) Then
                                row(paramId.ToUpper()) = codePrmId
                            Else
                                ' A description longer than 25 characters is cut to its first 24,
                                ' so a 26-character one becomes 24 and a 25-character one stays
                                ' whole.
                                If (codePrmDescrn.Length > 25) Then
                                    codePrmDescrn = codePrmDescrn.Substring(0, 24)
                                End If
                                row(paramId.ToUpper()) = codePrmDescrn & " - " & codePrmId
                            End If
                        End If
                    Else
                        ' The key must match an upper-cased column heading, or the row indexer
                        ' throws.
                        row(paramId.ToUpper()) = idvals(1)
                    End If
                End If
            Next
            ' Series_Name becomes the key in btnSelect_Click's Hashtable, so two identical series
            ' strings would make valsHT.Add throw.
            Dim myName As String = mdsInfo.dsName & "__" & serie
            ' Every series starts checked, so Select All is set to match. The guard keeps its
            ' handler from rewriting every row.
            row("MyCheck") = 1
            row("Series_Name") = myName
            dtbl.Rows.Add(row)
        Next
        mbSkipCheckChange = True
        SelectAllCB.Checked = True
        mbSkipCheckChange = False
        UpdateLabel()
    End Sub

    Private Sub UpdateLabel()
        Dim numSelected As Integer = 0
        If (mds.Tables.Count > 0) Then
            For Each row As DataRow In mds.Tables(0).Rows
                ' Counts over the whole table, so rows hidden by the filter are included in both
                ' numbers.
                If (row("MyCheck")) Then
                    numSelected += 1
                End If
            Next
            SelectionsLabel.Text = numSelected & " / " & mds.Tables(0).Rows.Count & " item(s) selected."
        End If
    End Sub

    ''' <summary>
    ''' Removing from frmDict inside the For Each is only possible because Exit For follows at once;
    ''' going on with the loop after a Remove would throw.
    ''' </summary>
    Private Sub Back_Cmd()
        Me.Hide()
        Dim prevForm As Form = Nothing
        For Each kvp As KeyValuePair(Of String, Form) In mfrmParent.frmDict
            If (TypeOf kvp.Value Is frmPickSeries) Then
                prevForm = kvp.Value
                prevForm.Hide()
                mfrmParent.frmDict.Remove(kvp.Key)
                Exit For
            End If
        Next

        ' The form to show is looked for afresh: first a parameter picker, else the dataset picker.
        prevForm = Nothing
        For Each kvp As KeyValuePair(Of String, Form) In mfrmParent.frmDict
            If (TypeOf kvp.Value Is frmPickDatasetParameters) Then
                prevForm = kvp.Value
                prevForm.Size = Me.Size
                prevForm.Show()
                ' Under Mono the form comes back disabled while this dialog's loop is still running.
                prevForm.Enabled = True
                Exit For
            End If
        Next
        If (prevForm Is Nothing) Then
            For Each kvp As KeyValuePair(Of String, Form) In mfrmParent.frmDict
                If (TypeOf kvp.Value Is frmPickDataset) Then
                    prevForm = kvp.Value
                    prevForm.Size = Me.Size
                    prevForm.Show()
                    ' Under Mono the form comes back disabled while this dialog's loop is still running.
                    prevForm.Enabled = True
                    Exit For
                End If
            Next
        End If
    End Sub

    Private Sub btnBack_Click(sender As Object, e As EventArgs) Handles btnBack.Click
        Back_Cmd()
    End Sub

    Private Sub SeriesDataGridView_CellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs) Handles SeriesDataGridView.CellBeginEdit
        ' Make the current selection persistent if we enter a checkmark update via checkmark
        ' and get shift-click to work properly (left click in the checkbox only). This is controlled by HandleClicks()
        If (e.RowIndex <> -1) Then
            ' Make any highlighted selections persistent again if we need to (in case an update by checkbox is made)
            If (mSelectedRows.Contains(e.RowIndex)) Then
                For Each Item In mSelectedRows
                    DirectCast(Item, DataGridViewRow).Selected = True
                Next
                ' The cell still holds its old value here, so Not gives the value it is about to
                ' take.
                Dim nextValue As Boolean = Not SeriesDataGridView.Rows(e.RowIndex).Cells(0).Value

                ToggleCheckbox(nextValue, e.RowIndex)
            End If
        End If
    End Sub

    Private Sub SeriesDataGridView_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles SeriesDataGridView.CellContentClick
        ' End cell editing (so a click elsewhere in the view behaves as expected)
        SeriesDataGridView.CommitEdit(DataGridViewDataErrorContexts.Commit)
    End Sub

    Private Sub SeriesDataGridView_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles SeriesDataGridView.CellValueChanged
        ' Start a timer after a click in the SeriesDataGridView. After 100 msec, re-select anything that has been selected
        Timer2.Enabled = True
    End Sub

    Private Sub SeriesDataGridView_MouseDown(sender As Object, e As MouseEventArgs) Handles SeriesDataGridView.MouseDown
        Dim hti As DataGridView.HitTestInfo = SeriesDataGridView.HitTest(e.X, e.Y)
        ' If the user clicks on the checkbox, SHIFT-CLICK to select the next set of checkboxes should check
        ' the following boxes using the latest value in place for the first checkbox clicked
        ' hti.ColumnIndex, hti.RowIndex give the cell of interest
        If (e.Button = MouseButtons.Left) Then
            If (hti.ColumnIndex = 0) Then
                ' If a left click on the checkbox, toggle that box
                ' Save the list of already selected rows
                mSelectedRows.Clear()
                For Each dgRow As DataGridViewRow In SeriesDataGridView.SelectedRows
                    mSelectedRows.Add(dgRow, dgRow.Index) ' row, index
                Next
            End If
        End If
    End Sub

    Private Sub ToggleCheckbox(vbChecked As Boolean, Optional viRowToSkip As Integer = -1)
        If (SeriesDataGridView.SelectedRows.Count = 0) Then
            Return
        End If
        For Each item As DataGridViewRow In SeriesDataGridView.SelectedRows
            If (item.Index <> viRowToSkip) Then ' don't toggle the checkbox of the orig. clicked box, which is about to toggle anyway
                item.Cells(0).Value = vbChecked ' first column
            End If
        Next
    End Sub

    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
        ' sets the SelectAll checkbox to the correct value if it has changed
        Timer2.Enabled = False

        ' now reset the Select All control to its correct state
        RestoreSelectAllCB()
    End Sub

    Private Sub RestoreSelectAllCB()
        Dim setSelectAll As Boolean = False
        Dim countCheckMarks As Integer = 0
        For Each row As DataGridViewRow In SeriesDataGridView.Rows
            If (row.Cells(0).Value = "1") Then
                countCheckMarks += 1
            End If
        Next
        ' Grid rows are only those shown under the current filter. An empty grid leaves Select All
        ' unchecked.
        If (SeriesDataGridView.RowCount = countCheckMarks) Then
            If (SeriesDataGridView.RowCount > 0) Then
                setSelectAll = True
            End If
        End If
        mbSkipCheckChange = True
        SelectAllCB.Checked = setSelectAll
        mbSkipCheckChange = False
        ' Update labels
        UpdateLabel()
    End Sub

    ''' <summary>
    ''' Binds the grid to a view of the series table; a new data source regenerates the columns, so
    ''' the check column's blank header and the hidden Series_Name are set each time.
    ''' </summary>
    Private Sub ShowSeriesView(ByVal view As DataView)
        Me.SeriesDataGridView.DataSource = view
        Me.SeriesDataGridView.Columns("MyCheck").HeaderText = "  "
        Me.SeriesDataGridView.Columns("MyCheck").Frozen = True
        Me.SeriesDataGridView.Columns("Series_Name").Visible = False
    End Sub

    Private Sub ApplyFilter_Click(sender As Object, e As EventArgs) Handles ApplyFilter.Click
        Dim dataTblColCount As Integer = SeriesDataGridView.ColumnCount
        Dim filterStr As String = ""
        Dim filtersList As List(Of String) = New List(Of String)
        ' Build a filter of the visible column elements
        ' Note: accessible but not visible elements will be used in the filter Where clause
        ' based on the highlighted selections in the control
        For idx = 0 To dataTblColCount - 1
            Dim colHeader As String = SeriesDataGridView.Columns.Item(idx).HeaderText
            If (SeriesDataGridView.Columns(idx).Visible AndAlso (colHeader.Length > 0 And Not colHeader.Equals("  "))) Then
                ' only keep columns that are displayed in the grid and which have a title
                filterStr = String.Format("{0} like '%{1}%'", colHeader, FilterTB.Text.Replace("'", "''"))
                filtersList.Add(filterStr)
            End If
        Next
        ' A fresh view over the same table, so checks made under an earlier filter are kept.
        Dim dView As DataView = New DataView(mds.Tables(0))
        dView.RowFilter = String.Join(" Or ", filtersList.ToArray())
        ShowSeriesView(dView)
        If (FilterTB.TextLength > 0) Then
            TotalFoundLabel.Text = SeriesDataGridView.RowCount & " item(s) found"
        Else
            TotalFoundLabel.Text = ""
        End If
    End Sub

    Private Sub Timer3_Tick(sender As Object, e As EventArgs) Handles Timer3.Tick
        Timer3.Enabled = False ' only run Once
        Back_Cmd()
    End Sub

    Private Sub btnSelect_Click(sender As Object, e As EventArgs) Handles btnSelect.Click
        Me.Hide()
        Dim selectedList As List(Of String) = New List(Of String)

        Dim valsHT As Hashtable = New Hashtable
        ' Include MyCheck, Series_Name and all other Columns in the selection vals
        ' Build a hash table from column name and value for that column for each selected element
        Dim numCols As Integer = mds.Tables(0).Columns.Count
        ' Walks the table, not the grid, so checked rows hidden by the filter are still passed on.
        For Each row As DataRow In mds.Tables(0).Rows
            If (CBool(row("MyCheck"))) Then ' this row element is selected
                Dim serSpec As String = row("Series_Name")
                ' For every Column in the DataTable, add its header and value to the HT
                Dim htSelected As Hashtable = New Hashtable
                For idx = 0 To numCols - 1
                    Dim header As String = mds.Tables(0).Columns(idx).ColumnName
                    htSelected.Add(header, row(header))
                Next
                selectedList.Add(serSpec)
                valsHT.Add(serSpec, htSelected)
            End If
        Next
        mfrmParent.PrepareCurrentSelection(valsHT)
    End Sub

    Private Sub SelectAllCB_CheckedChanged(sender As Object, e As EventArgs) Handles SelectAllCB.CheckedChanged
        ' Select all elements if the box is newly checked, unselect all if the box is newly unchecked
        ' if mbskipCheckchange is True, this is an update to restore the Select All value ONLY
        If (mbSkipCheckChange) Then
            Return
        End If
        ' Only rows visible under the current filter are changed.
        For Each row As DataGridViewRow In SeriesDataGridView.Rows
            row.Cells(0).Value = SelectAllCB.Checked
        Next
        UpdateLabel()
    End Sub
End Class

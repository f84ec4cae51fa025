' Lists the datasets offered by the BEA web service and lets the user pick one. Loading the form
' starts a one-shot timer, and its tick downloads the list as JSON through the shared parser. The
' tick then fills a sorted DataView bound to the grid and reselects the dataset last chosen, which
' is read from the current user's registry. The filter button rebuilds the view with a LIKE filter
' over name and description. Choosing a dataset, by Next or by double-click, fills mdsInfo and
' saves the choice to the registry, then hides this form and opens the parameters dialog modally
' over the main form.
Imports System.Data
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports System.Text
Public Class frmPickDataset

    Public mPrefs As BEADatabaseMgr.BEAPrefs
    Private mfrmParent As frmMain
    Dim mBEAWebServiceUrl As String = Nothing
    Public parser As clsJsonResponseReader
    Dim mds As New DataSet
    Dim mdv As DataView
    Public mdsInfo As New DataSetInfo
    Dim datasetsHT As New Hashtable

    Public Sub New(ByVal frmParent As System.Windows.Forms.Form, ByRef rPrefs As BEADatabaseMgr.BEAPrefs)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        mfrmParent = frmParent ' this is the frmMain form
        mPrefs = rPrefs ' preferences may be changed from defaults by this form
        mBEAWebServiceUrl = mPrefs.ServerURL
        ' The parser is also stored on the shared prefs object, so forms that receive mPrefs later
        ' use this same parser.
        parser = New clsJsonResponseReader(mPrefs)
        mPrefs.parser = parser
    End Sub

    Private Sub frmPickDataset_HandleDestroyed(sender As Object, e As EventArgs) Handles Me.HandleDestroyed
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub frmPickDataset_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.CenterToParent()
        Me.Text = "Bureau of Economic Analysis"

        CrumbLabel.Text = "Select Dataset"

        ' The download is deferred to the timer tick, so the Load handler returns before the
        ' network call runs.
        Timer1.Enabled = True
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' Disabled first so each time the timer is started the download runs only once.
        Timer1.Enabled = False
        Dim url As String = mPrefs.ServerURL & "?UserID=" & mPrefs.APIKey & "&method=GETDATASETLIST&resultformat=json"

        Dim s As String = ""
        Dim sErr As String = ""
        Dim ResultSets As String = ""
        s = parser.DownloadData(mfrmParent, url, sErr, "DataSets", ResultSets)
        ' On cancel the handler leaves early and the grid is never bound.
        If s.Equals("User cancelled") Then
            Exit Sub
        End If

        If sErr.Length > 0 Then
            MsgBox(sErr, MsgBoxStyle.Critical, "BEA Database Error")
            Exit Sub
        End If

        Dim lastSelected = clsUtil.myCStr(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\CysaTix", "LastDatasetID", ""))

        Dim dt As New DataTable("DataSets")

        dt.Columns.Add("DataSetName")
        dt.Columns.Add("DataSetDescription")

        Dim errMsg As String = ""
        ' An empty or "{}" response still binds the grid, with zero rows.
        If s.Length > 0 And Not s.Equals("{}") Then

            datasetsHT = parser.ParseDataSetsResponse(s, errMsg)
            ' An error is shown only when nothing was parsed; a partial result with an error
            ' message is still listed.
            If (datasetsHT.Count = 0 AndAlso errMsg.Length > 0) Then

                MsgBox(errMsg, MsgBoxStyle.OkOnly)
                Exit Sub
            End If

            For Each entry As DictionaryEntry In datasetsHT
                Dim dsName As String = entry.Key
                ' Each value is a nested Hashtable that holds the description under the
                ' "DatasetDescription" key.
                Dim dsDescription As String = DirectCast(entry.Value, Hashtable).Item("DatasetDescription")

                If Not dsName.Equals("APIDatasetMetaData") Then
                    Dim row As DataRow = dt.NewRow
                    row.Item("DataSetName") = dsName
                    row.Item("DataSetDescription") = dsDescription
                    dt.Rows.Add(row)
                End If

            Next
        End If


        '#################################################
        ' set up data table version of hashtable results
        '#################################################

        If mds.Tables.Count = 0 Then
            ' The table is added only once, so the view keeps the rows from the first successful
            ' tick.
            mds.Tables.Add(dt)
            mdv = New DataView(mds.Tables(0))
            mdv.Sort = "DataSetName"
        End If

        DataSetsGridView.DataSource = mdv

        ' Index 0 is DataSetName and index 1 is DataSetDescription, following the order in which
        ' the columns were added.
        DataSetsGridView.Columns.Item(0).ReadOnly = True
        DataSetsGridView.Columns.Item(0).HeaderText = "Dataset"
        DataSetsGridView.Columns.Item(1).ReadOnly = True
        DataSetsGridView.Columns.Item(1).HeaderText = "Description"

        ' widen description column
        DataSetsGridView.Columns.Item(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill

        Dim n As Integer = 0
        For Each row As DataGridViewRow In DataSetsGridView.Rows
            ' If no row matches the saved ID, the grid keeps its default selection.
            If row.Cells("DataSetName").Value = lastSelected Then
                n = row.Index
                Me.DataSetsGridView.Rows(n).Selected = True
                Exit For
            End If
        Next
        SelectionsLabel.Text = "Datasets: " + DataSetsGridView.RowCount.ToString

    End Sub

    Private Sub GoToNextPage()
        Dim formnames As New List(Of String)

        ' Keys are collected first and removed afterwards, because removing from a Dictionary
        ' while enumerating it throws.
        For Each dictvalue As KeyValuePair(Of String, Form) In mfrmParent.frmDict
            If TypeOf dictvalue.Value Is frmPickDatasetParameters Then
                formnames.Add(dictvalue.Key)
            End If
        Next

        For Each entry As String In formnames
            mfrmParent.frmDict.Remove(entry)
        Next

        ' The old parameter forms have already been dropped even when nothing is selected.
        If DataSetsGridView.SelectedRows.Count <= 0 Then
            Exit Sub
        End If

        Dim n = DataSetsGridView.SelectedRows(0).Index
        mdsInfo.dsName = Me.DataSetsGridView.Item(0, n).Value
        mdsInfo.dsDescription = Me.DataSetsGridView.Item(1, n).Value

        ' The form is built before the check, so a rejected dataset only discards it.
        Dim dsp As New frmPickDatasetParameters(mfrmParent, mPrefs, mdsInfo)

        ' intercept disallowed DataSets
        Dim cancel As Boolean = False
        ' RegionalData is refused, and its own description is shown as the error text.
        If mdsInfo.dsName.Equals("RegionalData") Then
            MsgBox(mdsInfo.dsDescription, MsgBoxStyle.Critical, "BEA Database Error")
            cancel = True
        End If
        If cancel = False Then ' if it is not one disallowed

            Me.Hide()
            ' This saved value lets the next load reselect this dataset.
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\CysaTix", "LastDatasetID", mdsInfo.dsName)

            mfrmParent.frmDict.Add(dsp.Name, dsp)
            ' When the parameters form closes, the main form's EndPickers runs.
            AddHandler dsp.FormClosed, AddressOf mfrmParent.EndPickers

            dsp.StartPosition = FormStartPosition.CenterParent
            dsp.Size = Me.Size

            dsp.ShowDialog(mfrmParent)

        End If

    End Sub
    Private Sub btnNext_Click(sender As Object, e As EventArgs) Handles btnNext.Click
        GoToNextPage()

    End Sub

    Private Sub ApplyFilter_Click(sender As Object, e As EventArgs) Handles ApplyFilter.Click
        If mds.Tables.Count > 0 Then

            Dim dv = New DataView(mds.Tables(0))
            ' Sorted by name as on load.
            dv.Sort = "DataSetName"

            If FilterTB.TextLength > 0 Then

                Dim sb As New StringBuilder
                For Each c As Char In FilterTB.Text
                    Select Case c
                        Case "*"c, "%"c, "["c, "]"c
                            ' Wildcard and bracket characters are bracketed so they match
                            ' literally, and quotes are doubled. For example, 50% becomes 50[%],
                            ' giving DataSetName like '%50[%]%'.
                            sb.Append("[").Append(c).Append("]")
                        Case "'"c
                            sb.Append("''")
                        Case Else
                            sb.Append(c)
                    End Select
                Next

                dv.RowFilter = String.Format("DataSetName like '%{0}%' Or DataSetDescription like '%{0}%'", sb.ToString())
            End If
            ' A new view replaces the bound one, so an empty filter restores the full sorted list.
            DataSetsGridView.DataSource = dv
        End If

        If FilterTB.TextLength > 0 Then
            ' The count is read from the grid after rebinding, so it reflects the filtered rows.
            TotalFoundLabel.Text = DataSetsGridView.RowCount & " item(s) found"
        Else
            TotalFoundLabel.Text = ""
        End If
    End Sub


    Private Sub DataSetsGridView_CellContentDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataSetsGridView.CellContentDoubleClick
        GoToNextPage()
    End Sub
End Class

''' <summary>
''' Carries the chosen dataset's name and description into the parameters form.
''' </summary>
Public Class DataSetInfo
    Public dsName As String
    Public dsDescription As String
End Class

Imports Newtonsoft.Json.Linq

''' <summary>
''' The first screen of the browser: lists the service's datasets, opens the location or station
''' pickers for the chosen one in a frmSelectFilter, and hands what was picked to the browser,
''' which prepares the selection and tells the host.
''' </summary>
Public Class uoSearchPanel

    Private mBrowser As BrowserControl
    Private mPrefs As NOAADatabaseMgr.NOAAPrefs
    Private parser As clsJsonResponseReader
    ''' <summary>
    ''' Dataset id → Hashtable {name, mindate, maxdate, yrsPerQuery, freq}; the pickers add
    ''' startdate and enddate to the entry of the dataset they worked on.
    ''' </summary>
    Private mDatasetsAttrs As New Hashtable

    Public Sub New(ByVal browser As BrowserControl, ByRef prefs As NOAADatabaseMgr.NOAAPrefs)
        InitializeComponent()
        mBrowser = browser
        mPrefs = prefs
        parser = New clsJsonResponseReader(mPrefs)
    End Sub

    ''' <summary>
    ''' Frequency from the dataset's name: "M" for monthly, "A" for annual or yearly, else "D".
    ''' Monthly and annual data may be asked for ten years at a time, other data one year.
    ''' </summary>
    Public Shared Function ParseDatasets(ByVal vsJson As String) As Hashtable
        Dim ht As New Hashtable
        For Each ds As JObject In clsJsonResponseReader.Results(vsJson)
            Dim name As String = CStr(ds("name"))
            Dim freq As String = "D"
            If name.IndexOf("Month", StringComparison.OrdinalIgnoreCase) >= 0 Then
                freq = "M"
            ElseIf name.IndexOf("Year", StringComparison.OrdinalIgnoreCase) >= 0 OrElse
                   name.IndexOf("Annual", StringComparison.OrdinalIgnoreCase) >= 0 Then
                freq = "A"
            End If
            Dim attrs As New Hashtable
            attrs("name") = name
            attrs("mindate") = CStr(ds("mindate"))
            attrs("maxdate") = CStr(ds("maxdate"))
            attrs("freq") = freq
            attrs("yrsPerQuery") = If(freq = "D", 1, 10)
            ht(CStr(ds("id"))) = attrs
        Next
        Return ht
    End Function

    Private Sub uoSearchPanel_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Loaded once the browser is on screen, so the wait dialog has a window to sit over.
        BeginInvoke(New MethodInvoker(AddressOf LoadDatasets))
    End Sub

    Private Sub LoadDatasets()
        Dim errMsg As String = "", errNum As String = ""
        Dim json As String = parser.DownloadData(Me, mPrefs.ServerURL & "/datasets?limit=" & NOAADatabase.Limit,
                                                 errMsg, "Datasets", errNum)
        If json.Equals("User cancelled") Then Exit Sub
        If errMsg.Length > 0 Then
            MsgBox(errMsg, MsgBoxStyle.Critical, "NOAA Database Error")
            Exit Sub
        End If
        mDatasetsAttrs = ParseDatasets(json)
        DatasetsListView.Items.Clear()
        Dim ids As New List(Of String)
        For Each id As String In mDatasetsAttrs.Keys
            ids.Add(id)
        Next
        ids.Sort()
        For Each id As String In ids
            Dim attrs As Hashtable = mDatasetsAttrs(id)
            DatasetsListView.Items.Add(New ListViewItem(New String() {id, attrs("name"), attrs("freq"), attrs("mindate"), attrs("maxdate")}))
        Next
        If DatasetsListView.Items.Count > 0 Then DatasetsListView.Items(0).Selected = True
    End Sub

    Private Function SelectedDatasetId() As String
        If DatasetsListView.SelectedItems.Count = 0 Then
            MsgBox("You need to select a dataset.")
            Return Nothing
        End If
        Return DatasetsListView.SelectedItems(0).Text
    End Function

    Private Sub btnLocations_Click(sender As Object, e As EventArgs) Handles btnLocations.Click
        Dim datasetId As String = SelectedDatasetId()
        If datasetId Is Nothing Then Exit Sub
        Dim frm As New frmSelectFilter("Select Locations")
        frm.Controls.Add(New uoPickLocations(frm, parser, mPrefs, datasetId, mDatasetsAttrs(datasetId)))
        PickSeries(frm)
    End Sub

    Private Sub btnStations_Click(sender As Object, e As EventArgs) Handles btnStations.Click
        Dim datasetId As String = SelectedDatasetId()
        If datasetId Is Nothing Then Exit Sub
        Dim frm As New frmSelectFilter("Enter Station IDs")
        frm.Controls.Add(New uoPickStations(frm, parser, mPrefs, datasetId, mDatasetsAttrs(datasetId)))
        PickSeries(frm)
    End Sub

    ''' <summary>
    ''' Shows the pickers; when series were selected the browser prepares them for SearchNext and
    ''' the host is told to add them.
    ''' </summary>
    Private Sub PickSeries(ByVal frm As frmSelectFilter)
        frm.StartPosition = FormStartPosition.CenterParent
        frm.ShowDialog(Me)
        If frm.seriesSelected.Count = 0 Then Exit Sub
        For Each id As String In frm.seriesSelected.Keys
            SelectedListBox.Items.Add(id)
        Next
        mBrowser.mSelectedSeriesIds = frm.seriesSelected.Keys.ToList()
        mBrowser.mDatasetAttrs = mDatasetsAttrs
        mBrowser.PrepareCurrentSelection(frm.seriesSelected, mDatasetsAttrs)
        mBrowser.SendMessage(EViewsEdx.MessageId.AddSelected)
    End Sub

End Class

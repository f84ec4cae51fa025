Imports EViewsEdx

''' <summary>
''' The browser of the v2 web database. Its first page holds the route browser (ucBrowseV2API),
''' the second the category tree (a CategoryBrowserControl over the same database), the third a
''' keyword search with pages of results. Selections reach the database through
''' PrepareCurrentSelection or PrepareBrowserSelection, then the host through BrowserEvent.
''' </summary>
<System.Runtime.InteropServices.ComSourceInterfaces(GetType(EViewsEdxNet.IDatabaseBrowserEvents))>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)>
<System.Runtime.InteropServices.ComVisible(True)>
Public Class BrowseControl
    Inherits UserControl
    Implements EViewsEdx.IDatabaseBrowser

    Public Interface ICategorySource
        Function GetCategoryInfo(ByVal id As Integer, ByRef parentId As Integer, ByRef description As String,
                                 ByRef categoryPath As String, ByRef childIds() As Integer, ByRef childDescriptions() As String,
                                 ByRef childSeriesNames() As String, ByRef childSeriesDescriptions() As String) As Integer
        Sub DownloadCategoryContent(ByVal id As Integer)
        Sub SearchBy(vSearchTerm As String, vKeywords As String, ByVal pageNumber As Integer,
                     ByRef pageCount As Integer, ByRef seriesObjects As Hashtable, ByRef totalResults As Integer)
        Function GetApiKeyFromSourceDb() As String
    End Interface

    Event BrowserEvent(ByVal commandId As EViewsEdx.MessageId, ByVal commandArgs As Object,
                       ByRef Result As Object)

    Private mSource As ICategorySource
    Private mPrefs As EiaPrefs
    Private mExitSent As Boolean = False
    ' zero-based page shown and index of the last page, as SearchBy reports them
    Private mPage As Integer = 0
    Private mLastPage As Integer = 0

    Private Tabs As New TabControl With {.Name = "Tabs", .Dock = DockStyle.Fill}
    Private WithEvents CategoryBrowser As CategoryBrowserControl = Nothing
    Friend SearchTermBox As New ComboBox With {.Name = "SearchTermBox", .DropDownStyle = ComboBoxStyle.DropDownList, .Width = 90}
    Friend KeywordsBox As New TextBox With {.Name = "KeywordsBox", .Width = 260}
    Friend WithEvents SearchButton As New Button With {.Name = "SearchButton", .Text = "Search"}
    Friend WithEvents PrevButton As New Button With {.Name = "PrevButton", .Text = "<", .Width = 30, .Enabled = False}
    Friend WithEvents NextButton As New Button With {.Name = "NextButton", .Text = ">", .Width = 30, .Enabled = False}
    Friend PageLabel As New Label With {.Name = "PageLabel", .AutoSize = True, .Padding = New Padding(0, 6, 0, 0)}
    Friend WithEvents ResultList As New ListView With {.Name = "ResultList", .Dock = DockStyle.Fill, .View = View.Details,
                                                       .FullRowSelect = True, .MultiSelect = True, .HideSelection = False}
    Friend WithEvents AddButton As New Button With {.Name = "AddButton", .Text = "Add"}
    Friend WithEvents ExportButton As New Button With {.Name = "ExportButton", .Text = "Export"}
    Friend WithEvents PreviewButton As New Button With {.Name = "PreviewButton", .Text = "Preview"}
    Friend WithEvents CopyButton As New Button With {.Name = "CopyButton", .Text = "Copy"}

    Public Sub New(ByVal source As ICategorySource, ByVal prefs As EiaPrefs)
        mSource = source
        mPrefs = prefs
        If String.IsNullOrEmpty(mPrefs.APIKey) Then mPrefs.APIKey = mSource.GetApiKeyFromSourceDb()
        Size = New Size(760, 520)

        Dim routesPage As New TabPage("Data routes")
        routesPage.Controls.Add(New ucBrowseV2API(Me, mPrefs) With {.Dock = DockStyle.Fill})
        Tabs.TabPages.Add(routesPage)

        Dim treeSource = TryCast(source, CategoryBrowserControl.ICategorySource)
        If treeSource IsNot Nothing Then
            CategoryBrowser = New CategoryBrowserControl(treeSource, -1, True) With {.Dock = DockStyle.Fill}
            Dim treePage As New TabPage("Categories")
            treePage.Controls.Add(CategoryBrowser)
            Tabs.TabPages.Add(treePage)
        End If

        SearchTermBox.Items.AddRange(New Object() {"name", "series_id"})
        SearchTermBox.SelectedIndex = 0
        ResultList.Columns.Add("Name", 200)
        ResultList.Columns.Add("Description", 400)
        Dim searchBar As New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 32}
        searchBar.Controls.AddRange(New Control() {SearchTermBox, KeywordsBox, SearchButton, PrevButton, NextButton, PageLabel})
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 32}
        buttons.Controls.AddRange(New Control() {AddButton, ExportButton, PreviewButton, CopyButton})
        Dim searchPage As New TabPage("Search")
        searchPage.Controls.AddRange(New Control() {ResultList, buttons, searchBar})
        Tabs.TabPages.Add(searchPage)
        Controls.Add(Tabs)
    End Sub

    Private Sub BrowseControl_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        SendMessage(MessageId.UserControlSize, Width.ToString & "x" & Height.ToString)
    End Sub

    ''' <summary>
    ''' Asks the database for one page of series matching the keywords and lists them.
    ''' </summary>
    Public Sub ShowSearchPage(ByVal page As Integer)
        Dim pageCount As Integer = 0, total As Integer = 0
        Dim found As Hashtable = Nothing
        Cursor = Cursors.WaitCursor
        mSource.SearchBy(CStr(SearchTermBox.SelectedItem), KeywordsBox.Text, page, pageCount, found, total)
        Cursor = Cursors.Default
        mPage = page
        mLastPage = pageCount
        ResultList.BeginUpdate()
        ResultList.Items.Clear()
        If found IsNot Nothing Then
            For Each id As String In found.Keys.Cast(Of String)().OrderBy(Function(s) s)
                ResultList.Items.Add(New ListViewItem(New String() {id, CStr(found(id))}))
            Next
        End If
        ResultList.EndUpdate()
        PageLabel.Text = "Page " & (mPage + 1) & " of " & (Math.Max(mLastPage, 0) + 1) & " (" & total & " series)"
        PrevButton.Enabled = mPage > 0
        NextButton.Enabled = mPage < mLastPage
    End Sub

    Private Sub SearchButton_Click(sender As Object, e As EventArgs) Handles SearchButton.Click
        ShowSearchPage(0)
    End Sub

    Private Sub PrevButton_Click(sender As Object, e As EventArgs) Handles PrevButton.Click
        ShowSearchPage(mPage - 1)
    End Sub

    Private Sub NextButton_Click(sender As Object, e As EventArgs) Handles NextButton.Click
        ShowSearchPage(mPage + 1)
    End Sub

    ''' <summary>
    ''' Hands route-browser series (keys are ids, values EiaSeriesInfo) to the database for the
    ''' host's SearchNext.
    ''' </summary>
    Public Function PrepareCurrentSelection(ByVal ht As Hashtable) As Boolean
        If ht Is Nothing OrElse ht.Count = 0 Then Return False
        Dim source As Object = mSource
        source.PrepareBrowserSelectionV2(ht)
        Return True
    End Function

    Private Sub SelectSearchResults(ByVal message As MessageId)
        Dim ids() As String = ResultList.SelectedItems.Cast(Of ListViewItem)().Select(Function(it) it.Text).ToArray()
        If ids.Length = 0 Then
            MsgBox("No series selected.")
            Return
        End If
        ' The search cached each hit in the database, which lists them back through SearchNext.
        Dim source As Object = mSource
        source.PrepareBrowserSelection(ids)
        SendMessage(message)
    End Sub

    Private Sub AddButton_Click(sender As Object, e As EventArgs) Handles AddButton.Click
        SelectSearchResults(MessageId.AddSelected)
    End Sub

    Private Sub ExportButton_Click(sender As Object, e As EventArgs) Handles ExportButton.Click
        SelectSearchResults(MessageId.ExportToWorkfile)
    End Sub

    Private Sub PreviewButton_Click(sender As Object, e As EventArgs) Handles PreviewButton.Click
        SelectSearchResults(MessageId.PreviewSelected)
    End Sub

    Private Sub ResultList_DoubleClick(sender As Object, e As EventArgs) Handles ResultList.DoubleClick
        SelectSearchResults(MessageId.PreviewSelected)
    End Sub

    Private Sub CopyButton_Click(sender As Object, e As EventArgs) Handles CopyButton.Click
        SelectSearchResults(MessageId.CopySelected)
    End Sub

    ''' <summary>The embedded category tree speaks to the host through this control.</summary>
    Private Sub CategoryBrowser_BrowserEvent(ByVal commandId As MessageId, ByVal commandArgs As Object, ByRef Result As Object) Handles CategoryBrowser.BrowserEvent
        Result = SendMessage(commandId, commandArgs)
    End Sub

    Public Function EViewsEvent(id As EViewsEdx.MessageId, commandArgs As Object) As Object Implements EViewsEdx.IDatabaseBrowser.EViewsEvent
        Return Nothing
    End Function

    Public Function SendMessage(ByVal commandId As EViewsEdx.MessageId, Optional ByVal commandArgs As Object = Nothing) As Object
        Dim Result As Object = Nothing
        ' Result stays Nothing when no handler is attached.
        RaiseEvent BrowserEvent(commandId, commandArgs, Result)
        Return Result
    End Function

    Private Sub BrowseControl_HandleDestroyed(sender As Object, e As EventArgs) Handles Me.HandleDestroyed
        If Not mExitSent Then
            mExitSent = True
            SendMessage(MessageId.Exit)
        End If
    End Sub
End Class

' Lists the series that match a route path, frequency, data types and facet values chosen earlier,
' and hands the selected ones to the parent browser. The constructor only stores that selection
' state. Loading starts a short timer whose tick builds a data query URL, fetches it through the
' shared parser and binds the distinct parsed rows to the grid. Export, copy, preview and drag all
' turn the selected grid rows into series keys, pass them to the parent's PrepareCurrentSelection,
' and then send a message. Back hides this control and shows the route selection control again.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.IO
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports EViewsEdx

Public Class ucSelectSeries
    Private mds As New DataSet
    Private mdv As DataView
    Private dt As DataTable
    Private mPrefs As EiaPrefs
    Private mfrmParent As BrowseControl
    Public parser As EiaParser
    ''' <summary>
    ''' Route ids joined by " -&gt; ". They form the URL path and the prefix of every series key.
    ''' </summary>
    Private mRoutesSelected As String

    ''' <summary>
    ''' Maps each facet id to a List(Of String) of chosen values. Each value becomes one facets
    ''' query parameter.
    ''' </summary>
    Private mFacetValuesHT As Hashtable

    Private mFreqobj As frequencyObject
    Private mDatatypeitems() As String


    ''' <summary>
    ''' Maps a route id to its EiaRouteInfo. It is used here only to get display names.
    ''' </summary>
    Private mRoutesHT As Hashtable


    Private mSelectedRows As New Collection

    ''' <summary>
    ''' Its facetList decides which grid columns become part of a series key.
    ''' </summary>
    Private mRouteFilters As EiaRouteFilters

    Public Sub New(frmParent As UserControl, ByRef rPrefs As EiaPrefs, routesSelected As String, routesHT As Hashtable, freqobj As frequencyObject, datatypeitems() As String, facetValuesHT As Hashtable, routeFilters As EiaRouteFilters)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        mPrefs = rPrefs
        ' frmParent must really be a BrowseControl, or this cast throws.
        mfrmParent = CType(frmParent, BrowseControl)
        mRoutesSelected = routesSelected
        mFacetValuesHT = facetValuesHT
        mFreqobj = freqobj
        mDatatypeitems = datatypeitems
        mRoutesHT = routesHT
        parser = mPrefs.parser
        mRouteFilters = routeFilters
    End Sub


    Private Sub ucSelectSeries_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' call sub to display routes
        TimerLoad.Interval = 100
        TimerLoad.Enabled = True
    End Sub

    Private Sub TimerLoad_Tick(sender As Object, e As EventArgs) Handles TimerLoad.Tick
        ' The timer is disabled first so the grid loads only once.
        TimerLoad.Enabled = False
        LoadGrid()
    End Sub

    Private Sub LoadGrid()
        Dim routesSplit() As String

        Dim datatypeIds As List(Of String) = New List(Of String)
        Dim routesJoined As String
        Dim chararr() As String = {"!"}
        ' For example, "coal -> shipments" becomes "coal!shipments" and splits into {"coal",
        ' "shipments"}. Only the exact " -> " separator is recognised.
        routesJoined = mRoutesSelected.Replace(" -> ", "!")

        routesSplit = routesJoined.Split(chararr, StringSplitOptions.RemoveEmptyEntries)

        Dim firstRow As Boolean = True

        ' the block header does not show route ids, so route names are displayed
        ' need routes ids converted to names
        Dim routeNames As String = ""

        For i As Integer = 0 To routesSplit.Count - 1

            ' Every id must be a key of mRoutesHT. A missing id yields Nothing, and reading name
            ' then throws.
            routeNames &= If(firstRow, "", " -> ") & CType(mRoutesHT.Item(routesSplit(i)), EiaRouteInfo).name
            firstRow = False
        Next

        RoutesLbl.Text = routeNames

        Dim datatypeStr As String
        datatypeStr = ""
        firstRow = True
        For Each item In mDatatypeitems
            Dim resultstr As String
            resultstr = "data[]=" + item
            datatypeIds.Add(item)
            ' For example, items {"value", "price"} give "data[]=value&data[]=price".
            datatypeStr += If(firstRow, "", "&") & resultstr
            firstRow = False
        Next

        Dim facetStr As String
        facetStr = ""
        firstRow = True

        Dim facetEnumerator As IDictionaryEnumerator = mFacetValuesHT.GetEnumerator()
        ' Hashtable order is unspecified, so the order of the facet parameters can vary from run
        ' to run.
        While facetEnumerator.MoveNext()
            Dim de As DictionaryEntry = CType(facetEnumerator.Current, DictionaryEntry)

            Dim filterId As String = CStr(de.Key)
            Dim filterValues As List(Of String) = CType(de.Value, List(Of String))
            Dim resultstr As String = ""
            For Each item2 As String In filterValues

                ' For example, id "stateid" with value "CO" gives "facets[stateid][]=CO". Every
                ' value of every facet is appended with "&".
                resultstr = "facets[" + filterId + "][]=" + item2
                facetStr += If(firstRow, "", "&") & resultstr
                firstRow = False

            Next

        End While

        Me.Cursor = Cursors.WaitCursor
        Application.DoEvents()

        ' Route ids become the URL path, for example "coal/shipments".
        Dim selectedRoutesStr = String.Join("/", routesSplit)

        ' Results are sorted by period, newest first, and at most 5000 rows are asked for,
        ' starting at offset 0.
        Dim url As String = "https://" & mPrefs.ServerURL + "/" & selectedRoutesStr & "/data?" & datatypeStr & "&" & facetStr & "&frequency=" & mFreqobj.id & "&api_key=" & mPrefs.APIKey & "&sort[0][column]=period&sort[0][direction]=desc&offset=0&length=5000"

        Dim data() As Byte = Nothing

        ' FetchUrl fills data by reference and returns False when nothing usable came back.
        If parser.FetchUrl(url, data, True) Then
            Dim total As Integer = 0
            Dim dt As DataTable = parser.ParseRouteMetadata(data, mFreqobj, datatypeIds, total)

            Dim dataView As New DataView(dt)
            ' ToTable(True) keeps one copy of rows that are equal in every column.
            Dim distinctValues As DataTable = dataView.ToTable(True)

            ' The local table is dropped before the forced collection, so only the distinct copy
            ' stays bound.
            dt = Nothing
            System.GC.Collect()

            SeriesGridView.DataSource = distinctValues
            DisplayStatus(SeriesGridView.Rows.Count & " found")
        Else
            MsgBox("No series found. Please try different filters.")
            ' The grid formatting below still runs after the routes view is shown again.
            BackToSelectRoutesDialog()
        End If

        SeriesGridView.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        SeriesGridView.ColumnHeadersHeight = 30
        SeriesGridView.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

        CopyStripMenuItem.Enabled = True
        OpenToolStripMenuItem.Enabled = True
        Me.Cursor = Cursors.Default
    End Sub

    Public Sub DisplayStatus(ByVal vsMsg As String)
        ToolStripStatusLabel1.Text = vsMsg
        ' DoEvents lets the label repaint while a long operation holds the UI thread.
        Application.DoEvents()
    End Sub

    Public Sub ResetStatus()
        DisplayStatus("Ready")
    End Sub


    Private Sub BackBtn_Click(sender As Object, e As EventArgs) Handles BackBtn.Click
        BackToSelectRoutesDialog()
    End Sub

    Private Sub BackToSelectRoutesDialog()
        Me.Hide()
        ' The routes control is found by name, searching down from the parent browser.
        Dim ucRoutes As ucSelectRoutes = TryCast(ucSelectRoutes.FindControlRecursive(mfrmParent, "ucSelectRoutes"), ucSelectRoutes)
        If ucRoutes IsNot Nothing Then
            ucRoutes.Show()
        End If
    End Sub

    Private Sub ExportBtn_Click(sender As Object, e As EventArgs) Handles ExportBtn.Click
        SelectSeries(EViewsEdx.MessageId.ExportToWorkfile)
    End Sub

    ''' <summary>
    ''' Builds one key per selected row, with its EiaSeriesInfo; the export and the drag hand on the
    ''' same keys.
    ''' </summary>
    Private Function SelectedSeriesKeys() As Hashtable
        Dim selectedHT As New Hashtable

        ' "coal -> shipments" becomes "coal!shipments", matching the key prefix form.
        Dim selectstring As String = mRoutesSelected.Replace("->", "!")
        selectstring = selectstring.Replace(" ", "")

        If SeriesGridView.SelectedRows.Count > 0 Then
            For Each row As DataGridViewRow In SeriesGridView.SelectedRows
                Dim sinfo As New EiaSeriesInfo
                sinfo.freq = SeriesGridView.Rows(row.Index).Cells("freq").Value
                ' Both hourly kinds map to "H". Any other frequency is kept as the grid shows it.
                If sinfo.freq.Equals("hourly") Or sinfo.freq.Equals("local-hourly") Then
                    sinfo.freq = "H"
                Else
                    sinfo.freq = SeriesGridView.Rows(row.Index).Cells("freq").Value
                End If
                sinfo.description = ""
                Dim colIndex As Integer = 0

                Dim filterList As New List(Of String)
                ' colIndex pairs each cell with its column header. Only columns whose header
                ' equals a facet id enter the key.
                For Each col As DataGridViewCell In row.Cells
                    For Each df In mRouteFilters.facetList
                        If df.id.Equals(SeriesGridView.Columns(colIndex).HeaderText) Then
                            ' Underscores inside a value become "^" so that "_" stays the
                            ' separator between filters.
                            filterList.Add(SeriesGridView.Columns(colIndex).HeaderText + "=" + Replace(col.Value.ToString, "_", "^"))

                        End If
                    Next
                    colIndex += 1
                Next

                Dim serieskey As String

                Dim datatype As String = SeriesGridView.Rows(row.Index).Cells("DataType").Value
                ' For example, prefix "coal!shipments", filters {"stateid=CO", "sectorid=EL"},
                ' DataType "price" and freq "monthly" give
                ' "coal!shipments__stateid=CO_sectorid=EL.price.monthly".
                serieskey = selectstring & "__" & String.Join("_", filterList.ToArray) & "." & datatype & "." & sinfo.freq

                ' Hashtable.Add throws if two selected rows produce the same key, that is, equal
                ' facet values, data type and frequency.
                selectedHT.Add(serieskey, sinfo)
            Next
        End If
        ' With no rows selected, the table comes back empty.
        Return selectedHT
    End Function

    ''' <summary>
    ''' Passes the keys of the selected rows to the parent, which then receives Message.
    ''' </summary>
    Private Sub SelectSeries(Message As EViewsEdx.MessageId)
        Me.Cursor = Cursors.WaitCursor
        Application.DoEvents()
        Dim selectedHT As Hashtable = SelectedSeriesKeys()

        ' An empty selection shows a message box and never calls the parent.
        If selectedHT.Count = 0 Then
            MsgBox("No series selected.")
        Else
            With mfrmParent
                ' Nothing is sent unless the parent accepts the selection. An export first sends
                ' AddSelected, then ExportToWorkfile.
                If .PrepareCurrentSelection(selectedHT) Then
                    If Message = EViewsEdx.MessageId.ExportToWorkfile Then
                        .SendMessage(EViewsEdx.MessageId.AddSelected, Nothing)
                    End If
                    .SendMessage(Message, Nothing)
                End If
            End With
        End If
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub OpenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenToolStripMenuItem.Click
        SelectSeries(EViewsEdx.MessageId.PreviewSelected)
    End Sub

    Private Sub OpenLinkToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenLinkToolStripMenuItem.Click
    End Sub

    Private Sub CopyStripMenuItem_Click(sender As Object, e As EventArgs) Handles CopyStripMenuItem.Click
        SelectSeries(EViewsEdx.MessageId.CopySelected)
    End Sub

    Private Sub SeriesGridView_CellMouseDown(sender As Object, e As DataGridViewCellMouseEventArgs) Handles SeriesGridView.CellMouseDown
        SeriesGridView.HitTest(e.X, e.Y)

        ' A Ctrl+left click records the rows selected before the click, keyed by row index.
        ' Indexes are unique, so the key-based Add cannot collide.
        If e.Button = MouseButtons.Left AndAlso (Control.ModifierKeys And Keys.Control) = Keys.Control Then
            mSelectedRows.Clear()
            For Each GridRow As DataGridViewRow In SeriesGridView.SelectedRows
                mSelectedRows.Add(item:=GridRow, key:=CStr(GridRow.Index))
            Next
        End If
    End Sub

    Private Sub SeriesGridView_KeyUp(sender As Object, e As KeyEventArgs) Handles SeriesGridView.KeyUp
        If (Control.ModifierKeys And Keys.Control) = Keys.Control AndAlso e.KeyCode = Keys.A Then
            For Each row As DataGridViewRow In SeriesGridView.Rows
                ' Ctrl+A selects only visible rows and clears any hidden ones. Marking the key
                ' handled stops the grid's own select-all.
                row.Selected = row.Visible
            Next
            e.Handled = True
            e.SuppressKeyPress = True
        End If
    End Sub

    ''' <summary>
    ''' While a button is held, builds the drag keys for the selected rows and starts a copy drag when the parent returns
    ''' data.
    ''' </summary>
    Private Sub SeriesGridView_MouseMove(sender As Object, e As MouseEventArgs) Handles SeriesGridView.MouseMove

        ' A drag starts on any mouse move while a button is held. The keys are rebuilt on every
        ' such move.
        If SeriesGridView.AllowMultiRowDrag AndAlso e.Button <> MouseButtons.None Then
            Me.Cursor = Cursors.WaitCursor
            Application.DoEvents()
            Dim selectedHT As Hashtable = SelectedSeriesKeys()

            With mfrmParent
                If .PrepareCurrentSelection(selectedHT) Then
                    Dim msg As EViewsEdx.MessageId

                    If e.Button = MouseButtons.Left Then
                        msg = EViewsEdx.MessageId.DragSelected
                    Else
                        ' Any button other than left requests a drag as a link.
                        msg = EViewsEdx.MessageId.DragSelectedAsLink
                    End If

                    Dim data As Object = .SendMessage(msg, Nothing)
                    If data IsNot Nothing Then
                        Dim buffer As Byte() = CType(data, Byte())
                        Dim dragData As New System.Windows.Forms.DataObject()
                        ' The parent's bytes travel in a stream under this named clipboard format,
                        ' and only a copy drop is offered.
                        dragData.SetData("EViewsEdxBrowserSelection", New MemoryStream(buffer))
                        SeriesGridView.DoDragDrop(dragData, DragDropEffects.Copy)
                    End If
                End If
            End With

        End If
        ' The cursor is reset on every mouse move, including moves with no button held.
        Me.Cursor = Cursors.Default

    End Sub

    Private Sub ucSelectSeries_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Keeps equal margins on both sides. For example, a width of 800 with Left 12 gives a grid
        ' 776 wide.
        SeriesGridView.Width = Me.Width - (SeriesGridView.Left * 2)
    End Sub

End Class

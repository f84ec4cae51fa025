' Lets the user drill down through up to three levels of API routes and then choose the filters
' for the route where the drill-down ends. Loading the control starts a one-shot timer. The timer
' fetches the top-level routes into mRoutesHT and builds the first combo box. Choosing an item
' removes any deeper combos and fetches that route. If the route has child routes, a combo for the
' next level is added; otherwise the route's frequencies, data types and facets are shown. The
' three mLastSelectedRoute fields hold the chosen path segments, and mFilterValuesByFacetIdHT
' collects facet values from a dialog. Next passes all of this to a new ucSelectSeries control.
Imports System.Windows.Forms
Imports System.Data
Imports Newtonsoft.Json
Imports System.Windows.Forms.ListBox

Public Class ucSelectRoutes

    ''' <summary>
    ''' Supplies the server host, the API key and the shared parser used for every fetch.
    ''' </summary>
    Private mPrefs As EiaPrefs
    Private mfrmParent As BrowseControl
    ''' <summary>
    ''' Comes from the preferences object, and the constructor points the parser's mfrmParent back
    ''' at this control.
    ''' </summary>
    Public parser As EiaParser
    ''' <summary>
    ''' Maps a route id (the text in parentheses in each combo item) to its EiaRouteInfo. It starts
    ''' with the top-level routes, child routes are merged in as deeper levels load, and entries are
    ''' never removed. NextBtn looks up the category ids here.
    ''' </summary>
    Dim mRoutesHT As New Hashtable

    ''' <summary>
    ''' The three ids are the path segments level1/level2/level3 used in fetch URLs, the browser
    ''' link and the facet dialog. An empty string means that level is not chosen. Deeper levels are
    ''' cleared whenever a shallower level changes, so the path stays consistent.
    ''' </summary>
    Dim mLastSelectedRoute1 As String = ""
    Dim mLastSelectedRoute2 As String = ""
    Dim mLastSelectedRoute3 As String = ""
    ''' <summary>
    ''' Filters of the route where the drill-down ended; the facet handler and NextBtn both read it.
    ''' </summary>
    Dim mRouteFilters As EiaRouteFilters

    ''' <summary>
    ''' Values checked in the facet dialog, as a List(Of String) keyed by facet id. It is emptied
    ''' whenever the filter controls are rebuilt.
    ''' </summary>
    Dim mFilterValuesByFacetIdHT As New Hashtable
    ''' <summary>
    ''' Maps each facet check box's Name to its plain label "description (id)", so the id can still
    ''' be parsed after the visible label gains a selected-count line.
    ''' </summary>
    Dim mCurrentRouteFacets As New Hashtable

    ''' <summary>
    ''' Route path in effect when a facet dialog last ran; saved facet values are offered again only
    ''' for the same path.
    ''' </summary>
    Dim mPreviousSelectedRoute As String = ""

    ''' <summary>
    ''' Keeps the parent for sizing and control searches, and takes the parser from the preferences
    ''' so fetch and parse calls share one instance.
    ''' </summary>
    Public Sub New(ByVal frmParent As System.Windows.Forms.UserControl, ByRef rPrefs As EiaPrefs)

        ' This call is required by the Windows Form Designer.

        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        mfrmParent = frmParent
        mPrefs = rPrefs
        parser = mPrefs.parser
        parser.mfrmParent = Me

    End Sub

    ''' <summary>
    ''' Matches the parent's size and keeps Next and the browser link disabled until a data type and
    ''' a route are chosen. The fetch is deferred to the timer so Load can finish first.
    ''' </summary>
    Private Sub ucSelectRoutes_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Me.Size = mfrmParent.Size
        NextBtn.Enabled = False
        BrowseAPILink.Enabled = False

        Timer1.Enabled = True


    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

        ' Disabling the timer first makes it fire once; otherwise each interval would fetch again
        ' and add another level-1 combo.
        Timer1.Enabled = False

        GetAllRoutes()
        AddRouteCB(1, mRoutesHT)


    End Sub

    ''' <summary>
    ''' DoEvents lets the label repaint before the blocking fetch that usually follows.
    ''' </summary>
    Sub DisplayStatus(ByVal vsMsg As String)
        ToolStripStatusLabel1.Text = vsMsg
        Application.DoEvents()
    End Sub
    Sub ResetStatus()
        DisplayStatus("Ready")
    End Sub
    ''' <summary>
    ''' Fetches the root URL (host plus api_key query) and, on success, replaces mRoutesHT with the
    ''' parsed routes. On failure mRoutesHT keeps its earlier contents, so the first combo may be
    ''' empty. Finally restores the cursor and status even if the fetch throws.
    ''' </summary>
    Private Sub GetAllRoutes()
        Dim RouteInfo As EiaRouteInfo
        Dim sUrl As String

        Me.Cursor = Cursors.WaitCursor
        Try
            DisplayStatus("Getting top level routes...")

            Me.RoutesPanel.RowStyles.Add(New RowStyle(SizeType.AutoSize))


            RoutesPanel.Dock = DockStyle.Fill
            RoutesPanel.AutoSize = True
            RoutesPanel.AutoScroll = True
            ' Three rows, one for each route level; AddRouteCB places level n in row n.
            RoutesPanel.RowCount = 3
            Application.DoEvents()
            sUrl = "https://" & mPrefs.ServerURL & "?api_key=" & mPrefs.APIKey

            Dim data As Byte() = Nothing
            If parser.FetchUrl(sUrl, data, True) = True Then
                mRoutesHT = parser.ParseRoutesResponse(data)

            End If
        Finally
            Me.Cursor = Cursors.Default
            ResetStatus()
        End Try

    End Sub

    ''' <summary>
    ''' Stretches each combo to the panel width. Level 1 gets an equal margin on both sides, and the
    ''' indented levels end at the same right edge. Example: panel width 400, RouteCB1.Left 3,
    ''' RouteCB2.Left 33: RouteCB1 width 394 ends at 397, RouteCB2 width 400-33-3=364 also ends at
    ''' 397.
    ''' </summary>
    Private Sub ucSelectRoutes_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize

        Dim PanelNo1 As Panel = CType(RoutesPanel.Controls("PanelNo1"), Panel)
        Dim RouteCB1 As ComboBox
        Dim PanelNo2 As Panel
        Dim RouteCB2 As ComboBox
        Dim PanelNo3 As Panel
        Dim RouteCB3 As ComboBox

        RouteCB1 = Nothing
        RouteCB2 = Nothing
        RouteCB3 = Nothing
        If Not PanelNo1 Is Nothing Then
            RouteCB1 = CType(PanelNo1.Controls("RouteCB1"), ComboBox)
            If Not RouteCB1 Is Nothing Then
                RouteCB1.Width = PanelNo1.Width - (RouteCB1.Left * 2)
            End If
        End If

        PanelNo2 = CType(RoutesPanel.Controls("PanelNo2"), Panel)
        If Not PanelNo2 Is Nothing Then
            RouteCB2 = CType(PanelNo2.Controls("RouteCB2"), ComboBox)
            If Not RouteCB2 Is Nothing Then
                RouteCB2.Width = PanelNo1.Width - RouteCB2.Left - RouteCB1.Left
            End If
        End If
        PanelNo3 = CType(RoutesPanel.Controls("PanelNo3"), Panel)
        If Not PanelNo3 Is Nothing Then
            RouteCB3 = CType(PanelNo3.Controls("RouteCB3"), ComboBox)
            If Not RouteCB3 Is Nothing Then
                RouteCB3.Width = PanelNo1.Width - RouteCB3.Left - RouteCB1.Left
            End If
        End If

        ' The facet flow panel is kept 5 pixels shorter than its group box.
        FacetsFlowLayoutPanel.Height = SelectFacetsGB.Height - 5

    End Sub

    ''' <summary>
    ''' Creates combo RouteCB&lt;n&gt; inside panel PanelNo&lt;n&gt;. Other methods find the
    ''' controls by these names. Levels 2 and 3 start 30 pixels right of the previous level's combo
    ''' and are 30 pixels narrower. DropDownList with list-item autocomplete lets typing jump to
    ''' entries without allowing free text. Sorted orders items by display text.
    ''' </summary>
    Sub AddRouteCB(ByVal filterOrder As Integer, routeResultsHT As Hashtable)

        Dim RouteCB As New ComboBox
        RouteCB.Sorted = True
        RouteCB.Name = "RouteCB" & filterOrder
        RouteCB.AutoCompleteMode = AutoCompleteMode.Append
        RouteCB.DropDownStyle = ComboBoxStyle.DropDownList
        RouteCB.AutoCompleteSource = AutoCompleteSource.ListItems
        Dim RoutesSubPanel As New Panel
        RoutesSubPanel.Name = "PanelNo" & filterOrder
        RoutesSubPanel.Dock = DockStyle.Top
        RoutesSubPanel.AutoSize = True
        If filterOrder = 2 Then
            Dim ComboBox1 As ComboBox = CType(CType(RoutesPanel.Controls("PanelNo1"), Panel).Controls("RouteCB1"), ComboBox)
            If Not ComboBox1 Is Nothing Then
                Dim ComboBox1Location As Point = ComboBox1.Location
                RouteCB.Location = New Point(ComboBox1Location.X + 30, ComboBox1Location.Y)
                RouteCB.Size = New Size(ComboBox1.Size.Width - 30, 24)
            End If
        ElseIf filterOrder = 3 Then
            Dim ComboBox2 As ComboBox = CType(CType(RoutesPanel.Controls("PanelNo2"), Panel).Controls("RouteCB2"), ComboBox)
            If Not ComboBox2 Is Nothing Then
                Dim ComboBox2Location As Point = ComboBox2.Location
                RouteCB.Location = New Point(ComboBox2Location.X + 30, ComboBox2Location.Y)
                RouteCB.Size = New Size(ComboBox2.Size.Width - 30, 24)
            End If
        End If
        RoutesSubPanel.Controls.Add(RouteCB)
        RoutesPanel.Controls.Add(RoutesSubPanel, 0, filterOrder)

        ' Level 1 is nudged 3 pixels right once it is placed; its Left becomes the margin the
        ' resize handler uses for every level.
        If filterOrder = 1 Then
            Dim RoutesSubPanel1 As Panel = CType(RoutesPanel.Controls("PanelNo1"), Panel)
            Dim RouteCB1 As ComboBox = CType(RoutesSubPanel1.Controls("RouteCB1"), ComboBox)
            Dim t As Point = RouteCB1.Location
            RouteCB1.Location = New Point(t.X + 3, t.Y)
            RouteCB1.Size = New Size(RoutesSubPanel1.Size.Width - 30, 24)
        End If

        FillRouteCB(RouteCB, routeResultsHT)
        ' Sizes the new combo right away instead of waiting for the next resize.
        ucSelectRoutes_Resize(Nothing, Nothing)
        AddHandler RouteCB.SelectedIndexChanged, AddressOf Me.RouteCB_SelectedIndexChanged
        AddHandler RouteCB.KeyDown, AddressOf Me.RouteCB_KeyDown

    End Sub

    ''' <summary>
    ''' Opens the list on any key, so the user sees the matching items while typing.
    ''' </summary>
    Private Sub RouteCB_KeyDown(sender As Object, e As KeyEventArgs)
        Dim cb As ComboBox = CType(sender, ComboBox)
        cb.DroppedDown = True

    End Sub
    ''' <summary>
    ''' Hides and empties the frequency, data type and facet controls, so a new choice never shows
    ''' filters left over from the previous route.
    ''' </summary>
    Private Sub SetControlsNotVisible()
        FreqCB.ResetText()
        FreqCB.Items.Clear()
        FreqCB.Visible = False
        FreqLbl.Visible = False

        DataTypesCheckedLB.ResetText()
        DataTypesCheckedLB.Items.Clear()
        DataTypesCheckedLB.Visible = False
        DatatypeLbl.Visible = False

        SelectFacetsGB.Visible = False
    End Sub
    ''' <summary>
    ''' Shared by all three combos and branches on the sender's Name. Each item reads "name (id)",
    ''' and the id is the text between the last "(" and the final character. Example: "Sales
    ''' (sales)" has "(" at index 6 and length 13, so Substring(7, 13-6-2) gives "sales". This
    ''' relies on the id containing no "(" and the text ending with ")".
    ''' </summary>
    Private Sub RouteCB_SelectedIndexChanged(sender As Object, e As EventArgs)

        Dim cb As ComboBox
        Dim cbName As String
        Dim cbText As String

        cb = CType(sender, ComboBox)
        If cb.SelectedItem Is Nothing Then
            Exit Sub
        End If
        cbName = cb.Name
        cbText = cb.SelectedItem.ToString
        ' Filter controls and facets are cleared for every level, before the branch; stored facet
        ' values are cleared later in FillRouteFilters.
        SetControlsNotVisible()
        FacetsFlowLayoutPanel.Controls.Clear()
        mCurrentRouteFacets.Clear()

        If cbName.Equals("RouteCB1") Then
            ' A new level-1 choice removes the level-2 and level-3 combos and their choices, so
            ' nothing from the old route stays on screen or in the URLs.
            mLastSelectedRoute2 = ""
            mLastSelectedRoute3 = ""
            Dim PanelToDelete As Panel = CType(RoutesPanel.Controls("PanelNo2"), Panel)
            If Not PanelToDelete Is Nothing Then
                Dim cbToDelete As ComboBox = CType(PanelToDelete.Controls("RouteCB2"), ComboBox)
                If Not cbToDelete Is Nothing Then
                    PanelToDelete.Controls.Remove(cbToDelete)
                    cbToDelete.Dispose()
                    RoutesPanel.Controls.Remove(PanelToDelete)
                    PanelToDelete.Dispose()
                End If
            End If
            PanelToDelete = CType(RoutesPanel.Controls("PanelNo3"), Panel)
            If Not PanelToDelete Is Nothing Then
                Dim cbToDelete As ComboBox = CType(PanelToDelete.Controls("RouteCB3"), ComboBox)
                If Not cbToDelete Is Nothing Then
                    PanelToDelete.Controls.Remove(cbToDelete)
                    cbToDelete.Dispose()
                    RoutesPanel.Controls.Remove(PanelToDelete)
                    PanelToDelete.Dispose()
                End If
            End If
            mLastSelectedRoute1 = cbText
            If Not mLastSelectedRoute1 Is Nothing Then
                mLastSelectedRoute1 = cbText.Substring(cbText.LastIndexOf("(") + 1, cbText.Length - cbText.LastIndexOf("(") - 2)
                SetRoute2Selection(mLastSelectedRoute1)
                BrowseAPILink.Enabled = True
            End If
        ElseIf cbName.Equals("RouteCB2") Then
            ' A level-2 choice removes only the level-3 combo, so level 1 stays as chosen.
            mLastSelectedRoute3 = ""
            Dim PanelToDelete As Panel = CType(RoutesPanel.Controls("PanelNo3"), Panel)
            If Not PanelToDelete Is Nothing Then
                Dim cbToDelete As ComboBox = CType(PanelToDelete.Controls("RouteCB3"), ComboBox)
                If Not cbToDelete Is Nothing Then
                    PanelToDelete.Controls.Remove(cbToDelete)
                    cbToDelete.Dispose()
                    RoutesPanel.Controls.Remove(PanelToDelete)
                    PanelToDelete.Dispose()
                End If
            End If
            mLastSelectedRoute2 = cbText
            If Not mLastSelectedRoute2 Is Nothing Then
                mLastSelectedRoute2 = cbText.Substring(cbText.LastIndexOf("(") + 1, cbText.Length - cbText.LastIndexOf("(") - 2)
                SetRoute3Selection(mLastSelectedRoute2)
                BrowseAPILink.Enabled = True
            End If
        ElseIf cbName.Equals("RouteCB3") Then
            ' Level 3 is the deepest level, so its choice always goes straight to the route
            ' information.
            mLastSelectedRoute3 = cbText
            If Not mLastSelectedRoute3 Is Nothing Then
                mLastSelectedRoute3 = cbText.Substring(cbText.LastIndexOf("(") + 1, cbText.Length - cbText.LastIndexOf("(") - 2)
                SetRouteLastSelection(mLastSelectedRoute3)
            End If

        End If
        cb = Nothing
    End Sub
    ''' <summary>
    ''' Fetches the level-1 route and first parses the response as child routes. If there are any,
    ''' it adds the level-2 combo and merges them into mRoutesHT, keeping the existing entry when a
    ''' key is already present. If there are none, the same response is parsed as route information
    ''' and the filter controls are filled.
    ''' </summary>
    Private Sub SetRoute2Selection(ByVal selectedRoute As String)

        Dim sUrl As String
        sUrl = "https://" & mPrefs.ServerURL & "/"
        sUrl = sUrl + mLastSelectedRoute1 & "?api_key=" & mPrefs.APIKey

        Dim data As Byte() = Nothing
        Dim routeResultsHT As New Hashtable
        Me.Cursor = Cursors.WaitCursor
        Application.DoEvents()
        If parser.FetchUrl(sUrl, data, True) = True Then
            routeResultsHT = parser.ParseRoutesResponse(data)
        End If
        Me.Cursor = Cursors.Default
        If routeResultsHT.Count > 0 Then
            AddRouteCB(2, routeResultsHT)
            For Each de As DictionaryEntry In routeResultsHT
                If Not mRoutesHT.ContainsKey(de.Key) Then
                    mRoutesHT.Add(de.Key, de.Value)
                End If
            Next
        Else
            mRouteFilters = parser.ParseRouteInformationResponse(data)
            FillRouteFilters(mRouteFilters)
        End If

    End Sub
    ''' <summary>
    ''' Fetches the full three-segment path and parses it only as route information. If the fetch
    ''' fails, the filter controls stay hidden from the earlier reset.
    ''' </summary>
    Private Sub SetRouteLastSelection(ByVal selectedRoute As String)

        Dim sUrl As String
        sUrl = "https://" & mPrefs.ServerURL & "/" & mLastSelectedRoute1 & "/" & mLastSelectedRoute2 & "/"
        sUrl = sUrl + mLastSelectedRoute3 & "?api_key=" & mPrefs.APIKey

        Dim data As Byte() = Nothing
        Me.Cursor = Cursors.WaitCursor
        Application.DoEvents()

        If parser.FetchUrl(sUrl, data, True) = True Then
            mRouteFilters = parser.ParseRouteInformationResponse(data)
            FillRouteFilters(mRouteFilters)
        End If

        Me.Cursor = Cursors.Default


    End Sub
    ''' <summary>
    ''' Same two-way choice as the level-2 fetch, but for the path level1/level2 and adding the
    ''' level-3 combo.
    ''' </summary>
    Private Sub SetRoute3Selection(ByVal selectedRoute As String)

        Dim sUrl As String
        sUrl = "https://" & mPrefs.ServerURL & "/" & mLastSelectedRoute1 & "/"
        sUrl = sUrl + mLastSelectedRoute2 & "?api_key=" & mPrefs.APIKey

        Dim data As Byte() = Nothing
        Dim routeResultsHT As New Hashtable
        Me.Cursor = Cursors.WaitCursor
        Application.DoEvents()
        If parser.FetchUrl(sUrl, data, True) = True Then
            routeResultsHT = parser.ParseRoutesResponse(data)
        End If
        Me.Cursor = Cursors.Default
        If routeResultsHT.Count > 0 Then
            AddRouteCB(3, routeResultsHT)
            For Each de As DictionaryEntry In routeResultsHT
                If Not mRoutesHT.ContainsKey(de.Key) Then
                    mRoutesHT.Add(de.Key, de.Value)
                End If
            Next
        Else
            mRouteFilters = parser.ParseRouteInformationResponse(data)
            FillRouteFilters(mRouteFilters)
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds every filter control from routeFilters. Frequencies are listed in returned order
    ''' with the first one preselected. Data types are sorted, and a lone data type is checked
    ''' automatically; this raises ItemCheck and enables Next. One check box is added per facet.
    ''' Stored facet values are dropped because they belong to the previous route.
    ''' </summary>
    Private Sub FillRouteFilters(ByVal routeFilters As EiaRouteFilters)


        FreqCB.ResetText()
        FreqCB.Items.Clear()
        FreqCB.Visible = True
        FreqLbl.Visible = True

        DataTypesCheckedLB.Items.Clear()
        DatatypeLbl.Visible = True
        DataTypesCheckedLB.Visible = True
        DataTypesCheckedLB.Sorted = True

        DatatypeLbl.Visible = True


        FacetsFlowLayoutPanel.Controls.Clear()
        mCurrentRouteFacets.Clear()
        mFilterValuesByFacetIdHT.Clear()

        ' With no frequencies the combo is visible but empty, and Next then stops with its prompt.
        If routeFilters.frequencyList.Count > 0 Then
            For Each fo As frequencyObject In routeFilters.frequencyList
                FreqCB.Items.Add(fo.id)
            Next
            FreqCB.SelectedIndex = 0
        End If

        If routeFilters.dataFiltersList.Count > 0 Then
            For Each de As KeyValuePair(Of String, String) In routeFilters.dataFiltersList
                DataTypesCheckedLB.Items.Add(de.Key)
            Next
            If DataTypesCheckedLB.Items.Count = 1 Then
                DataTypesCheckedLB.SetItemChecked(0, True)
            End If
        End If

        ' t gives each check box a unique name, facetCheckB0, facetCheckB1 and so on, so
        ' Hashtable.Add never meets a duplicate key.
        Dim t As Integer = 0
        For Each fo As facetObject In routeFilters.facetList
            Dim facetCheckB As New CheckBox
            facetCheckB.Name = "facetCheckB" & t
            facetCheckB.AutoSize = True
            ' AutoCheck is off so a click does not toggle the box by itself; the Click handler
            ' decides the state.
            facetCheckB.AutoCheck = False
            facetCheckB.Text = fo.description & " (" & fo.id & ")"
            facetCheckB.Padding = New Padding(0, 5, 0, 0)
            FacetsFlowLayoutPanel.Controls.Add(facetCheckB)
            mCurrentRouteFacets.Add(facetCheckB.Name, facetCheckB.Text)
            t += 1

            AddHandler facetCheckB.Click, AddressOf facetCheckB_Click
            AddHandler facetCheckB.CheckedChanged, AddressOf Me.facetCheckB_CheckedChanged
        Next
        ' The facet group box is shown only when the route has at least one facet.
        If t > 0 Then
            SelectFacetsGB.Visible = True
        End If
    End Sub
    ''' <summary>
    ''' Because AutoCheck is off, CheckState still holds the state from before the click. An
    ''' unchecked box is set to Checked, which raises CheckedChanged and opens the dialog. An
    ''' already checked box raises no change event, so the handler is called directly to reopen the
    ''' dialog for editing.
    ''' </summary>
    Private Sub facetCheckB_Click(sender As Object, e As EventArgs)

        Dim fcp As CheckBox = CType(sender, System.Windows.Forms.CheckBox)
        Dim fcpText As String = fcp.Text
        Dim fcpId As String = fcpText.Substring(fcpText.LastIndexOf("(") + 1, fcpText.Length - fcpText.LastIndexOf("(") - 2)

        Select Case fcp.CheckState
            Case CheckState.Checked
                facetCheckB_CheckedChanged(sender, e)
            Case CheckState.Unchecked
                fcp.CheckState = CheckState.Checked
            Case CheckState.Indeterminate
        End Select

        fcp = Nothing

    End Sub
    ''' <summary>
    ''' Acts only when the box becomes checked. The label is read from mCurrentRouteFacets rather
    ''' than fcp.Text, because the visible text may carry a second "[n selected]" line that would
    ''' break the parenthesis parse.
    ''' </summary>
    Private Sub facetCheckB_CheckedChanged(sender As Object, e As EventArgs)

        Dim fcp As CheckBox = CType(sender, System.Windows.Forms.CheckBox)
        Dim fcpText As String = CType(mCurrentRouteFacets.Item(fcp.Name), String)
        Dim fcpId As String = fcpText.Substring(fcpText.LastIndexOf("(") + 1, fcpText.Length - fcpText.LastIndexOf("(") - 2)
        Dim ch As Boolean = fcp.Checked
        Dim selectedRouteId As String = ""
        Dim fo As facetObject = Nothing
        If ch = True Then
            ' Each non-matching pass sets fo to Nothing, so after the loop fo is either the facet
            ' with this id or Nothing.
            For Each fo In mRouteFilters.facetList
                If fo.id.Equals(fcpId) Then
                    Exit For
                End If
                fo = Nothing

            Next
            ' Joins the non-empty levels with "/". For example, levels "a" and "b" with an empty
            ' third level give "a/b".
            If Not mLastSelectedRoute1 Is Nothing And mLastSelectedRoute1.Length > 0 Then
                selectedRouteId = mLastSelectedRoute1
            End If
            If Not mLastSelectedRoute2 Is Nothing And mLastSelectedRoute2.Length > 0 Then
                selectedRouteId = selectedRouteId & "/" & mLastSelectedRoute2
            End If
            If Not mLastSelectedRoute3 Is Nothing And mLastSelectedRoute3.Length > 0 Then
                selectedRouteId = selectedRouteId & "/" & mLastSelectedRoute3
            End If

            ' Earlier values are offered to the dialog only when the route path matches the one
            ' from the last dialog; otherwise it opens with nothing preset.
            Dim savedFacetValues As List(Of String)
            If Not mPreviousSelectedRoute.Equals(selectedRouteId) Then
                savedFacetValues = Nothing
            Else
                savedFacetValues = CType(mFilterValuesByFacetIdHT(fo.id), List(Of String))
            End If

            Dim ff As New SelectFiltersByFacet(mfrmParent, mPrefs, selectedRouteId, fo, savedFacetValues)

            Dim dr As DialogResult = ff.ShowDialog
            Dim chkItemsList As List(Of String) = Nothing

            ' OK with no values removes the stored values, unchecks the box (the re-raised
            ' CheckedChanged sees it unchecked and does nothing) and restores the plain label. OK
            ' with values stores the list under the facet id and adds a second line to the label,
            ' for example "[3 selected]" for three values.
            If dr = Windows.Forms.DialogResult.OK Then
                chkItemsList = ff.GetfacetCheckedItems
                If chkItemsList.Count = 0 Then
                    If Not savedFacetValues Is Nothing Then
                        mFilterValuesByFacetIdHT.Remove(fcpId)
                    End If
                    fcp.CheckState = CheckState.Unchecked
                    fcp.Text = CType(mCurrentRouteFacets.Item(fcp.Name), String)
                Else
                    If Not savedFacetValues Is Nothing Then
                        mFilterValuesByFacetIdHT(fo.id) = chkItemsList
                    Else
                        If Not chkItemsList Is Nothing Then
                            If Not mFilterValuesByFacetIdHT.ContainsKey(mFilterValuesByFacetIdHT) Then
                                mFilterValuesByFacetIdHT.Add(fo.id, chkItemsList)
                            End If
                        End If
                    End If
                    If Not chkItemsList Is Nothing Then
                        fcp.Text = fcpText & vbCrLf & "[" & chkItemsList.Count & " selected]"
                    End If
                End If

            Else
                ' Any result other than OK unchecks the box only when the dialog reports no
                ' checked values; otherwise the box and any stored values stay as they were.
                chkItemsList = ff.GetfacetCheckedItems
                If Not chkItemsList Is Nothing Then
                    If chkItemsList.Count = 0 Then
                        fcp.CheckState = CheckState.Unchecked
                    End If
                Else
                    fcp.CheckState = CheckState.Unchecked
                End If
            End If
            ' Saved for the next dialog's reuse test.
            mPreviousSelectedRoute = selectedRouteId

        End If
        fcp = Nothing

    End Sub
    ''' <summary>
    ''' Shows each route as "name (id)", with id being the hashtable key; the selection handler
    ''' parses exactly this format. BeginUpdate and EndUpdate stop the combo from repainting once
    ''' per added item.
    ''' </summary>
    Private Sub FillRouteCB(routeCB As ComboBox, routeResultsHT As Hashtable)

        Me.Cursor = Cursors.WaitCursor

        routeCB.BeginUpdate()

        If routeResultsHT.Count > 0 Then
            For Each de As DictionaryEntry In routeResultsHT
                Dim routeInfo As EiaRouteInfo
                routeInfo = CType(de.Value, EiaRouteInfo)
                routeCB.Items.Add(routeInfo.name & " (" & de.Key & ")")
            Next
        End If

        routeCB.EndUpdate()

        SelectRoutesGB.Visible = True
        Me.Cursor = Cursors.Default
    End Sub
    ''' <summary>
    ''' Builds the public data-browser page address by appending each non-empty level id in order,
    ''' then passes it to Process.Start.
    ''' </summary>
    Private Sub BrowseAPILink_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles BrowseAPILink.LinkClicked

        Dim s As String
        s = "https://www.eia.gov/opendata/browser"
        If Not mLastSelectedRoute1 Is Nothing And mLastSelectedRoute1.Length > 0 Then
            s = s & "/" & mLastSelectedRoute1
        End If
        If Not mLastSelectedRoute2 Is Nothing And mLastSelectedRoute2.Length > 0 Then
            s = s & "/" & mLastSelectedRoute2
        End If
        If Not mLastSelectedRoute3 Is Nothing And mLastSelectedRoute3.Length > 0 Then
            s = s & "/" & mLastSelectedRoute3
        End If

        Process.Start(s)
    End Sub

    ''' <summary>
    ''' Requires a frequency and at least one checked data type, showing a message and returning
    ''' otherwise. Builds a category label from the level ids joined with " -&gt; ", for example "a
    ''' -&gt; b -&gt; c". Disposes any earlier ucSelectSeries under the parent, hides this control,
    ''' and docks a new series control in Panel2 with all the selections.
    ''' </summary>
    Private Sub NextBtn_Click(sender As Object, e As EventArgs) Handles NextBtn.Click

        Dim selectedFreq As String
        selectedFreq = FreqCB.SelectedItem
        If selectedFreq Is Nothing Then
            MsgBox("Please select frequency.")
            Exit Sub
        End If
        ' Find returns the first frequency whose id contains the selected text, or Nothing if none
        ' does.
        Dim selectedFreqObj As frequencyObject = mRouteFilters.frequencyList.Find(
            Function(x As frequencyObject) x.id.Contains(selectedFreq))

        Dim selectedCategory As String = ""
        Dim selectedDataTypes As String() = DataTypesCheckedLB.CheckedItems.Cast(Of String).ToArray
        If selectedDataTypes.Count = 0 Then
            MsgBox("Please select datatype.")
            Exit Sub
        End If

        ' The level-1 label is replaced by the id from mRoutesHT when the key is there; levels 2
        ' and 3 are read from mRoutesHT directly.
        selectedCategory = mLastSelectedRoute1
        If mRoutesHT.ContainsKey(selectedCategory) Then
            selectedCategory = CType(mRoutesHT(selectedCategory), EiaRouteInfo).id
        End If
        If mLastSelectedRoute2.Length > 0 Then
            Dim selectedRouteInfo2 As EiaRouteInfo = CType(mRoutesHT(mLastSelectedRoute2), EiaRouteInfo)
            selectedCategory = selectedCategory & " -> " & selectedRouteInfo2.id
        End If
        If mLastSelectedRoute3.Length > 0 Then
            Dim selectedRouteInfo3 As EiaRouteInfo = CType(mRoutesHT(mLastSelectedRoute3), EiaRouteInfo)
            selectedCategory = selectedCategory & " -> " & selectedRouteInfo3.id

        End If
        Dim earlierSeriesPanel As ucSelectSeries
        earlierSeriesPanel = TryCast(FindControlRecursive(mfrmParent, "ucSelectSeries"), ucSelectSeries)
        If Not earlierSeriesPanel Is Nothing Then
            earlierSeriesPanel.Dispose()
        End If
        Me.Hide()
        Dim seriesPanel As New ucSelectSeries(mfrmParent, mPrefs, selectedCategory, mRoutesHT, selectedFreqObj, selectedDataTypes, mFilterValuesByFacetIdHT, mRouteFilters)


        Dim panel As Panel = TryCast(FindControlRecursive(mfrmParent, "Panel2"), Panel)
        panel.Controls.Add(seriesPanel)
        seriesPanel.Dock = DockStyle.Fill

    End Sub

    ''' <summary>
    ''' Depth-first, pre-order search. It returns root when its Name matches, else the first match
    ''' among the children in their collection order, else Nothing. Select is lazy, so
    ''' FirstOrDefault stops descending at the first subtree that yields a control.
    ''' </summary>
    Public Shared Function FindControlRecursive(ByVal root As Control, ByVal id As String) As Control

        If root.Name = id Then
            Return root
        Else
            Return root.Controls.Cast(Of Control)().Select(Function(c) FindControlRecursive(c, id)) _
                    .FirstOrDefault(Function(c) c IsNot Nothing)
        End If

    End Function


    ''' <summary>
    ''' ItemCheck fires before the state changes, so CheckedItems still includes the item being
    ''' unchecked. A count of 1 therefore means the last checked type is being cleared, and Next is
    ''' disabled. Checking any item enables Next.
    ''' </summary>
    Private Sub DataTypesCheckedLB_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles DataTypesCheckedLB.ItemCheck


        Select Case e.NewValue
            Case CheckState.Unchecked
                If DataTypesCheckedLB.CheckedItems.Count = 1 Then
                    NextBtn.Enabled = False
                End If
            Case Else
                NextBtn.Enabled = True
        End Select
    End Sub
End Class

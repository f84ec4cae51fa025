Imports System.Net
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The web jobs of part 001, driven through its managers as the host drives them, against the local server.</summary>
Public Class WebJobTests
    <Fact>
    Public Sub V1HandshakeTakesTheProxyFromTheClientInfo()
        ' DefaultWebProxy is process-wide. It is saved and restored so that later tests do not go
        ' through the proxy set here.
        Dim saved As IWebProxy = WebRequest.DefaultWebProxy
        Try
            Dim m As New EdxEia.ServerDatabaseManager()
            ' Proxy settings follow the client info in parentheses as comma-separated key=value
            ' pairs.
            Dim caps As String = m.GetAttributes("EViews13 2024-06-01 (proxyserver=proxy.test:3128,proxyuser=DOM\bob,proxypwd=pw)")
            Assert.Contains("type=EIA", caps)
            Assert.Contains("search=browser", caps)
            ' The proxy's host:port gains an http scheme and a trailing slash.
            Assert.Equal("http://proxy.test:3128/", m.defaultProxyHost)
            Dim p As WebProxy = WebRequest.DefaultWebProxy
            Assert.Equal(New Uri("http://proxy.test:3128/"), p.Address)
            Dim c As NetworkCredential = p.Credentials
            ' A user written as DOMAIN\name is split into the credential's Domain and UserName.
            Assert.Equal({"DOM", "bob", "pw"}, {c.Domain, c.UserName, c.Password})
        Finally
            WebRequest.DefaultWebProxy = saved
        End Try
    End Sub

    <Fact>
    Public Sub V1KeyComesFromPreferencesAndTheDialog()
        ' The key in the preferences has a space before it and another entry after a semicolon.
        Dim m As IDatabaseManager = Manager(False, "ApiKey: BADKEY ; other:1")
        Dim prefs As String = "ApiKey: BADKEY"
        ' Registered first, because ConfigurePreferences shows the dialog modally and returns only
        ' after the handler has clicked a button.
        WhenShown(Of EdxEia.ServerPreferencesDialog)(Sub(d)
                                                         ' The dialog shows the key without the leading
                                                         ' space.
                                                         Assert.Equal("BADKEY", d.ApiKeyTextBox.Text)
                                                         d.ApiKeyTextBox.Text = "EIADEMO"
                                                         d.OK_Button.PerformClick()
                                                     End Sub)
        Assert.True(m.ConfigurePreferences("", "", "", prefs))
        ' OK returns True and writes prefs back without the space.
        Assert.Equal("ApiKey:EIADEMO", prefs)
        WhenShown(Of EdxEia.ServerPreferencesDialog)(Sub(d)
                                                         d.ApiKeyTextBox.Text = "OTHER"
                                                         d.Cancel_Button.PerformClick()
                                                     End Sub)
        Assert.False(m.ConfigurePreferences("", "", "", prefs))
        ' Cancel returns False and leaves prefs unchanged, discarding "OTHER".
        Assert.Equal("ApiKey:EIADEMO", prefs)
        Dim attr As Object = Nothing
        Open(m, False).ReadObjectAttributes("STEO.NGHHUUS.A", "", attr)
        Assert.Equal("Value : Henry Hub natural gas price : annual", AttrValue(attr, "description"))
    End Sub

    <Fact>
    Public Sub V1ReadsSeriesAndAttributes()
        Dim db As IDatabase = Open(Manager(False), False)
        Dim attr As Object = Nothing, vals As Object = Nothing, ids As Object = Nothing
        ' A lower-case id is accepted. The six annual periods come newest first, so vals(0)
        ' belongs to 2024.
        db.ReadObject("elec.price.co-res.a", "", attr, vals, ids)
        Assert.Equal({"2024", "2023", "2022", "2021", "2020", "2019"}, ids)
        Assert.Equal(11.219, vals(0))
        Assert.Equal("cents per kilowatt-hour", AttrValue(attr, "units"))
        db.ReadObjectAttributes("ELEC.SALES.TX-IND.M", "", attr)
        Assert.Equal("Retail sales : Texas : industrial : monthly", AttrValue(attr, "description"))
        Assert.Equal({"M", "2019M01", "2024M12"}, {AttrValue(attr, "freq"), AttrValue(attr, "start"), AttrValue(attr, "end")})
    End Sub

    <Fact>
    Public Sub V1BrowsesCategoriesHandsSeriesToHostAndDownloadsBulkFile()
        ' The host reads the selection through this same Db on each browser message.
        Dim host As New Host With {.Db = Open(Manager(False), False)}
        Dim attrNames As String = Nothing
        Dim ctl As EdxEia.CategoryBrowserControl = host.Db.SearchByBrowser(Nothing, attrNames)
        AddHandler ctl.BrowserEvent, AddressOf host.OnBrowserEvent
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "eia_web_test_ELEC.txt")
        ' Deleted first, so that a file left by an earlier run cannot satisfy the open at the end.
        IO.File.Delete(path)
        Using f As New Form With {.ClientSize = ctl.Size}
            f.Controls.Add(ctl)
            f.Show()
            Application.DoEvents()
            Dim tree As TreeView = Find(Of TreeView)(ctl, "CategoryTree"), list As ListView = Find(Of ListView)(ctl, "SeriesList")
            ' The browser opens at category 371 before any click.
            Assert.Equal(371, ctl.CurrentCategory)
            ' Nodes.Find matches node keys, which are category ids, at every level. Selecting 0
            ' and then 41 walks down to Retail sales, as the path label then shows.
            tree.SelectedNode = tree.Nodes.Find("0", True)(0)
            tree.SelectedNode = tree.Nodes.Find("41", True)(0)
            Assert.Equal("EIA Data Sets > Electricity > Retail sales of electricity", Find(Of Label)(ctl, "PathLabel").Text)
            Assert.Equal(18, list.Items.Count)
            For Each it As ListViewItem In list.Items
                ' Each item's selection is set to whether it is one of the two ids, so exactly
                ' those two end up selected.
                it.Selected = it.Text = "ELEC.SALES.CO-RES.A" OrElse it.Text = "ELEC.SALES.US-IND.M"
            Next
            ' Export raises ExportToWorkfile. The previous message was not AddSelected, so the
            ' host re-reads the selection and then reads each series.
            Find(Of Button)(ctl, "ExportButton").PerformClick()
            Assert.Equal({"ELEC.SALES.CO-RES.A", "ELEC.SALES.US-IND.M"}, host.Selected.OrderBy(Function(s) s))
            Assert.Equal(72, host.Read("ELEC.SALES.US-IND.M")(1).Length)
            ' the bulk file of Electricity, as the manifest names it, saved where the user says
            Find(Of Button)(ctl, "UpButton").PerformClick()
            Dim status As String = Nothing
            ' The dialog is modal, so the handler fills in the path, starts the download, and
            ' pumps until a label begins with "Saved".
            WhenShown(Of EdxEia.DownloadDialog)(Sub(d)
                                                    d.Controls.OfType(Of TextBox)().First().Text = path
                                                    d.Controls.OfType(Of Button)().First(Function(b) b.Text = "Download").PerformClick()
                                                    PumpUntil(Function() d.Controls.OfType(Of Label)().Any(Function(l) l.Text.StartsWith("Saved")))
                                                    ' The status is taken from the dialog's last label.
                                                    status = d.Controls.OfType(Of Label)().Last().Text
                                                    d.Close()
                                                End Sub)
            Find(Of Button)(ctl, "DownloadButton").PerformClick()
            Assert.Equal("Saved to " & path, status)
        End Using
        Dim bulk As IDatabase = New EdxEia.FileDatabaseManager().OpenDb(path, OpenCreateMode.FileOpen, ReadWriteMode.FileReadOnly, "", "", "")
        ' The downloaded file opens with the bulk-file manager and reports its own counts.
        Assert.Equal("45 series found" & vbCrLf & "3 categories found", bulk.GetAttributes()(0, 1))
    End Sub

    <Fact>
    Public Sub V2BrowsesRoutesFacetsAndHandsSeriesToHost()
        ' Uses the v2 manager and the /eia/v2 path.
        Dim host As New Host With {.Db = Open(Manager(True), True)}
        Dim attrNames As String = Nothing
        Dim ctl As EdxEia.BrowseControl = host.Db.SearchByBrowser(Nothing, attrNames)
        AddHandler ctl.BrowserEvent, AddressOf host.OnBrowserEvent
        Using f As New Form With {.ClientSize = ctl.Size}
            f.Controls.Add(ctl)
            f.Show()
            Dim cb As ComboBox = Nothing
            ' The route boxes appear only after the server replies, so the test waits for the
            ' first one.
            Assert.True(PumpUntil(Function() ctl.Controls.Find("RouteCB1", True).Any()))
            cb = Find(Of ComboBox)(ctl, "RouteCB1")
            ' Each item shows the route name with its route id in parentheses.
            Assert.Equal({"Electricity (electricity)", "Petroleum (petroleum)", "Short-term energy outlook (steo)"}, cb.Items.Cast(Of String)())
            cb.SelectedItem = "Electricity (electricity)"
            ' The test does not wait between these choices: each selection leaves the next box,
            ' and then the frequency list, ready to use.
            Find(Of ComboBox)(ctl, "RouteCB2").SelectedItem = "Retail sales of electricity (retail-sales)"
            Dim freq As ComboBox = Find(Of ComboBox)(ctl, "FreqCB")
            Assert.Equal({"annual", "monthly", "quarterly"}, freq.Items.Cast(Of String)())
            freq.SelectedItem = "annual"
            Dim types As CheckedListBox = Find(Of CheckedListBox)(ctl, "DataTypesCheckedLB")
            ' Checks the price data type, found by its text.
            types.SetItemChecked(types.Items.IndexOf("price"), True)
            ' the facet's values come from the server; Texas and Colorado are kept
            Dim state As CheckBox = Find(Of FlowLayoutPanel)(ctl, "FacetsFlowLayoutPanel").Controls.OfType(Of CheckBox)().First(Function(c) c.Text = "State (stateid)")
            ' Checking the facet box opens this dialog modally. Its values arrive from the server,
            ' so the handler waits for all three before checking two and saving.
            WhenShown(Of EdxEia.SelectFiltersByFacet)(Sub(d)
                                                          Dim vals As CheckedListBox = Find(Of CheckedListBox)(d, "FacetValuesCheckedListBox")
                                                          PumpUntil(Function() vals.Items.Count = 3)
                                                          vals.SetItemChecked(vals.Items.IndexOf("Colorado (CO)"), True)
                                                          vals.SetItemChecked(vals.Items.IndexOf("Texas (TX)"), True)
                                                          Find(Of Button)(d, "SaveBtn").PerformClick()
                                                      End Sub)
            state.CheckState = CheckState.Checked
            ' The checkbox text gains a count of the chosen values.
            Assert.Contains("[2 selected]", state.Text)
            Find(Of Button)(ctl, "NextBtn").PerformClick()
            Dim grid As DataGridView = Nothing
            ' The grid is filled after Next, so the test waits until it has rows.
            Assert.True(PumpUntil(Function()
                                      grid = ctl.Controls.Find("SeriesGridView", True).OfType(Of DataGridView)().FirstOrDefault()
                                      Return grid IsNot Nothing AndAlso grid.Rows.Count > 0
                                  End Function))
            Assert.Equal(6, grid.Rows.Count)
            grid.ClearSelection()
            For Each r As DataGridViewRow In grid.Rows
                ' Only rows whose sectorid cell is RES stay selected.
                r.Selected = r.Cells("sectorid").Value = "RES"
            Next
            Find(Of Button)(ctl, "ExportBtn").PerformClick()
            ' A series id is the route joined by "!", then "__", then facet=value pairs joined by
            ' "_", then the data type and the frequency after dots.
            Dim co As String = "electricity!retail-sales__stateid=CO_sectorid=RES.price.annual"
            Assert.Equal({co, "electricity!retail-sales__stateid=TX_sectorid=RES.price.annual"}, host.Selected.OrderBy(Function(s) s))
            Dim read As Object() = host.Read(co)
            ' The export read each series back through ReadObject, including its stateDescription
            ' attribute.
            Assert.Equal({"Colorado", "2019", "2024"}, {AttrValue(read(0), "stateDescription"), AttrValue(read(0), "start"), AttrValue(read(0), "end")})
            Assert.Equal({"2024", "2023", "2022", "2021", "2020", "2019"}, read(2))
            Assert.Equal(11.219, read(1)(0))
            grid.ContextMenuStrip.Items("OpenToolStripMenuItem").PerformClick()
            grid.ContextMenuStrip.Items("CopyStripMenuItem").PerformClick()
            ' Skip(1) drops UserControlSize. The export follows AddSelected, so the host reused
            ' the ids read on AddSelected. Open sends PreviewSelected and Copy sends CopySelected.
            Assert.Equal({"AddSelected", "ExportToWorkfile", "PreviewSelected", "CopySelected"}, host.Messages.Skip(1))
            ' hovering sends nothing; a drag hands over the same ids as the export
            Dim move As Reflection.MethodInfo = GetType(Control).GetMethod("OnMouseMove", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            ' OnMouseMove is protected, so it is called through reflection. A move with no button
            ' pressed leaves the count at 5: UserControlSize plus the four messages above.
            move.Invoke(grid, {New MouseEventArgs(MouseButtons.None, 0, 5, 5, 0)})
            Assert.Equal(5, host.Messages.Count)
            move.Invoke(grid, {New MouseEventArgs(MouseButtons.Left, 0, 5, 5, 0)})
            ' A move with the left button down sends DragSelected, and the host re-reads the
            ' selection for it.
            Assert.Equal("DragSelected", host.Messages.Last())
            Assert.Equal({co, "electricity!retail-sales__stateid=TX_sectorid=RES.price.annual"}, host.Selected.OrderBy(Function(s) s))
        End Using
    End Sub

    <Fact>
    Public Sub V2NewRouteChoiceForgetsTheOldLowerLevels()
        Dim host As New Host With {.Db = Open(Manager(True), True)}
        Dim attrNames As String = Nothing
        Dim ctl As EdxEia.BrowseControl = host.Db.SearchByBrowser(Nothing, attrNames)
        Using f As New Form With {.ClientSize = ctl.Size}
            f.Controls.Add(ctl)
            f.Show()
            Assert.True(PumpUntil(Function() ctl.Controls.Find("RouteCB1", True).Any()))
            ' Walks Petroleum down three levels first, then switches the first level to
            ' Electricity.
            Find(Of ComboBox)(ctl, "RouteCB1").SelectedItem = "Petroleum (petroleum)"
            Find(Of ComboBox)(ctl, "RouteCB2").SelectedItem = "Prices (pri)"
            Find(Of ComboBox)(ctl, "RouteCB3").SelectedItem = "Spot prices (spt)"
            Find(Of ComboBox)(ctl, "RouteCB1").SelectedItem = "Electricity (electricity)"
            Find(Of ComboBox)(ctl, "RouteCB2").SelectedItem = "Retail sales of electricity (retail-sales)"
            Find(Of ComboBox)(ctl, "FreqCB").SelectedItem = "annual"
            ' Checks the first data type.
            Find(Of CheckedListBox)(ctl, "DataTypesCheckedLB").SetItemChecked(0, True)
            Dim values As String() = Nothing
            WhenShown(Of EdxEia.SelectFiltersByFacet)(Sub(d)
                                                          Dim vals As CheckedListBox = Find(Of CheckedListBox)(d, "FacetValuesCheckedListBox")
                                                          ' Waits at most 5 s for three values, then cancels,
                                                          ' so Sector is left without a filter.
                                                          PumpUntil(Function() vals.Items.Count = 3, 5000)
                                                          values = vals.Items.Cast(Of String)().ToArray()
                                                          Find(Of Button)(d, "CancelBtn").PerformClick()
                                                      End Sub)
            Find(Of FlowLayoutPanel)(ctl, "FacetsFlowLayoutPanel").Controls.OfType(Of CheckBox)().First(Function(c) c.Text = "Sector (sectorid)").CheckState = CheckState.Checked
            ' The Sector values are electricity's three, not leftovers from the petroleum route.
            Assert.Equal({"commercial (COM)", "industrial (IND)", "residential (RES)"}, values)
            Find(Of Button)(ctl, "NextBtn").PerformClick()
            ' With no sector filter, the grid fills with nine rows.
            Assert.True(PumpUntil(Function() ctl.Controls.Find("SeriesGridView", True).OfType(Of DataGridView)().Any(Function(g) g.Rows.Count = 9)))
        End Using
    End Sub

    <Fact>
    Public Sub V2ReadsAPlainSeriesId()
        Dim db As IDatabase = Open(Manager(True), True)
        Dim attr As Object = Nothing, vals As Object = Nothing, ids As Object = Nothing
        ' A plain dotted id is accepted by v2. It gives 24 quarterly periods, newest first.
        db.ReadObject("ELEC.PRICE.TX-RES.Q", "", attr, vals, ids)
        Assert.Equal(24, ids.Length)
        Assert.Equal("2024Q4", ids(0))
        Assert.Equal({"quarterly", "2019Q1", "2024Q4", "Texas"}, {AttrValue(attr, "freq"), AttrValue(attr, "start"), AttrValue(attr, "end"), AttrValue(attr, "stateDescription")})
    End Sub

    <Fact>
    Public Sub V2SearchesByKeywordInPagesAndShowsTheCategoryTree()
        Dim host As New Host With {.Db = Open(Manager(True), True)}
        Dim attrNames As String = Nothing
        Dim ctl As EdxEia.BrowseControl = host.Db.SearchByBrowser(Nothing, attrNames)
        AddHandler ctl.BrowserEvent, AddressOf host.OnBrowserEvent
        Using f As New Form With {.ClientSize = ctl.Size}
            f.Controls.Add(ctl)
            f.Show()
            ' Tab 2 holds the keyword search.
            Find(Of TabControl)(ctl, "Tabs").SelectedIndex = 2
            Application.DoEvents()
            Dim results As ListView = Find(Of ListView)(ctl, "ResultList")
            Find(Of TextBox)(ctl, "KeywordsBox").Text = "Colorado"
            Find(Of Button)(ctl, "SearchButton").PerformClick()
            ' The 27 hits are split over two pages, 16 on the first and 11 on the second.
            Assert.Equal("Page 1 of 2 (27 series)", Find(Of Label)(ctl, "PageLabel").Text)
            Assert.Equal(16, results.Items.Count)
            Find(Of Button)(ctl, "NextButton").PerformClick()
            Assert.Equal(11, results.Items.Count)
            results.Items.Cast(Of ListViewItem)().First(Function(it) it.Text = "ELEC.SALES.CO-IND.M").Selected = True
            ' The search is started from the result list's parent, so it is this tab's
            ' ExportButton that gets clicked.
            Find(Of Button)(results.Parent, "ExportButton").PerformClick()
            Assert.Equal({"ELEC.SALES.CO-IND.M"}, host.Selected)
            Assert.Equal(72, host.Read("ELEC.SALES.CO-IND.M")(1).Length)
            ' the v2 category tree is the route tree
            Find(Of TabControl)(ctl, "Tabs").SelectedIndex = 1
            Application.DoEvents()
            Dim tree As TreeView = Find(Of TreeView)(ctl, "CategoryTree")
            ' The route tree is filled after its tab is shown, so the test waits for nodes.
            Assert.True(PumpUntil(Function() tree.Nodes.Count > 0))
            Dim pet As TreeNode = tree.Nodes(0).Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = "Petroleum")
            tree.SelectedNode = pet
            ' Selecting Petroleum lists its child route, Prices.
            Assert.Equal({"Prices"}, pet.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text))
            Assert.Equal("EIA Data Sets > Petroleum", Find(Of Label)(ctl, "PathLabel").Text)
        End Using
    End Sub
End Class

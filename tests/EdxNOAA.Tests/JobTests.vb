Imports System.Runtime.InteropServices

' The browser tests make WinForms controls, which Mono does not share across parallel test threads.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each job as the host and the pickers run it, against the local server.
''' </summary>
Public Class JobTests

    <Fact>
    Public Sub HostReadsADailySeriesInYearChunks()
        ' The id is station.datatype.dataset.start.end. The range runs across a year boundary: all
        ' of 2022 is 365 days, and 1 January to 15 February 2023 is 31 + 15 = 46 days, giving 411
        ' values.
        Dim db = OpenDb(New NOAADatabaseMgr)
        Dim attr As Object = Nothing, vals As Object = Nothing, ids As Object = Nothing
        db.ReadObject("GHCND:USW00003812.TMAX.GHCND.20220101.20230215", "", attr, vals, ids)
        Assert.Equal(365 + 46, vals.Length)
        Assert.Equal("2022-01-01", ids(0))
        Assert.Equal("2023-02-15", ids(ids.Length - 1))
        Assert.Equal("D", AttrOf(attr, "freq"))
        Assert.Contains("ASHEVILLE REGIONAL AIRPORT", CStr(AttrOf(attr, "description")))
    End Sub

    <Fact>
    Public Sub BrowserSelectionReachesTheHostThroughSearchNext()
        Dim db = OpenDb(New NOAADatabaseMgr)
        Dim attrNames As String = ""
        ' SearchByBrowser returns the browser control. PrepareCurrentSelection then hands it a
        ' selection, and SearchNext yields one object with its attributes per call until it
        ' returns False.
        Dim browser As BrowserControl = db.SearchByBrowser(Nothing, attrNames)
        Dim ct As New Threading.CancellationToken
        ' The dataset attributes come from the server. The GSOM dates are then overwritten so that
        ' a series id without an end date takes the dataset's "2024-05-01" as its end.
        Dim datasets As Hashtable = uoSearchPanel.ParseDatasets(NOAADownloader.DownloadData(BaseUrl() & "/datasets", Token, ct, ""))
        datasets("GSOM")("startdate") = "2014-05-02"
        datasets("GSOM")("enddate") = "2024-05-01"
        Dim sel As New Dictionary(Of String, SeriesAttributes)
        ' One id has no end date and the other has one. Both are tagged with the GSOM dataset so
        ' the host can find their frequency, "M".
        For Each id In {"GHCND:USW00094728.PRCP.GSOM.20140502", "GHCND:USW00023174.TAVG.GSOM.20140502.20200101"}
            sel.Add(id, New SeriesAttributes With {.datasetId = "GSOM", .seriesId = id})
        Next
        browser.PrepareCurrentSelection(sel, datasets)

        Dim found As New Dictionary(Of String, Object)
        Dim objectId As String = Nothing, attr As Object = Nothing
        While db.SearchNext(objectId, attr)
            found.Add(objectId, attr)
        End While
        ' SearchNext gives no promised order, so both key sets are sorted before they are
        ' compared.
        Assert.Equal(sel.Keys.OrderBy(Function(k) k), found.Keys.OrderBy(Function(k) k))
        Assert.Equal("2024-05-01", AttrOf(found("GHCND:USW00094728.PRCP.GSOM.20140502"), "end"))
        Assert.Equal("M", AttrOf(found("GHCND:USW00023174.TAVG.GSOM.20140502.20200101"), "freq"))
    End Sub

    <Fact>
    Public Sub LocationFilterJobFetchesEveryPage()
        Dim pages As New Hashtable
        ' Offsets 1, 1001 and 2001 with a limit of 1000 make three pages covering up to 3000 rows.
        ' The 2895 names expected below mean the third page is partly full.
        Dim urls = {1, 1001, 2001}.Select(Function(o) BaseUrl() & "/locations?sortfield=name&sortorder=asc&limit=1000&offset=" & o &
                                              "&locationcategoryid=ZIP&datasetid=GHCND").ToList()
        Dim parser As New clsJsonResponseReader(Prefs())
        ' The job stores each page's body in pages. Parsing the pages afterwards merges their
        ' results into names, keyed by location id.
        Dim job As New jobDownloadLocationData(pages, urls.Count, "t", urls, "ZIP", "288", Token, parser)
        job.DownloadTask(Nothing)
        Assert.Equal("", job.GetErrorMsg())
        Dim names As New Hashtable
        For Each page As String In pages.Values
            parser.ParseResultsArrayResponse(page, names)
        Next
        Assert.Equal(2895, names.Count)
        Assert.Equal("Asheville, NC 28801", names("ZIP:28801"))
    End Sub

    <Fact>
    Public Sub DataTypesJobTellsWhereEachTypeIsAvailable()
        Dim types As New Hashtable
        Dim prefs = Server.Prefs()
        ' The job asks about two zip codes. Each data type maps to a dataTypeInfo whose notes list
        ' the locations where it was found: AWND only at 28732, TMAX at both.
        Dim job As New jobDownloadStationDataTypes(types, 2, "t", "ZIP", New clsJsonResponseReader(prefs), prefs, "GHCND",
                                                   New List(Of String) From {"locationid=ZIP:28732", "locationid=ZIP:28801"}, Token)
        job.DownloadTask(Nothing)
        Assert.Equal({"ZIP:28732"}, CType(types("AWND"), dataTypeInfo).datatypeNotes)
        Assert.Equal(2, CType(types("TMAX"), dataTypeInfo).datatypeNotes.Count)
        Assert.Equal("Maximum temperature", CType(types("TMAX"), dataTypeInfo).datatypeName)
    End Sub

    <Fact>
    Public Sub StationsJobPagesThroughAllStationsOfAState()
        Dim pairs As New Collection
        Dim prefs = Server.Prefs()
        Dim types As New Hashtable
        For Each t In {"PRCP", "SNOW"}
            types(t) = New dataTypeInfo With {.datatypeName = t, .datatypeNotes = New List(Of String) From {"FIPS:36"}}
        Next
        ' The URL asks for 1000 rows, yet 1500 stations are expected, so the job has to page past
        ' the first reply. pairs is keyed "station_type", giving 2 × 1500 entries.
        Dim url = prefs.ServerURL & "/stations?limit=1000&locationid=FIPS:36&datatypeid=PRCP&datatypeid=SNOW&datasetid=GHCND"
        Dim job As New jobDownloadStationData(pairs, 1, "t", "ST", New clsJsonResponseReader(prefs), prefs, "GHCND",
                                              New List(Of KeyValuePair(Of String, String)), New List(Of String) From {url}, Token, types)
        job.DownloadTask(Nothing)
        Assert.Equal("", job.GetErrorMsg())
        Assert.Equal(2 * 1500, pairs.Count)
        Assert.True(pairs.Contains("GHCND:USW00094728_SNOW"))
        ' Not every station gets every type: no SNOW key is made for USW00094789.
        Assert.False(pairs.Contains("GHCND:USW00094789_SNOW"))
        ' Each entry carries a CollInfo with the location filter it came from.
        Assert.Equal("FIPS:36", CType(pairs("GHCND:USW00094728_PRCP"), jobDownloadStationData.CollInfo).LocationID)
    End Sub

    ''' <summary>Ticks rows of the station × data-type table on its first and second page, as a click does, then selects them.</summary>
    <Fact>
    Public Sub RowsTickedOnALaterPageAreSelected()
        ' locatedIn marks both types as found in FIPS:36, the single location the picker is given.
        Dim prefs = Server.Prefs()
        Dim attrs = DailySummaries()
        Dim types As New List(Of KeyValuePair(Of String, String)), locatedIn As New Hashtable
        For Each t In {"PRCP", "SNOW"}
            types.Add(New KeyValuePair(Of String, String)(t, t))
            locatedIn(t) = New dataTypeInfo With {.datatypeName = t, .datatypeNotes = New List(Of String) From {"FIPS:36"}}
        Next
        Using frm As New frmSelectFilter("t")
            Dim pick As New uoPickStationDataTypes(frm, New clsJsonResponseReader(prefs), prefs, "GHCND", attrs, New List(Of String) From {"locationid=FIPS:36"},
                                                   types, "ST", "State", New List(Of String) From {"New York"}, False, locatedIn)
            frm.Controls.Add(pick)
            frm.Show()
            Dim find = Function(name As String) pick.Controls.Find(name, True)(0)
            Dim grid As DataGridView = find("StationsDataGridView")
            ' The grid fills asynchronously, so messages are pumped until its first page of 1000
            ' rows is in.
            WaitFor(Function() grid.RowCount >= 1000)
            ' The protected mouse handlers are invoked through reflection at the centre of the
            ' row's check cell, so the grid toggles as it would for a real click. DoEvents then
            ' lets the queued handlers run.
            Dim click = Sub(row As Integer)
                            Dim r = grid.GetCellDisplayRectangle(0, row, False)
                            For Each m In {"OnMouseDown", "OnMouseUp", "OnMouseClick"}
                                GetType(Control).GetMethod(m, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grid, {New MouseEventArgs(MouseButtons.Left, 1, r.X + r.Width \ 2, r.Y + r.Height \ 2, 0)})
                            Next
                            Windows.Forms.Application.DoEvents()
                        End Sub
            CType(find("CheckBox1"), CheckBox).Checked = False
            click(0)
            grid.EndEdit()   ' as the grid losing the focus to the page button does
            ' The key is the station in column 1, then the data type in column 4, the dataset, the
            ' location and the dataset's first date. It must match the keys of seriesSelected.
            Dim firstPage As String = grid.Rows(0).Cells(1).Value & "." & grid.Rows(0).Cells(4).Value & ".GHCND.FIPS:36.20200101"
            CType(find("NextPage"), Button).PerformClick()
            ' On the second page, row 0 is clicked twice and ends unticked, while row 1 is clicked
            ' once and ends ticked.
            click(0)
            click(1)
            click(0)
            Assert.Equal({False, True, False}, grid.Rows.Cast(Of DataGridViewRow)().Take(3).Select(Function(r) CBool(r.Cells(0).Value)))
            Dim ticked As String = grid.Rows(1).Cells(1).Value & "." & grid.Rows(1).Cells(4).Value & ".GHCND.FIPS:36.20200101"
            CType(find("btnSelect"), Button).PerformClick()
            ' The selection holds both the tick from the first page and the one from the second,
            ' so ticks survive a page change.
            Assert.Equal({firstPage, ticked}.OrderBy(Function(k) k), frm.seriesSelected.Keys.OrderBy(Function(k) k))
        End Using
    End Sub

    ''' <summary>Presses Stop on the next job dialog as soon as it shows.</summary>
    Private Sub StopTheNextJob()
        ' The timer ticks every 10 ms on the UI thread. pressed stops a tick that is already
        ' queued from pressing Stop a second time after timer.Stop.
        Dim timer As New Timer With {.Interval = 10}, pressed As Boolean
        AddHandler timer.Tick, Sub()
                                   Dim dialog = Application.OpenForms.OfType(Of FrmJobProgress)().FirstOrDefault(Function(f) f.Visible)
                                   If dialog Is Nothing OrElse pressed Then Return
                                   pressed = True
                                   timer.Stop()
                                   CType(dialog.Controls.Find("btnStop", True)(0), Button).PerformClick()
                               End Sub
        timer.Start()
    End Sub

    ''' <summary>The attributes the search panel keeps for the daily dataset; its years fit one query, so Select asks for no range.</summary>
    Private Function DailySummaries() As Hashtable
        ' The dates span 2020 to 2024, well under yrsPerQuery of 10, so one query covers them.
        Return New Hashtable From {{"name", "Daily Summaries"}, {"mindate", "2020-01-01"}, {"maxdate", "2024-06-30"}, {"yrsPerQuery", 10}, {"freq", "D"}}
    End Function

    ''' <summary>
    ''' Pumps messages until done holds or 90 seconds pass. On timeout it returns without failing
    ''' and leaves the caller's asserts to fail.
    ''' </summary>
    Private Sub WaitFor(done As Func(Of Boolean))
        Dim sw = Diagnostics.Stopwatch.StartNew()
        While Not done() AndAlso sw.Elapsed.TotalSeconds < 90
            Windows.Forms.Application.DoEvents()
        End While
    End Sub

    <Fact>
    Public Sub StationTableCanBeToggledAndFilteredAfterACancelledDownload()
        Dim prefs = Server.Prefs()
        Dim attrs = DailySummaries()
        Dim types As New List(Of KeyValuePair(Of String, String)) From {New KeyValuePair(Of String, String)("PRCP", "PRCP")}
        Dim locatedIn As New Hashtable From {{"PRCP", New dataTypeInfo With {.datatypeName = "PRCP", .datatypeNotes = New List(Of String) From {"FIPS:36"}}}}
        Using frm As New frmSelectFilter("t")
            Dim pick As New uoPickStationDataTypes(frm, New clsJsonResponseReader(prefs), prefs, "GHCND", attrs, New List(Of String) From {"locationid=FIPS:36"},
                                                   types, "ST", "State", New List(Of String) From {"New York"}, False, locatedIn)
            frm.Controls.Add(pick)
            ' Stop is armed before Show, so the download that showing the form starts is
            ' cancelled. The test then waits for the crumb label to name the dataset.
            StopTheNextJob()
            frm.Show()
            Dim find = Function(name As String) pick.Controls.Find(name, True)(0)
            WaitFor(Function() find("CrumbLabel").Text.Contains("Dataset:"))
            CType(find("CheckBox1"), CheckBox).Checked = False
            CType(find("btnFilter"), Button).PerformClick()
            ' After the cancelled download, filtering leaves an empty grid instead of throwing.
            Assert.Equal(0, CType(find("StationsDataGridView"), DataGridView).RowCount)
        End Using
    End Sub

    <Fact>
    Public Sub AllTypesTabShowsTheTypesOfARunAfterACancelledOne()
        Dim prefs = Server.Prefs()
        Dim attrs = DailySummaries()
        Using frm As New frmSelectFilter("t")
            Dim pick As New uoPickDataTypes(frm, New clsJsonResponseReader(prefs), prefs, "GHCND", attrs, New List(Of String) From {"locationid=ZIP:28732", "locationid=ZIP:28801"},
                                            New List(Of String) From {"Asheville, NC 28732", "Asheville, NC 28801"}, "ZIP", "Zip Code")
            frm.Controls.Add(pick)
            frm.Show()
            Dim find = Function(name As String) pick.Controls.Find(name, True)(0)
            Dim tabs As TabControl = find("DataTypesTabControl")
            WaitFor(Function() CType(find("DataGridViewCommon"), DataGridView).RowCount > 0)
            ' Stop is armed only after the common tab has rows, so it cancels the job the first
            ' switch to AllTab starts. Switching away and back runs the job again, and that run
            ' fills AWND and TMAX.
            StopTheNextJob()
            tabs.SelectedTab = find("AllTab")
            tabs.SelectedTab = find("CommonTab")
            tabs.SelectedTab = find("AllTab")
            Dim shown = CType(find("DataGridViewAll"), DataGridView).Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(1).Value))
            Assert.Contains("AWND", shown)
            Assert.Contains("TMAX", shown)
        End Using
    End Sub

    <Fact>
    Public Sub LocationFiltersSearchEveryPageAndACategoryOpensOnItsFirstPage()
        Dim prefs = Server.Prefs()
        Using frm As New frmSelectFilter("t")
            Dim pick As New uoPickLocations(frm, New clsJsonResponseReader(prefs), prefs, "GHCND", New Hashtable From {{"name", "Daily Summaries"}})
            frm.Controls.Add(pick)
            frm.Show()
            Dim find = Function(name As String) pick.Controls.Find(name, True)(0)
            Dim categories As ComboBox = find("LocationCategoriesCB"), list As CheckedListBox = find("LocationsListBox")
            ' Under "Zip Code" the filter searches every page of locations, so each place finds
            ' its 199 matches wherever they sit.
            categories.SelectedItem = "Zip Code"
            For Each place In {"Asheville", "Raleigh"}
                find("FilterTB").Text = place
                CType(find("btnFilter"), Button).PerformClick()
                Assert.Equal(199, list.Items.Count)
            Next
            find("FilterTB").Text = ""
            ' An empty filter goes back to paging: the next page is page 2 of 3 and holds a full
            ' 1000 items.
            CType(find("NextPage"), Button).PerformClick()
            Assert.Equal("2/3", find("TotalPagesTB").Text)
            Assert.Equal(1000, list.Items.Count)
            ' Changing category opens its first page. "State" holds three entries, so it shows
            ' page 1 of 1.
            categories.SelectedItem = "State"
            Assert.Equal({"California", "New York", "North Carolina"}, list.Items.Cast(Of String)())
            Assert.Equal("1/1", find("TotalPagesTB").Text)
        End Using
    End Sub

    <Fact>
    Public Sub ErrorsReachTheHostAsComExceptions()
        Dim mgr As New NOAADatabaseMgr
        Assert.Throws(Of COMException)(Function() mgr.OpenDb("NOAA", EViewsEdx.OpenCreateMode.FileOpen,
                                                             EViewsEdx.ReadWriteMode.FileReadOnly, BaseUrl(), "", ""))
        Dim db = OpenDb(mgr)
        Dim attr As Object = Nothing, vals As Object = Nothing, ids As Object = Nothing
        ' Each failure reaches the host as a COMException whose message carries the reason: an
        ' unknown station, no data in the range, or a rejected token.
        Dim ex = Assert.Throws(Of COMException)(Sub() db.ReadObject("GHCND:NOPE0001.TMAX.GHCND.20200101", "", attr, vals, ids))
        Assert.Contains("unknown station", ex.Message)
        ex = Assert.Throws(Of COMException)(Sub() db.ReadObject("GHCND:USC00310301.TMAX.GHCND.20120101.20121231", "", attr, vals, ids))
        Assert.Contains("no data", ex.Message)
        ' The new key set on the manager is used by the database already opened through it.
        mgr.SetPreferences("ApiKey:wrong")
        ex = Assert.Throws(Of COMException)(Sub() db.ReadObject("GHCND:USW00094728.TMAX.GHCND.20240101", "", attr, vals, ids))
        Assert.Contains("Invalid token", ex.Message)
    End Sub

End Class

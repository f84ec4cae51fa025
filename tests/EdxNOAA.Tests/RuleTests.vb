Imports System.Net
Imports System.Threading

''' <summary>
''' The rules the jobs rest on: series ids and date chunks, the reply parsers, the download cache
''' and the retry, and paging that ends when a page fails.
''' </summary>
Public Class RuleTests

    ''' <summary>
    ''' The rows give ParseObjectId dotted ids: station, datatype and dataset come first, then an
    ''' optional location part, then one or two eight-digit date parts. The last three rows expect
    ''' Nothing: an id with no date part, one whose date part has only four digits, and one with
    ''' three date parts.
    ''' </summary>
    <Theory>
    <InlineData("S:1.TMAX.GHCND.20200101", "S:1", Nothing, "20200101", Nothing)>
    <InlineData("S:1.TMAX.GHCND.FIPS:36.20200101", "S:1", "FIPS:36", "20200101", Nothing)>
    <InlineData("S:1.TMAX.GHCND.20200101.20201231", "S:1", Nothing, "20200101", "20201231")>
    <InlineData("S:1.TMAX.GHCND.ZIP:28801.20200101.20201231", "S:1", "ZIP:28801", "20200101", "20201231")>
    <InlineData("S:1.TMAX.GHCND", Nothing, Nothing, Nothing, Nothing)>
    <InlineData("S:1.TMAX.GHCND.FIPS:36.2020", Nothing, Nothing, Nothing, Nothing)>
    <InlineData("S:1.TMAX.GHCND.20200101.20201231.20211231", Nothing, Nothing, Nothing, Nothing)>
    Public Sub SeriesIdsSplitIntoTheirParts(id As String, station As String, location As String, fromTime As String, toTime As String)
        Dim oid = NOAADatabase.ParseObjectId(id)
        ' A Nothing station marks an id the parser must reject, so the other expected parts are
        ' not checked for that row.
        If station Is Nothing Then
            Assert.Null(oid)
            Return
        End If
        ' The six parts are compared in order as one array, so a missing location or end date must
        ' come back as Nothing, not as an empty string.
        Assert.Equal({station, "TMAX", "GHCND", location, fromTime, toTime},
                     {oid.stationID, oid.datatypeID, oid.datasetID, oid.locationID, oid.fromTime, oid.toTime})
    End Sub

    <Fact>
    Public Sub DateRangesAreCutIntoChunksTheServiceAccepts()
        ' DateChunks gives a start and end pair for each piece, and each piece spans at most the
        ' given number of years. Starting on the first of March with one-year pieces, each piece
        ' ends on the last day of February, including the 29th in the leap year. The next piece
        ' starts the following day, and the final piece stops at the range end.
        Dim chunks = NOAADatabase.DateChunks(#3/1/2018#, #6/30/2020#, 1)
        ' SelectMany flattens each pair, so every boundary of every piece is checked in order at
        ' once.
        Assert.Equal({#3/1/2018#, #2/28/2019#, #3/1/2019#, #2/29/2020#, #3/1/2020#, #6/30/2020#}, chunks.SelectMany(Function(c) c))
        ' With ten-year pieces, a range one day short of ten years fits in one piece, and ending
        ' one day later needs a second piece.
        Assert.Single(NOAADatabase.DateChunks(#1/1/2014#, #12/31/2023#, 10))
        Assert.Equal(2, NOAADatabase.DateChunks(#1/1/2014#, #1/1/2024#, 10).Count)
        ' A start after the end yields no pieces rather than an error.
        Assert.Empty(NOAADatabase.DateChunks(#1/2/2020#, #1/1/2020#, 1))
    End Sub

    <Fact>
    Public Sub RepliesAreReadForCountsAndResults()
        Dim p As New clsJsonResponseReader(Prefs())
        ' The metadata count, 2500, differs from the two results on this page, so
        ' GetResultSetCount must read the total from metadata.resultset, not count the page.
        Dim list = "{""metadata"":{""resultset"":{""offset"":1001,""count"":2500,""limit"":1000}}," &
                   """results"":[{""id"":""ZIP:1"",""name"":""One"",""mindate"":""2010-01-01""},{""id"":""ZIP:2"",""name"":""Two""}]}"
        Assert.Equal(2500, p.GetResultSetCount(list))
        ' Each input, including an empty string and text that is not JSON, must give a count of
        ' zero and an empty table instead of throwing. Passing Nothing as the table shows the
        ' parser makes a table of its own.
        For Each empty In {"", "{}", "{""results"":[]}", "not json"}
            Assert.Equal(0, p.GetResultSetCount(empty))
            Assert.Empty(p.ParseResultsArrayResponse(empty, Nothing))
        Next
        ' The table passed in is filled and returned as the same object. An id already in it keeps
        ' its old value, so ZIP:2 stays "kept" while ZIP:1 gets its name.
        Dim ht As New Hashtable From {{"ZIP:2", "kept"}}
        Assert.Same(ht, p.ParseResultsArrayResponse(list, ht))
        Assert.Equal("One", ht("ZIP:1"))
        Assert.Equal("kept", ht("ZIP:2"))
        ' Location categories are keyed the other way round, from name to id.
        Assert.Equal("ZIP:2", p.ParseLocationCategoriesResponse(list)("Two"))
        ' Station information is keyed by id, each holding a table of that station's fields. A
        ' reply that is one bare object is read as a single station, and an empty object gives
        ' none.
        Assert.Equal("2010-01-01", p.ParseStationInformation(list)("ZIP:1")("mindate"))
        Dim one = p.ParseStationInformation("{""id"":""GHCND:X"",""name"":""X CITY"",""elevation"":12.5}")
        Assert.Equal("X CITY", one("GHCND:X")("name"))
        Assert.Empty(p.ParseStationInformation("{}"))

        ' ParseDatasets derives from each dataset name a frequency letter and the years one query
        ' may span: the daily set gets D and 1, and the monthly and annual/seasonal sets get M and
        ' A with 10 each.
        Dim ds = uoSearchPanel.ParseDatasets("{""results"":[{""id"":""A"",""name"":""Daily Summaries""},{""id"":""B"",""name"":""Global Summary of the Month""}," &
                                             "{""id"":""C"",""name"":""Normals Annual/Seasonal""}]}")
        Assert.Equal({"D", "M", "A"}, {"A", "B", "C"}.Select(Function(k) ds(k)("freq")))
        Assert.Equal({1, 10, 10}, {"A", "B", "C"}.Select(Function(k) CInt(ds(k)("yrsPerQuery"))))
    End Sub

    <Fact>
    Public Sub DownloadsAreCachedButFailuresAreNot()
        Dim ct As New CancellationToken
        Dim err As String = ""
        ' A cached url is answered from the cache with no request, so this unreachable url still
        ' returns the stored body and leaves err empty.
        clsDownloadCache.AddFile("https://127.0.0.1:1/cached", "{""cached"":1}", "application/json")
        Assert.Equal("{""cached"":1}", NOAADownloader.DownloadData("https://127.0.0.1:1/cached", Token, ct, err))
        Assert.Equal("", err)

        Dim url = BaseUrl() & "/stations/GHCND:USW00094728"
        ' A refused key gives an empty result, with the server's message placed in err.
        Assert.Equal("", NOAADownloader.DownloadData(url, "wrong", ct, err))
        Assert.Equal("Invalid token.", err)
        ' err is reset, so the next check sees only what the successful call leaves in it.
        err = ""
        ' The same url now reaches the server with the right key, which shows the failed reply was
        ' not cached.
        Assert.Contains("CENTRAL PARK", CStr(NOAADownloader.DownloadData(url, Token, ct, err)))
        Assert.Equal("", err)
    End Sub

    <Fact>
    Public Sub BusyServiceIsAskedAgain()
        ' Mod binds tighter than +, so the port is 20000 plus the process id modulo 20000. For
        ' example, id 12345 gives 32345, and every port falls between 20000 and 39999.
        Dim port As Integer = 20000 + Process.GetCurrentProcess().Id Mod 20000
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        Dim tokens As New List(Of String)
        ' The listener answers exactly two requests, first 503 and then 200, and records the token
        ' header each one carried.
        Dim serve = Tasks.Task.Run(Sub()
                                       For Each status In {503, 200}
                                           Dim ctx = listener.GetContext()
                                           tokens.Add(ctx.Request.Headers("token"))
                                           ctx.Response.StatusCode = status
                                           ctx.Response.Close()
                                       Next
                                   End Sub)
        ' The 503 must make GetResponseRetriable send the request again with the same token header
        ' and return the second, successful response.
        Dim response = NOAADownloader.GetResponseRetriable("http://127.0.0.1:" & port & "/data", "K1", New CancellationToken)
        Assert.Equal(HttpStatusCode.OK, response.StatusCode)
        ' Waiting for the server task first ensures both tokens are recorded before the list is
        ' compared.
        serve.Wait()
        listener.Stop()
        Assert.Equal({"K1", "K1"}, tokens)
    End Sub

    <Fact>
    Public Sub PagingEndsWhenALaterPageFails()
        ' This is one more than the port of the retry test, so the two listeners do not claim the
        ' same prefix.
        Dim port As Integer = 20001 + Process.GetCurrentProcess().Id Mod 20000
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        ' Any url carrying an offset parameter fails with 500. Every other url gets a first page
        ' claiming 1500 results with a limit of 1000, so the job must request a second page, and
        ' that page always fails.
        Dim serve = Tasks.Task.Run(Sub()
                                       While listener.IsListening
                                           Dim ctx = listener.GetContext()
                                           If ctx.Request.Url.Query.Contains("offset=") Then
                                               ctx.Response.StatusCode = 500
                                           Else
                                               Dim body = Text.Encoding.UTF8.GetBytes("{""metadata"":{""resultset"":{""offset"":1,""count"":1500,""limit"":1000}},""results"":[{""id"":""S:1"",""name"":""One""}]}")
                                               ctx.Response.OutputStream.Write(body, 0, body.Length)
                                           End If
                                           ctx.Response.Close()
                                       End While
                                   End Sub)
        ' The datatype's notes hold the same location id the station url asks for.
        Dim types As New Hashtable From {{"PRCP", New dataTypeInfo With {.datatypeName = "PRCP", .datatypeNotes = New List(Of String) From {"FIPS:36"}}}}
        Dim urls As New List(Of String) From {"http://127.0.0.1:" & port & "/stations?limit=1000&locationid=FIPS:36&datatypeid=PRCP"}
        ' The parallel and sequential download paths run in turn against the same server.
        For Each sequential In {False, True}
            Dim pairs As New Collection
            Dim job As New jobDownloadStationData(pairs, 1, "t", "ST", New clsJsonResponseReader(Prefs()), Prefs(), "GHCND",
                                                  New List(Of KeyValuePair(Of String, String)), urls, Token, types)
            ' Running on a worker with a 30-second bound makes a paging loop that never ends fail
            ' the test instead of hanging it.
            Dim run = Tasks.Task.Run(Sub() If sequential Then job.DownloadTaskSequential(Nothing) Else job.DownloadTask(Nothing))
            Assert.True(run.Wait(TimeSpan.FromSeconds(30)))
            ' The station from the first page is still paired with the datatype under the key
            ' "S:1_PRCP", and the failed second page is reported through GetErrorMsg.
            Assert.True(pairs.Contains("S:1_PRCP"))
            Assert.NotEqual("", job.GetErrorMsg())
        Next
        listener.Stop()
    End Sub

End Class

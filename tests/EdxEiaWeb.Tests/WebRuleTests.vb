Imports System.Net
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Text
Imports Xunit

''' <summary>The rules the web jobs rest on.</summary>
Public Class WebRuleTests
    <Fact>
    Public Sub IdsMapToRoutesAndDataUrls()
        ' Each id that counts as a v2 route has "__" between a route path of "!"-joined segments
        ' and its facets, with datatype and frequency after the dots. The three refused cases are
        ' a plain dotted id, an id that starts with "!", and a route the database does not take as
        ' its own.
        Dim db As EdxEia.ServerDatabase = Open(Manager(True), True)
        Assert.True(db.IsV2Route("petroleum!pri!spt__product=EPD2F.value.weekly"))
        Assert.True(db.IsV2Route("STEO__seriesId=X.value.monthly"))
        Assert.False(db.IsV2Route("ELEC.PRICE.CO-RES.A"))
        Assert.False(db.IsV2Route("!ELEC__X"))
        Assert.False(db.IsV2Route("other__x=1.value.annual"))
        ' facet names match the route's facet ids by substring; "^" stands for "_" in values
        Dim routeData As New Hashtable
        ' GetUrlStringFromId is non-public, so it is reached through reflection. It builds the
        ' data URL and fills routeData with the route, the frequency, the datatype and one entry
        ' for each facet.
        Dim url As String = GetType(EdxEia.ServerDatabase).GetMethod("GetUrlStringFromId", BindingFlags.NonPublic Or BindingFlags.Instance) _
            .Invoke(db, New Object() {"Petroleum!PRI!spt__duo=NYH_product=EP^X.value.W", routeData})
        ' Tracing the id: "Petroleum!PRI!spt" becomes "petroleum/pri/spt". The facet name "duo"
        ' widens to "duoarea" because it is a substring of that facet id. "EP^X" becomes "EP_X".
        ' "W" becomes the lower-case frequency "w". The api key comes last.
        Assert.Equal("https://" & HostPort & "/eia/v2/petroleum/pri/spt/data?data[]=value&facets[duoarea][]=NYH&facets[product][]=EP_X&frequency=w&api_key=" & Key, url)
        Assert.Equal({"petroleum/pri/spt", "w", "value", "NYH", "EP_X"}, {routeData("route"), routeData("freq"), routeData("datatype"), routeData("duoarea"), routeData("product")})
    End Sub

    ''' <summary>
    ''' Wraps the given series objects in a {"series":[...]} reply and parses it as a web reply. It
    ''' then returns only the attributes and the ids from the parser's cache and drops the values.
    ''' </summary>
    Private Shared Function V1Reply(ByVal series As String) As Object
        Dim r As New JsonReader()
        r.AttachToData(Encoding.ASCII.GetBytes("{""series"":[" & series & "]}"), "")
        Dim p As New EdxEia.EiaParser(r)
        Assert.True(p.ReadWebReply())
        Dim attr As Object = Nothing, vals As Object = Nothing, ids As Object = Nothing
        p.FetchSeriesFromCache(attr, vals, ids)
        Return New Object() {attr, ids}
    End Function

    <Fact>
    Public Sub PeriodsAreConverted()
        ' v1 replies: monthly and quarterly get their letter, local hourly (HL) is moved to UTC
        Dim m As Object() = V1Reply("{""series_id"":""A"",""f"":""M"",""start"":""201703"",""end"":""201704"",""data"":[[""201704"",1],[""201703"",2]]}")
        ' Monthly "201703" becomes "2017M03". The ids keep the reply's order (201704 first), while
        ' start and end come from the header fields.
        Assert.Equal({"2017M03", "2017M04"}, {AttrValue(m(0), "start"), AttrValue(m(0), "end")})
        Assert.Equal({"2017M04", "2017M03"}, m(1))
        ' A quarterly start written as year plus one digit, "20173", becomes "2017Q3". An end
        ' already shaped "2018Q1" passes through unchanged.
        Dim q As Object() = V1Reply("{""series_id"":""B"",""f"":""Q"",""start"":""20173"",""end"":""2018Q1"",""data"":[]}")
        Assert.Equal({"Q", "2017Q3", "2018Q1"}, {AttrValue(q(0), "freq"), AttrValue(q(0), "start"), AttrValue(q(0), "end")})
        ' "05-07" is 05:00 at seven hours behind UTC, so 05 + 7 gives 12:00 UTC. The data point at
        ' 06 becomes 13:00, and the frequency letter drops to plain "H".
        Dim h As Object() = V1Reply("{""series_id"":""C"",""f"":""HL"",""start"":""20170315T05-07"",""end"":""20170315T06-07"",""data"":[[""20170315T06-07"",1]]}")
        Assert.Equal({"H", "2017-03-15 12:00"}, {AttrValue(h(0), "freq"), AttrValue(h(0), "start")})
        Assert.Equal({"2017-03-15 13:00"}, h(1))
        ' v2 replies: quarters lose their dash, start and end follow the dates whatever the sort order
        Dim v2 As String = "{""response"":{""frequency"":""quarterly"",""data"":[{""period"":""2018-Q1"",""x"":""a"",""value"":2},{""period"":""2017-Q3"",""x"":""a"",""value"":1}]},""request"":{""params"":{""data"":[""value""]}}}"
        Dim attr As Object = Nothing, vals As Object = Nothing, ids As Object = Nothing
        ' ParseDataResponse takes the raw bytes plus the route data (datatype and freq) and fills
        ' values, ids and attributes. A field other than period and value, such as "x", becomes an
        ' attribute.
        Assert.True(New EdxEia.EiaParser(New JsonReader()).ParseDataResponse(Encoding.ASCII.GetBytes(v2), New Hashtable From {{"datatype", "value"}, {"freq", "quarterly"}}, vals, ids, attr))
        Assert.Equal({"2018Q1", "2017Q3"}, ids)
        ' The ids stay in reply order (2018Q1 first), yet start is the earlier quarter and end the
        ' later one.
        Assert.Equal({"2017Q3", "2018Q1", "a"}, {AttrValue(attr, "start"), AttrValue(attr, "end"), AttrValue(attr, "x")})
        ' The lower-case "q" is accepted, and the third quarter begins on 1 July.
        Assert.Equal(New Date(2017, 7, 1), EdxEia.EiaParser.myCDate("2017q3"))
    End Sub

    ''' <summary>
    ''' Runs act, requires it to throw a COMException, and returns that exception's ErrorCode so
    ''' each case can be compared with a code.
    ''' </summary>
    Private Shared Function HResult(ByVal act As Action) As Integer
        Return Assert.Throws(Of COMException)(act).ErrorCode
    End Function

    <Fact>
    Public Sub ErrorsMapToTheirCodes()
        ' A preference string with no ApiKey and an ApiKey with nothing after the colon both fail
        ' at open time with the same code, on both flag settings.
        Assert.Equal(-2147219380, HResult(Sub() Open(Manager(False, "other:1"), False)))
        Assert.Equal(-2147219380, HResult(Sub() Open(Manager(True, "ApiKey:"), True)))
        Dim attr As Object = Nothing, vals As Object = Nothing, ids As Object = Nothing
        Dim db As IDatabase = Open(Manager(False), False)
        ' A missing series gives one code for the full read and the same code for the
        ' attributes-only read.
        Assert.Equal(-2147220491, HResult(Sub() db.ReadObject("NO.SUCH.SERIES", "", attr, vals, ids)))
        Assert.Equal(-2147220491, HResult(Sub() db.ReadObjectAttributes("NO.SUCH.SERIES", "", attr)))
        Dim wrong As IDatabase = Open(Manager(False, "ApiKey:WRONG"), False)
        ' A rejected key gives a different code from a missing series, and its message names
        ' api_key.
        Dim ex As COMException = Assert.Throws(Of COMException)(Sub() wrong.ReadObject("ELEC.PRICE.CO-RES.A", "", attr, vals, ids))
        Assert.Equal(-2147219387, ex.ErrorCode)
        Assert.Contains("api_key", ex.Message)
        ' a v1 reply that is not one JSON object is an error, not an empty read
        Dim url As String = "https://" & HostPort & "/eia/series/?series_id=BUSY.A&api_key=" & Key
        Dim busy As Byte() = Encoding.ASCII.GetBytes("<html>busy</html>")
        ' URLCache is shared and keyed by the full URL. Seeding both the plain URL and its
        ' "&num=0" form makes whichever request the read builds find the non-JSON body without
        ' reaching the server.
        EdxEia.EiaParser.URLCache(url) = New EdxEia.EiaParser.URLCacheElem(busy)
        EdxEia.EiaParser.URLCache(url & "&num=0") = New EdxEia.EiaParser.URLCacheElem(busy)
        Assert.Equal(-2147219387, HResult(Sub() db.ReadObject("BUSY.A", "", attr, vals, ids)))
        Assert.Equal(-2147219387, HResult(Sub() db.ReadObjectAttributes("BUSY.A", "", attr)))
        ' v2: an unknown series id, a route that holds other routes, a route that is not there
        Dim v2 As IDatabase = Open(Manager(True), True)
        ' On the v2 side an unknown series gives the same code as the bad v1 reply, not the v1
        ' not-found code.
        Assert.Equal(-2147219387, HResult(Sub() v2.ReadObjectAttributes("NO.SUCH.SERIES", "", attr)))
        ' These are, in order: an id that is not a route, a route that holds child routes instead
        ' of data, and a route that does not exist.
        For Each id In {"NO.SUCH.SERIES", "petroleum!pri__x=1.value.annual", "petroleum!nope__x=1.value.annual"}
            Assert.Equal(-2147219387, HResult(Sub() v2.ReadObject(id, "", attr, vals, ids)))
        Next
    End Sub

    <Fact>
    Public Sub NestedRouteCategoriesKeepTheirOwnIds()
        Dim p As New EdxEia.EiaParser(New JsonReader())
        Dim routes = Function(ids As String()) Encoding.ASCII.GetBytes("{""response"":{""routes"":[" &
            String.Join(",", ids.Select(Function(n) "{""id"":""" & n & """,""name"":""" & n & """}")) & "]}}")
        Dim parent As Integer, desc As String = Nothing, path As String = Nothing, kids() As Integer = Nothing
        Dim kidNames() As String = Nothing, names() As String = Nothing, descs() As String = Nothing
        Dim children = Function(id As Integer) As String()
                           p.GetCategoryInfo(id, parent, desc, path, kids, kidNames, names, descs)
                           Return kidNames.OrderBy(Function(n) n).ToArray()
                       End Function
        Assert.True(p.ParseDatasetsResponse(routes({"a", "b"}), 371))
        Assert.Equal({"a", "b"}, children(371))
        Dim ida As Integer = kids(Array.IndexOf(kidNames, "a")), idb As Integer = kids(Array.IndexOf(kidNames, "b"))
        Assert.True(p.ParseDatasetsResponse(routes({"a1", "a2"}), ida))
        Assert.True(p.ParseDatasetsResponse(routes({"b1"}), idb))
        Assert.Equal({"a1", "a2"}, children(ida))
        Assert.Equal({"b1"}, children(idb))
    End Sub

    <Fact>
    Public Sub SetPreferencesReadsTheLastApiKey()
        Dim m As New EdxEia.ServerDatabaseManager()
        m.SetPreferences("x:1; ApiKey: abc ; y:2")
        Assert.Equal("abc", m.GetApiKey())
        m.SetPreferences("ApiKey:a:b;apikey:zzz")
        Assert.Equal("a:b", m.GetApiKey())
        m.SetPreferences("ApiKey:one;ApiKey:two")
        Assert.Equal("two", m.GetApiKey())
        m.SetPreferences("ApiKey")
        Assert.Null(m.GetApiKey())
    End Sub

    <Fact>
    Public Sub ProxyOptionsChooseTheProxy()
        Dim saved As IWebProxy = WebRequest.DefaultWebProxy
        Try
            Dim name As String = Nothing, ver As Double, built As Date, opts As Hashtable = Nothing
            EdxEia.ServerDatabaseManager.ParseClientInfo(name, ver, built, opts, "EViews8.1 2014-09-15 (proxyserver=p1,proxyserverssl=p2:8443,proxypac=a=b)")
            Assert.Equal({"EViews", "8.1", "2014-09-15"}, {name, ver.ToString(Globalization.CultureInfo.InvariantCulture), built.ToString("yyyy-MM-dd")})
            Assert.Equal("a=b", opts("proxypac"))
            Dim m As New EdxEia.ServerDatabaseManager()
            ' an unusable pac address falls back to the plain proxy, port 80 by default
            opts("proxypac") = "http://["
            Assert.True(m.SetProxyServer(opts, False, False))
            Assert.Equal("http://p1:80/", m.defaultProxyHost)
            Assert.True(m.SetProxyServer(opts, True, True))
            Assert.Equal("https://p2:8443/", m.defaultProxyHost)
            Assert.Equal(New Uri("https://p2:8443/"), CType(WebRequest.DefaultWebProxy, WebProxy).Address)
            Assert.False(m.SetProxyServer(New Hashtable, False, False))
        Finally
            WebRequest.DefaultWebProxy = saved
        End Try
    End Sub
End Class

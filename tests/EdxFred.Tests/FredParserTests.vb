Imports EViewsEdx
Imports Xunit

Public Class FredParserTests
    ' Builds a parser over a reply written with ' for ".
    Private Shared Function Reply(ByVal json As String) As FredParser
        Dim reader As New JsonReader
        Feed(reader, json)
        Return New FredParser(reader)
    End Function

    Private Shared Sub Feed(ByVal reader As JsonReader, ByVal json As String)
        ' AttachToData replaces what the reader holds. One reader, and the parser built on it, can
        ' therefore be fed several replies in turn, as the first test and the category test do.
        reader.AttachToData(Text.Encoding.UTF8.GetBytes(json.Replace("'", """")), "")
    End Sub

    ''' <summary>
    ''' The cache hands back a two-column array with names in column 0 and values in column 1.
    ''' Copying it into a dictionary lets tests look up by name and check that a name is absent. A
    ''' repeated name keeps its last value.
    ''' </summary>
    Private Shared Function Attributes(ByVal p As FredParser) As Dictionary(Of String, Object)
        Dim attr As Object = Nothing
        p.ReadSeriesAttributesFromCache(attr)
        Dim d As New Dictionary(Of String, Object)
        For k As Integer = 0 To attr.GetUpperBound(0)
            d(attr(k, 0)) = attr(k, 1)
        Next
        Return d
    End Function

    Private Shared Function SeriesWith(ByVal fields As String) As FredParser
        ' Every series object here carries id 'X', because a series without an id is refused (see
        ' BadRepliesAreRefused).
        Dim p = Reply("{'seriess':[{'id':'X'," & fields & "}]}")
        Assert.True(p.ReadSeriesAttributesReply())
        Return p
    End Function

    <Fact>
    Public Sub SeriesThenObservationsGiveAttributesAndValues()
        Dim reader As New JsonReader
        Dim p As New FredParser(reader)
        ' "Monthly, End of Period" splits into freq "Monthly" and convert_hilo "last". title
        ' becomes description, observation_start becomes start and notes becomes remarks, while
        ' realtime_start is not kept at all.
        Feed(reader, "{'seriess':[{'id':'UNRATE','title':'Unemployment Rate','frequency':'Monthly, End of Period','observation_start':'1948-01-01','notes':'n','popularity':94,'realtime_start':'x'}]}")
        Assert.True(p.ReadSeriesAttributesReply())
        Dim a = Attributes(p)
        Assert.Equal("Unemployment Rate", a("description"))
        Assert.Equal("Monthly", a("freq"))
        Assert.Equal("last", a("convert_hilo"))
        Assert.Equal("1948-01-01", a("start"))
        Assert.Equal("n", a("remarks"))
        Assert.Equal(94L, CLng(a("popularity")))
        Assert.False(a.ContainsKey("realtime_start"))

        ' The second reply goes through the same reader. The '.' value reads as NaN, so a gap
        ' stays in place, and the ids keep the three dates in order.
        Feed(reader, "{'count':3,'observations':[{'date':'2024-02-01','value':'3.9'},{'date':'2024-03-01','value':'.'},{'date':'2024-04-01','value':'4.0'}]}")
        Assert.True(p.ReadSeriesObservationsReply())
        Dim attr As Object = Nothing, vals As Object = Nothing, ids As Object = Nothing
        p.ReadSeriesFromCache(attr, vals, ids)
        Assert.Equal(New String() {"2024-02-01", "2024-03-01", "2024-04-01"}, ids)
        Assert.Equal(3.9, vals(0))
        Assert.True(Double.IsNaN(vals(1)))
        Assert.Equal(4.0, vals(2))
    End Sub

    ''' <summary>
    ''' A weekday after the comma goes into parentheses, and "Bi-Weekly" becomes "biweekly".
    ''' "3-Years" becomes "3Year", "Close" is dropped and "Beg. of Period" gives convert_hilo
    ''' "first". "Not Applicable" and "5 Year" give no freq at all, yet the raw text always stays
    ''' under "frequency".
    ''' </summary>
    <Theory>
    <InlineData("Weekly, Ending Friday", "Weekly(Friday)", Nothing)>
    <InlineData("Bi-Weekly, Ending Monday", "biweekly(Monday)", Nothing)>
    <InlineData("3-Years", "3Year", Nothing)>
    <InlineData("Daily, Close", "Daily", Nothing)>
    <InlineData("Quarterly, Beg. of Period", "Quarterly", "first")>
    <InlineData("Not Applicable", Nothing, Nothing)>
    <InlineData("5 Year", Nothing, Nothing)>
    Public Sub FrequencyTextIsCleaned(ByVal text As String, ByVal freq As String, ByVal hilo As String)
        Dim a = Attributes(SeriesWith("'frequency':'" & text & "'"))
        Assert.Equal(text, a("frequency"))
        ' A missing key is compared as Nothing, so the rows that expect no freq or no convert_hilo
        ' pass only when the key is absent.
        Assert.Equal(freq, If(a.ContainsKey("freq"), a("freq"), Nothing))
        Assert.Equal(hilo, If(a.ContainsKey("convert_hilo"), a("convert_hilo"), Nothing))
    End Sub

    ''' <summary>
    ''' Each case traced: "M" with "200101" gives "2001M01"; "Q" with "20013" gives "2001Q3"; an
    ''' eight-digit date gives "2001-03-15"; a bare year "2001" is kept as it is. start and end
    ''' follow the same rule.
    ''' </summary>
    <Theory>
    <InlineData("M", "200101", "2001M01")>
    <InlineData("Q", "20013", "2001Q3")>
    <InlineData("Annual", "20010315", "2001-03-15")>
    <InlineData("Annual", "2001", "2001")>
    Public Sub StartAndEndTakeTheFrequencyShape(ByVal freq As String, ByVal text As String, ByVal expected As String)
        Dim a = Attributes(SeriesWith("'frequency':'" & freq & "','observation_start':'" & text & "','observation_end':'" & text & "'"))
        Assert.Equal(expected, a("start"))
        Assert.Equal(expected, a("end"))
    End Sub

    <Fact>
    Public Sub BadRepliesAreRefused()
        ' a series without an id, a reply followed by more data, a non-object observation
        Assert.False(Reply("{'seriess':[{'title':'no id'}]}").ReadSeriesAttributesReply())
        ' The trailing "{}" after the reply makes the whole read fail, even though the first
        ' object alone is valid.
        Assert.False(Reply("{'seriess':[]} {}").ReadSeriesAttributesReply())
        Assert.False(Reply("{'observations':[1]}").ReadSeriesObservationsArray())
    End Sub

    <Fact>
    Public Sub ErrorReplyGivesCodeAndMessage()
        Dim code As Integer, message As String = Nothing
        ' ReadErrorReply returns True and fills both out parameters from error_code and
        ' error_message.
        Assert.True(Reply("{'error_code':400,'error_message':'Bad Request.'}").ReadErrorReply(code, message))
        Assert.Equal(400, code)
        Assert.Equal("Bad Request.", message)
    End Sub

    <Fact>
    Public Sub CategoriesAndChildSeriesFormATree()
        Dim reader As New JsonReader
        Dim p As New FredParser(reader)
        ' Category 0 is added first so that the path built later can start at "Categories".
        p.AddCategory(0, "Categories")
        ' Category 12 names itself as parent, and after this reply GetCategoryParent(12) still
        ' reads -1. That is why SetCategoryParent links it under 10 by hand before the path is
        ' checked.
        Feed(reader, "{'categories':[{'id':10,'name':'Labor','parent_id':0},{'id':12,'name':'Wages','parent_id':12}]}")
        Dim ids As New ArrayList
        Assert.True(p.ReadCategoriesReply(-1, ids))
        Assert.Equal(New Object() {10, 12}, ids.ToArray())
        Assert.Equal(-1, p.GetCategoryParent(12))
        p.SetCategoryParent(12, 10)
        ' The short units are cut down: "Bil. of Chn. 2012 $" loses "Chn." and "Index 2015=100"
        ' keeps only "Index". Each name then reads "title (frequency,adjustment,units)".
        Feed(reader, "{'seriess':[{'id':'B','title':'Beta','frequency_short':'Q','seasonal_adjustment_short':'NSA','units_short':'Bil. of Chn. 2012 $'}," &
                     "{'id':'A','title':'Alpha','frequency_short':'M','seasonal_adjustment_short':'SA','units_short':'Index 2015=100'}]}")
        Assert.True(p.ReadChildSeriesReply(12))
        Assert.Equal(0, p.GetRootCategory())

        Dim parent As Integer, description As String = Nothing, path As String = Nothing
        Dim childIds() As Integer = Nothing, childNames() As String = Nothing, series() As String = Nothing, seriesNames() As String = Nothing
        Assert.True(p.GetCategoryInfo(12, parent, description, path, childIds, childNames, series, seriesNames))
        Assert.Equal(10, parent)
        Assert.Equal("Categories > Labor > Wages", path)
        Assert.Empty(childIds)
        ' The child series keep reply order, B before A, and are not sorted by id or title.
        Assert.Equal(New String() {"B", "A"}, series)
        Assert.Equal(New String() {"Beta (Q,NSA,Bil. of 2012 $)", "Alpha (M,SA,Index)"}, seriesNames)
        Assert.Equal(1, p.GetSeriesState("A"))

        ' After ClearChildSeries the category's child-series enumerator yields nothing.
        p.ClearChildSeries(12)
        Assert.False(p.GetChildSeriesEnumerator(12).MoveNext())
    End Sub

    <Fact>
    Public Sub SourcesAndReleasesShareTheTableWithOffsets()
        Dim reader As New JsonReader
        Dim p As New FredParser(reader)
        Dim ids As New ArrayList
        Feed(reader, "{'sources':[{'id':22,'name':'BLS','link':'http://bls'}]}")
        Assert.True(p.ReadSourcesReply(-1, ids))
        Feed(reader, "{'release_dates':[{'release_id':50,'release_name':'Jobs','date':'2024-06-07'}]}")
        Assert.True(p.ReadReleasesDatesReply(5, ids))
        Feed(reader, "{'releases':[{'id':50,'name':'Jobs','link':'http://jobs'}]}")
        Assert.True(p.ReadReleasesReply(-1, ids))
        Assert.Equal(New Object() {100000022, 200000050, 200000050}, ids.ToArray())
        Assert.Equal("http://bls", p.GetCategoryLink(100000022))
        Assert.Equal(-1, p.GetCategoryParent(100000022))
        Assert.Equal(5, p.GetCategoryParent(200000050))
        Assert.Equal("http://jobs", p.GetCategoryLink(200000050))
        ' A source without an id makes the array read fail.
        Assert.False(Reply("{'sources':[{'name':'no id'}]}").ReadSourcesArray(-1))
    End Sub

    <Fact>
    Public Sub DatesArraysGrowAndTrim()
        Dim updates() As String = Nothing
        ' Six dates come back in reply order, and the array ends exactly six long.
        Assert.True(Reply("{'vintage_dates':['1','2','3','4','5','6']}").ReadSeriesVintagesReply(updates))
        Assert.Equal(New String() {"1", "2", "3", "4", "5", "6"}, updates)
        updates = Nothing
        ' The second entry has no release_id, but its date is still kept.
        Assert.True(Reply("{'release_dates':[{'release_id':1,'date':'2024-01-05'},{'date':'2024-02-02'}]}").ReadReleaseDatesReply(updates))
        Assert.Equal(New String() {"2024-01-05", "2024-02-02"}, updates)
    End Sub

    <Fact>
    Public Sub TagGroupsAreCutByPopularityWithTheRequiredTagFirst()
        Dim ids As New ArrayList
        Dim n As Integer
        ' n gets the number of tags read (4). Each tag's group is recorded in the shared TagLookup
        ' table.
        Assert.True(Reply("{'tags':[{'name':'t-usa','group_id':'geo','popularity':100,'series_count':5},{'name':'t-ohio','group_id':'geo','popularity':40}," &
                          "{'name':'t-texas','group_id':'geo','popularity':70},{'name':'t-x','group_id':'newgrp','popularity':1}]}").ReadTagsReply(n, ids))
        Assert.Equal(4, n)
        Assert.Equal("geo", FredParser.TagLookup("t-ohio").parent)
        Dim more As Boolean
        ' With a limit of 2, "geo" keeps its two most popular tags, t-usa (100) and t-texas (70),
        ' with the required t-ohio (40) put first. more is True because the group held more than
        ' two. The filter keeps only this reply's tags, since the table is shared.
        Dim geo = FredParser.TagGroupContents("geo", 2, more, "t-ohio").Where(Function(t) t.StartsWith("t-")).ToArray()
        Assert.True(more)
        Assert.Equal(New String() {"t-ohio", "t-usa", "t-texas"}, geo)
        Assert.Contains("newgrp", FredParser.GetTagGroups())
        ' Passing True leaves out a group first met in a reply, such as newgrp.
        Assert.DoesNotContain("newgrp", FredParser.GetTagGroups(True))
        ' A limit of 5 is above the group's single tag, so nothing is cut and more is False.
        Assert.Equal(New String() {"t-x"}, FredParser.TagGroupContents("newgrp", 5, more, Nothing))
        Assert.False(more)
        ' freq has no sort field of its own: it is cut by popularity too
        Assert.True(Reply("{'tags':[{'name':'daily','group_id':'freq','popularity':10},{'name':'weekly','group_id':'freq','popularity':20}," &
                          "{'name':'monthly','group_id':'freq','popularity':90},{'name':'annual','group_id':'freq','popularity':80}]}").ReadTagsReply(n))
        ' With a limit of 2 the top two by popularity are monthly (90) and annual (80). weekly
        ' (20) and daily (10) are cut.
        Assert.Equal(New String() {"monthly", "annual"}, FredParser.TagGroupContents("freq", 2, more, Nothing))
    End Sub
End Class

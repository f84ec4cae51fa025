Imports System.Runtime.InteropServices
Imports Xunit

''' <summary>The rules the bulk-file jobs rest on.</summary>
Public Class RuleTests
    ''' <summary>
    ''' A weekly series: frequency code 4, eight-digit start and end, and data listed newest first.
    ''' </summary>
    Private Const S1 As String = "{""series_id"":""X.W"",""name"":""weekly"",""f"":""4"",""start"":""20240105"",""end"":""20240112"",""data"":[[""20240112"",2],[""20240105"",1]]}"
    ''' <summary>
    ''' A quarterly series whose start and end are a year followed by a quarter digit, with one text
    ''' value and one null value.
    ''' </summary>
    Private Const S2 As String = "{""series_id"":""X.Q"",""name"":""quarterly"",""f"":""Q"",""start"":""20231"",""end"":""20232"",""data"":[[""2023Q2"",""NA""],[""2023Q1"",null]]}"
    ''' <summary>
    ''' An hourly series whose periods carry a -05 offset.
    ''' </summary>
    Private Const S3 As String = "{""series_id"":""X.HL"",""f"":""HL"",""start"":""20240105T01-05"",""end"":""20240105T02-05"",""data"":[[""20240105T02-05"",2],[""20240105T01-05"",1]]}"
    ''' <summary>
    ''' A root category (its parent is null) with numeric id 7 and X.W as its only child series.
    ''' </summary>
    Private Const C0 As String = "{""category_id"":7,""parent_category_id"":null,""name"":""Root"",""childseries"":[""X.W""]}"

    <Fact>
    Public Sub PeriodsAndFrequenciesAreConverted()
        Dim db As IDatabase = Open(BulkFile(S1, S2))
        Dim attr As Object = Nothing, vals As Object = Nothing, ids As Object = Nothing
        ' An empty frequency argument reads the series as stored.
        db.ReadObject("X.W", "", attr, vals, ids)
        ' code 4 is weekly; an eight-digit period becomes a date
        Assert.Equal("W", AttrValue(attr, "freq"))
        ' The eight-digit "20240105" becomes "2024-01-05".
        Assert.Equal("2024-01-05", AttrValue(attr, "start"))
        db.ReadObject("X.Q", "", attr, vals, ids)
        ' "20231" becomes "2023Q1", and "20232" becomes "2023Q2".
        Assert.Equal("2023Q1", AttrValue(attr, "start"))
        Assert.Equal("2023Q2", AttrValue(attr, "end"))
        ' text and null values are missing
        Assert.True(Double.IsNaN(vals(0)) AndAlso Double.IsNaN(vals(1)))
        Open(SamplePath).ReadObject("ELEC.GEN.ALL-US-99.M", "", attr, vals, ids)
        Assert.Equal("2023M01", AttrValue(attr, "start"))
        Assert.Equal("2023M06", AttrValue(attr, "end"))
        ' local hourly periods move to UTC once, also when the attributes are read after the values
        Dim hl As IDatabase = Open(BulkFile(S3))
        hl.ReadObject("X.HL", "", attr, vals, ids)
        ' ids(0) is the newest period: 02:00 at -05 becomes 07:00 UTC.
        Assert.Equal("2024-01-05 07:00", ids(0))
        hl.ReadObjectAttributes("X.HL", "", attr)
        ' 01:00 at -05 gives 06:00. A second conversion after the earlier ReadObject would have
        ' moved it five more hours, to 11:00.
        Assert.Equal("2024-01-05 06:00", AttrValue(attr, "start"))
    End Sub

    <Fact>
    Public Sub SelectedIdsMapToTheirSeries()
        Dim r As New JsonReader()
        ' Two records are concatenated with no separator between them, and the scan must still
        ' find both.
        r.AttachToData(Text.Encoding.ASCII.GetBytes(S1 & S2), "")
        Dim p As New EdxEia.EiaParser(r)
        p.ScanBulkFile(True, 0, 0)
        ' The hashtable's keys are the wanted ids. The enumerator pairs each id with its
        ' EiaSeriesInfo, whose description comes from the record's name field.
        Dim e As IDictionaryEnumerator = p.GetSelectedSeriesHT(New Hashtable From {{"X.Q", True}})
        Assert.True(e.MoveNext())
        Assert.Equal("X.Q", e.Key)
        Assert.Equal("quarterly", CType(e.Value, EdxEia.EiaSeriesInfo).description)
    End Sub

    <Fact>
    Public Sub ScanSwitchesFromSeriesToCategories()
        Dim db As IDatabase = Open(BulkFile(S1, S2, C0))
        ' With the category record placed after the series, the counts are 2 series and 1
        ' category.
        Assert.Equal("2 series found" & vbCrLf & "1 categories found", Description(db))
        Dim src As CategoryBrowserControl.ICategorySource = db
        Dim parent As Integer, desc As String = Nothing, path As String = Nothing
        Dim kids() As Integer = Nothing, kidNames() As String = Nothing, names() As String = Nothing, descs() As String = Nothing
        ' -1 asks for the root, and the return value is its id, 7. parent is -1 because
        ' parent_category_id is null.
        Assert.Equal(7, src.GetCategoryInfo(-1, parent, desc, path, kids, kidNames, names, descs))
        Assert.Equal(-1, parent)
        ' names lists the category's childseries.
        Assert.Equal(New String() {"X.W"}, names)
        ' a file of series alone has no categories
        Assert.Equal("2 series found" & vbCrLf & "0 categories found", Description(Open(BulkFile(S1, S2))))
    End Sub

    <Fact>
    Public Sub CategoryTreeHasPathsAndSeries()
        Dim src As CategoryBrowserControl.ICategorySource = Open(SamplePath)
        Dim parent As Integer, desc As String = Nothing, path As String = Nothing
        Dim kids() As Integer = Nothing, kidNames() As String = Nothing, names() As String = Nothing, descs() As String = Nothing
        src.GetCategoryInfo(-1, parent, desc, path, kids, kidNames, names, descs)
        ' The sample root has child categories 1, 2 and 3. They are sorted first because their
        ' order is not asserted.
        Assert.Equal(New Integer() {1, 2, 3}, kids.OrderBy(Function(k) k).ToArray())
        ' The return value is the id of the category that was asked for.
        Assert.Equal(4, src.GetCategoryInfo(4, parent, desc, path, kids, kidNames, names, descs))
        Assert.Equal(2, parent)
        ' path joins the names of the category's ancestors and itself with " > ".
        Assert.Equal("EIA Bulk Sample > Petroleum > Spot Prices", path)
        Assert.Equal(New String() {"PET.RWTC.A", "PET.RWTC.M"}, names.OrderBy(Function(s) s).ToArray())
        ' Spot Prices has no child categories.
        Assert.Empty(kids)
    End Sub

    <Fact>
    Public Sub DuplicateSeriesAreCountedAndTheFirstKept()
        ' Same series_id as S1 but a different name.
        Dim dup As String = S1.Replace("""name"":""weekly""", """name"":""again""")
        Dim db As IDatabase = Open(BulkFile(S1, dup, S2))
        ' The duplicate is left out of the series count and reported on its own line after a blank
        ' line.
        Assert.Equal("2 series found" & vbCrLf & "0 categories found" & vbCrLf & vbCrLf & "1 duplicate series found", Description(db))
        Dim attr As Object = Nothing
        db.ReadObjectAttributes("X.W", "", attr)
        ' The first record with the id is the one kept.
        Assert.Equal("weekly", AttrValue(attr, "description"))
    End Sub

    <Fact>
    Public Sub ProposeNameKeepsOtherFrequenciesAndFormats()
        Dim mgr As New EdxEia.FileDatabaseManager()
        Dim name As String = "PET.RWTC.A"
        ' For a database target, dots still become underscores. The .A suffix stays because the
        ' target frequency M does not match it.
        mgr.ProposeName(name, DbFormat.EViewsDatabase, "M")
        Assert.Equal("PET_RWTC_A", name)
        name = "PET.RWTC.A"
        ' With format 0 the name is left untouched.
        mgr.ProposeName(name, CType(0, DbFormat), "A")
        Assert.Equal("PET.RWTC.A", name)
    End Sub

    <Fact>
    Public Sub ClientCheckRefusesOldBuildsAndOtherPrograms()
        Dim mgr As New EdxEia.FileDatabaseManager()
        ' Version 8.1 with this build date is accepted. The loop below shows that a lower version,
        ' a build one day earlier, or another program's name is each refused.
        Assert.Contains("type=eiabulk", CStr(mgr.GetAttributes("EViews8.1 2014-09-15")))
        For Each client In {"EViews7.2 2020-01-01", "EViews13 2014-09-14", "Excel16 2024-06-01"}
            Dim dialogs As New List(Of String)
            ' Each refusal shows exactly one modal message and then throws a COMException with a
            ' fixed code. The timer closes the message so the call can return.
            Dim ex = RunClosingDialogs(Sub() mgr.GetAttributes(client), dialogs)
            Assert.Equal(-2147219389, Assert.IsType(Of COMException)(ex).ErrorCode)
            Assert.Single(dialogs)
        Next
    End Sub
End Class

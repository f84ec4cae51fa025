Imports System.Runtime.InteropServices
Imports Xunit

''' <summary>The bulk-file jobs, driven through FileDatabaseManager as the host drives them.</summary>
Public Class FileJobTests
    <Fact>
    Public Sub HandshakeGivesCurrentClientTheCapabilities()
        ' The client string is a program version followed by a build date. The reply is a
        ' capability list containing type and search entries.
        Dim caps As String = New EdxEia.FileDatabaseManager().GetAttributes("EViews13 2024-06-01")
        Assert.Contains("type=eiabulk", caps)
        Assert.Contains("search=all|attr|browser", caps)
    End Sub

    <Fact>
    Public Sub OpenDescribesTheFile()
        ' The description is two lines of counts, joined by CRLF.
        Assert.Equal("6 series found" & vbCrLf & "5 categories found", Description(Open(SamplePath)))
    End Sub

    <Fact>
    Public Sub ReadGivesValuesAndAttributes()
        Dim attr As Object = Nothing, vals As Object = Nothing, ids As Object = Nothing
        Open(SamplePath).ReadObject("ELEC.GEN.ALL-US-99.M", "M", attr, vals, ids)
        Assert.Equal("Net generation : all fuels : United States : all sectors : monthly", AttrValue(attr, "description"))
        Assert.Equal("thousand megawatthours", AttrValue(attr, "units"))
        ' Periods come newest first: ids(0) is June and vals(0) its value, while vals(5) belongs
        ' to January.
        Assert.Equal(New String() {"2023M06", "2023M05", "2023M04", "2023M03", "2023M02", "2023M01"}, ids)
        Assert.Equal(350124.81, vals(0))
        Assert.Equal(336940.03, vals(5))
    End Sub

    <Fact>
    Public Sub ReadAttributesOnly()
        Dim attr As Object = Nothing
        Open(SamplePath).ReadObjectAttributes("PET.RWTC.A", "A", attr)
        Assert.Equal("A", AttrValue(attr, "freq"))
        Assert.Equal("2020", AttrValue(attr, "start"))
        Assert.Equal("2023", AttrValue(attr, "end"))
        ' last_update keeps the file's text, including its offset, unchanged.
        Assert.Equal("2024-01-10T09:30:00-05:00", AttrValue(attr, "last_update"))
    End Sub

    <Fact>
    Public Sub SearchListsEverySeries()
        Dim db As IDatabase = Open(SamplePath)
        ' "name matches *" selects all six series. The second argument names the attributes
        ' returned with each hit.
        db.SearchByAttributes("name matches *", "name,description")
        Dim id As String = Nothing, attr As Object = Nothing, found As New Dictionary(Of String, Object)
        ' SearchNext yields one id and attribute array per call and returns False when exhausted.
        ' Dictionary.Add throws on a repeated key, so the loop also proves that no id comes twice.
        While db.SearchNext(id, attr)
            found.Add(id, attr)
        End While
        Assert.Equal(6, found.Count)
        Assert.Equal("Q", AttrValue(found("NG.N9070US2.Q"), "freq"))
        Assert.Equal("2022Q4", AttrValue(found("NG.N9070US2.Q"), "start"))
        ' The -05:00 offset is applied when converting: 09:30 local becomes 14:30 UTC.
        Assert.Equal(New Date(2024, 1, 10, 14, 30, 0), CDate(AttrValue(found("PET.RWTC.M"), "last_update")).ToUniversalTime())
    End Sub

    <Fact>
    Public Sub ProposeNameDropsFrequencyAndBadCharacters()
        Dim name As String = "ELEC.GEN.ALL-US-99.M"
        ' Target frequency M matches the trailing .M, which is dropped. Dots become underscores
        ' and dashes become dollar signs, so ELEC.GEN.ALL-US-99.M turns into ELEC_GEN_ALL$US$99.
        Assert.False(New EdxEia.FileDatabaseManager().ProposeName(name, DbFormat.EViewsWorkfile, "M restricted YES"))
        Assert.Equal("ELEC_GEN_ALL$US$99", name)
    End Sub

    <Fact>
    Public Sub MissingFileAndUnknownIdAreErrors()
        ' A missing path throws at open rather than yielding a database.
        Assert.Throws(Of IO.FileNotFoundException)(Function() Open("/tmp/no-such-eia-file.txt"))
        Dim db As IDatabase = Open(SamplePath)
        Dim attr As Object = Nothing, vals As Object = Nothing, ids As Object = Nothing
        ' An unknown id surfaces as a COMException with the same code on both read paths.
        Assert.Equal(-2147220491, Assert.Throws(Of COMException)(Sub() db.ReadObject("NO.SUCH.M", "M", attr, vals, ids)).ErrorCode)
        Assert.Equal(-2147220491, Assert.Throws(Of COMException)(Sub() db.ReadObjectAttributes("NO.SUCH.M", "M", attr)).ErrorCode)
    End Sub
End Class

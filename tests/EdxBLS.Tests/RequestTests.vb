Imports Xunit

Public Class RequestTests
    <Fact>
    Public Sub RequestCoversTwentyYearsEndingInTheEndYear()
        ' The start year is the end year minus nineteen. Trace: 2023 gives 2004, a twenty-year
        ' inclusive span.
        Dim req As New EdxBLS.jsondataRequest("KEY1", "2023")
        Assert.Equal("2004", req.startyear)
        Assert.Equal("2023", req.endyear)
        Assert.Equal("KEY1", req.registrationkey)
        Assert.True(req.catalog)
        Assert.Empty(req.seriesid)
    End Sub

    <Fact>
    Public Sub NonNumericEndYearIsRefused()
        ' The end year goes through a numeric conversion, so text such as "latest" throws before
        ' any request object exists.
        Assert.ThrowsAny(Of InvalidCastException)(Function() New EdxBLS.jsondataRequest("KEY1", "latest"))
    End Sub
End Class

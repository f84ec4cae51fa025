Imports Xunit
Imports CysaTix

''' <summary>The rules the pickers and the database rest on: the replies' reading and the filter.</summary>
Public Class RuleTests
    ''' <summary>
    ''' xUnit builds a new class instance for every test, so each test gets its own reader over a
    ''' newly made preferences object and no parsed state carries between tests.
    ''' </summary>
    Private ReadOnly parser As New clsJsonResponseReader(New BEADatabaseMgr.BEAPrefs)

    ''' <summary>
    ''' Wraps a Results fragment in the BEAAPI envelope, with an empty Request, that the reader
    ''' expects. For example, Reply("{}") gives {"BEAAPI":{"Request":{},"Results":{}}}.
    ''' </summary>
    Private Shared Function Reply(ByVal results As String) As String
        Return "{""BEAAPI"":{""Request"":{},""Results"":" & results & "}}"
    End Function

    <Fact>
    Public Sub DataRowsBecomeDistinctSeriesOverTheRequestedParameters()
        ' The five rows cover several cases. The first spells tablename in lower case. The first
        ' two differ only in TimePeriod, so they make one series. The fourth has no Frequency, and
        ' the fifth has no TableName.
        Dim json = Reply("{""Data"":[" &
            "{""tablename"":""T1"",""Frequency"":""A"",""LineNumber"":""1"",""TimePeriod"":""2020""}," &
            "{""TableName"":""T1"",""Frequency"":""A"",""LineNumber"":""1"",""TimePeriod"":""2021""}," &
            "{""TableName"":""T1"",""Frequency"":""Q"",""LineNumber"":""1"",""TimePeriod"":""2020Q1""}," &
            "{""TableName"":""T1"",""LineNumber"":""2"",""TimePeriod"":""2020""}," &
            "{""Frequency"":""M"",""LineNumber"":""3"",""TimePeriod"":""2020M01""}]}")
        Dim heads As List(Of String) = Nothing, err As APIErrorInfo = Nothing
        ' The third list names the parameters requested as ALL. The fourth names the key
        ' parameters, and each series is built as name=value pairs joined by dots in that order.
        ' Trace: rows one and two both give "TableName=T1.Frequency=A", which is kept once.
        Dim series = parser.ParseDataForParams(json, heads, New List(Of String) From {"FREQUENCY"},
                                               New List(Of String) From {"TableName", "Frequency"}, err)
        ' names match whatever their case; a row without the ALL parameter is dropped, one without another is kept
        Assert.Equal({"TableName=T1.Frequency=A", "TableName=T1.Frequency=Q", "Frequency=M"}, series)
        ' heads comes back as the key parameters in the order they were asked for.
        Assert.Equal({"TableName", "Frequency"}, heads)
        Assert.Null(err)
    End Sub

    <Fact>
    Public Sub ErrorRepliesGiveTheirDescriptionAndDetail()
        Dim heads As List(Of String) = Nothing, err As APIErrorInfo = Nothing
        ' The Error object sits inside Results. It yields no series, and err carries
        ' APIErrorDescription and the nested ErrorDetail.Description as separate fields.
        Dim series = parser.ParseDataForParams(Reply("{""Error"":{""APIErrorCode"":""101"",""APIErrorDescription"":""Error retrieving data."",""ErrorDetail"":{""Description"":""Frequency Q is not available.""}}}"),
                                               heads, New List(Of String), New List(Of String) From {"TableID"}, err)
        Assert.Empty(series)
        Assert.Equal({"TableID"}, heads) ' the series picker builds its columns from them even then
        Assert.Equal("Error retrieving data.", err.errorDescription)
        Assert.Equal("Frequency Q is not available.", err.errorDetailDescr)

        Dim msg As String = ""
        ' Here the Error sits directly under BEAAPI with no Results. The dataset table comes back
        ' empty and the description is returned through msg.
        Assert.Empty(parser.ParseDataSetsResponse("{""BEAAPI"":{""Error"":{""APIErrorCode"":""3"",""APIErrorDescription"":""The UserID provided in the request is not valid.""}}}", msg))
        Assert.Equal("The UserID provided in the request is not valid.", msg)

        err = Nothing
        ' A reply that is not JSON still produces an APIErrorInfo with a fixed description, not an
        ' exception.
        parser.ParseParameterListResponse("<html>Bad gateway</html>", err)
        Assert.Equal("Unexpected reply from the server.", err.errorDescription)
    End Sub

    <Fact>
    Public Sub DatasetListMapsNamesToDescriptions()
        Dim msg As String = ""
        ' The returned table is keyed by DatasetName. Each entry is itself indexed by field name,
        ' which is how ht("NIPA")("DatasetDescription") reaches the text.
        Dim ht = parser.ParseDataSetsResponse(Reply("{""Dataset"":[{""DatasetName"":""NIPA"",""DatasetDescription"":""Standard NIPA tables""}," &
                                                    "{""DatasetName"":""ITA"",""DatasetDescription"":""International Transactions""}]}"), msg)
        Assert.Equal(2, ht.Count)
        Assert.Equal("Standard NIPA tables", ht("NIPA")("DatasetDescription"))
        Assert.Equal("International Transactions", ht("ITA")("DatasetDescription"))
        ' msg stays empty when the reply holds no error.
        Assert.Equal("", msg)
    End Sub

    <Fact>
    Public Sub FilterJoinsThePickedValuesWithoutYear()
        ' Year has a value and Industry has none, so both cases of an omitted parameter are
        ' covered.
        Dim params As New List(Of DatasetParameter) From {
            New DatasetParameter With {.ParameterName = "TableName", .SelectedValue = "T10105"},
            New DatasetParameter With {.ParameterName = "Year", .SelectedValue = "2020"},
            New DatasetParameter With {.ParameterName = "Frequency", .SelectedValue = "ALL"},
            New DatasetParameter With {.ParameterName = "Industry"}}
        ' Year is dropped although it has a value, and Industry is dropped for having none. ALL
        ' passes through literally, and the remaining pairs keep list order joined by &.
        Assert.Equal("TableName=T10105&Frequency=ALL", frmPickDatasetParameters.BuildFilter(params))
    End Sub

    <Fact>
    Public Sub DataValuesLoseThousandsSeparatorsAndMissingOnesAreNaN()
        Dim periods As New List(Of String), values As New List(Of Double), units As String = "", err As APIErrorInfo = Nothing
        ' Only the first row carries CL_UNIT, and units is filled from it.
        parser.ParseDataValues(Reply("{""Data"":[{""TimePeriod"":""2020"",""DataValue"":""1,234.5"",""CL_UNIT"":""USD""}," &
                                     "{""TimePeriod"":""2021"",""DataValue"":""(NA)""}]}"), periods, values, units, err)
        Assert.Equal({"2020", "2021"}, periods)
        ' The text "1,234.5" becomes 1234.5 once the thousands comma is removed.
        Assert.Equal(1234.5, values(0))
        ' "(NA)" becomes NaN rather than being skipped, so values stays aligned one to one with
        ' periods.
        Assert.True(Double.IsNaN(values(1)))
        Assert.Equal("USD", units)
    End Sub
End Class

Imports System.Runtime.InteropServices
Imports System.Threading

''' <summary>
''' The read-only NOAA database. Series ids are "station.datatype.dataset[.location].yyyyMMdd[.yyyyMMdd]"
''' as uoPickStationDataTypes builds them; ReadObject fetches their observations from /data in
''' date chunks the service accepts (yrsPerQuery years) and pages of Limit results.
''' </summary>
Public Class NOAADatabase
    Implements EViewsEdx.IDatabase

    ''' <summary>
    ''' Serves as the page size, the offset step in ReadObject, and the /datasets limit.
    ''' </summary>
    Public Const Limit As Integer = 1000
    Private mMgr As NOAADatabaseMgr
    Private mPrefs As NOAADatabaseMgr.NOAAPrefs
    ''' <summary>
    ''' Set by PrepareBrowseSelection, advanced by SearchNext, and cleared by SearchAbort,
    ''' SearchByAttributes and Close.
    ''' </summary>
    Private searchEnumerator As IDictionaryEnumerator = Nothing

    Public Sub New(ByVal rMgr As NOAADatabaseMgr)
        mMgr = rMgr
        mPrefs = rMgr.mPrefs
    End Sub

    ''' <summary>
    ''' Splits an id into its parts. The dates are the 8-digit parts after the dataset; a part
    ''' between the dataset and the first date is the location. Returns Nothing for an id without
    ''' station, data type, dataset and start date.
    ''' </summary>
    Public Shared Function ParseObjectId(ByVal objectId As String) As NOAAObjectIdentifier
        ' Example: "USW00094728.TMAX.GHCND.20200101" has 4 parts and its fourth is a date, so
        ' there is no location and no end date. "S.T.D.LOC.20200101.20201231" gives location LOC
        ' and both dates.
        Dim parts As String() = Trim(objectId).Split("."c)
        If parts.Length < 4 OrElse parts.Length > 6 Then Return Nothing
        Dim oid As New NOAAObjectIdentifier With {.stationID = parts(0), .datatypeID = parts(1), .datasetID = parts(2)}
        Dim i As Integer = 3
        ' A location whose text is itself a valid yyyyMMdd date is taken as the start date.
        If Not IsDateText(parts(i)) Then
            oid.locationID = parts(i)
            i += 1
        End If
        If i >= parts.Length OrElse Not IsDateText(parts(i)) Then Return Nothing
        oid.fromTime = parts(i)
        If i + 1 < parts.Length Then
            ' A second date has to be the last part; anything after it rejects the id.
            If Not IsDateText(parts(i + 1)) OrElse i + 2 < parts.Length Then Return Nothing
            oid.toTime = parts(i + 1)
        End If
        ' Rejects empty parts, e.g. ".TMAX.GHCND.20200101".
        If oid.stationID = "" OrElse oid.datatypeID = "" OrElse oid.datasetID = "" Then Return Nothing
        Return oid
    End Function

    ''' <summary>
    ''' Needs exactly eight digits that form a real calendar date, so "20200230" fails.
    ''' </summary>
    Private Shared Function IsDateText(ByVal s As String) As Boolean
        Dim d As Date
        Return Date.TryParseExact(s, "yyyyMMdd", Globalization.CultureInfo.InvariantCulture,
                                  Globalization.DateTimeStyles.None, d)
    End Function

    ''' <summary>
    ''' Throws on bad text; the callers pass only parts IsDateText accepted or text made with the
    ''' same format.
    ''' </summary>
    Private Shared Function ToDate(ByVal s As String) As Date
        Return Date.ParseExact(s, "yyyyMMdd", Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Cuts [from, to] into ranges of at most yrsPerQuery years each, e.g. 2018-03-01..2020-06-30
    ''' in years gives 2018-03-01..2019-02-28, 2019-03-01..2020-02-29, 2020-03-01..2020-06-30.
    ''' </summary>
    Public Shared Function DateChunks(ByVal fromDate As Date, ByVal toDate As Date, ByVal yrsPerQuery As Integer) As List(Of Date())
        Dim chunks As New List(Of Date())
        Dim chunkStart As Date = fromDate
        ' Each chunk ends one day before the start plus yrsPerQuery years, clipped to toDate, and
        ' the next starts the day after. With yrsPerQuery positive the start advances until it
        ' passes toDate. fromDate after toDate gives an empty list.
        While chunkStart <= toDate
            Dim chunkEnd As Date = chunkStart.AddYears(yrsPerQuery).AddDays(-1)
            If chunkEnd > toDate Then chunkEnd = toDate
            chunks.Add(New Date() {chunkStart, chunkEnd})
            chunkStart = chunkEnd.AddDays(1)
        End While
        Return chunks
    End Function

    Private Function Fetch(ByVal url As String) As String
        Dim errMsg As String = ""
        Dim token As New CancellationToken
        ' Download errors come back as text in errMsg, not as an exception.
        Dim text As String = NOAADownloader.DownloadData(url, mPrefs.APIKey, token, errMsg)
        If errMsg <> "" Then
            ' Turned into a COMException so the failure reaches the host as an error code.
            Throw New COMException("NOAA: " & errMsg, -2147219387)
        End If
        Return text
    End Function

    ''' <summary>
    ''' The dataset's attributes (uoSearchPanel.ParseDatasets) from the cached /datasets reply.
    ''' </summary>
    Private Function GetDatasetAttributes(ByVal datasetId As String) As Hashtable
        ' The dataset list is fetched on every call, up to Limit entries.
        Dim datasets As Hashtable = uoSearchPanel.ParseDatasets(Fetch(mPrefs.ServerURL & "/datasets?limit=" & Limit))
        If Not datasets.ContainsKey(datasetId) Then
            Throw New COMException("NOAA: unknown dataset " & datasetId, -2147219387)
        End If
        Return datasets(datasetId)
    End Function

    ''' <summary>
    ''' Checks the id, its dataset and its station, and returns the series' attributes with the
    ''' date range to read (the end defaults to the dataset's maxdate).
    ''' </summary>
    Private Function GetSeriesAttributes(ByVal objectId As String, ByRef oid As NOAAObjectIdentifier,
                                         ByRef dsAttrs As Hashtable) As Hashtable
        oid = ParseObjectId(objectId)
        If oid Is Nothing Then
            ' An id that does not parse gets a different error code from download failures.
            Throw New COMException("NOAA: not a series id: " & objectId, -2147220491)
        End If
        dsAttrs = GetDatasetAttributes(oid.datasetID)
        ' The station reply must contain the id as a key; the station's name goes into the
        ' description.
        Dim station As Hashtable = New clsJsonResponseReader(mPrefs).ParseStationInformation(
            Fetch(mPrefs.ServerURL & "/stations/" & oid.stationID))
        If Not station.ContainsKey(oid.stationID) Then
            Throw New COMException("NOAA: unknown station " & oid.stationID, -2147220491)
        End If
        Dim maxDate As Date = Date.Parse(dsAttrs("maxdate"), Globalization.CultureInfo.InvariantCulture)
        ' oid is ByRef, so ReadObject's read range ends at the dataset's maxdate when the id has
        ' no end date.
        If oid.toTime Is Nothing Then oid.toTime = maxDate.ToString("yyyyMMdd")

        Dim attrs As New Hashtable
        attrs("name") = objectId
        ' Example: "TMAX at <station name> (USW00094728)".
        attrs("description") = oid.datatypeID & " at " & CStr(station(oid.stationID)("name")) & " (" & oid.stationID & ")"
        attrs("freq") = dsAttrs("freq")
        attrs("start") = ToDate(oid.fromTime).ToString("yyyy-MM-dd")
        attrs("end") = ToDate(oid.toTime).ToString("yyyy-MM-dd")
        attrs("last_update") = maxDate.ToString("yyyy-MM-dd")
        attrs("source") = "NOAA Climate Data Online"
        attrs("dataset") = dsAttrs("name") & " (" & oid.datasetID & ")"
        attrs("station") = oid.stationID
        attrs("datatype") = oid.datatypeID
        If oid.locationID IsNot Nothing Then attrs("location") = oid.locationID
        Return attrs
    End Function

    ''' <summary>
    ''' One row per key, sorted by key: column 0 is the name, column 1 the value. An empty table
    ''' gives an array with no rows.
    ''' </summary>
    Private Shared Function ToAttrArray(ByVal ht As Hashtable) As Object
        Dim keys As New List(Of String)
        For Each k As String In ht.Keys
            keys.Add(k)
        Next
        keys.Sort()
        Dim attr(keys.Count - 1, 1) As Object
        For i As Integer = 0 To keys.Count - 1
            attr(i, 0) = keys(i)
            attr(i, 1) = ht(keys(i))
        Next
        Return attr
    End Function

    ''' <summary>
    ''' Gets the attributes and date range from GetSeriesAttributes, then reads /data one date chunk
    ''' at a time and one page of Limit results at a time. Observations collect by day, and the
    ''' attributes, dates and values are returned together.
    ''' </summary>
    Public Sub ReadObject(ByVal objectId As String, ByVal destFreqInfo As String,
                          ByRef attr As Object, ByRef vals As Object, ByRef ids As Object) _
        Implements EViewsEdx.IDatabase.ReadObject
        Dim oid As NOAAObjectIdentifier = Nothing
        Dim dsAttrs As Hashtable = Nothing
        Dim attrs As Hashtable = GetSeriesAttributes(objectId, oid, dsAttrs)
        Dim parser As New clsJsonResponseReader(mPrefs)

        ' Keyed by "yyyy-MM-dd" text, whose string order is date order; a day seen twice keeps its
        ' last value.
        Dim obs As New SortedDictionary(Of String, Double)
        For Each chunk As Date() In DateChunks(ToDate(oid.fromTime), ToDate(oid.toTime), CInt(dsAttrs("yrsPerQuery")))
            Dim url As String = mPrefs.ServerURL & "/data?datasetid=" & oid.datasetID & "&stationid=" & oid.stationID &
                "&datatypeid=" & oid.datatypeID & "&startdate=" & chunk(0).ToString("yyyy-MM-dd") &
                "&enddate=" & chunk(1).ToString("yyyy-MM-dd") & "&limit=" & Limit
            ' Offsets start at 1. Example: a result count of 2500 fetches offsets 1, 1001 and
            ' 2001, then 3001 exceeds 2500 and the loop ends.
            Dim offset As Integer = 1
            Do
                Dim text As String = Fetch(url & "&offset=" & offset)
                For Each itm As Newtonsoft.Json.Linq.JObject In clsJsonResponseReader.Results(text)
                    ' A date such as "2020-01-01T00:00:00" is cut at "T" to "2020-01-01".
                    obs(CStr(itm("date")).Split("T"c)(0)) = CDbl(itm("value"))
                Next
                offset += Limit
                If offset > parser.GetResultSetCount(text) Then Exit Do
            Loop
        Next
        ' An empty range is an error rather than an empty series.
        If obs.Count = 0 Then
            Throw New COMException("NOAA: no data for " & objectId & " from " & attrs("start") & " to " & attrs("end"), -2147219387)
        End If

        attr = ToAttrArray(attrs)
        ' Keys and values come from the same sorted dictionary, so position k of ids matches
        ' position k of vals.
        ids = obs.Keys.ToArray()
        vals = obs.Values.ToArray()
    End Sub

    Public Sub ReadObjectAttributes(ByVal objectId As String, ByVal destFreqInfo As String, ByRef attr As Object) _
        Implements EViewsEdx.IDatabase.ReadObjectAttributes
        ' Both ByRef outputs are dropped; only the attribute table is returned.
        attr = ToAttrArray(GetSeriesAttributes(objectId, Nothing, Nothing))
    End Sub

    Public Function SearchByBrowser(ByVal browserArgs As Object, ByRef attrNames As String) As Object _
        Implements EViewsEdx.IDatabase.SearchByBrowser
        ' These names match the attributes the browser's selected series carry.
        attrNames = "description,freq,start,end,last_update"
        Return New BrowserControl(mMgr, Me)
    End Function

    ''' <summary>
    ''' Called by BrowserControl.PrepareCurrentSelection: id → Hashtable of attributes
    ''' (description, start, end, last_update, freq), handed to the host by SearchNext.
    ''' </summary>
    Public Sub PrepareBrowseSelection(ByVal selectedSeries As Hashtable)
        searchEnumerator = selectedSeries.GetEnumerator
    End Sub

    Public Function SearchNext(ByRef objectId As String, ByRef attr As Object) As Boolean _
        Implements EViewsEdx.IDatabase.SearchNext
        ' Once the entries run out the enumerator is cleared, so later calls return False until
        ' PrepareBrowseSelection runs again.
        If searchEnumerator Is Nothing OrElse Not searchEnumerator.MoveNext() Then
            searchEnumerator = Nothing
            Return False
        End If
        objectId = CStr(searchEnumerator.Key)
        ' Each value in the selection is an attribute Hashtable, turned into the same sorted
        ' name-value array ReadObject returns.
        attr = ToAttrArray(searchEnumerator.Value)
        Return True
    End Function

    Public Sub SearchAbort() Implements EViewsEdx.IDatabase.SearchAbort
        searchEnumerator = Nothing
    End Sub

    Public Sub SearchByAttributes(ByVal searchExpression As String, ByVal attrNames As String) _
        Implements EViewsEdx.IDatabase.SearchByAttributes
        searchEnumerator = Nothing ' search=browser only
    End Sub

    Public Sub Close() Implements EViewsEdx.IDatabase.Close
        searchEnumerator = Nothing
    End Sub

    Public Function GetAttributes() As Object Implements EViewsEdx.IDatabase.GetAttributes
        Return Nothing
    End Function

    Public Sub SetAttributes(ByVal attr As Object) Implements EViewsEdx.IDatabase.SetAttributes
    End Sub

    Public Sub ReadObjects(ByVal objectIds As Object, ByVal destFreqInfo As Object, ByRef attr As Object,
                           ByRef vals As Object, ByRef ids As Object) Implements EViewsEdx.IDatabase.ReadObjects
    End Sub

    Public Sub ListObjectAttributes(ByRef attributeList As String, ByVal delim As String,
                                    ByRef scanForCustom As Boolean) Implements EViewsEdx.IDatabase.ListObjectAttributes
    End Sub

    Public Sub WriteObject(ByRef objectId As String, ByVal attr As Object, ByVal vals As Object,
                           ByVal ids As Object, ByVal overwriteMode As EViewsEdx.WriteType) _
        Implements EViewsEdx.IDatabase.WriteObject
    End Sub

    Public Sub WriteObjects(ByRef errors As Object, ByRef objectIds As Object, ByVal attr As Object,
                            ByVal vals As Object, ByVal ids As Object, ByVal overwriteMode As EViewsEdx.WriteType) _
        Implements EViewsEdx.IDatabase.WriteObjects
    End Sub

    Public Sub CopyObject(ByVal srcObjectId As String, ByRef destObjectId As String,
                          Optional ByVal overwrite As Boolean = False) Implements EViewsEdx.IDatabase.CopyObject
    End Sub

    Public Sub DeleteObject(ByVal objectId As String) Implements EViewsEdx.IDatabase.DeleteObject
    End Sub

    Public Sub BeginWrite(ByVal label As String) Implements EViewsEdx.IDatabase.BeginWrite
    End Sub

    Public Sub EndWrite(ByVal reserved As Integer) Implements EViewsEdx.IDatabase.EndWrite
    End Sub

    Public Sub RenameObject(ByVal srcObjectId As String, ByVal destObjectId As String) _
        Implements EViewsEdx.IDatabase.RenameObject
    End Sub

    Public Function GetCommandIds() As Object Implements EViewsEdx.IDatabase.GetCommandIds
        Return Nothing
    End Function

    Public Function DoCommand(ByVal commandId As String, ByVal args As Object) As Object _
        Implements EViewsEdx.IDatabase.DoCommand
        Return Nothing
    End Function

End Class

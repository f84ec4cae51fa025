Imports Newtonsoft.Json.Linq

''' <summary>
''' Fetches the BEA service's replies (through frmWait, which the user may cancel) and reads them.
''' Every reply is {"BEAAPI": {"Results": {...}}}; an error comes as BEAAPI.Error or
''' BEAAPI.Results.Error {APIErrorCode, APIErrorDescription, ErrorDetail {Description}}.
''' Field names are matched without regard to case.
''' </summary>
Public Class clsJsonResponseReader

    Private mPrefs As BEADatabaseMgr.BEAPrefs

    Public Sub New(ByRef rPrefs As BEADatabaseMgr.BEAPrefs)
        mPrefs = rPrefs
    End Sub

    ''' <summary>
    ''' Returns the reply, or "" with rsErrMsg set when the request fails, or "User cancelled" when
    ''' the user cancels the wait dialog. With vbShowWait False the request runs on this thread.
    ''' </summary>
    Public Function DownloadData(ByVal owner As IWin32Window, ByVal vsURL As String, ByRef rsErrMsg As String,
                                 ByVal vsWhat As String, ByRef rsInfo As String,
                                 Optional ByVal vbShowWait As Boolean = True) As String
        Return EdxNOAA.clsJsonResponseReader.DownloadWithKey(owner, vsURL, mPrefs.APIKey, rsErrMsg, vsWhat, vbShowWait)
    End Function

    Private Shared Function Field(ByVal obj As JToken, ByVal name As String) As JToken
        Dim o As JObject = TryCast(obj, JObject)
        If o Is Nothing Then
            Return Nothing
        End If
        Return o.GetValue(name, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' BEAAPI.Results of a reply (the first one when Results is an array); an error there or at
    ''' BEAAPI.Error, and a reply that isn't JSON, give rApiErr instead.
    ''' </summary>
    Private Shared Function Results(ByVal vsJson As String, ByRef rApiErr As APIErrorInfo) As JToken
        Dim root As JToken
        Try
            root = JToken.Parse(vsJson)
        Catch ex As Newtonsoft.Json.JsonException
            rApiErr = New APIErrorInfo With {.errorDescription = "Unexpected reply from the server."}
            Return Nothing
        End Try
        Dim beaapi As JToken = Field(root, "BEAAPI")
        Dim res As JToken = Field(beaapi, "Results")
        If TypeOf res Is JArray Then
            res = CType(res, JArray).FirstOrDefault()
        End If
        Dim err As JToken = If(Field(beaapi, "Error"), Field(res, "Error"))
        If err IsNot Nothing Then
            rApiErr = New APIErrorInfo
            rApiErr.errorCode = CStr(Field(err, "APIErrorCode"))
            rApiErr.errorDescription = CStr(Field(err, "APIErrorDescription"))
            rApiErr.errorDetailDescr = CStr(Field(Field(err, "ErrorDetail"), "Description"))
            Return Nothing
        End If
        Return res
    End Function

    Private Shared Function Items(ByVal res As JToken, ByVal name As String) As IEnumerable(Of JObject)
        Dim arr As JToken = Field(res, name)
        If TypeOf arr Is JObject Then
            Return New JObject() {arr}
        End If
        If TypeOf arr Is JArray Then
            Return arr.OfType(Of JObject)()
        End If
        Return New List(Of JObject)
    End Function

    ''' <summary>
    ''' Dataset[] of a GETDATASETLIST reply: DatasetName → Hashtable {DatasetName,
    ''' DatasetDescription}. An error reply gives an empty table and its description in rsErrMsg.
    ''' </summary>
    Public Function ParseDataSetsResponse(ByVal vsJson As String, ByRef rsErrMsg As String) As Hashtable
        Dim ht As New Hashtable
        Dim apiErr As APIErrorInfo = Nothing
        Dim res As JToken = Results(vsJson, apiErr)
        If apiErr IsNot Nothing Then
            rsErrMsg = If(apiErr.errorDetailDescr, apiErr.errorDescription)
            Return ht
        End If
        For Each ds As JObject In Items(res, "Dataset")
            Dim name As String = CStr(Field(ds, "DatasetName"))
            If name IsNot Nothing AndAlso Not ht.ContainsKey(name) Then
                Dim info As New Hashtable
                info("DatasetName") = name
                info("DatasetDescription") = CStr(Field(ds, "DatasetDescription"))
                ht.Add(name, info)
            End If
        Next
        Return ht
    End Function

    ''' <summary>
    ''' Parameter[] of a GetParameterList reply, in the order given.
    ''' </summary>
    Public Function ParseParameterListResponse(ByVal vsJson As String, ByRef rApiErr As APIErrorInfo) As List(Of DatasetParameter)
        Dim list As New List(Of DatasetParameter)
        Dim res As JToken = Results(vsJson, rApiErr)
        For Each p As JObject In Items(res, "Parameter")
            Dim prm As New DatasetParameter
            prm.ParameterName = CStr(Field(p, "ParameterName"))
            prm.ParameterDescription = CStr(Field(p, "ParameterDescription"))
            prm.ParameterIsRequiredFlag = CStr(Field(p, "ParameterIsRequiredFlag")) = "1"
            prm.ParameterDefaultValue = clsUtil.myCStr(CStr(Field(p, "ParameterDefaultValue")))
            prm.MultipleAcceptedFlag = CStr(Field(p, "MultipleAcceptedFlag")) = "1"
            prm.AllValue = clsUtil.myCStr(CStr(Field(p, "AllValue")))
            list.Add(prm)
        Next
        Return list
    End Function

    ''' <summary>
    ''' ParamValue[] of a GetParameterValues reply as (Key, Desc) pairs, in the order given.
    ''' </summary>
    Public Function ParseParameterValuesResponse(ByVal vsJson As String, ByRef rApiErr As APIErrorInfo) As List(Of KeyValuePair(Of String, String))
        Dim list As New List(Of KeyValuePair(Of String, String))
        Dim res As JToken = Results(vsJson, rApiErr)
        For Each v As JObject In Items(res, "ParamValue")
            list.Add(New KeyValuePair(Of String, String)(CStr(Field(v, "Key")), clsUtil.myCStr(CStr(Field(v, "Desc")))))
        Next
        Return list
    End Function

    ''' <summary>
    ''' The distinct series in the Data[] of a GetData reply, in the order first seen, each as
    ''' "Key=Value.Key=Value" over keysList (the request's parameters, in their order), with the
    ''' values of the row's fields of those names. rColHeadings gets keysList. A row without a field
    ''' for a parameter of filterList (those asked for as ALL, upper-cased) can't be told apart and
    ''' is left out; a missing field of another parameter is left out of the string.
    ''' </summary>
    Public Function ParseDataForParams(ByVal vsJson As String, ByRef rColHeadings As List(Of String),
                                       ByVal filterList As List(Of String), ByVal keysList As List(Of String),
                                       ByRef rApiErr As APIErrorInfo) As List(Of String)
        Dim series As New List(Of String)
        Dim seen As New HashSet(Of String)
        rColHeadings = New List(Of String)(keysList)
        Dim res As JToken = Results(vsJson, rApiErr)
        For Each row As JObject In Items(res, "Data")
            Dim parts As New List(Of String)
            Dim complete As Boolean = True
            For Each key As String In keysList
                Dim val As JToken = Field(row, key)
                If val Is Nothing Then
                    If filterList.Contains(key.ToUpper()) Then complete = False
                Else
                    parts.Add(key & "=" & CStr(val))
                End If
            Next
            Dim s As String = String.Join(".", parts)
            If complete AndAlso seen.Add(s) Then
                series.Add(s)
            End If
        Next
        Return series
    End Function

    ''' <summary>
    ''' TimePeriod and DataValue of each row of a GetData reply for one series. Values are written
    ''' with thousands separators ("1,234.5"); one that isn't a number ("(NA)") is NaN. rsUnits gets
    ''' CL_UNIT of the first row.
    ''' </summary>
    Public Sub ParseDataValues(ByVal vsJson As String, ByVal periods As List(Of String), ByVal values As List(Of Double),
                               ByRef rsUnits As String, ByRef rApiErr As APIErrorInfo)
        Dim res As JToken = Results(vsJson, rApiErr)
        For Each row As JObject In Items(res, "Data")
            Dim v As Double
            If Not Double.TryParse(clsUtil.myCStr(CStr(Field(row, "DataValue"))).Replace(",", ""),
                                   Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, v) Then
                v = Double.NaN
            End If
            If periods.Count = 0 Then
                rsUnits = clsUtil.myCStr(CStr(Field(row, "CL_UNIT")))
            End If
            periods.Add(CStr(Field(row, "TimePeriod")))
            values.Add(v)
        Next
    End Sub

End Class

''' <summary>
''' The error of a BEA reply: APIErrorCode, APIErrorDescription and ErrorDetail.Description (Nothing
''' when the reply has none).
''' </summary>
Public Class APIErrorInfo
    Public errorCode As String
    Public errorDescription As String
    Public errorDetailDescr As String
End Class

''' <summary>
''' One parameter of a dataset, as GetParameterList describes it, with the value picked for it.
''' </summary>
Public Class DatasetParameter
    Public ParameterName As String
    Public ParameterDescription As String
    Public ParameterIsRequiredFlag As Boolean
    Public ParameterDefaultValue As String
    Public MultipleAcceptedFlag As Boolean
    Public AllValue As String
    Public SelectedValue As String
End Class

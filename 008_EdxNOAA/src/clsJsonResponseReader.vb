Imports Newtonsoft.Json.Linq

''' <summary>
''' Fetches the service's replies (through frmWait, which the user may cancel) and reads the parts
''' of them the pickers use. A reply with no results is "{}"; every parser treats "", "{}" and a
''' reply without the expected fields as empty.
''' </summary>
Public Class clsJsonResponseReader

    Private mPrefs As NOAADatabaseMgr.NOAAPrefs

    Public Sub New(ByRef rPrefs As NOAADatabaseMgr.NOAAPrefs)
        mPrefs = rPrefs
    End Sub

    Public Function GetRegistrationKey() As String
        Return mPrefs.APIKey
    End Function

    ''' <summary>
    ''' Returns the reply, or "" with rsErrMsg set when the request fails, or "User cancelled" when
    ''' the user cancels the wait dialog. With vbShowWait False the request runs on this thread.
    ''' </summary>
    Public Function DownloadData(ByVal owner As IWin32Window, ByVal vsURL As String, ByRef rsErrMsg As String,
                                 ByVal vsWhat As String, ByRef rsErrorNum As String,
                                 Optional ByVal vbShowWait As Boolean = True) As String
        Return DownloadWithKey(owner, vsURL, GetRegistrationKey(), rsErrMsg, vsWhat, vbShowWait)
    End Function

    ''' <summary>
    ''' The download behind every reader's DownloadData, part 004's included: vsKey goes with the
    ''' request as its token.
    ''' </summary>
    Public Shared Function DownloadWithKey(ByVal owner As IWin32Window, ByVal vsURL As String, ByVal vsKey As String,
                                        ByRef rsErrMsg As String, ByVal vsWhat As String,
                                        ByVal vbShowWait As Boolean) As String
        If Not vbShowWait Then
            Dim token As New Threading.CancellationToken
            Return NOAADownloader.DownloadData(vsURL, vsKey, token, rsErrMsg)
        End If
        Dim frm As New frmWait(vsWhat, vsURL, vsKey)
        frm.StartPosition = FormStartPosition.CenterParent
        Dim rc As DialogResult = frm.ShowDialog(owner)
        If rc = DialogResult.Cancel Then
            Return "User cancelled"
        End If
        If frm.GetErrorMsg().Length > 0 Then
            rsErrMsg = frm.GetErrorMsg()
            Return ""
        End If
        Return frm.GetContent()
    End Function

    ''' <summary>
    ''' The reply as an object, dates left as their text; an empty reply is an empty object and
    ''' anything else that is not an object is Nothing.
    ''' </summary>
    Public Shared Function ParseObject(ByVal vsJson As String) As JObject
        If vsJson Is Nothing OrElse vsJson.Trim().Length = 0 Then
            Return New JObject
        End If
        Try
            Dim reader As New Newtonsoft.Json.JsonTextReader(New IO.StringReader(vsJson))
            reader.DateParseHandling = Newtonsoft.Json.DateParseHandling.None
            Return TryCast(JToken.ReadFrom(reader), JObject)
        Catch ex As Newtonsoft.Json.JsonException
            Return Nothing
        End Try
    End Function

    Public Shared Function Results(ByVal vsJson As String) As IEnumerable(Of JObject)
        Dim obj As JObject = ParseObject(vsJson)
        Dim arr As JArray = Nothing
        If obj IsNot Nothing Then
            arr = TryCast(obj("results"), JArray)
        End If
        If arr Is Nothing Then
            Return New List(Of JObject)
        End If
        Return arr.OfType(Of JObject)()
    End Function

    ''' <summary>
    ''' results[].id → results[].name, added to rHT when one is given (an id already there is
    ''' kept), which is then returned.
    ''' </summary>
    Public Function ParseResultsArrayResponse(ByVal vsJson As String, ByVal rHT As Hashtable) As Hashtable
        If rHT Is Nothing Then
            rHT = New Hashtable
        End If
        For Each itm As JObject In Results(vsJson)
            Dim id As String = CStr(itm("id"))
            If id IsNot Nothing AndAlso Not rHT.ContainsKey(id) Then
                rHT.Add(id, CStr(itm("name")))
            End If
        Next
        Return rHT
    End Function

    ''' <summary>
    ''' results[].name → results[].id, for the category combo box.
    ''' </summary>
    Public Function ParseLocationCategoriesResponse(ByVal vsJson As String) As Hashtable
        Dim ht As New Hashtable
        For Each itm As JObject In Results(vsJson)
            Dim name As String = CStr(itm("name"))
            If name IsNot Nothing AndAlso Not ht.ContainsKey(name) Then
                ht.Add(name, CStr(itm("id")))
            End If
        Next
        Return ht
    End Function

    ''' <summary>
    ''' A /stations/{id} reply is one station object: it gives id → Hashtable of its fields. A list
    ''' reply gives one entry per result.
    ''' </summary>
    Public Function ParseStationInformation(ByVal vsJson As String) As Hashtable
        Dim ht As New Hashtable
        Dim obj As JObject = ParseObject(vsJson)
        If obj Is Nothing Then
            Return ht
        End If
        Dim stations As IEnumerable(Of JObject)
        If obj("results") IsNot Nothing Then
            stations = Results(vsJson)
        Else
            stations = New JObject() {obj}
        End If
        For Each st As JObject In stations
            Dim id As String = CStr(st("id"))
            If id Is Nothing OrElse ht.ContainsKey(id) Then
                Continue For
            End If
            Dim fields As New Hashtable
            For Each p As JProperty In st.Properties()
                fields(p.Name) = If(TypeOf p.Value Is JValue, CType(p.Value, JValue).Value, p.Value.ToString())
            Next
            ht.Add(id, fields)
        Next
        Return ht
    End Function

    ''' <summary>
    ''' metadata.resultset.count, or 0 when the reply has none.
    ''' </summary>
    Public Function GetResultSetCount(ByVal vsJson As String) As Integer
        Dim obj As JObject = ParseObject(vsJson)
        If obj Is Nothing Then
            Return 0
        End If
        Dim cnt As JToken = obj.SelectToken("metadata.resultset.count")
        If cnt Is Nothing Then
            Return 0
        End If
        Return CInt(cnt)
    End Function

End Class

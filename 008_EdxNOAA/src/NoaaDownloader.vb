' Fetches text from the NOAA web service for a URL, passing the API key in a "token" header.
' DownloadData looks in clsDownloadCache by URL first. Otherwise it calls GetResponseRetriable,
' reads the body and stores it back in the cache. Any failure ends as an empty string plus an
' error message, not an exception. GetResponseRetriable retries 503 answers and timeouts with a
' pause between tries, and GetResponseNoException hands back the response carried by an HTTP
' error.
Imports System.IO
Imports System.Net
Imports System.Net.Configuration
Imports System.Threading
Imports EViews.Interfaces

Public Class NOAADownloader


    ''' <summary>
    ''' Each attempt builds a new request. With maxRetries 5 and a server that keeps answering 503,
    ''' it makes five attempts with a 5 second pause after each, then throws. A maxRetries of 0 or
    ''' less makes no request and throws at once.
    ''' </summary>
    Public Shared Function GetResponseRetriable(url As String,
                                                apiKey As String,
                                                ByRef cancellationToken As CancellationToken,
                                                Optional maxRetries As Integer = 5) As Net.HttpWebResponse
        Dim retries As Integer = 0
        Dim response As Net.HttpWebResponse = Nothing

        While retries < maxRetries
            Dim request As Net.WebRequest =
                    Net.WebRequest.Create(url)
            request.ContentType = "application/x-www-form-urlencoded"
            request.Method = "GET"
            request.Headers("token") = apiKey

            request.Timeout = 20000
            ' Checked before every attempt, so a cancellation during a retry pause stops the next
            ' try; the OperationCanceledException goes to the caller.
            cancellationToken.ThrowIfCancellationRequested()

            Try
                response = CType(request.GetResponse(), Net.HttpWebResponse)
                If CInt(response.StatusCode) \ 100 = 2 Then
                    ' break on any success; DownloadData reports a status other than OK
                    Exit While
                End If

            Catch webEx As WebException
                Dim eResponse As Net.HttpWebResponse = TryCast(webEx.Response, Net.HttpWebResponse)
                ' HttpWebRequest reports error statuses as a WebException, so a 503 arrives here
                ' rather than as a returned response.
                If eResponse IsNot Nothing AndAlso eResponse.StatusCode = Net.HttpStatusCode.ServiceUnavailable Then
                    ' 503 - Service Unavailable -> Retry
                    eResponse.Close()
                    request.Abort()
                    response = Nothing
                    retries += 1
                    Thread.Sleep(5000)
                    Continue While
                ElseIf webEx.Status = WebExceptionStatus.Timeout Then
                    ' Timeout -> Retry
                    response = Nothing
                    request.Abort()
                    retries += 1
                    Thread.Sleep(5000)
                    Continue While
                Else
                    ' Expected response not avaiable,
                    Throw
                End If

            End Try
        End While

        ' Reached only when every attempt failed; a 2xx response leaves the loop with retries
        ' still below the limit.
        If retries >= maxRetries Then
            Throw New WebException("NOAA Service Unavailable")
        End If

        Return response
    End Function

    ''' <summary>
    ''' Returns the body, or "" with errorMessage set on failure. A cancellation is caught by the
    ''' outer handler and becomes the message, and a ThreadAbortException returns "" without setting
    ''' a message.
    ''' </summary>
    Public Shared Function DownloadData(url As String, apiKey As String, ByRef cancellationToken As CancellationToken,
              ByRef errorMessage As String)
        Try

            Dim response As Net.WebResponse = Nothing
            Try
                Dim msContents = ""
                ' A cached body is returned without contacting the server or checking
                ' cancellation.
                If (clsDownloadCache.GetContent(url, msContents)) Then
                    Return msContents
                End If

                cancellationToken.ThrowIfCancellationRequested()

                response = GetResponseRetriable(url, apiKey, cancellationToken, maxRetries:=5)
                cancellationToken.ThrowIfCancellationRequested()

                ' Only a 200 OK body is read and cached; any other status ends here.
                If response Is Nothing OrElse CType(response, Net.HttpWebResponse).StatusCode <>
                Net.HttpStatusCode.OK Then
                    errorMessage = "Could not get response object"

                    Return ""
                End If


                Dim inStream As Stream = response.GetResponseStream()
                Dim reader As StreamReader = New StreamReader(inStream)
                msContents = reader.ReadToEnd()
                reader.Close()
                clsDownloadCache.AddFile(url, msContents, CType(response, Net.HttpWebResponse).ContentType)

                Return msContents
            Catch ex As WebException
                ' An HTTP error gives the server's status description; a network failure has no
                ' response, so the exception text is used.
                If (Not ex.Response Is Nothing) Then
                    errorMessage = CType(ex.Response, Net.HttpWebResponse).StatusDescription
                    ex.Response.Close()
                Else
                    errorMessage = ex.Message
                End If

                Return ""
            Finally

                ' Runs on every way out of the inner block, the early returns included.
                If Not response Is Nothing Then
                    response.Close()
                    response = Nothing
                End If

            End Try

        Catch t As ThreadAbortException
            Return ""
        Catch ex As Exception
            errorMessage = ex.Message

            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns the error response carried by the WebException so the caller can read its status
    ''' code. Failures with no response, such as a connection failure, are rethrown.
    ''' </summary>
    Public Shared Function GetResponseNoException(request As Net.HttpWebRequest) As Net.HttpWebResponse
        Dim response As Net.HttpWebResponse
        Try
            response = CType(request.GetResponse(), Net.HttpWebResponse)
        Catch ex As WebException
            response = ex.Response
            If response Is Nothing Then
                'https://msdn.microsoft.com/en-us/library/debx8sh9(v=vs.110).aspx
                Throw
            End If
        End Try
        Return response
    End Function

End Class

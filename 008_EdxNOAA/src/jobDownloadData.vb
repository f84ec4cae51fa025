' This background job downloads a fixed list of URLs, up to five at a time, using the registration
' key. It stores each raw response in the caller's table, keyed by its URL. Errors from individual
' downloads are appended to the job's error message. Progress advances once per URL, and
' completion is raised after the parallel loop ends or its exception is caught.
Imports System.Threading
Imports System.Net
Public Class jobDownloadData
    Inherits BaseJob

    Private msContentType As String = ""
    Private mThrd As Thread
    Private msContents As String = ""
    Private mStatusCode As System.Net.HttpStatusCode = HttpStatusCode.MultipleChoices
    Private mColl As New Hashtable
    Private mObj As Object = New Object
    Private miWorkUnits As Integer = 1
    Private mbDownloadTaskStarted As Boolean = False
    Private msResponseData As String
    Private msResponseType As String
    Private murlList As List(Of String)
    Private mRegistrationKey As String
    Private parser As clsJsonResponseReader

    Private Const Limit As Integer = 1000

    Public Sub New(ByRef rColl As Hashtable, workUnits As Integer, vsJobTitle As String, vurlList As List(Of String), vRegistrationKey As String, vparser As clsJsonResponseReader)

        MyBase.New(vsJobTitle)

        mColl = rColl
        mbCancelled = False
        miWorkUnits = workUnits
        murlList = vurlList
        mRegistrationKey = vRegistrationKey
        parser = vparser

    End Sub

    ''' <summary>
    ''' eMsg is local to each call, so concurrent downloads keep their errors apart until they are
    ''' merged under the lock.
    ''' </summary>
    Public Sub DownloadData(url As String)
        Dim eMsg As String = ""

        Dim lResponse = NOAADownloader.DownloadData(url, mRegistrationKey, cancellationToken, eMsg)

        ' One lock covers both the error text and the Hashtable insert, since both are shared by
        ' up to five workers.
        SyncLock (mObj)
            If eMsg <> "" Then
                ' Errors are joined with two spaces, so a first error "e1" leaves "  e1".
                msErrorMsg = msErrorMsg + "  " + eMsg
            End If
            ' A URL listed twice makes Add throw. Parallel.ForEach then surfaces that as an
            ' AggregateException, whose message replaces the accumulated errors.
            mColl.Add(url, lResponse)
        End SyncLock

        RaiseUpdateProgress()

    End Sub

    Public Overrides Sub DownloadTask(ByVal data As Object)
        SyncLock (mObj)
            mbDownloadTaskStarted = True
        End SyncLock

        Try

            Dim options = New ParallelOptions
            options.MaxDegreeOfParallelism = 5

            Parallel.ForEach(murlList, options, Sub(url)

                                                    DownloadData(url)

                                                End Sub)

        Catch ex2 As Threading.ThreadAbortException

        Catch ex As Exception
            msErrorMsg = ex.Message

        End Try

        RaiseJobCompleted()
    End Sub

    ''' <summary>
    ''' This returns the count passed to the constructor.
    ''' </summary>
    Public Overrides Function GetWorkUnits() As Integer

        Return miWorkUnits

    End Function

End Class

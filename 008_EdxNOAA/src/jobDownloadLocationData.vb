Imports System.Threading
Imports System.Net
''' <summary>
''' Same parallel download as jobDownloadData, but only non-empty results are kept.
''' </summary>
Public Class jobDownloadLocationData
    Inherits BaseJob

    Private msContentType As String = ""
    Private mThrd As Thread
    Private msContents As String = ""
    Private mStatusCode As System.Net.HttpStatusCode = HttpStatusCode.MultipleChoices
    ''' <summary>
    ''' The constructor replaces this with the caller's table, so responses stored here show up in
    ''' the hashtable that was passed in.
    ''' </summary>
    Private mColl As New Hashtable
    ''' <summary>
    ''' Lock object shared by the parallel workers so that writes to mColl and msErrorMsg happen one
    ''' at a time.
    ''' </summary>
    Private mObj As Object = New Object
    Private miWorkUnits As Integer = 1
    Private mbDownloadTaskStarted As Boolean = False
    Private msResponseData As String
    Private msResponseType As String
    Private murlList As List(Of String)
    Private mRegistrationKey As String
    Private parser As clsJsonResponseReader
    Private msProgress As String

    Public Sub New(ByRef rColl As Hashtable,
                   workUnits As Integer, vsJobTitle As String,
                   vurlList As List(Of String),
                   locCategory As String, locname As String,
                   vRegistrationKey As String, vparser As clsJsonResponseReader)

        MyBase.New(vsJobTitle)

        mColl = rColl
        mbCancelled = False
        miWorkUnits = workUnits
        murlList = vurlList
        mRegistrationKey = vRegistrationKey
        parser = vparser
        msProgress = "Getting results for " + locname
    End Sub

    ''' <summary>
    ''' Downloads each URL in murlList with at most five running at once; the base class's
    ''' cancellation token stops new downloads from starting.
    ''' </summary>
    Public Overrides Sub DownloadTask(ByVal data As Object)
        Try

            Dim options = New ParallelOptions
            options.MaxDegreeOfParallelism = 5
            options.CancellationToken = cancellationToken

            Parallel.ForEach(murlList, options, Sub(url)

                                                    DownloadLocationData(url)

                                                End Sub)

        Catch ex1 As OperationCanceledException
            ' Cancellation stops the loop, and the job is still reported complete below.
            msErrorMsg = "Cancelled"
        Catch ex2 As Threading.ThreadAbortException

        Catch ex As Exception
            msErrorMsg = ex.Message

        End Try

        ' Parallel.ForEach returns only after all started workers finish, so completion is raised
        ' after the downloads end or after any caught exception.
        RaiseJobCompleted()
    End Sub

    Public Sub DownloadLocationData(url As String)
        Dim eMsg As String = ""

        ' The downloader returns its error text through eMsg, which stays empty on success.
        Dim lResponse As String = NOAADownloader.DownloadData(url, mRegistrationKey, cancellationToken, eMsg)
        SyncLock (mObj)
            If eMsg <> "" Then
                ' Errors from several URLs build up in one string, each with two leading spaces,
                ' so failures "a" and "b" give "  a  b".
                msErrorMsg = msErrorMsg + "  " + eMsg
            End If
            ' Empty and "{}" responses are not stored, so the collection holds only URLs with
            ' results. A repeated URL keeps its first response instead of throwing.
            If lResponse.Length > 0 AndAlso lResponse <> "{}" AndAlso Not mColl.ContainsKey(url) Then
                mColl.Add(url, lResponse)
            End If
        End SyncLock

        ' Progress advances for every URL, whether or not its response was stored.
        RaiseUpdateProgress()

    End Sub

    ''' <summary>
    ''' Returns the count passed to the constructor, not the number of URLs.
    ''' </summary>
    Public Overrides Function GetWorkUnits() As Integer

        Return miWorkUnits

    End Function

End Class

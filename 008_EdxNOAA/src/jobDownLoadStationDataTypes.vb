' This background job asks the NOAA web service's datatypes endpoint, once per location, which
' data types exist. It merges the answers into the shared table mColl, keyed by data type id.
' DownloadTask builds one URL per location and downloads up to five at a time. Each worker parses
' its response and adds it under a lock to a per-run table. The merge into mColl starts only after
' every download returns, so each data type entry ends up listing the location values that
' reported it.
Imports System.Threading
Imports System.Net

Public Class dataTypeInfo
    Public datatypeName As String
    ''' <summary>
    ''' In this job the list holds the location id values that reported the data type.
    ''' </summary>
    Public datatypeNotes As New List(Of String)
End Class


Public Class jobDownloadStationDataTypes
    Inherits BaseJob

    Private msContentType As String = ""
    Private mThrd As Thread
    Private msContents As String = ""
    Private mStatusCode As HttpStatusCode = HttpStatusCode.MultipleChoices
    Private mColl As New Hashtable
    Private mPrefs As NOAADatabaseMgr.NOAAPrefs
    ''' <summary>
    ''' This value is sent as the limit query parameter on every request.
    ''' </summary>
    Private Const Limit As Integer = 1000
    Private datasetId As String
    Private mObj As Object = New Object
    Private miWorkUnits As Integer = 1
    Private mbDownloadTaskStarted As Boolean = False
    Private msCategory As String
    Private parser As clsJsonResponseReader


    Private mLocationIds As List(Of String)
    Private mRegistrationKey As String
    Private stationsHT As Hashtable = New Hashtable

    ''' <summary>
    ''' rColl is the caller's table, which this job fills in place.
    ''' </summary>
    Public Sub New(ByRef rColl As Hashtable, workUnits As Integer, vsJobTitle As String, vsCategory As String,
                   vparser As clsJsonResponseReader, ByRef rPrefs As NOAADatabaseMgr.NOAAPrefs, vDatasetId As String,
                   vLocationIds As List(Of String), vRegistrationKey As String)

        MyBase.New(vsJobTitle)

        msCategory = vsCategory
        mColl = rColl
        mbCancelled = False
        miWorkUnits = workUnits
        parser = vparser
        mPrefs = rPrefs
        datasetId = vDatasetId
        mLocationIds = vLocationIds
        mRegistrationKey = vRegistrationKey

    End Sub

    Public Overrides Sub DownloadTask(ByVal data As Object)
        SyncLock (mObj)
            mbDownloadTaskStarted = True
        End SyncLock

        Dim url As String

        Dim allUrls As New Hashtable
        Dim dataTypesResponsesHT As Hashtable
        Dim allUrlIds As New Hashtable
        For Each locId In mLocationIds

            url = mPrefs.ServerURL
            ' locId is appended verbatim and must already be a "name=value" parameter, so
            ' "key=ABC" gives ".../datatypes?limit=1000&sortfield=name&sortorder=asc&key=ABC".
            url = url + "/datatypes?limit=" + Limit.ToString + "&sortfield=name&sortorder=asc&" + locId
            If datasetId <> "" Then
                url = url + "&datasetid=" + datasetId
            End If

            ' Each locId must contain "=": the part after the first "=" becomes the key ("key=ABC"
            ' gives "ABC"), and two locations with the same value make Add throw here, outside the
            ' Try.
            Dim compgs = Split(locId, "=")
            If compgs.Count > 0 Then
                allUrls.Add(compgs(1), url)
            End If
        Next
        ' The progress bar gets one step per location, and each download advances it by one.
        RaiseResetProgress(mLocationIds.Count)
        RaiseChangeProgressText("Getting Data Types...")

        dataTypesResponsesHT = New Hashtable

        Dim options = New ParallelOptions
        ' At most five location requests run at once.
        options.MaxDegreeOfParallelism = 5
        Try
            Parallel.ForEach(allUrls.Cast(Of DictionaryEntry), options, Sub(itm)
                                                                            Dim locId As String = itm.Key

                                                                            Dim locUrl As String = itm.Value

                                                                            ' DownloadDataTypesAsync works synchronously and
                                                                            ' returns an already finished task, so Wait returns
                                                                            ' at once and the concurrency comes from
                                                                            ' Parallel.ForEach.
                                                                            DownloadDataTypesAsync(locId, locUrl, dataTypesResponsesHT).Wait()

                                                                        End Sub)
            'do only after all the dataTypes are downloaded to reduce chance of hanging'

            Dim datatypeEnumerator As IDictionaryEnumerator = dataTypesResponsesHT.GetEnumerator()
            ' This merge runs on the calling thread after every worker has finished.
            Do While datatypeEnumerator.MoveNext()
                Dim stationEntry As DictionaryEntry = datatypeEnumerator.Current
                Dim stationId As String = stationEntry.Key
                Dim stationHT As Hashtable = stationEntry.Value
                Dim dtEnumerator = stationHT.GetEnumerator
                Do While dtEnumerator.MoveNext
                    ' Cancellation is checked once per data type entry; the
                    ' OperationCanceledException it throws is caught below.
                    cancellationToken.ThrowIfCancellationRequested()
                    Dim itm As DictionaryEntry = dtEnumerator.Current

                    Dim dtId As String = itm.Key
                    Dim dtName As String = itm.Value

                    Dim dataTypeInfo = New dataTypeInfo
                    ' If two locations both report the same id, they share one entry whose list
                    ' holds both values, with no repeats; Hashtable order means the list need not
                    ' follow location order.
                    If Not mColl(dtId) Is Nothing Then
                        dataTypeInfo = mColl(dtId)
                        If Not dataTypeInfo.datatypeNotes.Contains(stationId) Then
                            dataTypeInfo.datatypeNotes.Add(stationId)
                        End If

                    Else

                        dataTypeInfo.datatypeName = dtName
                        If Not dataTypeInfo.datatypeNotes.Contains(stationId) Then
                            dataTypeInfo.datatypeNotes.Add(stationId)
                        End If
                        mColl.Add(dtId, dataTypeInfo)
                    End If


                Loop

            Loop
        Catch ex1 As OperationCanceledException
            ' Cancellation during downloads is absorbed by each worker's own catch, so this
            ' message comes from the check in the merge loop.
            msErrorMsg = "Cancelled."

        Catch ex As Exception


        End Try
        RaiseJobCompleted()
    End Sub

    ''' <summary>
    ''' This returns the count passed to the constructor.
    ''' </summary>
    Public Overrides Function GetWorkUnits() As Integer

        Return miWorkUnits

    End Function


    ''' <summary>
    ''' Each worker advances progress before downloading and skips an empty or "{}" response, so
    ''' that location never reaches the merge. The parsed table is treated as data type id to name.
    ''' Errors are written to the shared msErrorMsg, so when several workers fail only the last
    ''' message remains.
    ''' </summary>
    Public Function DownloadDataTypesAsync(stationId As String, url As String,
                                           dataTypesResponsesHt As Hashtable) As Task

        Try

            RaiseUpdateProgress() ' progress bar update'
            Dim data As String = NOAADownloader.DownloadData(url, mPrefs.APIKey,
                                                             cancellationToken,
                                                             msErrorMsg)
            cancellationToken.ThrowIfCancellationRequested()

            If data.Length > 0 And Not (data.Equals("{}")) Then

                Dim resultset As Hashtable = parser.ParseResultsArrayResponse(data, Nothing)
                ' The lock is needed because up to five workers add to the same Hashtable
                ' concurrently.
                SyncLock (mObj)
                    dataTypesResponsesHt.Add(stationId, resultset)
                End SyncLock
            End If

        Catch ex As ThreadAbortException

        Catch ex As Exception
            msErrorMsg = ex.Message
        End Try
        Return Task.CompletedTask
    End Function

End Class

' Builds the list of station and data type pairs for a NOAA dataset and adds them to a Collection
' it shares with the caller. Each query URL is fetched through NOAADownloader.DownloadData and
' paged in steps of Limit records. Each page is parsed into station ids and names, which are
' matched against mAllDataTypesForStationsHT to produce CollInfo entries. DownloadTask fetches up
' to three URLs at a time, gathers StationQuery objects under the mObj lock, and then matches
' them. DownloadTaskSequential does both steps per page, one URL at a time. Both end by raising
' JobCompleted.
Imports System.Threading
Imports EViews.JobObjects
Imports EViews.Interfaces
Imports System.Collections.Generic
Imports EViews.SharedCollection
Imports EViews.Core.Util.Tasks
Imports EViews.JobObjects.InvocationUtil
Imports EViews.DBHelper

Public Class jobDownloadStationData
    Inherits BaseJob


    Private msContentType As String = ""

    Private mThrd As Thread


    Private msContents As String = ""

    Private mStatusCode As System.Net.HttpStatusCode = Net.HttpStatusCode.MultipleChoices

    ''' <summary>
    ''' The caller's Collection, filled with CollInfo entries keyed "stationId_dataTypeId".
    ''' </summary>
    Private mColl As New Collection

    ''' <summary>
    ''' Guards mbDownloadTaskStarted and the shared StationQuery list written by parallel workers.
    ''' </summary>
    Private mObj As New Object
    Private lockObject As New Object
    Private miWorkUnits As Integer = 1


    Private mbDownloadTaskStarted As Boolean = False

    Private msCategory As String

    Private parser As clsJsonResponseReader
    Private dataTypeIdslist As List(Of KeyValuePair(Of String, String))
    Private mdatatypeIds As String = ""

    Private mPrefs As NOAADatabaseMgr.NOAAPrefs

    ''' <summary>
    ''' Records per page and the step added to the offset parameter for each following page.
    ''' </summary>
    Private Const Limit As Integer = 1000
    Private datasetId As String
    Private stationsHT As Hashtable = New Hashtable()
    Private murlList As List(Of String)
    Private mRegistrationKey As String
    ''' <summary>
    ''' Maps a data type key to its dataTypeInfo. A station or location is linked to that type when
    ''' its id appears in datatypeNotes.
    ''' </summary>
    Private mAllDataTypesForStationsHT As Hashtable = New Hashtable()

    ''' <summary>
    ''' rColl is kept as the same object, so entries added later show up in the caller's collection.
    ''' Data type keys A and B give mdatatypeIds "datatypeid=A&amp;datatypeid=B".
    ''' </summary>
    Public Sub New(ByRef rColl As Collection, workUnits As Integer, vsJobTitle As String,
                   vsCategory As String, vparser As clsJsonResponseReader, ByRef rPrefs As NOAADatabaseMgr.NOAAPrefs,
                   vDatasetId As String, vDataTypesList As List(Of KeyValuePair(Of String, String)),
                   vurlList As List(Of String), vRegistrationKey As String, allDataTypesForStationsHT As Hashtable)
        MyBase.New(vsJobTitle)
        msCategory = vsCategory
        mColl = rColl
        mbCancelled = False
        miWorkUnits = workUnits
        parser = vparser
        mPrefs = rPrefs
        dataTypeIdslist = vDataTypesList
        datasetId = vDatasetId
        Dim dataTypeParams As List(Of String) = New List(Of String)
        For Each pair In dataTypeIdslist
            dataTypeParams.Add("datatypeid=" & pair.Key)
        Next
        mdatatypeIds = String.Join("&", dataTypeParams.ToArray())
        murlList = vurlList
        mRegistrationKey = vRegistrationKey
        mAllDataTypesForStationsHT = allDataTypesForStationsHT
    End Sub

    ''' <summary>
    ''' Errors are stored in msErrorMsg rather than thrown, so RaiseJobCompleted is reached on
    ''' success and failure alike.
    ''' </summary>
    Public Overrides Sub DownloadTask(data As Object)

        SyncLock (mObj)
            mbDownloadTaskStarted = True
        End SyncLock

        Try
            Dim stationsQueries As List(Of StationQuery) = New List(Of StationQuery)
            ' At most three URLs are downloaded at once; each worker appends to stationsQueries
            ' under the mObj lock.
            System.Threading.Tasks.Parallel.ForEach(murlList,
                                                    New System.Threading.Tasks.ParallelOptions With {.MaxDegreeOfParallelism = 3},
                                                    Sub(url As String)
                                                        DownloadStationsData(url, stationsQueries)
                                                    End Sub)

            ' No station on any page counts as a failed download.
            If stationsQueries.Count = 0 Then
                Throw New Exception("NOAA server response was empty or invalid.")
            End If
            For Each query As StationQuery In stationsQueries
                ' Skips the null entry and records that the station list is incomplete.
                If query Is Nothing Then
                    msErrorMsg = "Could not load all stations..."
                    Continue For
                End If

                ' Station/datatype combination


                ' Traverse the keyvaluepair that contains all datatype for the given set of stations
                Dim allDTypesEnumerator As IDictionaryEnumerator = Me.mAllDataTypesForStationsHT.GetEnumerator()
                While allDTypesEnumerator.MoveNext()
                    Dim dTypeObj As Object = allDTypesEnumerator.Current
                    Dim dataTypeInfo As dataTypeInfo = dTypeObj.value()
                    ' In the "stations" category datatypeNotes is searched for the station id; in
                    ' other categories it is searched for the query's location id.
                    If msCategory.Equals("stations") Then
                        If dataTypeInfo.datatypeNotes.Contains(query.StationId) Then
                            Dim stationandDty As New CollInfo()
                            stationandDty.StationID = query.StationId
                            stationandDty.StationNm = query.StationName
                            stationandDty.DataTypeID = dTypeObj.key
                            stationandDty.DataTypeNm = dataTypeInfo.datatypeName
                            stationandDty.LocationID = query.LocationId
                            Dim key As String = query.StationId & "_" & dTypeObj.key
                            ' Collection.Add throws on a duplicate key, so the Contains check lets
                            ' the same station and type pair arriving from several URLs be added
                            ' once.
                            If Not mColl.Contains(key) Then mColl.Add(stationandDty, key)
                        End If
                    Else
                        If dataTypeInfo.datatypeNotes.Contains(query.LocationId) Then
                            Dim stationandDty As New CollInfo()
                            stationandDty.StationID = query.StationId
                            stationandDty.StationNm = query.StationName
                            stationandDty.DataTypeID = dTypeObj.key
                            stationandDty.DataTypeNm = dataTypeInfo.datatypeName
                            stationandDty.LocationID = query.LocationId
                            Dim key As String = query.StationId & "_" & dTypeObj.key
                            If Not mColl.Contains(key) Then mColl.Add(stationandDty, key)
                        End If
                    End If

                End While
            Next
        Catch ex As Exception
            msErrorMsg = ex.Message
        End Try
        RaiseJobCompleted()
    End Sub

    ''' <summary>
    ''' Pages through one query URL until the page count from the first result set is reached. For
    ''' example, 2500 results give numCalls 3. Pages are requested at offsets 1, 1001 and 2001, and
    ''' callsMade reaches 3 after the third page.
    ''' </summary>
    Public Sub DownloadStationsData(url As String, ByRef stationsQueries As List(Of StationQuery))
        Dim currentOffset As Integer = 1
        Dim callsMade As Integer = 0
        Dim originalUrl As String = url
        Dim numCalls As Integer = 1
        Do
            ' DownloadData returns "" on failure. A result count of 0 makes numCalls 0, so the
            ' loop ends after this request, on the first page or a later one.
            Dim text As Object = NOAADownloader.DownloadData(url, mRegistrationKey, Me.cancellationToken, Me.msErrorMsg)
            Dim nResults As Integer = parser.GetResultSetCount(text)
            numCalls = nResults \ Limit
            If (nResults Mod Limit > 0) Then numCalls += 1
            ' The URL for the next page is built before the current page is parsed. The added
            ' offset leaves locationid and datatypeid unchanged, so reading them from it below
            ' gives the same values.
            If (numCalls > callsMade) Then
                currentOffset += Limit
                url = originalUrl & "&offset=" + CStr(currentOffset)

            End If
            If numCalls > 0 Then callsMade += 1

            Dim stationsInfoHT As New Hashtable
            ' Station results are parsed into station id and name pairs; other categories are
            ' parsed by ParseResultsArrayResponse into the same table, and an empty or "{}" body
            ' is skipped.
            If msCategory.Equals("stations") Then
                For Each record In parser.ParseStationInformation(text)
                    Dim recordPair As DictionaryEntry
                    If record Is Nothing Then
                        recordPair = New DictionaryEntry()
                    Else
                        recordPair = CType(record, DictionaryEntry)
                    End If
                    Dim value As Hashtable = CType(recordPair.Value, Hashtable)

                    Dim ht As Hashtable = CType(stationsInfoHT(recordPair.Key), Hashtable)

                    If ht Is Nothing Then
                        stationsInfoHT.Add(recordPair.Key.ToString(), value("name"))
                    End If

                Next
            ElseIf text.Length > 0 And Not text.Equals("{}") Then
                parser.ParseResultsArrayResponse(text, stationsInfoHT)
            End If
            If stationsInfoHT.Count > 0 Then
                ' Every station on this page shares the location and data type ids taken from the
                ' URL.
                Dim locationId As String = GetLocationIdFromUrl(url)
                Dim dataTypeIds As List(Of String) = GetDataTypeIdFromUrl(url)

                Dim stationsInfoEnum As IDictionaryEnumerator = stationsInfoHT.GetEnumerator()
                While stationsInfoEnum.MoveNext()
                    Dim infoObject As Object = stationsInfoEnum.Current
                    Dim infoPair As DictionaryEntry
                    If infoObject Is Nothing Then
                        infoPair = New DictionaryEntry()
                    Else
                        infoPair = CType(infoObject, DictionaryEntry)
                    End If
                    Dim query As StationQuery = New StationQuery With
                          {
                            .LocationId = locationId, .DataTypeIds = dataTypeIds, .StationId = infoPair.Key,
                            .StationName = infoPair.Value
                          }
                    ' The list is not thread-safe and receives adds from up to three workers.
                    SyncLock (mObj)
                        stationsQueries.Add(query)
                    End SyncLock
                End While
            End If

        Loop Until callsMade >= numCalls
        ' Reports progress once per URL, after all of its pages.
        RaiseUpdateProgress()
    End Sub
    ''' <summary>
    ''' Pages each URL the same way as DownloadStationsData but builds CollInfo entries straight
    ''' from each page. Nothing here catches exceptions, so a failure skips RaiseJobCompleted.
    ''' </summary>
    Public Sub DownloadTaskSequential(data As Object)

        SyncLock (mObj)
            mbDownloadTaskStarted = True
        End SyncLock

        Dim stationsQueries As New Hashtable()
        For Each url In murlList
            Dim currentOffset As Integer = 1
            Dim callsMade As Integer = 0
            Dim originalUrl As String = url
            Dim numCalls As Integer = 1

            RaiseUpdateProgress()
            Do
                Dim locationId As String = GetLocationIdFromUrl(url)
                Dim dataTypeIds As List(Of String) = GetDataTypeIdFromUrl(url)
                RaiseChangeProgressText("Getting results for " & locationId)

                Dim text As String = ""
                text = NOAADownloader.DownloadData(url, mRegistrationKey, Me.cancellationToken, Me.msErrorMsg)


                ' msContents holds only the latest page.
                msContents = text
                Dim nResults As Integer = parser.GetResultSetCount(msContents)
                numCalls = nResults \ Limit
                If (nResults Mod Limit > 0) Then numCalls += 1
                If (numCalls > callsMade) Then
                    currentOffset += Limit
                    url = originalUrl & "&offset=" + CStr(currentOffset)

                End If
                If numCalls > 0 Then callsMade += 1

                Dim stationsInfoHT As New Hashtable
                If msCategory.Equals("stations") Then
                    For Each record In parser.ParseStationInformation(msContents)
                        Dim recordPair As DictionaryEntry
                        If record Is Nothing Then
                            recordPair = New DictionaryEntry()
                        Else
                            recordPair = CType(record, DictionaryEntry)
                        End If
                        Dim value As Hashtable = CType(recordPair.Value, Hashtable)

                        Dim ht As Hashtable = CType(stationsInfoHT(recordPair.Key), Hashtable)

                        If ht Is Nothing Then
                            stationsInfoHT.Add(recordPair.Key.ToString(), value("name"))
                        End If

                    Next
                ElseIf msContents.Length > 0 And Not msContents.Equals("{}") Then
                    parser.ParseResultsArrayResponse(msContents, stationsInfoHT)
                End If

                If stationsInfoHT.Count > 0 Then

                    Dim stationsInfoEnum As IDictionaryEnumerator = stationsInfoHT.GetEnumerator()
                    While stationsInfoEnum.MoveNext()
                        Dim infoObject As Object = stationsInfoEnum.Current
                        Dim infoPair As DictionaryEntry
                        If infoObject Is Nothing Then
                            infoPair = New DictionaryEntry()
                        Else
                            infoPair = CType(infoObject, DictionaryEntry)
                        End If
                        ' Station/datatype combination


                        ' Traverse the keyvaluepair that contains all datatype for the given set of stations
                        Dim allDTypesEnumerator As IDictionaryEnumerator = Me.mAllDataTypesForStationsHT.GetEnumerator()
                        While allDTypesEnumerator.MoveNext()
                            Dim dTypeObj As Object = allDTypesEnumerator.Current
                            Dim dataTypeInfo As dataTypeInfo = dTypeObj.value()
                            If msCategory.Equals("stations") Then
                                If dataTypeInfo.datatypeNotes.Contains(CStr(infoPair.Key)) Then
                                    Dim stationandDty As New CollInfo()
                                    stationandDty.StationID = CStr(infoPair.Key)
                                    stationandDty.StationNm = CStr(infoPair.Value)
                                    stationandDty.DataTypeID = dTypeObj.key
                                    stationandDty.DataTypeNm = dataTypeInfo.datatypeName
                                    stationandDty.LocationID = locationId
                                    Dim key As String = infoPair.Key & "_" & dTypeObj.key
                                    If Not mColl.Contains(key) Then mColl.Add(stationandDty, key)
                                End If
                            Else
                                ' Outside the "stations" category, a type is linked only if the
                                ' URL asked for it and its notes mention the URL's location.
                                If dataTypeIds.Contains(dTypeObj.key) AndAlso dataTypeInfo.datatypeNotes.Contains(locationId) Then
                                    Dim stationandDty As New CollInfo()
                                    stationandDty.StationID = CStr(infoPair.Key)
                                    stationandDty.StationNm = CStr(infoPair.Value)
                                    stationandDty.DataTypeID = dTypeObj.key
                                    stationandDty.DataTypeNm = dataTypeInfo.datatypeName
                                    stationandDty.LocationID = locationId
                                    Dim key As String = infoPair.Key & "_" & dTypeObj.key
                                    If Not mColl.Contains(key) Then mColl.Add(stationandDty, key)
                                End If

                            End If

                        End While
                    End While
                End If

            Loop Until callsMade >= numCalls
        Next
        RaiseJobCompleted()
    End Sub

    ''' <summary>
    ''' Returns the count given to the constructor.
    ''' </summary>
    Public Overrides Function GetWorkUnits() As Integer
        Return miWorkUnits
    End Function

    ''' <summary>
    ''' One station and data type pair as stored in the shared collection.
    ''' </summary>
    Public Structure CollInfo
        Dim StationID As String
        Dim StationNm As String
        Dim DataTypeID As String
        Dim DataTypeNm As String
        Dim LocationID As String
    End Structure

    ''' <summary>
    ''' Reads the locationid parameter from the text after the first "?". For
    ''' "x?datasetid=D&amp;locationid=L1", it returns "L1". The name match is case-sensitive, a pair
    ''' that does not split into exactly two parts on "=" is skipped, and it returns "" when the
    ''' parameter is absent.
    ''' </summary>
    Public Function GetLocationIdFromUrl(vUrl As String) As String
        If vUrl.Contains("?") Then vUrl = vUrl.Substring(vUrl.IndexOf("?") + 1)
        Dim paramsPair As String() = vUrl.Split("&")

        For Each pair As String In paramsPair
            Dim oneParam As String() = pair.Split("=")
            If oneParam.Length = 2 AndAlso oneParam(0).Equals("locationid") Then
                Return oneParam(1)
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Collects every datatypeid value, matching the name in any case.
    ''' "x?datatypeid=A&amp;DATATYPEID=B" gives A and B; with none it returns an empty list.
    ''' </summary>
    Public Function GetDataTypeIdFromUrl(vUrl As String) As List(Of String)
        If vUrl.Contains("?") Then vUrl = vUrl.Substring(vUrl.IndexOf("?") + 1)
        Dim dataTypeIds As List(Of String) = New List(Of String)
        Dim paramsPair As String() = vUrl.Split("&")

        For Each pair As String In paramsPair
            Dim oneParam As String() = pair.Split("=")
            If oneParam.Length = 2 AndAlso LCase(oneParam(0)) = "datatypeid" Then
                dataTypeIds.Add(oneParam(1))
            End If
        Next

        Return dataTypeIds
    End Function
    ''' <summary>
    ''' Same parsing as GetDataTypeIdFromUrl but returns only the first value, or "" when there is
    ''' none.
    ''' </summary>
    Public Function GetFirstDataTypeIdFromUrl(vUrl As String) As String
        If vUrl.Contains("?") Then vUrl = vUrl.Substring(vUrl.IndexOf("?") + 1)
        Dim paramsPair As String() = vUrl.Split("&")

        For Each pair As String In paramsPair
            Dim oneParam As String() = pair.Split("=")
            If oneParam.Length = 2 AndAlso LCase(oneParam(0)) = "datatypeid" Then
                Return oneParam(1)
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' One station found for a query URL, with the location and data type ids that URL asked for.
    ''' </summary>
    Public Class StationQuery
        Property LocationId As String
        Property DataTypeIds As List(Of String)
        Property DatasetId As String
        Property StationId As String
        Property StationName As String

    End Class

End Class

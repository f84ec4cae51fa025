Imports EViewsEdx
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Net
Imports System.IO
Imports System.Text
Imports Newtonsoft.Json.Linq
Imports System.Windows.Forms

''' <summary>
''' Parses energy-statistics JSON in two ways. A token reader walks bulk files and web replies into
''' reusable buffers and caches, while Newtonsoft-based methods read v2 API replies. One set of
''' attribute and observation buffers is shared by all reads, so each series read overwrites the
''' previous one.
''' </summary>
Public Class EiaParser

    Private j As JsonReader
    ''' <summary>
    ''' t and val always describe the most recent token read or peeked. Every reader inspects them
    ''' right after ReadToken or PeekToken, so an extra read in between loses the token being
    ''' checked.
    ''' </summary>
    Private t As JsonTokenType
    Private val As Object
    Public lastObjectType As String = Nothing
    Public lastErrorMessage As String = Nothing
    '---------------------------------------------------------------------
    'Variables for the series attribute buffers
    Private cachedSeriesId As String = Nothing
    ''' <summary>
    ''' A size of -1 means the buffers are not yet allocated. ReadSeries allocates 50 slots on first
    ''' use and doubles them when full.
    ''' </summary>
    Private seriesAttributeBufferSize As Integer = -1
    Private seriesAttributeBufferNames() As String
    Private seriesAttributeBufferVals() As Object
    ''' <summary>
    ''' Stays -1 until a series has been read completely, so a failed read never leaves a partial
    ''' count behind.
    ''' </summary>
    Private seriesAttributeBufferCount As Integer = -1
    '-------------------------------------------------------------------
    'Variables for the series obs buffers
    Private seriesObsBufferSize As Integer = -1
    Private seriesObsBufferIds() As String = Nothing
    Private seriesObsBufferVals() As Double = Nothing
    Private seriesObsBufferCount As Integer = -1
    '-------------------------------------------------------------------
    Public lastCategoryId As Integer
    ''' <summary>
    ''' Shared by every parser instance and keyed by the full URL, query string included. FetchUrl
    ''' reuses an entry for 60 seconds.
    ''' </summary>
    Public Shared URLCache As New System.Collections.Hashtable
    Private cachedSeriesInfo As System.Collections.Hashtable = Nothing
    Private cachedCategoryInfo As System.Collections.Hashtable = Nothing
    Public mfrmParent As UserControl = Nothing

    ''' <summary>
    ''' Has an empty body, so calls to it never stop processing. Callers still have to act on t or
    ''' their return values themselves.
    ''' </summary>
    Public Sub DebugBreak()

    End Sub

    Public Class URLCacheElem
        Public content() As Byte
        Public createts As DateTime
        ''' <summary>
        ''' content1 is kept by reference and createts records the time of the fetch, which FetchUrl
        ''' uses to decide whether the entry is still fresh.
        ''' </summary>
        Public Sub New(ByRef content1() As Byte)
            content = content1
            createts = Now()
        End Sub
    End Class

    '------------------------------------------------------------------
    Public Sub New(ByVal jsonReader As JsonReader)
        ' The reader must also implement IJsonReader, because ReadToken and PeekToken cast to it.
        j = jsonReader
        cachedSeriesInfo = New System.Collections.Hashtable
        cachedCategoryInfo = New System.Collections.Hashtable
        mfrmParent = Nothing
    End Sub
    Private Sub ReadToken()
        t = CType(j, IJsonReader).ReadToken(val)
        ' A reader error only reaches DebugBreak. The JSON_ERROR left in t is what makes the
        ' calling parser return False.
        If t = JsonTokenType.JSON_ERROR Then
            DebugBreak()
        End If
    End Sub
    Private Sub PeekToken()
        t = CType(j, IJsonReader).PeekToken(val)
        If t = JsonTokenType.JSON_ERROR Then
            DebugBreak()
        End If
    End Sub

    ''' <summary>
    ''' A bulk file is a run of top-level series objects followed by category objects. Their stream
    ''' positions are recorded so single series can be re-read later. Returns True only if the file
    ''' was consumed to EOF.
    ''' </summary>
    Public Function ScanBulkFile(ByVal skipSeriesValues As Boolean, ByRef duplicateSeriesCount As Integer, ByRef duplicateCategoryCount As Integer) As Boolean
        Dim c As Integer = 0
        Dim catc As Integer = 0
        Dim sloc As Long
        Dim stag As String
        Dim sinf As EiaSeriesInfo
        Dim cloc As Long
        Dim ctag As Integer

        ' Both caches are emptied first, so a scan replaces everything cached from earlier scans
        ' or web replies.
        cachedSeriesInfo.Clear()
        cachedCategoryInfo.Clear()
        '
        '------------------------------------------------------
        'Read the series collection
        '
        duplicateSeriesCount = 0
        Do
            '
            'Peek ahead at the next token
            '
            PeekToken()
            '
            'If EOF then we are done
            '
            If (t = JsonTokenType.JSON_EOF) Then
                Exit Do
            End If
            '
            'If object then this a series
            '
            If (t = JsonTokenType.JSON_OBJECT_BEGIN) Then
                ' The position is taken while the object's begin token has only been peeked, so a
                ' later Restart to this location lands on the begin token that ReadSeries expects
                ' first.
                sloc = j.GetPosition
                stag = Nothing
                sinf = New EiaSeriesInfo
                sinf.location = sloc
                '
                'Read past the object and capture the series id
                '
                If (ReadSeries(stag, skipSeriesValues, sinf) = False) Then
                    Exit Do
                End If
                ' Hashtable.Add throws for a key already present, and also when stag is Nothing.
                ' Either case lands in the Catch, so the first occurrence of an id is the one kept
                ' and later ones are only counted.
                Try
                    cachedSeriesInfo.Add(stag, sinf)
                Catch
                    duplicateSeriesCount += 1
                End Try
                c += 1
                '
                'Else abort the scan
                '
            Else
                ScanBulkFile = False
                Exit Function
            End If
        Loop
        If duplicateSeriesCount > 0 Then
            DebugBreak()
        End If
        '
        '------------------------------------------------------
        'Read the category collection
        '
        duplicateCategoryCount = 0
        ' If the series loop ended at EOF there are no categories left to read.
        If (t = JsonTokenType.JSON_EOF) Or (t = JsonTokenType.JSON_ERROR) Then
            GoTo endOfCategories
        End If
        Do
            '
            'Peek at the next gettoken
            '
            PeekToken()
            '
            'If EOF then we are done
            '
            If (t = JsonTokenType.JSON_EOF) Then
                Exit Do
                '
                'If object begin then this is a category
                '
            ElseIf (t = JsonTokenType.JSON_OBJECT_BEGIN) Then
                cloc = j.GetPosition
                ctag = -1
                If (ReadCategory(ctag) = False) Then
                    Exit Do
                End If
                ' ReadCategory has already added ctag to the cache when it returns True, so this
                ' lookup finds the entry and records where its object starts.
                cachedCategoryInfo(ctag).location = cloc
                catc += 1
                '
            Else
                'Abort the scan
                ScanBulkFile = False
                Exit Function
            End If
        Loop
endOfCategories:
        If duplicateCategoryCount > 0 Then
            DebugBreak()
        End If
        '----------------------------------------------------
        '
        '
        If t <> JsonTokenType.JSON_EOF Then
            DebugBreak()
            ScanBulkFile = False
        Else
            ScanBulkFile = True
        End If


    End Function
    '
    '============================================================================
    '
    Public Function CacheSeriesInBulkFile(ByVal id As String, ByVal skipSeriesdata As Boolean) As Boolean

        Dim loc As Object
        Dim infobj As EiaSeriesInfo = Nothing
        Dim stag As String = Nothing

        'Find series location
        loc = cachedSeriesInfo.Item(id)
        ' Only ids recorded by ScanBulkFile have a location. The series is read again from that
        ' position to refill the shared buffers, and infobj is Nothing so the cached summary is
        ' not altered.
        If loc IsNot Nothing Then
            'Jump to the series location
            CType(j, IJsonReader).Restart(loc.location)
            'Read series
            If (ReadSeries(stag, skipSeriesdata, infobj) = False) Then
                CacheSeriesInBulkFile = False
                Exit Function
            End If
            'Read past the series object and return
            CacheSeriesInBulkFile = True
        Else
            CacheSeriesInBulkFile = False
        End If

    End Function
    '
    '========================================================================
    '
    Public Sub FetchSeriesAttributesFromCache(ByRef attr As Object)
        '
        Dim i As Integer
        'Build the atratt array
        ReDim attr(seriesAttributeBufferCount - 1, 1)
        For i = 0 To seriesAttributeBufferCount - 1
            attr(i, 0) = seriesAttributeBufferNames(i)
            attr(i, 1) = seriesAttributeBufferVals(i)
        Next

    End Sub
    '
    '====================================================================
    '
    Public Function ReadSeriesAttributesInBulkFile(ByVal id As String, ByRef attr As Object) As Boolean

        If CacheSeriesInBulkFile(id, True) = False Then
            ReadSeriesAttributesInBulkFile = False
            Exit Function
        End If
        FetchSeriesAttributesFromCache(attr)
        ReadSeriesAttributesInBulkFile = True
        '
    End Function
    '
    '========================================================================
    '
    Public Sub FetchSeriesFromCache(ByRef attr As Object, ByRef vals As Object, ByRef ids As Object)

        Dim i As Integer

        FetchSeriesAttributesFromCache(attr)
        ' Copies are returned, so later reads into the shared buffers do not change arrays already
        ' handed to the caller.
        ids = New String(seriesObsBufferCount - 1) {}
        vals = New Double(seriesObsBufferCount - 1) {}
        For i = 0 To seriesObsBufferCount - 1
            ids(i) = seriesObsBufferIds(i)
            vals(i) = seriesObsBufferVals(i)
        Next

    End Sub
    '
    '========================================================================
    '
    Public Function ReadSeriesInBulkFile(ByVal id As String, ByRef attr As Object, ByRef vals As Object, ByRef ids As Object) As Boolean

        ' Observations are read here, not skipped, so the observation buffers belong to this
        ' series.
        If CacheSeriesInBulkFile(id, False) = False Then
            ReadSeriesInBulkFile = False
            Exit Function
        End If

        FetchSeriesFromCache(attr, vals, ids)
        ReadSeriesInBulkFile = True
        '
    End Function
    '
    '=================================================================
    '
    Public Function GetCachedSeriesEnumerator() As System.Collections.IDictionaryEnumerator
        GetCachedSeriesEnumerator = cachedSeriesInfo.GetEnumerator()
    End Function
    '
    '=================================================================
    '
    Public Function GetSelectedSeriesEnumerator(ByVal ids() As String) As System.Collections.IDictionaryEnumerator

        Dim ht As System.Collections.Hashtable
        Dim i As String
        If ids Is Nothing Then
            GetSelectedSeriesEnumerator = Nothing
            Exit Function
        End If
        ht = New System.Collections.Hashtable
        For Each i In ids
            ' Hashtable.Add throws if ids contains the same id twice. Ids that are not cached map
            ' to Nothing.
            ht.Add(i, cachedSeriesInfo.Item(i))
        Next
        GetSelectedSeriesEnumerator = ht.GetEnumerator
    End Function
    '
    '=================================================================
    '
    Public Function GetSelectedSeriesHT(ByVal ids As System.Collections.Hashtable) As System.Collections.IDictionaryEnumerator
        '
        Dim ht As System.Collections.Hashtable
        Dim i As IDictionaryEnumerator
        Dim key As Object

        If ids Is Nothing Then
            GetSelectedSeriesHT = Nothing
            Exit Function
        End If

        ht = New System.Collections.Hashtable
        i = ids.GetEnumerator
        Do While i.MoveNext
            key = i.Key
            ht.Add(key, cachedSeriesInfo.Item(key))
        Loop
        GetSelectedSeriesHT = ht.GetEnumerator

    End Function
    Public Function ReadWebReply() As Boolean
        '
        'Read the data object from the web reply
        '
        If ReadWebObject() = False Then
            ReadWebReply = False
            Exit Function
        End If
        '
        'Read past the object to see if there is anything left in the stream
        '
        ReadToken()
        ' The reply must be exactly one object, so anything after it makes the whole read fail.
        If t <> JsonTokenType.JSON_EOF Then
            ReadWebReply = False
            Exit Function
        End If
        ReadWebReply = True
        '
    End Function
    '
    '==================================================================================
    '   Process the web reply
    '==================================================================================
    '
    Public Function ReadWebObject() As Boolean
        '
        'The first token should be the object's beginning
        '
        ReadToken()
        If t <> JsonTokenType.JSON_OBJECT_BEGIN Then
            ReadWebObject = False
            Exit Function
        End If
        '
        'Process the fields in the object
        '
        Do
            '
            'Get the field's name
            '
            ReadToken()
            If (t = JsonTokenType.JSON_OBJECT_END) Then
                Exit Do
            ElseIf (t <> JsonTokenType.JSON_FIELDNAME) Then
                ReadWebObject = False
                Exit Function
            End If
            ' "request" and any unrecognised field are skipped. A top-level "data" field is read
            ' as an error object, and lastObjectType tells the caller which branch ran last.
            If val = "request" Then
                j.SkipValue()

            ElseIf val = "series" Then
                '
                'If an array of series then process the array
                '
                lastObjectType = CStr(val)
                If ReadSeriesArray() = False Then
                    ReadWebObject = False
                    Exit Function
                End If

                '
            ElseIf val = "category" Then
                '
                'If a category is next the process the category
                '
                lastObjectType = CStr(val)
                If ReadCategory(lastCategoryId) = False Then
                    ReadWebObject = False
                    Exit Function
                End If

                '
            ElseIf (val = "data") Then
                lastObjectType = "error"
                'Get the error code
                If ReadError(lastErrorMessage) = False Then
                    ReadWebObject = False
                    Exit Function
                End If
                DebugBreak()
            Else
                'We end up here is we encounter a field we do not need to process.
                'Skip past it.
                j.SkipValue()
            End If
        Loop
        '
        '
        '
        ReadWebObject = True
        '
    End Function
    '
    '==================================================================
    '   Read the error message
    '==================================================================
    '
    Public Function ReadError(ByRef errmsg As String) As Boolean
        '
        Dim err As Boolean

        '
        ReadToken()
        If t <> JsonTokenType.JSON_OBJECT_BEGIN Then
            ReadError = False
            Exit Function
        End If
        '
        'Process the fields in the object
        '
        err = False
        Do
            '
            'Get the field's name
            '
            ReadToken()
            If (t = JsonTokenType.JSON_OBJECT_END) Then
                Exit Do
            ElseIf (t <> JsonTokenType.JSON_FIELDNAME) Then
                ReadError = False
                Exit Function
            End If
            If (val = "error") Then
                'Get the error text
                ReadToken()
                If t <> JsonTokenType.JSON_STRING Then
                    ReadError = False
                    Exit Function
                End If
                err = True
                errmsg = CStr(val)

            Else
                'We end up here is we encounter a field we do not need to process.
                'Skip past it.
                j.SkipValue()
            End If
        Loop

        ' Without an "error" string the object is rewound, so the caller can read it again as
        ' something else.
        If (err = False) Then
            j.RewindValue()
            ReadError = False
            Exit Function
        End If
        ReadError = True
        '
    End Function
    '
    '===============================================================
    ' Read a series array
    '===============================================================
    '
    Public Function ReadSeriesArray() As Boolean
        Dim id As String
        Dim sinf As EiaSeriesInfo
        Dim skipdata As Boolean
        '
        'The first token should be the start of the array
        '
        ReadToken()
        If t <> JsonTokenType.JSON_ARRAY_BEGIN Then
            ReadSeriesArray = False
            Exit Function
        End If
        '
        'Process each series in the array
        '
        Do
            '
            'At the & of the series array?
            'Peek at the next gettoken
            '
            PeekToken()
            If (t = JsonTokenType.JSON_ARRAY_END) Then
                Exit Do
                'Read past the series object to the next series
            Else
                id = Nothing
                skipdata = False
                sinf = Nothing
                ' Each series goes through the shared buffers with no summary object, so after the
                ' loop only the last series' attributes and observations remain.
                If ReadSeries(id, skipdata, sinf) = False Then
                    ReadSeriesArray = False
                    Exit Function
                End If
            End If
        Loop
        '
        'Read past the end of the series collection to the next token
        '
        ReadToken()
        ReadSeriesArray = True
        '
    End Function

    '=================================================================
    '   Reads an array of EIA series objects
    '=================================================================
    Public Function ReadSeries(ByRef id As String, Optional ByVal skipSeriesData As Boolean = False, Optional ByRef seriesInfo As EiaSeriesInfo = Nothing) As Boolean
        Dim i As Integer, Success As Boolean, obsRead As Boolean = False
        Dim iname, ifreq, iStart, iEnd, hourlyFreq As String
        Dim ilastupdate As Date
        '
        'Read the series object from the web reply
        '
        'The first token should be the object's beginning
        '
        ReadToken()
        If t <> JsonTokenType.JSON_OBJECT_BEGIN Then
            ReadSeries = False
            Exit Function
        End If
        '
        'Set up the attribute hashtable buffers
        '
        If seriesAttributeBufferSize < 0 Then
            ' Allocated once per parser and reused, and grown in place when a series has more
            ' attributes.
            seriesAttributeBufferSize = 50
            ReDim seriesAttributeBufferNames(seriesAttributeBufferSize - 1)
            ReDim seriesAttributeBufferVals(seriesAttributeBufferSize - 1)
        End If
        'The count is only set once the whole series has been read
        seriesAttributeBufferCount = -1
        i = 0
        '
        'Process the fields for the series object
        '
        Success = False
        iname = Nothing
        ifreq = Nothing
        iStart = Nothing
        iEnd = Nothing
        hourlyFreq = Nothing
        ilastupdate = Nothing
        Do
            '
            'Get the field's name
            '
            ReadToken()
            If (t = JsonTokenType.JSON_OBJECT_END) Then
                Exit Do
            ElseIf t <> JsonTokenType.JSON_FIELDNAME Then
                ReadSeries = False
                Exit Function
            End If
            '
            'Process the attribute if room, keeping two slots for start and end, added after the loop
            '
            If (i + 2 >= seriesAttributeBufferSize) Then
                seriesAttributeBufferSize *= 2
                ReDim Preserve seriesAttributeBufferNames(seriesAttributeBufferSize)
                ReDim Preserve seriesAttributeBufferVals(seriesAttributeBufferSize)
            End If
            ' series_id sets the returned id and marks the object as a series. It is not added to
            ' the attribute list.
            If (val = "series_id") Then
                Success = True
                ReadToken()
                If t <> JsonTokenType.JSON_STRING Then
                    ReadSeries = False
                    Exit Function
                End If
                id = CStr(val)
            ElseIf (val = "description") Then
                'skip the description
                ReadToken()
                If t <> JsonTokenType.JSON_STRING Then
                    ReadSeries = False
                    Exit Function
                End If
                '
            ElseIf (val = "f") Then
                ReadToken()
                If t <> JsonTokenType.JSON_STRING Then
                    ReadSeries = False
                    Exit Function
                End If
                ifreq = CStr(val)
                ' "HL" and "H" both become "H", and hourlyFreq records which one arrived, because only
                ' HL periods have an hour offset applied below. hourlyFreq is set whenever ifreq ends up
                ' as "H", so the hourlyFreq.Equals calls further down never see Nothing.
                If ifreq = "4" Then
                    ifreq = "W"
                ElseIf ifreq = "HL" Then
                    hourlyFreq = "HL"
                    ifreq = "H"
                ElseIf ifreq = "H" Then
                    hourlyFreq = "H"
                    ifreq = "H"
                End If
                'should be eviews include- not sure about annual- will try
                seriesAttributeBufferNames(i) = "freq"
                seriesAttributeBufferVals(i) = ifreq
                i += 1
                '
            ElseIf (val = "start") Then
                ReadToken()
                If t <> JsonTokenType.JSON_STRING Then
                    ReadSeries = False
                    Exit Function
                End If
                iStart = CStr(val)
                '
            ElseIf (val = "end") Then
                ReadToken()
                If t <> JsonTokenType.JSON_STRING Then
                    ReadSeries = False
                    Exit Function
                End If
                iEnd = CStr(val)
                '
            ElseIf (val = "update") Or (val = "updated") Or (val = "last_updated") Then
                ReadToken()
                If t <> JsonTokenType.JSON_STRING Then
                    ReadSeries = False
                    Exit Function
                End If
                Dim dateformat As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture
                ' The "HH" pattern comes before the "hh" one, which would read 12:05 as 00:05. A value
                ' matching none of the three patterns throws FormatException out of ReadSeries.
                Dim fmt() As String = {"dd-MMM-yy hh.mm.ss tt", "yyyy-MM-ddTHH:mm:sszzz", "yyyy-MM-ddThh:mm:sszzz"}
                ilastupdate = Date.ParseExact(val, fmt, dateformat, System.Globalization.DateTimeStyles.None)

                seriesAttributeBufferNames(i) = "last_update"
                ' The raw text is stored as the attribute, not the parsed Date. The parsed value
                ' is used only for seriesInfo.lastUpdate.
                seriesAttributeBufferVals(i) = val
                i += 1

            ElseIf (val = "name") Then
                'use name for description if description field is not present (i.e. v3)
                ReadToken()
                If t <> JsonTokenType.JSON_STRING Then
                    ReadSeries = False
                    Exit Function
                End If
                iname = CStr(val)

                ' The "name" field supplies both the "description" attribute and
                ' seriesInfo.description. A "description" field is type-checked and then dropped.
                seriesAttributeBufferNames(i) = "description"
                seriesAttributeBufferVals(i) = val
                i += 1
            ElseIf (val = "data") Then
                ' With skipSeriesData set, the observation buffers keep whatever the previous read
                ' left in them.
                If skipSeriesData = False Then
                    If ReadSeriesObservations() = False Then
                        ReadSeries = False
                        Exit Function
                    End If
                    obsRead = True
                Else
                    j.SkipValue()
                End If

            Else

                '
                'We end up here if this field should just be an attribute
                '
                seriesAttributeBufferNames(i) = CStr(val)
                PeekToken()
                If (t = JsonTokenType.JSON_STRING) Or (t = JsonTokenType.JSON_NUMBER) Or (t = JsonTokenType.JSON_BOOL) Or (t = JsonTokenType.JSON_NULL) Then
                    'we accept numeric, string, and bool attributes
                    seriesAttributeBufferVals(i) = val
                    i += 1
                End If
                'skip the value to clean up the stream
                j.SkipValue()

            End If
        Loop
        '
        'Did we find the seriesId?
        '
        If (Success = False) Then
            j.RewindValue()
            ReadSeries = False
            Exit Function
        End If
        '
        ' Convert frequency values to offsets for historical methods.
        '
        If Len(iStart) > 0 Then
            '
            ' if frequency is monthly and no M declaration, then need to add an M.
            '
            If ifreq = "M" And InStr(iStart, "M") <= 0 Then
                ' Monthly periods get an M after the year, for example "201703" -> "2017M03".
                ' Quarterly ones keep the year and the last character, for example "20173" ->
                ' "2017Q3".
                iStart = Left(iStart, 4) & "M" & Mid(iStart, 5)
                '
                ' if frequency is quaterly and no Q declaration, then need to add a Q.
                '
            ElseIf ifreq = "Q" And InStr(iStart, "Q") <= 0 Then
                iStart = Left(iStart, 4) & "Q" & Right(iStart, 1)
            ElseIf Len(iStart) = 8 Then
                iStart = Left(iStart, 4) & "-" & Mid(iStart, 5, 2) & "-" & Right(iStart, 2)
            ElseIf ifreq = "H" Then
                Dim origstart As String = iStart
                ' Characters 1-8 give the date and 10-11 give the hour, for example "20170315T05Z"
                ' -> "2017-03-15 05:00". For HL the text from character 12 is read as a signed
                ' hour count and its negation is added: "20170315T05-07" -> "2017-03-15 12:00".
                iStart = Left(iStart, 4) & "-" & Mid(iStart, 5, 2) & "-" & Mid(iStart, 7, 2) & " " & Mid(iStart, 10, 2) & ":00"
                If hourlyFreq.Equals("HL") Then
                    Dim tmpdate As System.DateTime = System.DateTime.Parse(iStart)
                    Dim lhour As Double = System.Convert.ToDouble(Mid(origstart, 12)) * -1
                    Dim addDate As System.DateTime = tmpdate.AddHours(lhour)
                    iStart = addDate.ToString("yyyy-MM-dd HH:mm")
                End If
                '
            End If
            seriesAttributeBufferNames(i) = "start"
            seriesAttributeBufferVals(i) = iStart
            i += 1
        End If
        '
        ' Convert frequency values to offsets for historical methods.
        '
        If Len(iEnd) > 0 Then
            '
            ' if frequency is monthly and no M declaration, then need to add an M.
            '
            If ifreq = "M" And InStr(iEnd, "M") <= 0 Then
                iEnd = Left(iEnd, 4) & "M" & Mid(iEnd, 5)
                '
                ' if frequency is quaterly and no Q declaration, then need to add a Q.
                '
            ElseIf ifreq = "Q" And InStr(iEnd, "Q") <= 0 Then
                iEnd = Left(iEnd, 4) & "Q" & Right(iEnd, 1)
            ElseIf Len(iEnd) = 8 Then
                iEnd = Left(iEnd, 4) & "-" & Mid(iEnd, 5, 2) & "-" & Right(iEnd, 2)
            ElseIf ifreq = "H" Then
                Dim origend As String = iEnd
                iEnd = Left(iEnd, 4) & "-" & Mid(iEnd, 5, 2) & "-" & Mid(iEnd, 7, 2) & " " & Mid(iEnd, 10, 2) & ":00"
                If hourlyFreq.Equals("HL") Then
                    Dim tmpdate As System.DateTime = System.DateTime.Parse(iEnd)
                    Dim lhour As Double = System.Convert.ToDouble(Mid(origend, 12)) * -1
                    Dim addDate As System.DateTime = tmpdate.AddHours(lhour)
                    iEnd = addDate.ToString("yyyy-MM-dd HH:mm")
                End If
                '
            End If
            seriesAttributeBufferNames(i) = "end"
            seriesAttributeBufferVals(i) = iEnd
            i += 1
        End If
        '
        ' Convert frequency values to offsets for historical methods.
        '
        If obsRead AndAlso ifreq = "M" Then
            ' Observation ids are rewritten in place with the same rules as start and end, for
            ' example "201703" -> "2017M03", only when this series' own observations were read:
            ' ids left from an earlier series are converted already.
            For k As Integer = 0 To (seriesObsBufferCount - 1)
                Dim tmp As String = seriesObsBufferIds(k)
                seriesObsBufferIds(k) = Left(tmp, 4) & "M" & Mid(tmp, 5)
            Next
        ElseIf obsRead AndAlso (ifreq = "H" OrElse ifreq = "HL") Then
            For k As Integer = 0 To (seriesObsBufferCount - 1)
                Dim tmp As String = seriesObsBufferIds(k)
                Dim tmpId As String = Left(tmp, 4) & "-" & Mid(tmp, 5, 2) & "-" & Mid(tmp, 7, 2) & " " & Mid(tmp, 10, 2) & ":00"
                If hourlyFreq.Equals("HL") Then
                    Dim tmpdate As System.DateTime = System.DateTime.Parse(tmpId)
                    Dim lhour As Double = System.Convert.ToDouble(Mid(tmp, 12)) * -1
                    Dim addDate As System.DateTime = tmpdate.AddHours(lhour)
                    seriesObsBufferIds(k) = addDate.ToString("yyyy-MM-dd HH:mm")
                Else

                    seriesObsBufferIds(k) = tmpId
                End If
            Next
        End If
        '
        'Save the info in the input parameters
        '
        If (seriesInfo IsNot Nothing) Then
            seriesInfo.description = iname
            seriesInfo.freq = ifreq
            seriesInfo.startText = iStart
            seriesInfo.endText = iEnd
            seriesInfo.lastUpdate = ilastupdate
        End If
        ' The count is published only after every field and conversion has succeeded. Any earlier
        ' return leaves it at -1.
        seriesAttributeBufferCount = i
        ReadSeries = True
        '
    End Function

    '======================================================================
    ' Read the series observations into the series observation buffers
    '======================================================================
    '
    Public Function ReadSeriesObservations() As Boolean
        Dim i As Integer
        '
        'Make sure the first token is the beginning of the observations
        '
        ReadToken()
        If t <> JsonTokenType.JSON_ARRAY_BEGIN Then
            ReadSeriesObservations = False
            Exit Function
        End If
        '
        'Set up the observation buffers
        '
        If seriesObsBufferSize < 0 Then
            seriesObsBufferSize = 1000
            ReDim seriesObsBufferIds(seriesObsBufferSize - 1)
            ReDim seriesObsBufferVals(seriesObsBufferSize - 1)
        End If
        seriesObsBufferCount = -1
        i = 0
        '
        'Loop through the observations
        '
        Do
            '
            'Get the observation tokens
            '
            'Read the beginning of the observation
            '
            ReadToken()
            '
            'If end of current series observations is reached then done
            '
            If t = JsonTokenType.JSON_ARRAY_END Then
                Exit Do
                '
                'Error if the tags set does not start with a begin
                '
            ElseIf t <> JsonTokenType.JSON_ARRAY_BEGIN Then
                ReadSeriesObservations = False
                Exit Function
            End If
            '
            'Process this observation tag if sufficient room in the buffer
            '
            If i >= seriesObsBufferSize Then
                ' The arrays grow to twice their size when full. The new upper bound,
                ' seriesObsBufferSize, is one past the nominal size, so there is always room for
                ' index i.
                seriesObsBufferSize *= 2
                ReDim Preserve seriesObsBufferIds(seriesObsBufferSize)
                ReDim Preserve seriesObsBufferVals(seriesObsBufferSize)
            End If
            '
            'Read the observation's id
            '
            ReadToken()
            If t <> JsonTokenType.JSON_STRING Then
                ReadSeriesObservations = False
                Exit Function
            End If
            seriesObsBufferIds(i) = CStr(val)
            '
            'Read the observation's value
            '
            ReadToken()
            If t = JsonTokenType.JSON_NUMBER Then
                ' CDbl of a JSON true gives -1 and false gives 0. String and null values both
                ' become NaN, so text markers in the data are read as missing values.
                seriesObsBufferVals(i) = CDbl(val)
            ElseIf t = JsonTokenType.JSON_BOOL Then
                seriesObsBufferVals(i) = CDbl(val)
            ElseIf t = JsonTokenType.JSON_STRING Then
                seriesObsBufferVals(i) = Double.NaN
            ElseIf t = JsonTokenType.JSON_NULL Then
                seriesObsBufferVals(i) = Double.NaN
            Else
                ReadSeriesObservations = False
                Exit Function
            End If
            '
            'Read the end of the observation
            '
            ReadToken()
            If t <> JsonTokenType.JSON_ARRAY_END Then
                ReadSeriesObservations = False
                Exit Function
            End If
            i += 1
        Loop
        seriesObsBufferCount = i
        ReadSeriesObservations = True
        '
    End Function

    '
    '======================================================================
    ' Read a category definition
    '======================================================================
    '
    Public Function ReadCategory(ByRef categoryId As Integer) As Boolean
        Dim parentid As Integer
        Dim pname As String = Nothing
        Dim pnotes As String = Nothing
        Dim found As Boolean
        Dim cinfo As EiaCategoryInfo

        '
        'Read the category object from the web reply
        '
        'The first token should be the object's beginning
        '
        ReadToken()
        If t <> JsonTokenType.JSON_OBJECT_BEGIN Then
            ReadCategory = False
            Exit Function
        End If
        found = False
        parentid = -1
        '
        'Process the fields in the object
        '
        Do
            '
            'Get the field's name
            '
            ReadToken()
            If (t = JsonTokenType.JSON_OBJECT_END) Then
                Exit Do
            ElseIf (t <> JsonTokenType.JSON_FIELDNAME) Then
                ReadCategory = False
                Exit Function
            End If
            ' category_id must come before childcategories and childseries in the object. Those
            ' arrays are attached to whatever categoryId holds at the time they are read, which
            ' for a bulk scan is -1 if the id has not been seen yet.
            If val = "category_id" Then
                found = True
                ReadToken()
                If (t <> JsonTokenType.JSON_STRING) And (t <> JsonTokenType.JSON_NUMBER) Then
                    ReadCategory = False
                    Exit Function
                End If
                ' A string category_id must convert to an Integer, or CInt throws.
                categoryId = CInt(val)

            ElseIf val = "parent_category_id" Then
                ReadToken()
                If t = JsonTokenType.JSON_STRING Or t = JsonTokenType.JSON_NUMBER Then
                    parentid = CInt(val)
                ElseIf (t = JsonTokenType.JSON_NULL) Then
                    ' A null parent is stored as -1, the same value used for a category with no
                    ' parent field.
                    parentid = -1
                Else
                    ReadCategory = False
                    Exit Function
                End If

            ElseIf (val = "name") Then
                ReadToken()
                If (t <> JsonTokenType.JSON_STRING) Then
                    ReadCategory = False
                    Exit Function
                End If
                pname = CStr(val)
            ElseIf (val = "notes") Then
                ReadToken()
                If t <> JsonTokenType.JSON_STRING Then
                    ReadCategory = False
                    Exit Function
                End If
                pnotes = CStr(val)
            ElseIf (val = "childcategories") Then
                'Read the child category array
                If (ReadChildCategoriesArray(categoryId) = False) Then
                    ReadCategory = False
                    Exit Function
                End If
            ElseIf (val = "childseries") Then
                'Read the child series array
                If ReadChildSeriesArray(categoryId) = False Then
                    ReadCategory = False
                    Exit Function
                End If
            Else
                'Ignore this field
                j.SkipValue()
            End If
        Loop
        '
        'If we found the category id then add the category to the categories collection
        '
        If found Then
            cinfo = cachedCategoryInfo.Item(categoryId)
            If (cinfo Is Nothing) Then
                cinfo = New EiaCategoryInfo
                cinfo.location = 0
                cinfo.parent = parentid
                cinfo.description = pname
                cinfo.notes = pnotes
                cachedCategoryInfo.Add(categoryId, cinfo)
            Else
                cinfo.notes = pnotes
                If (cinfo.location < 0) Then
                    cinfo.location = 0
                End If
                ' A mismatch between this object and the child-list entry only reaches DebugBreak,
                ' which does nothing, so the earlier parent and name stay in effect.
                If (Not (parentid = cinfo.parent)) Or (pname <> cinfo.description) Then
                    DebugBreak()
                End If
            End If
            ReadCategory = True
        Else
            ReadCategory = False
        End If
        '
    End Function

    '
    '======================================================================
    '
    '======================================================================
    '
    Public Function ReadChildCategoriesArray(ByVal parentId As Integer) As Boolean
        Dim i As Integer
        Dim cid As Integer
        Dim cdes As String
        Dim cinfo As Object
        '
        'Make sure the first token is the beginning of the observations
        'GET THE FIRST ITEM WITH A PEEK, DONT CONSUME THE CMD ARRAY END YET
        '
        ReadToken()
        If t <> JsonTokenType.JSON_ARRAY_BEGIN Then
            ReadChildCategoriesArray = False
            Exit Function

        End If
        i = 0
        '
        'Loop through the observations
        '
        Do
            '
            'Get the observation tokens
            '
            'Read the beginning of the observation
            PeekToken()
            '
            'If end of current series observations is reached then done
            '
            If (t = JsonTokenType.JSON_ARRAY_END) Then
                Exit Do

            End If
            '
            'Error if the tags set does not start with a begin
            'if it is not an end then it shoulb be a begin of a child
            '
            'Read the observation's id
            '
            '  it is a begn of a child
            'ReadChildCategory will read pasthte begin and the end- this is the whole child
            'we are ok now because what was peeked in is a begin, if it was not we would
            'be in trouble
            '
            cid = -1
            cdes = Nothing
            If ReadChildCategory(cid, cdes) = False Then
                ReadChildCategoriesArray = False
                Exit Function
            End If
            '
            'Save the category info in the collection
            '
            cinfo = cachedCategoryInfo.Item(cid)
            ' Existing entries are left untouched, so a category already read in full keeps its
            ' own data. A child without a category_id is stored under key -1.
            If cinfo Is Nothing Then
                cinfo = New EiaCategoryInfo
                cinfo.parent = parentId
                cinfo.description = cdes
                cachedCategoryInfo.Add(cid, cinfo)
            End If
            i = i + 1
        Loop
        'Read past the end of the observation collection
        ReadToken()
        ReadChildCategoriesArray = True
        '
    End Function
    '
    '======================================================================
    ' Reads a child category from the array of child categories
    '======================================================================
    '
    Private Function ReadChildCategory(ByRef childId As Integer, ByRef childDescription As String) As Boolean
        'Make sure the first token is a begin
        '
        ReadToken()
        If t <> JsonTokenType.JSON_OBJECT_BEGIN Then
            ReadChildCategory = False
            Exit Function
        End If
        '
        'Loop over the child's field tokens
        '
        Do
            '
            'Read the field's name
            'Exit if at the end of the child object
            '
            ReadToken()
            If (t = JsonTokenType.JSON_OBJECT_END) Then
                Exit Do
            ElseIf t <> JsonTokenType.JSON_FIELDNAME Then
                ReadChildCategory = False
                Exit Function
            End If
            '
            'Process the child's category id and description
            '
            If (val = "category_id") Then
                ReadToken()
                If (t <> JsonTokenType.JSON_STRING) And (t <> JsonTokenType.JSON_NUMBER) Then
                    ReadChildCategory = False
                    Exit Function
                End If
                childId = CInt(val)
            ElseIf val = "name" Then
                ReadToken()
                If t <> JsonTokenType.JSON_STRING Then
                    ReadChildCategory = False
                    Exit Function
                End If
                childDescription = CStr(val)
            Else
                'Skip past this field's value
                j.SkipValue()
            End If
        Loop
        ReadChildCategory = True
        '
    End Function
    '
    '=================================================================================
    '   Reads an array of child series ids and save their attributes in the series info cache
    '=================================================================================
    '
    Private Function ReadChildSeriesArray(Optional ByVal parentId As Integer = -999) As Boolean
        Dim i As Integer
        Dim si As Object
        Dim sid As String
        '
        'The first token should be the start of the array
        '
        ReadToken()
        If t <> JsonTokenType.JSON_ARRAY_BEGIN Then
            ReadChildSeriesArray = False
            Exit Function
        End If
        '
        'Process each series in the array
        '
        i = 0
        Do
            '
            'Read the next token which should be either an id string or an object
            '
            PeekToken()
            If (t = JsonTokenType.JSON_ARRAY_END) Then
                'Read past the series object to the next series
                Exit Do
            ElseIf (t = JsonTokenType.JSON_STRING) Then
                'This series object is already incached and this array entry is just providing
                'the id of the refrerence series object. Read the series id.
                'Note: in normal categories request (verbose=false) the child series
                'are just represented by an array of ids.
                ReadToken()
                ' The default parentId of -999 fails this test, so bare ids only attach a parent
                ' when a real category id was passed. Series objects below always get parentId,
                ' including -999.
                If parentId >= 0 Then
                    'Get the existing series info object for this series
                    si = cachedSeriesInfo.Item(val)
                    If (si IsNot Nothing) Then
                        'This series is already cached so just add it to the array of ids.
                        si.parent = parentId
                    Else
                        'This should not happen because we are reading the child series objects first.
                        DebugBreak()
                    End If
                End If
                '
                'Next object is the series object. Read it and cache its info.
                '
            ElseIf (t = JsonTokenType.JSON_OBJECT_BEGIN) Then
                '
                'Read the series info. This skips past the series object
                '
                sid = Nothing
                Dim sinf As EiaSeriesInfo = New EiaSeriesInfo
                ' Child series are read with their data skipped, so only attributes and the
                ' summary in sinf are kept.
                If ReadSeries(sid, True, sinf) = False Then
                    ReadChildSeriesArray = False
                    Exit Function
                End If
                si = cachedSeriesInfo.Item(sid)
                If (si IsNot Nothing) Then
                    'This series is already cached (read from the child series array). Just add the parent id to it.
                    si.parent = parentId
                Else
                    'Add the new series to the cache
                    sinf.parent = parentId
                    cachedSeriesInfo.Add(sid, sinf)
                End If
            Else
                '
                'Unexpected token
                '
                ReadChildSeriesArray = False
                Exit Function
            End If
            i = i + 1
        Loop
        '
        'Read past the end of the observation collection
        '
        ReadToken()
        ' Consumes the ARRAY_END seen by the peek.
        ReadChildSeriesArray = True
        '
    End Function
    '
    '=================================================================
    Public Function GetRootCategory() As Integer

        Dim einfo As IDictionaryEnumerator
        Dim icat, icatLast, root As Integer
        Dim cinfo As EiaCategoryInfo = Nothing

        einfo = cachedCategoryInfo.GetEnumerator
        root = -1
        Do While einfo.MoveNext()
            icat = CInt(einfo.Key)
            cinfo = CType(einfo.Value, EiaCategoryInfo)
            ' The walk climbs parent links until it reaches a parent that is not cached. The last
            ' id reached is the root. The parent chains must not form a cycle, or this loop never
            ' ends. An empty cache returns -1.
            Do
                icatLast = icat
                icat = cinfo.parent
                cinfo = CType(cachedCategoryInfo.Item(icat), EiaCategoryInfo)
            Loop While Not (cinfo Is Nothing)
            ' Different roots only reach DebugBreak. The root of the last category enumerated is
            ' the one returned.
            If (root >= 0) And (icatLast <> root) Then
                DebugBreak()
            End If
            root = icatLast
        Loop
        GetRootCategory = root
    End Function

    Public Function GetCategoryState(ByVal categoryid As Integer) As Integer
        Dim cinfo As Object = cachedCategoryInfo.Item(categoryid)
        If cinfo Is Nothing Then
            ' The state is -1 when the category is not cached and 0 when it is a placeholder with
            ' a negative location (listed by a parent or a dataset route but not yet read). It is
            ' 1 once its own object has been read.
            GetCategoryState = -1   ' category is not cached
            Exit Function
        End If
        If cinfo.location >= 0 Then
            GetCategoryState = 1
        Else
            GetCategoryState = 0
        End If
    End Function
    '
    '=================================================================
    '
    Public Function GetCategoryDescription(ByVal categoryId As Integer) As String
        Dim cinfo As Object = cachedCategoryInfo.Item(categoryId)
        If cinfo Is Nothing Then
            GetCategoryDescription = Nothing
            Exit Function
        End If
        GetCategoryDescription = cinfo.description
    End Function
    '
    '================================================================
    '
    Public Function GetCategoryInfo(
        ByVal categoryid As Integer,
        ByRef parentId As Integer,
        ByRef description As String,
        ByRef categoryPath As String,
        ByRef childIds() As Integer,
        ByRef childDescriptions() As String,
        ByRef childSeriesNames() As String,
        ByRef childSeriesDescriptions() As String) As Boolean
        Dim cinfo As EiaCategoryInfo
        Dim ar As System.Collections.ArrayList
        Dim enu As System.Collections.IDictionaryEnumerator
        Dim icat, icatcount, isercount As Integer
        Dim sid As Object
        Dim sinfo As EiaSeriesInfo

        '
        cinfo = cachedCategoryInfo.Item(categoryid)
        If cinfo IsNot Nothing Then
            parentId = cinfo.parent
            description = cinfo.description
            '
            'Get the array of child ids. No dictionary to get this yet so do a
            'brute force search of the child variable
            '
            ar = New System.Collections.ArrayList
            '
            'Find the child category ids
            '
            enu = cachedCategoryInfo.GetEnumerator
            Do While enu.MoveNext
                cinfo = CType(enu.Value, EiaCategoryInfo)
                If (cinfo.parent = categoryid) Then
                    ar.Add(enu.Key)
                End If
            Loop
            '
            'Build the child info arrays
            '
            icatcount = ar.Count
            ReDim childIds(icatcount - 1)
            ReDim childDescriptions(icatcount - 1)
            icat = 0
            For Each sid In ar
                childIds(icat) = CInt(sid)
                cinfo = cachedCategoryInfo.Item(sid)
                childDescriptions(icat) = cinfo.description
                icat = icat + 1
            Next
            '
            'Add the series to the category
            '
            sinfo = Nothing
            ar = New System.Collections.ArrayList
            enu = cachedSeriesInfo.GetEnumerator

            Do While enu.MoveNext

                sinfo = CType(enu.Value, EiaSeriesInfo)
                If sinfo.parent = categoryid Then
                    ar.Add(enu.Key)
                End If
            Loop
            '
            'Build the series info arrays
            '
            isercount = ar.Count
            ReDim childSeriesNames(isercount - 1)
            ReDim childSeriesDescriptions(isercount - 1)
            icat = 0

            For Each sid In ar

                childSeriesNames(icat) = CStr(sid)
                sinfo = CType(cachedSeriesInfo.Item(sid), EiaSeriesInfo)
                childSeriesDescriptions(icat) = sinfo.description
                icat = icat + 1
            Next
            '
            'Get the category path
            '
            categoryPath = GetCategoryPath(categoryid, " > ")
            '
            GetCategoryInfo = True
        Else
            GetCategoryInfo = False
        End If
    End Function
    '
    '=================================================================
    '
    Public Function GetCategoryPath(ByVal categoryId As Integer, Optional ByVal delim As String = " > ") As String
        Dim cpath As String = Nothing
        Dim cinfo As EiaCategoryInfo = cachedCategoryInfo.Item(categoryId)
        ' The path is built leaf-last by prepending each ancestor. For Leaf -> Mid -> Root it
        ' gives "Root > Mid > Leaf". The walk stops at the first parent not in the cache, and it
        ' returns Nothing for an uncached id.
        Do While cinfo IsNot Nothing
            If (cpath Is Nothing) Then
                cpath = cinfo.description
            Else
                cpath = cinfo.description & delim & cpath
            End If
            cinfo = CType(cachedCategoryInfo.Item(cinfo.parent), EiaCategoryInfo)
        Loop
        GetCategoryPath = cpath
    End Function
    '
    '=================================================================
    '
    Public Function GetCategoryPathIds(ByVal categoryId As Integer) As String
        Dim cpath As String = Nothing
        Dim delim As String = "/"
        Dim cinfo As EiaCategoryInfo = cachedCategoryInfo.Item(categoryId)
        Do While cinfo IsNot Nothing
            If (cpath Is Nothing) Then
                ' Uses each category's id field rather than its key, joined with "/" root first.
                cpath = cinfo.id
            Else
                cpath = cinfo.id & delim & cpath
            End If
            cinfo = CType(cachedCategoryInfo.Item(cinfo.parent), EiaCategoryInfo)
        Loop
        GetCategoryPathIds = cpath
    End Function
    '
    '=================================================================
    '
    Public Sub GetCachedObjectCounts(ByRef seriesCount As Integer, ByRef categoryCount As Integer)
        seriesCount = cachedSeriesInfo.Count
        categoryCount = cachedCategoryInfo.Count
    End Sub

    '==========================================================================================
    '
    Public Function ReadManifest(ByVal searchCategoryId As Integer, ByRef searchDatasetUrl As String, ByRef searchDatasetModified As DateTime) As Boolean

        Dim s As Object, categoryId As String
        Dim datasetUrl As String = Nothing, datasetModified As DateTime = Nothing
        '
        searchDatasetUrl = Nothing
        PeekToken()
        If t <> JsonTokenType.JSON_OBJECT_BEGIN Then
            ReadManifest = False
            Exit Function
        End If
        ' The manifest must be an object with a "dataset" field whose value is an object of named
        ' entries. Each entry may carry category_id, accessURL and modified.
        If j.SkipToField("dataset") = False Then
            ReadManifest = False
            Exit Function
        End If
        '
        ReadToken()
        If t <> JsonTokenType.JSON_OBJECT_BEGIN Then
            ReadManifest = False
            Exit Function
        End If
        '
        Do

            ReadToken()
            If t = JsonTokenType.JSON_OBJECT_END Then

                Exit Do
            ElseIf t <> JsonTokenType.JSON_FIELDNAME Then
                Exit Do
            End If
            s = val

            ReadToken()
            If t <> JsonTokenType.JSON_OBJECT_BEGIN Then
                ReadManifest = False
                Exit Function
            End If
            ' categoryId is a String, so it holds "-1" here. The comparison with searchCategoryId
            ' below converts it to a number, so a non-numeric category_id throws
            ' InvalidCastException.
            categoryId = -1
            datasetUrl = Nothing
            Do
                ReadToken()
                If t = JsonTokenType.JSON_OBJECT_END Then
                    '
                    Exit Do
                ElseIf t <> JsonTokenType.JSON_FIELDNAME Then
                    Exit Do
                End If
                If val = "category_id" Then
                    ReadToken()
                    If t <> JsonTokenType.JSON_STRING Then Exit Do
                    categoryId = CStr(val)
                ElseIf val = "accessURL" Then
                    ReadToken()
                    If t <> JsonTokenType.JSON_STRING Then Exit Do
                    datasetUrl = CStr(val)
                    '
                ElseIf val = "modified" Then
                    ReadToken()
                    If t <> JsonTokenType.JSON_STRING Then Exit Do
                    datasetModified = CDate(val)
                Else
                    j.SkipValue()
                End If
            Loop
            ' When several entries match, the last one read wins. The function succeeds only if a
            ' non-empty URL was found.
            If categoryId = searchCategoryId Then
                searchDatasetUrl = datasetUrl
                searchDatasetModified = datasetModified
            End If
        Loop
        ReadManifest = (Len(searchDatasetUrl) > 0)
        '
    End Function
    '
    Public Function AddSearchCategory() As Boolean
        ' Key -2 is a fixed pseudo-category named "Search By" with parent -1. It is created only
        ' on the first call, and later calls change nothing.
        Dim cinfo As EiaCategoryInfo = cachedCategoryInfo.Item(-2)
        If (cinfo Is Nothing) Then
            cinfo = New EiaCategoryInfo
            cinfo.location = 0
            cinfo.parent = -1
            cinfo.description = "Search By"
            cinfo.notes = ""
            cachedCategoryInfo.Add(-2, cinfo)
            Dim ar As System.Collections.ArrayList
            ar = New System.Collections.ArrayList
            Dim enu As System.Collections.IDictionaryEnumerator = cachedCategoryInfo.GetEnumerator

            Do While enu.MoveNext
                cinfo = CType(enu.Value, EiaCategoryInfo)
                If (cinfo.parent = -2) Then

                    ar.Add(enu.Key)
                End If
            Loop
        End If
        Return True
    End Function

    ' this method will take a series search json result which should be blocks of up to 1000 entries
    ' NOTE: the maximum numbers of entries returned by a given api call is 490 entries
    ' this method should be called repeately until all the entries are enumerated for each search term
    '
    Public Function ParseSeriesByKeywordSearch(content() As Byte,
                                               ByVal rowsperpage As Integer,
                                               ByRef totalpages As Integer, ByRef totalResults As Integer) As Hashtable
        Dim RetHashTable As New Hashtable
        ' Every exception is caught here, including a rowsperpage of zero in the Mod below. The
        ' table returned then holds only the rows collected before the failure.
        Try
            Dim result As JObject
            ' Replies are read as UTF-8, so names and descriptions keep their non-ASCII text, as
            ' in every parser in this class.
            result = JObject.Parse(Encoding.UTF8.GetString(content))
            Dim totalcount = result("response")("numFound")
            Dim pagedata = result("response")("docs")
            Dim tot As Integer = Convert.ToInt32(totalcount.ToString())
            totalResults = tot
            ' totalpages is the zero-based index of the last page. For 1001 results at 490 rows it
            ' is 3 - 1 = 2, and for 980 results it is 2 - 1 = 1.
            If tot Mod rowsperpage > 0 Then
                totalpages = tot \ rowsperpage + 1
                totalpages = totalpages - 1
            Else
                totalpages = tot / rowsperpage
                totalpages = totalpages - 1
            End If

            If pagedata.Type = JTokenType.Array Then

                For Each row In pagedata
                    Dim nextSeries As EiaSeriesInfo
                    Dim seriesid As String = row("series_id").ToString
                    Dim seriesdesc As String = ""
                    Dim desc As JToken = row("name")
                    ' Only an array-valued name produces a description. Each line is followed by
                    ' one space, so the text ends with a trailing space. Any other name type
                    ' leaves the description empty.
                    If desc.Type = JTokenType.Array Then
                        For Each line In desc
                            seriesdesc &= CStr(line) & " "
                        Next
                    End If
                    If Not RetHashTable.ContainsKey(seriesid) Then
                        RetHashTable.Add(seriesid, seriesdesc)
                    End If
                    ' now add this series to our cached series info table
                    nextSeries = New EiaSeriesInfo()
                    nextSeries.description = seriesdesc

                    ' A search hit creates a series entry holding only a description. A series
                    ' already cached, for example from a category or bulk scan, keeps its existing
                    ' entry.
                    If Not cachedSeriesInfo.ContainsKey(seriesid) Then
                        cachedSeriesInfo.Add(seriesid, nextSeries)
                    End If
                Next
            End If


        Catch ex As Exception
            Dim msg = ex.Message
        End Try

        Return RetHashTable

    End Function

    Public Function ParseRouteInformationResponse(content() As Byte) As EiaRouteFilters
        Dim result As JObject
        Dim outobj As New EiaRouteFilters()
        If content Is Nothing Then
            ParseRouteInformationResponse = outobj
            Exit Function
        End If

        result = JObject.Parse(Encoding.UTF8.GetString(content))
        Dim freqList As New List(Of frequencyObject)
        Dim facetList As New List(Of facetObject)
        Dim dataFiltersList As New List(Of KeyValuePair(Of String, String))
        Dim freqarray = result("response")?("frequency")
        If freqarray IsNot Nothing AndAlso freqarray.Type = JTokenType.Array Then
            For Each row In freqarray
                Dim newobj As New frequencyObject
                ' id, description, query and format must all be present on every frequency row. A
                ' missing one makes ToString fail on Nothing and the exception reaches the caller.
                newobj.id = row("id").ToString
                newobj.description = row("description").ToString
                newobj.query = row("query").ToString
                newobj.format = row("format").ToString
                freqList.Add(newobj)
            Next
        End If

        Dim facetarray = result("response")?("facets")
        If facetarray IsNot Nothing AndAlso facetarray.Type = JTokenType.Array Then
            For Each row In facetarray
                Dim newobj As New facetObject
                newobj.id = row("id").ToString
                newobj.description = row("description").ToString
                facetList.Add(newobj)
            Next
        End If

        Dim dataarray = result("response")?("data")

        If dataarray IsNot Nothing AndAlso dataarray.Count > 0 Then
            If dataarray.Type = JTokenType.Object Then
                For Each prop As JProperty In dataarray
                    Dim pname As String = prop.Name
                    Dim dataalias As String = ""
                    Dim dataunit As String = ""
                    ' For each data column, the alias is preferred over the units as the display
                    ' text. An array-valued entry uses its own name as the text, and entries of
                    ' any other type are left out.
                    If prop.Value.Type = JTokenType.Object Then
                        For Each subprop As JProperty In prop.Value
                            If subprop.Name = "alias" Then
                                dataalias = subprop.Value.ToString
                            ElseIf subprop.Name = "units" Then
                                dataunit = subprop.Value.ToString
                            End If
                        Next
                        If dataalias.Length > 0 Then
                            dataFiltersList.Add(New KeyValuePair(Of String, String)(pname, dataalias))
                        Else
                            dataFiltersList.Add(New KeyValuePair(Of String, String)(pname, dataunit))
                        End If
                    ElseIf prop.Value.Type = JTokenType.Array Then
                        dataFiltersList.Add(New KeyValuePair(Of String, String)(pname, pname))
                    End If
                Next
            End If
        End If

        outobj.frequencyList = freqList
        outobj.facetList = facetList
        outobj.dataFiltersList = dataFiltersList
        ParseRouteInformationResponse = outobj

    End Function

    'Common handler for the v2 api error response structure
    Dim msLastAPIVersion As String
    Dim msLastAPIError As String
    Dim msLastAPIErrorCode As String
    Private Function HasAPIError(ByRef robj As JObject) As Boolean
        msLastAPIVersion = ""
        msLastAPIError = ""
        msLastAPIErrorCode = ""
        ' A Nothing reply counts as an error with code "-1". Otherwise any "error" or "code" field
        ' present marks the reply as an error. All three fields are reset first, so FormatAPIError
        ' always reflects the most recent check.
        If (robj Is Nothing) Then
            msLastAPIError = "<missing response>"
            msLastAPIErrorCode = "-1"
            Return True
        End If
        If (robj.ContainsKey("apiVersion")) Then
            msLastAPIVersion = robj("apiVersion").ToString()
        End If
        If (robj.ContainsKey("error")) Then
            msLastAPIError = robj("error").ToString()
        End If
        If (robj.ContainsKey("code")) Then
            msLastAPIErrorCode = robj("code").ToString()
        End If
        If ((msLastAPIError.Length > 0) OrElse (msLastAPIErrorCode.Length > 0)) Then
            Return True
        Else
            Return False
        End If
    End Function
    Private Function FormatAPIError(ByVal vsPrefix As String, Optional ByVal vsSuffix As String = "") As String
        Dim vsMsg As String = vsPrefix & ": " & msLastAPIError & " [" & msLastAPIErrorCode & "]"
        If (vsSuffix.Length > 0) Then
            vsMsg = vsMsg & " " & vsSuffix
        End If
        Return vsMsg
    End Function
    Private Function HandleError(ByVal vsMsg As String, Optional ByVal msgStyle As MsgBoxStyle = MsgBoxStyle.Critical) As MsgBoxResult
        Dim SaveCursor As Cursor = Nothing
        ' The parent's cursor is switched to the default for the modal box and restored
        ' afterwards, so a wait cursor does not hide the pointer while the message is shown.
        ' MsgBox blocks the calling thread until it is dismissed.
        If (Not (mfrmParent) Is Nothing) Then
            SaveCursor = mfrmParent.Cursor
            mfrmParent.Cursor = Cursors.Default
        End If
        Dim ret As MsgBoxResult = MsgBox(vsMsg, msgStyle, "Error")
        If (Not (mfrmParent) Is Nothing) AndAlso (Not (SaveCursor) Is Nothing) Then
            mfrmParent.Cursor = SaveCursor
        End If
        Return ret
    End Function
    Private Function HasKeyPath(ByRef robj As JObject, ByVal vsKeyPath As String, Optional ByVal delim As String = "\") As Boolean
        If (robj Is Nothing) Then
            Return False
        End If
        If (vsKeyPath.Length = 0) Then
            Return True
        End If
        ' The path is split on delim, for example "response\routes" -> response, routes. Every
        ' step must be an object that contains the next key, while the final value may be of any
        ' type. An empty path counts as present.
        Dim tvars() As String = Split(vsKeyPath, delim)
        Dim jtok As JToken = robj
        For Each key As String In tvars
            If (jtok.Type <> JTokenType.Object) Then
                Return False
            End If
            Dim jobj As JObject = CType(jtok, JObject)
            If (Not (jobj.ContainsKey(key))) Then
                Return False
            End If
            jtok = jobj(key)
        Next
        Return True
    End Function

    Public Function ParseRoutesResponse(content() As Byte) As Hashtable
        Dim RetHashTable As New Hashtable
        ' lastStep marks how far parsing got and is quoted in the catch-all message, so a failure
        ' report names the step that threw.
        Dim lastStep As String = "init"
        If content Is Nothing Then
            HandleError("Route selection was passed in an empty value.")
            ParseRoutesResponse = RetHashTable
            Exit Function
        End If
        Try
            lastStep = "a"
            Dim msg As String = Encoding.UTF8.GetString(content)
            lastStep = "b"
            Dim result As JObject = JObject.Parse(msg)
            lastStep = "c"
            If (HasAPIError(result)) Then
                HandleError(FormatAPIError("Route selection returned an unexpected error"))
                ParseRoutesResponse = RetHashTable
                Exit Function
            End If
            lastStep = "c2"
            'Check if this is a root node (i.e. categoryId=0).
            'Code below currently assumes you have passed in a specific route path.
            'If this is the root node, then do not throw the 'no routes found',
            'if the node is probably not going to have a set of routes under it.
            'Most likely it had frequucy, or datatype, or data send back, by mistake.
            Dim lHasResponseElems As Boolean = (HasKeyPath(result, "response\frequency", "\") OrElse HasKeyPath(result, "response\facets", "\") OrElse HasKeyPath(result, "response\data", "\"))
            '
            lastStep = "d"
            If Not HasKeyPath(result, "response\routes", "\") Then
                If Not (lHasResponseElems) Then
                    HandleError("Routes array could not be found in response.")
                End If
                ParseRoutesResponse = RetHashTable
                Exit Function
            End If
            lastStep = "e"
            Dim routetmp As JToken = result("response")("routes")
            If (routetmp Is Nothing) Then
                If Not (lHasResponseElems) Then
                    HandleError("Routes array could not be found in response (2).")
                End If
                ParseRoutesResponse = RetHashTable
                Exit Function
            End If
            lastStep = "f"
            If ((routetmp.Type <> JTokenType.Array)) Then
                HandleError("Routes group was not the expected type.")
                ParseRoutesResponse = RetHashTable
                Exit Function
            End If
            lastStep = "g0"
            For Each row In routetmp
                lastStep = "g1"
                If (row.Type <> JTokenType.Object) Then
                    HandleError("Routes element was not the expected type.")
                    ParseRoutesResponse = RetHashTable
                    Exit Function
                End If
                lastStep = "g2"
                Dim robj As JObject = CType(row, JObject)
                If (Not (robj.ContainsKey("id"))) Then
                    HandleError("Route element id is missing.")
                    ParseRoutesResponse = RetHashTable
                    Exit Function
                End If
                lastStep = "g3"
                Dim rid As String = robj("id").ToString
                lastStep = "g4"
                ' When a route id repeats, the first occurrence is kept. A missing or empty name
                ' falls back to the id, and a missing or empty description falls back to the name.
                If (Not (RetHashTable.ContainsKey(rid))) Then
                    lastStep = "g5"
                    Dim rname As String = ""
                    If (robj.ContainsKey("name")) Then
                        rname = robj("name").ToString()
                    End If
                    If (rname.Length = 0) Then
                        rname = rid
                    End If
                    lastStep = "g6"
                    Dim rdesc As String = ""
                    If (robj.ContainsKey("description")) Then
                        rdesc = robj("description").ToString()
                    End If
                    If (rdesc.Length = 0) Then
                        rdesc = rname
                    End If
                    lastStep = "g7"
                    Dim newrouteinfo As EiaRouteInfo = New EiaRouteInfo()
                    newrouteinfo.id = rid
                    newrouteinfo.name = rname
                    newrouteinfo.description = rdesc
                    lastStep = "g8"
                    RetHashTable.Add(rid, newrouteinfo)
                End If
            Next
            lastStep = "end"
        Catch ex As Exception
            HandleError("Route parser (" & lastStep & ") encountered unexpected error: " & ex.Message)
        End Try
        Return RetHashTable
    End Function

    Public Function ParseDatasetsResponse(content() As Byte, categoryId As Integer) As Boolean

        Try
            Dim parentId As Integer = -1, childDescription As String = Nothing
            Dim result As JObject = JObject.Parse(Encoding.UTF8.GetString(content))
            Dim datasetsarray As JToken = result("response")("routes")
            If datasetsarray IsNot Nothing AndAlso datasetsarray.Count > 0 Then
                If datasetsarray.Type = JTokenType.Array Then
                    Dim cinfo As EiaCategoryInfo = cachedCategoryInfo.Item(categoryId)
                    If (cinfo Is Nothing) Then
                        cinfo = New EiaCategoryInfo
                        cinfo.location = 0
                        cinfo.parent = -1
                        cinfo.description = "EIA Data Sets"
                        cachedCategoryInfo.Add(categoryId, cinfo)
                    End If
                    Dim index As Integer = 0
                    For Each row In datasetsarray
                        Dim tid As String = row("id").ToString()
                        Dim tdescription As String = ""
                        If (Not (row("description") Is Nothing)) Then
                            tdescription = row("description").ToString()
                        End If
                        Dim tname As JToken = row("name")
                        'Array hier
                        ' need to check or create parent of array category
                        ' A route's id is its parent's times 100 plus its place, so the routes of
                        ' different parents never share an id (up to 100 routes a level).
                        Dim newid As Integer = categoryId * 100 + index
                        Dim tcinfo As EiaCategoryInfo = cachedCategoryInfo.Item(newid)
                        If (tcinfo Is Nothing) Then
                            tcinfo = New EiaCategoryInfo
                            tcinfo.location = -1
                            tcinfo.parent = categoryId
                            tcinfo.description = CStr(tname)
                            tcinfo.notes = tdescription
                            tcinfo.id = tid
                            cachedCategoryInfo.Add(newid, tcinfo)
                        Else
                            tcinfo.notes = tdescription
                            If (tcinfo.location < 0) Then
                                tcinfo.location = 0
                            End If
                            If (Not (parentId = tcinfo.parent)) Or (childDescription <> tcinfo.description) Then
                                DebugBreak()
                            End If
                        End If
                        index = index + 1
                    Next
                End If
            Else
                Dim results As JToken = result("response")
            End If
        Catch ex As Exception
            Dim msg = ex.Message
            ParseDatasetsResponse = False
            Exit Function
        End Try
        lastCategoryId = categoryId
        ParseDatasetsResponse = True
    End Function

    Public Function GetV1SeriesIdToV2(seriesId As String, apiKey As String, ByRef attr As Object) As Hashtable
        Dim content() As Byte = Nothing

        ' The series id is upper-cased and the rows are requested newest period first.
        ' ParseDataAttributesResponse orders start and end by date, so the sort direction does not
        ' change those attributes.
        Dim datarequesturl As String = "https://api.eia.gov/v2/seriesid/" & StrConv(seriesId, VbStrConv.Uppercase) & "?api_key=" & apiKey & "&sort[0][column]=period&sort[0][direction]=desc"
        Dim attributesHT As New Hashtable()
        If FetchUrl(datarequesturl, content) Then
            ' attributesHT is empty here, so ParseDataAttributesResponse replaces it through ByRef
            ' with the attributes it collects, and that table is what is returned.
            ParseDataAttributesResponse(content, attributesHT, attr)
        End If
        Return attributesHT
    End Function

    'Adding attributes for CACHEing seriesId data during series route requests
    Public Function ParseDataAttributesResponse(content() As Byte, ByRef attributesFromIdHT As Hashtable, ByRef attr As Object) As Boolean
        Dim outobj As New EiaRouteFilters()
        Dim seriesAttributeInfo As New Hashtable
        If content Is Nothing Then
            ParseDataAttributesResponse = False
            Exit Function
        End If

        Dim result As JObject = JObject.Parse(Encoding.UTF8.GetString(content))
        Dim dataarray As JToken = result("response")?("data")
        Dim dataType As String = attributesFromIdHT.Item("datatype")

        If dataarray IsNot Nothing AndAlso dataarray.Count > 0 Then
            If dataarray.Type = JTokenType.Array Then
                For Each prop As JProperty In dataarray(0)
                    Dim pname As String = prop.Name
                    ' A data column named "type" is stored as "eia-type". The route's own "type"
                    ' key is the one left out in the merge below, so the two never share a name.
                    If pname.Equals("type") Then
                        pname = "eia-type"
                    End If

                    ' The period column and the value column named by "datatype" are left out, so
                    ' only descriptive columns from the first row become attributes.
                    If Not pname.Equals("period") And Not pname.Equals(dataType) Then
                        seriesAttributeInfo.Add(pname, prop.Value.ToString)
                    End If
                Next

                Dim freq As String = ""
                If attributesFromIdHT IsNot Nothing Then
                    freq = attributesFromIdHT.Item("freq")
                End If
                If freq Is Nothing Then
                    freq = result("response")("frequency")
                    seriesAttributeInfo.Add("freq", freq.ToString)
                End If

                Dim period As String = dataarray(0)("period").ToString
                If freq.IndexOf("quarter", 0, StringComparison.CurrentCultureIgnoreCase) > -1 Then
                    ' Quarterly periods lose their dash, for example "2017-Q3" -> "2017Q3", which
                    ' is the form myCDate accepts.
                    period = period.Replace("-", "")
                End If

                ' "local-hourly" must be tested before "hourly" because it contains that word.
                ' Minutes and seconds are inserted after the hour and the trailing offset is kept,
                ' so "2017-03-15T05-07" -> "2017-03-15T05:00:00-07", which AdjustToUniversal turns
                ' into "2017-03-15 12:00".
                If freq.IndexOf("local-hourly", 0, StringComparison.CurrentCultureIgnoreCase) > -1 Then
                    Dim dateformat As System.Globalization.CultureInfo = System.Globalization.CultureInfo.CreateSpecificCulture("en-US")
                    Dim dtstyle As System.Globalization.DateTimeStyles = System.Globalization.DateTimeStyles.AdjustToUniversal

                    Dim tempdate As Date
                    Dim dateVal = period.Substring(0, period.IndexOf("T") + 3) & ":00:00" & period.Substring(period.IndexOf("T") + 3)
                    Date.TryParse(dateVal, dateformat, dtstyle, tempdate)
                    period = tempdate.ToString("yyyy-MM-dd HH:mm")
                ElseIf freq.IndexOf("hourly", 0, StringComparison.CurrentCultureIgnoreCase) > -1 Then
                    ' We also need to handle the case where non-local-hourly has the timezone hour off of UTC.
                    ' In this case requesting with UTC-00:00 timezone is not necessary.
                    Dim tempdate As Date
                    ' Plain hourly periods drop everything after the hour and are read as given,
                    ' for example "2017-03-15T05Z" -> "2017-03-15 05:00". A TryParse failure
                    ' leaves tempdate at Date.MinValue, so the period becomes "0001-01-01 00:00".
                    Date.TryParse(period.Substring(0, period.IndexOf("T") + 3) & ":00:00", tempdate)
                    period = tempdate.ToString("yyyy-MM-dd HH:mm")
                End If


                ' start and end are only set when there are at least two rows. They are ordered by
                ' date with myCDate, so either response sort order yields start <= end.
                If dataarray.Count > 1 Then
                    Dim endperiod As String = dataarray(dataarray.Count - 1)("period").ToString
                    If freq.IndexOf("quarter", 0, StringComparison.CurrentCultureIgnoreCase) > -1 Then
                        endperiod = endperiod.Replace("-", "")
                    End If

                    If freq.IndexOf("local-hourly", 0, StringComparison.CurrentCultureIgnoreCase) > -1 Then
                        Dim dateformat As System.Globalization.CultureInfo = System.Globalization.CultureInfo.CreateSpecificCulture("en-US")
                        Dim dtstyle As System.Globalization.DateTimeStyles = System.Globalization.DateTimeStyles.AdjustToUniversal

                        Dim tempdate As Date
                        Dim dateVal = endperiod.Substring(0, endperiod.IndexOf("T") + 3) & ":00:00" & endperiod.Substring(endperiod.IndexOf("T") + 3)
                        Date.TryParse(dateVal, dateformat, dtstyle, tempdate)
                        endperiod = tempdate.ToString("yyyy-MM-dd HH:mm")
                    ElseIf freq.IndexOf("hourly", 0, StringComparison.CurrentCultureIgnoreCase) > -1 Then
                        ' We also need to handle the case where non-local-hourly has the timezone hour off of UTC.
                        ' In this case requesting with UTC-00:00 timezone is not necessary.
                        Dim tempdate As Date
                        Date.TryParse(endperiod.Substring(0, endperiod.IndexOf("T") + 3) & ":00:00", tempdate)
                        endperiod = tempdate.ToString("yyyy-MM-dd HH:mm")
                    End If

                    Dim frompd As Date = myCDate(period)
                    Dim topd As Date = myCDate(endperiod)
                    If (frompd <= topd) Then
                        seriesAttributeInfo.Add("start", period)
                        seriesAttributeInfo.Add("end", endperiod)
                    Else
                        seriesAttributeInfo.Add("start", endperiod)
                        seriesAttributeInfo.Add("end", period)
                    End If
                End If
            End If
        End If

        'sets or creates a hashtable "seriesAttributeInfo" that has the list of attributes for this seriesId request
        ' the start and end dates are taken from the
        ' first and last entries in the data returned back for this series id
        If attributesFromIdHT.Count = 0 Then
            attributesFromIdHT = seriesAttributeInfo
        End If
        'add the attributes known from the route that are not already present
        For Each routeQuery As DictionaryEntry In attributesFromIdHT
            If Not seriesAttributeInfo.ContainsKey(routeQuery.Key) Then
                If Not routeQuery.Key.ToString().Equals("type") Then
                    seriesAttributeInfo.Add(routeQuery.Key.ToString(), routeQuery.Value.ToString())
                End If
            End If
        Next

        If seriesAttributeInfo.ContainsKey("freq") Then
            Dim tfreq As String = seriesAttributeInfo.Item("freq")
            ' The long hourly names are mapped to "H" only here, after every check above has used
            ' them.
            If tfreq.Equals("hourly") Or tfreq.Equals("local-hourly") Then
                seriesAttributeInfo.Item("freq") = "H"
            End If
        End If

        ' True is returned when at least one attribute was collected, and attr is then rewritten.
        ' Otherwise, as for an error reply to an unknown series id, attr keeps what the caller
        ' passed and False is returned.
        If seriesAttributeInfo IsNot Nothing And seriesAttributeInfo.Count > 0 Then
            ConvertHT_2_ObjectArray(attr, seriesAttributeInfo)
            ParseDataAttributesResponse = True
        Else
            ParseDataAttributesResponse = False
        End If
    End Function

    Public Function ParseRouteMetadata(content() As Byte, freqobj As frequencyObject, datatypeids As List(Of String), ByRef apiResultCount As Integer) As DataTable

        Dim routeMetaAttributeInfo As New Hashtable

        If content Is Nothing Then
            ParseRouteMetadata = Nothing
            Exit Function
        End If

        Dim dataTableColumns As New List(Of String)
        Dim result As JObject = JObject.Parse(Encoding.UTF8.GetString(content))
        ' response.total is the full match count reported by the API, which can exceed the number
        ' of rows in this reply.
        apiResultCount = result("response")("total")
        Dim dataarray As JToken = result("response")("data")
        Dim dataObj As JToken = result("request")("params")("data")

        If dataarray IsNot Nothing And dataarray.Count > 0 Then
            If dataarray.Type = JTokenType.Array Then
                For Each prop As JProperty In dataarray(0)
                    Dim pname As String = prop.Name
                    Dim isDataType As Boolean = datatypeids.Contains(pname)

                    'if prop string does not already exist in key, add it
                    ' removing pname = "period" for now to see if wee cant handle of dropping teh date
                    ' onto the columns (i.e. instead of failing the entire cal
                    If Not pname.Equals("period") And Not isDataType And Not pname.Contains("-units") Then
                        dataTableColumns.Add(pname)
                    End If
                Next
            End If
        End If

        Dim tempDataTable As New DataTable("Results")
        'dataTableColumns contains the list of properties (attributes) of the route data.
        ' If there are property to remove (i.e. combine "-unit" property having same start as existing property, then is can be done here)

        tempDataTable.Columns.Add("DataType")
        tempDataTable.Columns.Add("Freq")

        For Each column In dataTableColumns
            tempDataTable.Columns.Add(New DataColumn(column))
        Next

        If dataObj IsNot Nothing And dataObj.Count > 0 Then
            If dataObj.Type = JTokenType.Array Then

                ' One table row is produced for every pair of requested data type and data row.
                ' For example, 2 data types and 50 rows give 100 rows, each tagged with its
                ' DataType and the frequency id.
                For Each datatype As String In dataObj

                    If dataarray IsNot Nothing And dataarray.Count > 0 Then
                        If dataarray.Type = JTokenType.Array Then

                            For Each row In dataarray
                                Dim lrow As DataRow = tempDataTable.NewRow()
                                For Each column In dataTableColumns
                                    lrow(column) = row(column).ToString()
                                Next
                                lrow("Freq") = freqobj.id
                                lrow("DataType") = datatype
                                tempDataTable.Rows.Add(lrow)
                            Next
                        End If
                    End If
                Next
            End If
        End If

        ParseRouteMetadata = tempDataTable
    End Function

    'Converts a hashtable of attributes into a two-column object array
    Public Sub ConvertHT_2_ObjectArray(ByRef attr As Object, seriesAttributeInfo As Hashtable)

        'convert hashtable to a c compatible object
        Dim numAttributes As Integer = seriesAttributeInfo.Count
        Dim currAttIndex As Integer = 0
        ' The array has one row per entry, with the name in column 0 and the value in column 1.
        ' Rows follow Hashtable enumeration order, not the order the attributes were added. An
        ' empty table gives zero rows.
        ReDim attr(numAttributes - 1, 1)
        For Each att As DictionaryEntry In seriesAttributeInfo
            Dim key As String = att.Key
            Dim val As String = att.Value
            attr(currAttIndex, 0) = key
            attr(currAttIndex, 1) = val
            currAttIndex += 1
        Next
    End Sub

    Public Function ParseDataResponse(content() As Byte, attributesFromIdHT As Hashtable, ByRef vals As Object, ByRef ids As Object, ByRef attr As Object) As Boolean
        Dim outobj As New EiaRouteFilters()
        If content Is Nothing Then
            ParseDataResponse = False
            Exit Function
        End If
        '
        ParseDataAttributesResponse(content, attributesFromIdHT, attr)
        Dim result As JObject = JObject.Parse(Encoding.UTF8.GetString(content))

        Dim dataarray As JToken = result("response")?("data")
        ' A reply without data, such as an error reply, has nothing to read.
        If dataarray Is Nothing Then
            ParseDataResponse = False
            Exit Function
        End If
        Dim index As Integer = 0
        Dim dataType As String = attributesFromIdHT.Item("datatype")
        Dim freq As String = attributesFromIdHT.Item("freq")


        ' ids and vals are parallel arrays in response order, one slot per data row.
        ids = New Object(dataarray.Count - 1) {}
        vals = New Object(dataarray.Count - 1) {}
        If freq Is Nothing Then
            freq = result("response")("frequency")
        End If
        If dataType Is Nothing Then
            ' With no datatype supplied, the first data column named in the request's params is
            ' used as the value column.
            dataType = result("request")("params")("data")(0).ToString()
        End If

        If dataarray IsNot Nothing And dataarray.Count > 0 Then
            If dataarray.Type = JTokenType.Array Then
                For Each row In dataarray
                    Dim pname As String = row("period").ToString()
                    Dim pvalue As String = row(dataType).ToString()
                    If freq.IndexOf("quarter", 0, StringComparison.CurrentCultureIgnoreCase) > -1 Then
                        pname = pname.Replace("-", "")
                    End If
                    If freq.IndexOf("local-hourly", 0, StringComparison.CurrentCultureIgnoreCase) > -1 Then
                        Dim dateformat As System.Globalization.CultureInfo = System.Globalization.CultureInfo.CreateSpecificCulture("en-US")
                        Dim dtstyle As System.Globalization.DateTimeStyles = System.Globalization.DateTimeStyles.AdjustToUniversal

                        Dim tempdate As Date
                        Dim dateVal = pname.Substring(0, pname.IndexOf("T") + 3) & ":00:00" & pname.Substring(pname.IndexOf("T") + 3)
                        Date.TryParse(dateVal, dateformat, dtstyle, tempdate)
                        pname = tempdate.ToString("yyyy-MM-dd HH:mm")
                    ElseIf freq.IndexOf("hourly", 0, StringComparison.CurrentCultureIgnoreCase) > -1 Then
                        ' We also need to handle the case where non-local-hourly has the timezone hour off of UTC.
                        ' In this case requesting with UTC-00:00 timezone is not necessary.
                        Dim tempdate As Date
                        Date.TryParse(pname.Substring(0, pname.IndexOf("T") + 3) & ":00:00", tempdate)
                        pname = tempdate.ToString("yyyy-MM-dd HH:mm")
                    End If


                    ids(index) = pname
                    ' Numeric text becomes a Double and "NA" becomes NaN. Any other text is stored
                    ' as the string itself, so vals can hold mixed types. IsNumeric follows the
                    ' current culture.
                    If (IsNumeric(pvalue)) Then
                        vals(index) = CDbl(pvalue)
                    ElseIf pvalue.Equals("NA") Then
                        vals(index) = Double.NaN
                    Else
                        vals(index) = pvalue
                    End If
                    index += 1
                Next
            End If
        Else
            ' An empty data array returns False, with ids and vals already allocated at zero
            ' length.
            ParseDataResponse = False
            Exit Function
        End If

        ParseDataResponse = True
    End Function

    Public Function FetchUrl(url As String, ByRef content() As Byte, Optional requireJsonContentType As Boolean = True) As Boolean
        Dim retrycount As Integer = 1
        If URLCache.ContainsKey(url) Then
            Dim tobj As URLCacheElem = CType(URLCache(url), URLCacheElem)
            ' A cached reply is reused for up to 60 whole seconds as counted by DateDiff. An older
            ' entry is removed here so that the successful fetch below can Add the same key
            ' without a duplicate-key exception.
            If (DateDiff(DateInterval.Second, tobj.createts, Now()) <= 60) Then
                ' On a cache hit the same array object held in the cache is returned, so a caller
                ' that writes into content also changes the cached copy.
                content = tobj.content
                FetchUrl = True
                Exit Function
            End If
            URLCache.Remove(url)
        End If
        Do
            Try
                ' SecurityProtocol is process-wide. OR-ing in TLS 1.1 and 1.2 keeps whatever
                ' protocols were already enabled and affects every later request in the process,
                ' not only this one.
                ServicePointManager.SecurityProtocol = ServicePointManager.SecurityProtocol Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls12

                Dim request = CType(WebRequest.Create(url), HttpWebRequest)
                Dim istrm As Stream = request.GetResponse().GetResponseStream()
                Dim header = CType(request.GetResponse(), HttpWebResponse).Headers
                Dim filesize As Long = request.GetResponse().ContentLength
                If (filesize >= 0) Then
                    ReDim content(filesize - 1)
                    Dim nread As Integer = 0
                    Do While (nread < filesize)
                        Dim nlast As Integer = istrm.Read(content, nread, filesize - nread)
                        ' A stream that ends before Content-Length bytes have arrived returns
                        ' False, and the partial content is not cached.
                        If (nlast = 0) Then
                            istrm.Close()
                            FetchUrl = False
                            Exit Function
                        End If
                        nread = nread + nlast
                    Loop
                Else
                    ' With no Content-Length the buffer starts at 4000 bytes and doubles each time
                    ' it fills, then is trimmed to the bytes read. For a 9000-byte body it grows
                    ' 4000 -> 8000 -> 16000 and is trimmed to 9000. An empty body gives a
                    ' zero-length array.
                    filesize = 4000
                    ReDim content(filesize - 1)
                    Dim nread As Integer = 0
                    Do While (nread < filesize)
                        Dim nlast As Integer = istrm.Read(content, nread, filesize - nread)
                        If (nlast = 0) Then
                            Exit Do
                        End If
                        nread = nread + nlast
                        If nread = filesize Then
                            ReDim Preserve content(filesize * 2 - 1)
                            filesize *= 2
                        End If
                    Loop
                    ReDim Preserve content(nread - 1)
                End If
                ' Closing the reply frees its connection; unclosed replies use up the connection limit.
                istrm.Close()
                URLCache.Add(url, New URLCacheElem(content))
                FetchUrl = True
            Catch ex As WebException
                ' Only rate-limit replies are retried. retrycount goes to 2 and then 3, giving
                ' waits of 5000 and 10000 ms, so there are at most three attempts and 15 seconds
                ' of waiting. A fourth refusal, and any other WebException, shows a message box
                ' and returns False.
                If (ex.Status = WebExceptionStatus.ProtocolError) AndAlso (ex.Message.Contains("Too Many Requests")) Then
                    retrycount += 1
                    If (retrycount <= 3) Then
                        System.Threading.Thread.Sleep(5000 * (retrycount - 1))
                        Continue Do
                    End If
                End If
                HandleError("Encountered unexpected error:" & ex.Message)
                FetchUrl = False
                Exit Function
            End Try
            Exit Function
        Loop While retrycount <= 3
        content = Nothing
        FetchUrl = False
    End Function

    Public Function ParseFacetInformation(content() As Byte) As List(Of facetItem)
        Dim retobj As New List(Of facetItem)

        If content Is Nothing Then
            ParseFacetInformation = retobj
            Exit Function
        End If

        Dim result As JObject = JObject.Parse(Encoding.UTF8.GetString(content))
        Dim facetarray As JToken = result("response")("facets")

        ' id is required on every facet, while name is optional and stays unset when absent.
        If facetarray IsNot Nothing AndAlso facetarray.Type = JTokenType.Array Then
            For Each row In facetarray
                Dim newobj As New facetItem
                newobj.id = row("id").ToString
                If (Not row("name") Is Nothing) Then
                    newobj.name = row("name").ToString()
                End If
                retobj.Add(newobj)
            Next
        End If
        ParseFacetInformation = retobj

    End Function
    Public Shared Function myCStr(ByVal vObj As Object) As String
        myCStr = ""
        ' Nothing, DBNull and values CStr cannot convert all give an empty string, never an
        ' exception.
        If (vObj Is Nothing) Then
        ElseIf (vObj Is System.DBNull.Value) Then
        Else
            Try
                myCStr = CStr(vObj)
            Catch
                myCStr = ""
            End Try
        End If
    End Function
    Public Shared Function myCDate(ByRef rObj As Object) As Date
        ' A four-digit number is read as the first day of that year, for example "2017" ->
        ' 2017-01-01. rObj must be a non-null string, because Length is resolved late-bound.
        If (rObj.Length = 4) AndAlso IsNumeric(rObj) Then
            myCDate = New Date(CInt(rObj), 1, 1, 0, 0, 0)
        Else
            Try
                myCDate = Date.Parse(CStr(rObj))
            Catch ex As Exception
                Dim myhandled As Boolean = False
                Dim pstr As String = UCase(myCStr(rObj))
                ' After Date.Parse fails, only "YYYYQn" with n from 1 to 4 is accepted, matched
                ' case-insensitively and mapped to the quarter's first day, for example "2017q3"
                ' -> 2017-07-01. Anything else rethrows the Date.Parse exception.
                If (pstr.Length = 6) Then
                    If ((pstr.IndexOf("Q") = 4)) Then
                        Dim byr As String = Left(pstr, 4)
                        Dim bqtr As String = Right(pstr, 1)
                        Dim bdt As String = ""
                        If (IsNumeric(byr) AndAlso IsNumeric(bqtr)) Then
                            myhandled = True
                            Select Case bqtr
                                Case "1"
                                    bdt = "-01-01"
                                Case "2"
                                    bdt = "-04-01"
                                Case "3"
                                    bdt = "-07-01"
                                Case "4"
                                    bdt = "-10-01"
                                Case Else
                                    myhandled = False
                            End Select
                        End If
                        If (myhandled) Then
                            byr &= bdt
                            myCDate = Date.Parse(byr)
                            ' intentiional exit here
                            Exit Function
                        End If
                    End If
                End If
                Throw ex
            End Try
        End If

    End Function
End Class

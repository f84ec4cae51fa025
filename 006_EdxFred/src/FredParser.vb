Imports EViewsEdx

Public Class FredParser
    ' State of the parser
    ' -------------------
    Private j As JsonReader
    Private t As JsonTokenType
    Private val As Object = Nothing
    Public lastObjectType As String = Nothing
    Public lastErrorMessage As String = Nothing

    ' Buffer for caching attributes of the most recently-read series
    ' --------------------------------------------------------------
    Private cachedSeriesId As String = Nothing
    ''' <summary>
    ''' Sizes and counts start at -1: the buffers are allocated on first use, and a count of -1
    ''' means no complete series has been read.
    ''' </summary>
    Private seriesAttributeBufferSize As Integer = -1       ' allocated length of arrays below
    Private seriesAttributeBufferNames() As String          ' atribute name, initially as assigned by Fred and later cleaned
    Private seriesAttributeBufferVals() As Object           ' variant value being read from json file
    Private seriesAttributeBufferCount As Integer = -1      ' number of values in arrays above

    ' Buffer for caching observations of the most recently-read series
    ' ----------------------------------------------------------------
    Private seriesObsBufferSize As Integer = -1             ' allocated array length
    Private seriesObsBufferIds() As String                  ' date of each observation (in yyyy-mm-dd format)
    Private seriesObsBufferVals() As Double                 ' observation value (converted to double)
    Private seriesObsBufferCount As Integer = -1            ' number of observations in arrays above

    ' Buffer for holding the most recently-read FRED category or source
    ' --------------------------------------------------------------------
    Public lastCategoryId As Integer
    ''' <summary>
    ''' Category ids, source ids plus 100000000 and release ids plus 200000000 all share this table.
    ''' </summary>
    Private cachedCategoryInfo As Hashtable = Nothing       ' table of FredCategoryInfo objects, keyed by category number

    ' Buffer for holding FRED series meta-data
    ' ----------------------------------------
    Private cachedSeriesInfo As Hashtable = Nothing         ' table of FredSeriesInfo objects, keyed by series id

    ' Tables for holding FRED tags
    ' ----------------------------
    Private Shared TagGroupTable As ArrayList = Nothing     ' array of FredTagGroupInfo objects
    ''' <summary>
    ''' Both tag tables are Shared, so every parser instance sees and extends the same tags.
    ''' InitializeTagGroupTable creates both together.
    ''' </summary>
    Private Shared TagTable As Hashtable = Nothing          ' table of FredTagInfo objects with key=id

    ''' <summary>
    ''' Has no body, so calling it never changes control flow. A breakpoint placed here stops on
    ''' reader errors and on conflicting roots.
    ''' </summary>
    Public Sub DebugBreak()
    End Sub

    ' Constructor (open JSON file)
    ' ----------------------------
    Sub New(ByVal jsonReader As JsonReader)

        ' need to create the json file before doing anything else
        j = jsonReader

        ' if this is the first parse, create an empy cache for storing Fred Series info
        cachedSeriesInfo = New Hashtable

        ' and a cache for categories, sources and releases
        cachedCategoryInfo = New Hashtable

    End Sub

    ' Read next token
    ' ---------------
    Private Sub ReadToken()
        ' Every reader method acts on t and val, the token most recently read or peeked. Calls
        ' must therefore follow the document order exactly.
        t = j.ReadToken(val)
        If t = JsonTokenType.JSON_ERROR Then
            ' JSON_ERROR only calls the empty hook. Parsing continues, and the caller's next
            ' token-type check returns False.
            DebugBreak()
        End If
    End Sub
    Private Sub PeekToken()
        ' t and val are set without consuming the token, so the next ReadToken or SkipValue still
        ' sees it.
        t = j.PeekToken(val)
        If t = JsonTokenType.JSON_ERROR Then
            DebugBreak()
        End If
    End Sub

    ' Access buffer containing most recently-read FRED series' attributes
    ' -------------------------------------------------------------------
    Sub ReadSeriesAttributesFromCache(ByRef attr As Object)
        Dim k As Integer

        ' allocate destination attributes array
        ' The result is an n-by-2 array: names in column 0, values in column 1. It relies on a
        ' completed ReadSeries having set the count, which is -1 before that.
        ReDim attr(seriesAttributeBufferCount - 1, 1)

        ' copy attributes
        For k = 0 To seriesAttributeBufferCount - 1
            attr(k, 0) = seriesAttributeBufferNames(k)
            attr(k, 1) = seriesAttributeBufferVals(k)
        Next k

    End Sub
    ''' <summary>
    ''' Attributes come from the last ReadSeries and observations from the last observations array
    ''' read. When these were read separately they can belong to different series.
    ''' </summary>
    Sub ReadSeriesFromCache(ByRef attr As Object,
                            ByRef vals As Object,
                            ByRef ids As Object)

        ' read the cached attributes array
        Call ReadSeriesAttributesFromCache(attr)

        ' allocate destination values and ids arrays
        Dim nobs As Integer
        nobs = seriesObsBufferCount
        ' Only the filled count is copied, not the larger allocated buffer, so the result length
        ' equals the number of observations read.
        ids = New String(nobs - 1) {}
        vals = New Double(nobs - 1) {}

        ' copy observations
        Dim k As Integer
        For k = 0 To seriesObsBufferCount - 1
            ids(k) = seriesObsBufferIds(k)
            vals(k) = seriesObsBufferVals(k)
        Next k

    End Sub

    ' Access table of series descriptions
    ' -----------------------------------
    Public Function GetCachedSeriesEnumerator(Optional ByVal namePattern As String = Nothing) As IDictionaryEnumerator

        ' validate
        Debug.Assert(cachedSeriesInfo IsNot Nothing)

        ' create the enumerator
        Return cachedSeriesInfo.GetEnumerator

    End Function
    Public Function GetChildSeriesEnumerator(ByVal category As Integer) As IDictionaryEnumerator

        ' get enumerator for all cached series
        '-------------------------------------
        Dim e = cachedSeriesInfo.GetEnumerator

        ' select series that belong to selected category
        '-----------------------------------------------
        Dim h As New Hashtable
        ' The selection is copied into a new table, so the returned enumerator stays valid if the
        ' cache changes later.
        While e.MoveNext
            Dim info As FredSeriesInfo = CType(e.Value, FredSeriesInfo)
            If info.parent = category Then
                h.Add(e.Key, info)
            End If
        End While

        ' return enumeration of selected series
        '--------------------------------------
        Return h.GetEnumerator

    End Function
    Public Function GetSelectedSeriesEnumerator(ByVal ids() As String) As IDictionaryEnumerator

        ' copy series to table
        '---------------------
        Dim e As IDictionaryEnumerator = Nothing
        ' Returns Nothing when ids is Nothing.
        If ids IsNot Nothing Then

            ' copy requested series to a small hashtable
            '-------------------------------------------
            Dim h As New Hashtable
            For Each id As String In ids
                ' Hashtable.Add throws ArgumentException on a repeated id. An id not in the cache
                ' is added with a Nothing value.
                h.Add(id, cachedSeriesInfo(id))
            Next id

            ' get enumerator for requested series
            '------------------------------------
            e = h.GetEnumerator

        End If

        ' return (possibly nothing) requested series
        '-------------------------------------------
        Return e

    End Function

    ' Read error reply
    ' ----------------
    Public Function ReadErrorReply(ByRef errorCode As Integer, ByRef errorMessage As String) As Boolean

        ' read error message
        '-------------------
        ReadToken()
        If t <> JsonTokenType.JSON_OBJECT_BEGIN Then Return False
        Do

            ' look for error_code or error-message
            '--------------------------------------
            ReadToken()
            If t = JsonTokenType.JSON_OBJECT_END Then Exit Do
            If t <> JsonTokenType.JSON_FIELDNAME Then Return False
            If val = "error_code" Then
                ReadToken()
                If t <> JsonTokenType.JSON_NUMBER Then Return False
                errorCode = CType(val, Integer)
            ElseIf val = "error_message" Then
                ReadToken()
                If t <> JsonTokenType.JSON_STRING Then Return False
                errorMessage = CType(val, String)
            Else
                j.SkipValue()
            End If
        Loop
        ' True only means the object closed. errorCode and errorMessage keep their incoming values
        ' when their fields are absent, and the end of input is not checked.
        Return True
    End Function

    ' return status of series data currently in memory
    ' ------------------------------------------------
    Public Function GetSeriesState(ByVal seriesId As String) As Integer

        ' -1 => series not currently read or deleted
        ' 0  => series read but not on spreadsheet
        ' 1  => series read and currently on spreadsheet
        '-----------------------------------------------
        Dim info As Object = cachedSeriesInfo(seriesId)
        If info IsNot Nothing Then
            ' info is declared as Object, so .location is resolved at run time. Any location >= 0,
            ' including 0, means the series is on the spreadsheet.
            If info.location >= 0 Then
                Return 1
            Else
                Return 0
            End If
        Else
            Return -1
        End If

    End Function

    ' read series attributes
    ' ----------------------
    Public Function ReadSeriesAttributesReply() As Boolean

        ' read json file header
        ReadToken()
        If t <> JsonTokenType.JSON_OBJECT_BEGIN Then Return False

        ' for each top-level field in json object, look for series data
        Do
            ReadToken()
            If t = JsonTokenType.JSON_OBJECT_END Then Exit Do
            If t <> JsonTokenType.JSON_FIELDNAME Then Return False
            If val = "seriess" Then
                ReadSeriesArray()
            Else
                j.SkipValue()
            End If
        Loop

        ' check for end of object
        ReadToken()
        ' After the top-level object closes, anything other than end of input makes the reply
        ' invalid.
        If t <> JsonTokenType.JSON_EOF Then Return False

        ' done
        Return True

    End Function
    ''' <summary>
    ''' Unlike the private overload below, this reads observations too and adds nothing to
    ''' cachedSeriesInfo. Each series overwrites the attribute and observation buffers, so only the
    ''' last one remains.
    ''' </summary>
    Public Function ReadSeriesArray() As Boolean

        ' open the series array
        '----------------------
        ReadToken()
        If t <> JsonTokenType.JSON_ARRAY_BEGIN Then Return False

        ' loop through series data
        '-------------------------
        Do

            ' look for next series data
            '--------------------------
            PeekToken()
            If t = JsonTokenType.JSON_ARRAY_END Then Exit Do

            ' read series data
            '-----------------
            Dim id As String = Nothing
            If Not ReadSeries(id) Then Return False

        Loop

        ' end of array
        '-------------
        ReadToken()
        Return True

    End Function
    ''' <summary>
    ''' Parses one series object into the attribute buffer and, unless skipSeriesData is True, its
    ''' observations into the observation buffer. Returns False on any unexpected token or a missing
    ''' id.
    ''' </summary>
    Public Function ReadSeries(ByRef id As String,
                               Optional ByVal skipSeriesData As Boolean = False,
                               Optional ByRef seriesInfo As FredSeriesInfo = Nothing) As Boolean

        ' verify that we are looking for a series
        '----------------------------------------
        Dim location As Long = j.GetPosition
        ReadToken()
        If t <> JsonTokenType.JSON_OBJECT_BEGIN Then Return False

        ' need to have non-empty series buffer cache
        '-------------------------------------------
        If seriesAttributeBufferSize < 0 Then

            ' need to (re)-allocate the buffer cache
            '---------------------------------------
            seriesAttributeBufferSize = 50
            ReDim seriesAttributeBufferNames(seriesAttributeBufferSize - 1)
            ReDim seriesAttributeBufferVals(seriesAttributeBufferSize - 1)

        End If
        ' The count stays -1 until the whole object has been parsed. After any early False return,
        ' the attribute cache therefore reads as incomplete rather than holding part of a series.
        seriesAttributeBufferCount = -1
        Dim naux As Integer = 0
        Dim seriesIdFound As Boolean = False
        Dim frequency As String = Nothing
        Dim description As String = Nothing
        Dim startText As String = Nothing
        Dim endText As String = Nothing
        Dim lastUpdate As Date = Nothing
        Dim freqShort As String = Nothing
        Dim saShort As String = Nothing
        Dim unitsShort As String = Nothing

        ' extract series data
        '--------------------
        Do

            ' read name of next value
            '-------------------------
            ReadToken()
            If t = JsonTokenType.JSON_OBJECT_END Then Exit Do
            If t <> JsonTokenType.JSON_FIELDNAME Then Return False

            ' prepare new entry in series attributes cache
            '---------------------------------------------
            If naux >= seriesAttributeBufferSize Then
                ' The buffers start at 50 slots and grow by doubling. They are reused, not
                ' cleared, between series; only the count marks which entries are current.
                seriesAttributeBufferSize *= 2
                ReDim Preserve seriesAttributeBufferNames(seriesAttributeBufferSize)
                ReDim Preserve seriesAttributeBufferVals(seriesAttributeBufferSize)
            End If

            ' store data in cache arrays
            '---------------------------
            If val = "id" Then

                ' read name
                seriesIdFound = True
                ReadToken()
                If t <> JsonTokenType.JSON_STRING Then Return False
                id = CType(val, String)

            ElseIf val = "frequency" Then

                ' read frequency information
                ReadToken()
                If t <> JsonTokenType.JSON_STRING Then Return False
                Dim fullFreq As String = CType(val, String)

                ' extract clean value of frequency
                frequency = fullFreq
                ' The "Bi-Weekly" prefix is rewritten as lower-case "biweekly" and the rest of the
                ' text is kept, so the ", Ending " rule below still applies. Example: "Bi-Weekly,
                ' Ending Monday" becomes "biweekly(Monday)".
                If Left(frequency, 9) = "Bi-Weekly" Then
                    frequency = "biweekly" & Mid(frequency, 10)
                ElseIf Left(frequency, 6) = "5 Year" Then
                    ' "5 Year..." and "Not Applicable" leave frequency Nothing. Only the full
                    ' "frequency" text is then cached: no "freq" attribute is added and no
                    ' start/end conversion by frequency happens.
                    frequency = Nothing
                ElseIf frequency = "Not Applicable" Then
                    frequency = Nothing
                End If
                If frequency IsNot Nothing Then
                    Dim k As Integer = frequency.IndexOf(", Ending ")
                    If k >= 0 Then
                        ' ", Ending " is 9 characters, k is 0-based and Mid is 1-based, so
                        ' Mid(frequency, k + 10) starts just after the marker. Example: "Weekly,
                        ' Ending Friday" becomes "Weekly(Friday)".
                        frequency = Left(frequency, k) & "(" & Mid(frequency, k + 10) & ")"
                    Else
                        k = frequency.IndexOf("-Years")
                        If k >= 0 Then
                            ' Example: "3-Years" becomes "3Year".
                            frequency = Left(frequency, k) & "Year"
                        Else
                            Dim endpt As String = Nothing
                            Dim gotfreq As Boolean = False
                            k = frequency.IndexOf(", End of Period")
                            If k >= 0 Then
                                endpt = "last"
                                gotfreq = True
                            End If
                            If Not gotfreq Then
                                k = frequency.IndexOf(", End of Month")
                                If k >= 0 Then
                                    endpt = "last"
                                    gotfreq = True
                                End If
                            End If
                            If Not gotfreq Then
                                k = frequency.IndexOf(", Beg. of Period")
                                If k >= 0 Then
                                    endpt = "first"
                                    gotfreq = True
                                End If
                            End If
                            ' An end-of-period or beginning-of-period suffix is cut off and
                            ' becomes a separate "convert_hilo" attribute, "last" or "first".
                            ' Example: "Monthly, End of Period" gives freq "Monthly" plus
                            ' convert_hilo "last". This entry lands in the buffer before
                            ' "frequency" and "freq".
                            If Len(endpt) > 0 Then
                                seriesAttributeBufferNames(naux) = "convert_hilo"
                                seriesAttributeBufferVals(naux) = endpt
                                naux += 1
                                frequency = Left(frequency, k)
                            Else
                                ' Any other comma suffix is dropped. Example: "Daily, Close"
                                ' becomes "Daily".
                                k = frequency.IndexOf(",")
                                If k >= 0 Then
                                    frequency = Left(frequency, k)
                                End If
                            End If
                        End If
                    End If
                End If

                ' add frequency and freq to attribute buffer
                seriesAttributeBufferNames(naux) = "frequency"
                ' The raw text from the reply is kept under "frequency". The cleaned value goes
                ' under "freq", and only when it is non-empty.
                seriesAttributeBufferVals(naux) = fullFreq
                naux += 1
                If Len(frequency) > 0 Then
                    seriesAttributeBufferNames(naux) = "freq"
                    seriesAttributeBufferVals(naux) = frequency
                    naux += 1
                End If

            ElseIf val = "frequency_short" Then

                ' read frequency information
                ReadToken()
                If t <> JsonTokenType.JSON_STRING Then Return False
                freqShort = CType(val, String)

            ElseIf val = "seasonal_adjustment_short" Then

                ' read seasonal adjustment information
                ReadToken()
                If t <> JsonTokenType.JSON_STRING Then Return False
                saShort = CType(val, String)

            ElseIf val = "observation_start" Then

                ' read observation start
                ReadToken()
                If t <> JsonTokenType.JSON_STRING Then Return False
                startText = CType(val, String)

            ElseIf val = "observation_end" Then

                ' read observation end
                ReadToken()
                If t <> JsonTokenType.JSON_STRING Then Return False
                endText = CType(val, String)

            ElseIf val = "last_updated" Then

                ' read time of last update
                ReadToken()
                If t <> JsonTokenType.JSON_STRING Then Return False
                ' CType from String to Date parses with the current culture and throws
                ' InvalidCastException on text it cannot parse. The cache keeps the original
                ' string, not the parsed Date.
                lastUpdate = CType(val, Date)

                ' cache the last update time
                seriesAttributeBufferNames(naux) = "last_update"
                seriesAttributeBufferVals(naux) = val
                naux += 1

            ElseIf val = "units_short" Then

                ' read shortened units from json file
                ReadToken()
                If t <> JsonTokenType.JSON_STRING Then Return False
                unitsShort = CType(val, String)

                ' clean up text
                If Left(unitsShort, 5) = "Index" Then
                    unitsShort = "Index"
                Else
                    Dim k As Integer = unitsShort.IndexOf(" Chn. ")
                    If k >= 0 Then
                        ' " Chn. " is 6 characters and Mid is 1-based, so Mid(unitsShort, k + 6)
                        ' restarts at its trailing space and one space survives. Example: "Bil. of
                        ' Chn. 2012 $" becomes "Bil. of 2012 $".
                        unitsShort = Left(unitsShort, k) & Mid(unitsShort, k + 6)
                    End If
                End If

            ElseIf val = "title" Then

                ' read the description
                ReadToken()
                If t <> JsonTokenType.JSON_STRING Then Return False
                description = CType(val, String)

                ' read description into attributes buffer
                seriesAttributeBufferNames(naux) = "description"
                seriesAttributeBufferVals(naux) = val
                naux += 1

            ElseIf val = "notes" Then

                ' read notes from json file
                ReadToken()
                If t <> JsonTokenType.JSON_STRING Then Return False

                ' store value of notes
                seriesAttributeBufferNames(naux) = "remarks"
                seriesAttributeBufferVals(naux) = val
                naux += 1

            ElseIf val = "remarks" Then

                ' read remarks from json file
                ReadToken()
                If t <> JsonTokenType.JSON_STRING Then Return False

                ' store value of remarks
                seriesAttributeBufferNames(naux) = "remarks2"
                seriesAttributeBufferVals(naux) = val
                naux += 1

            ElseIf val = "realtime_start" Then

                ' skip start date of availability
                j.SkipValue()

            ElseIf val = "realtime_end" Then

                ' skip end date of data availability
                j.SkipValue()

            ElseIf val = "observations" Then

                ' read observations data
                If Not skipSeriesData Then
                    If Not ReadSeriesObservationsArray() Then Return False
                Else
                    j.SkipValue()
                End If

            Else

                ' store simple values of items that don't fit into the above-specified entries
                '------------------------------------------------------------------------------
                seriesAttributeBufferNames(naux) = CType(val, String)
                ' PeekToken does not consume the value, so the SkipValue below consumes it whether
                ' or not it was stored.
                PeekToken()
                If t = JsonTokenType.JSON_STRING _
                 Or t = JsonTokenType.JSON_NUMBER _
                 Or t = JsonTokenType.JSON_BOOL _
                 Or t = JsonTokenType.JSON_NULL Then
                    seriesAttributeBufferVals(naux) = val
                    naux += 1
                End If
                j.SkipValue()

            End If
        Loop

        ' validate
        '---------
        If Not seriesIdFound Then
            ' An object without an "id" field is rewound, so the reader stands at that object
            ' again, and the caller gets False.
            j.RewindValue()
            Return False
        End If

        ' convert start date into text in the series' frequency
        '-------------------------------------------------------
        If Len(startText) > 0 Then
            ' frequency is the cleaned value here, so these branches apply only when it came out
            ' as exactly "M" or "Q". Example: "200101" becomes "2001M01".
            If frequency = "M" And InStr(startText, "M") <= 0 Then
                startText = Left(startText, 4) & "M" & Mid(startText, 5)
            ElseIf frequency = "Q" And InStr(startText, "Q") <= 0 Then
                ' Only the last character is kept as the quarter. Example: "20013" becomes
                ' "2001Q3".
                startText = Left(startText, 4) & "Q" & Right(startText, 1)
            ElseIf Len(startText) = 8 Then
                ' An eight-character date gets dashes. Example: "20010315" becomes "2001-03-15".
                ' Text of any other shape is stored unchanged.
                startText = Left(startText, 4) & "-" & Mid(startText, 5, 2) & "-" & Right(startText, 2)
            End If
            seriesAttributeBufferNames(naux) = "start"
            seriesAttributeBufferVals(naux) = startText
            naux += 1
        End If

        ' convert end date into text in the series' frequency
        ' ---------------------------------------------------
        If Len(endText) > 0 Then
            ' Same conversions as for the start date, so start and end always have the same shape.
            If frequency = "M" And InStr(endText, "M") <= 0 Then
                endText = Left(endText, 4) & "M" & Mid(endText, 5)
            ElseIf frequency = "Q" And InStr(endText, "Q") <= 0 Then
                endText = Left(endText, 4) & "Q" & Right(endText, 1)
            ElseIf Len(endText) = 8 Then
                endText = Left(endText, 4) & "-" & Mid(endText, 5, 2) & "-" & Right(endText, 2)
            End If
            seriesAttributeBufferNames(naux) = "end"
            seriesAttributeBufferVals(naux) = endText
            naux += 1
        End If

        ' store info in series info structure
        '------------------------------------
        If seriesInfo IsNot Nothing Then
            seriesInfo.location = location
            seriesInfo.description = description
            seriesInfo.freq = frequency
            seriesInfo.startText = startText
            seriesInfo.endText = endText
            seriesInfo.lastUpdate = lastUpdate
            seriesInfo.freqShort = freqShort
            seriesInfo.saShort = saShort
            seriesInfo.unitsShort = unitsShort
        End If

        ' done
        '-----
        seriesAttributeBufferCount = naux
        Return True

    End Function

    ' read series observations
    ' ------------------------
    Public Function ReadSeriesObservationsReply() As Object

        ' open json file
        ReadToken()
        ' The function is declared As Object, so True and False come back boxed.
        If t <> JsonTokenType.JSON_OBJECT_BEGIN Then Return False

        ' loop through series data
        Do

            ' look for labelled entry
            '------------------------
            ReadToken()
            If t = JsonTokenType.JSON_OBJECT_END Then Exit Do
            If t <> JsonTokenType.JSON_FIELDNAME Then Return False

            ' look for observations
            If val = "observations" Then

                ' read observations
                ReadSeriesObservationsArray()

            Else

                ' skip other fields
                j.SkipValue()

            End If

        Loop

        ' look for EOF
        ReadToken()
        If t <> JsonTokenType.JSON_EOF Then Return False

        ' done
        Return True

    End Function
    Public Function ReadSeriesObservationsArray() As Boolean

        ' allocate observations buffer cache with up to 1000 observations
        '-----------------------------------------------------------------
        ReadToken()
        If t <> JsonTokenType.JSON_ARRAY_BEGIN Then Return False
        ' The buffers start at 1000 observations and double when full. They are reused between
        ' series; only the count marks the valid part.
        If seriesObsBufferSize < 0 Then
            seriesObsBufferSize = 1000
            ReDim seriesObsBufferIds(seriesObsBufferSize - 1)
            ReDim seriesObsBufferVals(seriesObsBufferSize - 1)
        End If
        ' As with attributes, the count stays -1 until the closing bracket has been read.
        seriesObsBufferCount = -1

        ' initialize number of observations
        Dim nobs_total As Integer = 0                           ' number of observations including any missing ones

        ' loop through observations
        '--------------------------
        While True

            ' look for next observation
            '--------------------------
            ReadToken()
            If t = JsonTokenType.JSON_ARRAY_END Then Exit While
            If t <> JsonTokenType.JSON_OBJECT_BEGIN Then Return False

            ' need to have a cache allocated for obs dates and values
            '--------------------------------------------------------
            If nobs_total >= seriesObsBufferSize Then
                seriesObsBufferSize *= 2
                ReDim Preserve seriesObsBufferIds(seriesObsBufferSize)
                ReDim Preserve seriesObsBufferVals(seriesObsBufferSize)
            End If

            ' read observations data into buffer
            '-----------------------------------
            Dim obsDate As String = Nothing
            Dim obsVal As String = Nothing
            While True
                ReadToken()
                If t = JsonTokenType.JSON_OBJECT_END Then Exit While
                If t <> JsonTokenType.JSON_FIELDNAME Then Return False
                If val = "date" Then
                    ReadToken()
                    If t <> JsonTokenType.JSON_STRING Then Return False
                    obsDate = CType(val, String)
                ElseIf val = "value" Then
                    ReadToken()
                    If t <> JsonTokenType.JSON_STRING Then Return False
                    obsVal = CType(val, String)
                Else
                    j.SkipValue()
                End If
            End While

            ' copy data to buffer
            '--------------------
            seriesObsBufferIds(nobs_total) = obsDate
            Try
                ' CType(String, Double) parses with the current culture, so the period in the
                ' reply is first swapped for that culture's decimal separator. Example: under a
                ' culture with a comma separator, "1.5" becomes "1,5" before conversion.
                obsVal = Replace(obsVal, ".", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
                seriesObsBufferVals(nobs_total) = CType(obsVal, Double)
            Catch
                seriesObsBufferVals(nobs_total) = Double.NaN
            End Try
            nobs_total += 1

        End While

        ' store total number of observations
        '-----------------------------------
        seriesObsBufferCount = nobs_total
        Return True

    End Function

    ' read series vintage dates
    ' -------------------------
    Public Function ReadSeriesVintagesReply(ByRef updates() As String) As Boolean

        ' open json file
        '---------------
        ReadToken()
        If t <> JsonTokenType.JSON_OBJECT_BEGIN Then Return False

        ' loop through observations
        '--------------------------
        Do

            ' look for labelled entry
            '------------------------
            ReadToken()
            If t = JsonTokenType.JSON_OBJECT_END Then Exit Do
            If t <> JsonTokenType.JSON_FIELDNAME Then Return False

            ' look for observations
            If val = "vintage_dates" Then

                ' read observations
                If Not ReadVintageDatesArray(updates) Then Return False

            Else

                ' skip other fields
                j.SkipValue()

            End If

        Loop

        ' look for EOF
        ReadToken()
        If t <> JsonTokenType.JSON_EOF Then Return False

        ' done
        Return True

    End Function
    Public Function ReadVintageDatesArray(ByRef updates() As String) As Boolean

        ' initialize output dates array
        '------------------------------
        If updates Is Nothing Then
            ' Starts with five slots when no array is given. A passed-in array is reused and
            ' overwritten from index 0.
            ReDim updates(4)
        End If

        ' set up source dates buffer cache
        '---------------------------------
        ReadToken()
        If t <> JsonTokenType.JSON_ARRAY_BEGIN Then Return False

        ' initialize number
        '------------------
        Dim nup As Integer = 0

        ' loop through dates
        '-------------------
        While True

            ' look for next date and reallocate cache if there are no more available columns
            '--------------------------------------------------------------------------------
            ReadToken()
            If t = JsonTokenType.JSON_ARRAY_END Then Exit While
            If t <> JsonTokenType.JSON_STRING Then Return False
            ' The array doubles when full: 5 slots grow to 10, then 20. Doubling a zero-length
            ' array keeps it empty, so a passed-in array needs at least one slot. The final ReDim
            ' trims to the count; with no dates it yields an empty array, not Nothing.
            If nup = updates.Count Then
                ReDim Preserve updates(nup * 2 - 1)
            End If

            ' read date into updates list
            '----------------------------
            updates(nup) = CType(val, String)
            nup += 1

        End While

        ' store total number of dates and reallocate the correct amount of memory for updates
        '-----------------------------------------------------------------------------------
        ReDim Preserve updates(nup - 1)
        Return True

    End Function

    ' read series release dates
    ' -------------------------
    Public Function ReadReleaseDatesReply(ByRef updates() As String) As Boolean

        ' open json file
        '---------------
        ReadToken()
        If t <> JsonTokenType.JSON_OBJECT_BEGIN Then Return False

        ' loop through observations
        '--------------------------
        Do

            ' look for labelled entry
            '------------------------
            ReadToken()
            If t = JsonTokenType.JSON_OBJECT_END Then Exit Do
            If t <> JsonTokenType.JSON_FIELDNAME Then Return False

            ' look for observations
            If val = "release_dates" Then

                ' read observations
                If Not ReadReleaseDatesArray(updates) Then Return False

            Else

                ' skip other fields
                j.SkipValue()

            End If

        Loop

        ' look for EOF
        ReadToken()
        If t <> JsonTokenType.JSON_EOF Then Return False

        ' done
        Return True

    End Function
    Public Function ReadReleaseDatesArray(ByRef updates() As String) As Boolean

        ' initialize output dates array
        '------------------------------
        If updates Is Nothing Then
            ' Same sizing rules as for vintage dates: five slots by default, reuse of a passed-in
            ' array, doubling, then trimming to the count.
            ReDim updates(4)
        End If

        ' set up source dates buffer cache
        '---------------------------------
        ReadToken()
        If t <> JsonTokenType.JSON_ARRAY_BEGIN Then Return False

        ' initialize number
        '------------------
        Dim nup As Integer = 0

        ' loop through release dates
        '---------------------------
        While True

            ' look for next date and reallocate cache if there are no more available columns
            '--------------------------------------------------------------------------------
            ReadToken()
            If t = JsonTokenType.JSON_ARRAY_END Then Exit While
            If t <> JsonTokenType.JSON_OBJECT_BEGIN Then Return False
            ' The count advances for every release-date object. One without a "date" field leaves
            ' its slot Nothing or, in a reused array, its old value.
            If nup = updates.Count Then
                ReDim Preserve updates(nup * 2 - 1)
            End If

            ' read release_date structure name-value pairs
            '---------------------------------------------
            While True

                ' read name
                ReadToken()
                If t = JsonTokenType.JSON_OBJECT_END Then Exit While
                If t <> JsonTokenType.JSON_FIELDNAME Then Return False

                ' check if "date"
                If val = "date" Then

                    ' read the date value
                    ReadToken()
                    If t <> JsonTokenType.JSON_STRING Then Return False

                    ' store release date into updates list
                    '-------------------------------------
                    updates(nup) = CType(val, String)

                Else

                    ' skip value
                    '-----------
                    j.SkipValue()

                End If

            End While

            ' increment release date count
            nup += 1


        End While

        ' store total number of dates and reallocate the correct amount of memory for updates
        '-----------------------------------------------------------------------------------
        ReDim Preserve updates(nup - 1)
        Return True

    End Function

    ' read categories reply into memory
    ' ---------------------------------
    Public Function ReadCategoriesReply(ByVal parentId As Integer, Optional ByRef categoryIds As ArrayList = Nothing) As Boolean

        ' read json file header
        ReadToken()
        If t <> JsonTokenType.JSON_OBJECT_BEGIN Then Return False

        ' for each top-level field in json object, look for category data
        '----------------------------------------------------------------
        Dim categoryFound As Boolean = False
        Do

            ReadToken()
            If t = JsonTokenType.JSON_OBJECT_END Then Exit Do
            If t <> JsonTokenType.JSON_FIELDNAME Then Return False
            If val = "categories" Then
                ' The reply's result reflects only whether a "categories" field appeared.
                categoryFound = True
                ReadCategoriesArray(parentId, categoryIds)
            Else
                j.SkipValue()
            End If
        Loop

        ' check for end of object
        ReadToken()
        If t <> JsonTokenType.JSON_EOF Then Return False

        ' done
        Return categoryFound

    End Function
    Public Function ReadCategoriesArray(ByVal parentId As Integer, Optional ByRef categoryIds As ArrayList = Nothing) As Boolean

        ' open the categories array
        '--------------------------
        ReadToken()
        If t <> JsonTokenType.JSON_ARRAY_BEGIN Then Return False

        ' loop through series data
        '-------------------------
        Dim ncat As Integer = 0
        Do

            ' look for next category
            '-----------------------
            PeekToken()
            If t = JsonTokenType.JSON_ARRAY_END Then Exit Do

            ' read category data
            '-------------------
            Dim catid As Integer = -1
            Dim catdesc As String = Nothing
            Dim parid As Integer = -1
            If Not ReadCategory(catid, catdesc, parid) Then Return False

            ' look for category in our cache and create it if it's not defined
            '------------------------------------------------------------------
            Dim catinfo As Object = cachedCategoryInfo(catid)
            If catinfo Is Nothing Then
                catinfo = New FredCategoryInfo
                ' A parentId passed by the caller wins. Otherwise the reply's parent_id is used,
                ' and a category listing itself as its own parent becomes a root (-1).
                If parentId >= 0 Then
                    catinfo.parent = parentId
                ElseIf parid <> catid Then
                    catinfo.parent = parid
                Else
                    catinfo.parent = -1
                End If
                catinfo.description = catdesc
                cachedCategoryInfo.Add(catid, catinfo)
            Else

                ' update parent
                '--------------
                If parentId >= 0 AndAlso catinfo.parent <> parentId Then
                    SetCategoryState(catinfo.parent, -1)
                    catinfo.parent = parentId
                End If

            End If

            ' add category id to list
            '------------------------
            If categoryIds IsNot Nothing Then
                categoryIds.Add(catid)
            End If

            ' increment number of categories read
            '------------------------------------
            ncat += 1

        Loop

        ' end of array
        '-------------
        ReadToken()
        Return True

    End Function
    ''' <summary>
    ''' Fields missing from the object leave the ByRef values as the caller passed them (-1 and
    ''' Nothing). This still returns True without an "id", so such a category is cached under key
    ''' -1.
    ''' </summary>
    Private Function ReadCategory(ByRef childId As Integer,
                                  ByRef childDescription As String,
                                  ByRef parentId As Integer) As Boolean

        ' verify that we are looking for a category
        ReadToken()
        If t <> JsonTokenType.JSON_OBJECT_BEGIN Then Return False

        ' extract category data
        Do

            ' read name of next field
            ReadToken()
            If t = JsonTokenType.JSON_OBJECT_END Then Exit Do
            If t <> JsonTokenType.JSON_FIELDNAME Then Return False

            ' store data in cache arrays
            If val = "id" Then

                ' read name
                ReadToken()
                If t <> JsonTokenType.JSON_NUMBER Then Return False
                childId = CType(val, Integer)

            ElseIf val = "name" Then

                ' read title
                ReadToken()
                If t <> JsonTokenType.JSON_STRING Then Return False
                childDescription = CType(val, String)

            ElseIf val = "parent_id" Then

                ' read core information
                ReadToken()
                If t <> JsonTokenType.JSON_NUMBER Then Return False
                parentId = CType(val, Integer)

            Else

                ' ignore items that don't fit into the above-specified entries
                '-------------------------------------------------------------
                j.SkipValue()

            End If
        Loop

        ' completed reading category
        ' --------------------------
        Return True

    End Function

    ' detach child series of a category in prepration for reading them
    ' ----------------------------------------------------------------
    Public Sub ClearChildSeries(ByVal parentId As Integer)

        ' remove parent from the child series
        ' -----------------------------------
        Dim e As IDictionaryEnumerator = cachedSeriesInfo.GetEnumerator
        While e.MoveNext
            Dim info As FredSeriesInfo = e.Current.Value
            ' Series stay cached with parent -1, so a following child-series reply for this
            ' category reattaches exactly the series it lists.
            If info.parent = parentId Then
                info.parent = -1
            End If
        End While

    End Sub
    ''' <summary>
    ''' Detaches every cached series from its category and marks every category off the spreadsheet.
    ''' The cached entries themselves are kept.
    ''' </summary>
    Public Sub FlushChildSeries()


        ' initialize location of child series
        ' -----------------------------------
        Dim e As IDictionaryEnumerator = cachedSeriesInfo.GetEnumerator
        While e.MoveNext
            Dim info As FredSeriesInfo = e.Current.Value
            ' A category with attached series is marked here; the loop below then resets every
            ' category anyway.
            If info.parent >= 0 Then
                Dim category As FredCategoryInfo = cachedCategoryInfo(info.parent)
                If category IsNot Nothing Then
                    category.location = -1
                End If
                info.parent = -1
            End If
        End While

        ' and same procedure for categories
        ' ---------------------------------
        e = cachedCategoryInfo.GetEnumerator
        While e.MoveNext
            Dim info As FredCategoryInfo = e.Current.Value
            info.location = -1
        End While

    End Sub

    ' read fred series that represent children of a given category
    ' ------------------------------------------------------------
    Public Function ReadChildSeriesReply(ByVal parentId As Integer) As Boolean

        ' read json file header
        '----------------------
        ReadToken()
        If t <> JsonTokenType.JSON_OBJECT_BEGIN Then Return False

        ' for each top-level field in json object, look for series data
        Dim seriesFound As Boolean = False
        Do

            ReadToken()
            If t = JsonTokenType.JSON_OBJECT_END Then Exit Do
            If t <> JsonTokenType.JSON_FIELDNAME Then Return False
            If val = "seriess" Then
                seriesFound = True
                ' Returns whether "seriess" appeared. The array goes through the overload that
                ' files each series under parentId.
                ReadSeriesArray(parentId)
            Else
                j.SkipValue()
            End If
        Loop

        ' check for end of object
        ReadToken()
        If t <> JsonTokenType.JSON_EOF Then Return False

        ' done
        Return seriesFound

    End Function
    ''' <summary>
    ''' Each series is parsed with observations skipped and merged into cachedSeriesInfo. Afterwards
    ''' the attribute buffer holds the last series of the array.
    ''' </summary>
    Private Function ReadSeriesArray(Optional ByVal parentId As Integer = -1) As Boolean

        ' open the series array
        '----------------------
        ReadToken()
        If t <> JsonTokenType.JSON_ARRAY_BEGIN Then Return False

        ' loop through series data
        '-------------------------
        Dim iser As Integer = 0
        Do

            ' look for next series data
            '--------------------------
            PeekToken()
            If t = JsonTokenType.JSON_ARRAY_END Then Exit Do

            ' read series data
            '-----------------
            If t <> JsonTokenType.JSON_OBJECT_BEGIN Then Return False
            Dim serid As String = Nothing
            Dim serinfo As FredSeriesInfo = New FredSeriesInfo
            If Not ReadSeries(serid, True, serinfo) Then Return False

            ' look for series in our main cache
            '----------------------------------
            Dim serCache As Object = cachedSeriesInfo(serid)
            If serCache Is Nothing Then

                ' create new series and assign parent
                serinfo.parent = parentId
                cachedSeriesInfo.Add(serid, serinfo)
            Else

                ' update cache info
                '------------------
                If parentId >= 0 AndAlso serCache.parent <> parentId Then
                    SetCategoryState(serCache.parent, -1)
                    serCache.parent = parentId
                End If
                serCache.location = serinfo.location

            End If

            ' increment series count
            '-----------------------
            iser += 1

        Loop

        ' end of array
        '-------------
        ReadToken()
        Return True

    End Function

    ' read FRED sources reply into memory
    ' -----------------------------------
    Public Function ReadSourcesReply(ByVal parentId As Integer, Optional ByRef sourceIds As ArrayList = Nothing) As Object

        ' read json file header
        ReadToken()
        If t <> JsonTokenType.JSON_OBJECT_BEGIN Then Return False

        ' for each top-level field in json object, look for source data
        '--------------------------------------------------------------
        Dim sourceFound As Boolean = False
        Do

            ReadToken()
            If t = JsonTokenType.JSON_OBJECT_END Then Exit Do
            If t <> JsonTokenType.JSON_FIELDNAME Then Return False

            ' if "source" key, read source list
            '----------------------------------
            If val = "sources" Then
                ' Returns whether a "sources" field appeared, boxed as Object.
                sourceFound = True
                ReadSourcesArray(parentId, sourceIds)
            Else
                j.SkipValue()
            End If
        Loop

        ' check for end of object
        ReadToken()
        If t <> JsonTokenType.JSON_EOF Then Return False

        ' done
        Return sourceFound

    End Function
    Public Function ReadSourcesArray(ByVal parentId As Integer, Optional ByRef sourceIds As ArrayList = Nothing) As Boolean

        ' open the sources array
        '-----------------------
        ReadToken()
        If t <> JsonTokenType.JSON_ARRAY_BEGIN Then Return False

        ' loop through source data
        '-------------------------
        Dim ncat As Integer = 0
        Do

            ' look for next source
            '-----------------------
            PeekToken()
            If t = JsonTokenType.JSON_ARRAY_END Then Exit Do

            ' read source data
            '-------------------
            Dim catid As Integer = -1
            Dim catdesc As String = Nothing
            Dim catlink As String = Nothing
            If Not ReadSource(catid, catdesc, catlink) Then Return False

            ' look for source in our cache and create it if it's not defined
            '---------------------------------------------------------------
            Dim srcid As Integer = catid + 100000000
            Dim catinfo As FredCategoryInfo = cachedCategoryInfo(srcid)
            If catinfo Is Nothing Then
                catinfo = New FredCategoryInfo
                ' Without an explicit parent, a new source keeps FredCategoryInfo's default
                ' parent.
                If parentId >= 0 Then
                    catinfo.parent = parentId
                End If
                catinfo.description = catdesc
                catinfo.link = catlink
                cachedCategoryInfo.Add(srcid, catinfo)
            Else
                If parentId >= 0 AndAlso catinfo.parent <> parentId Then
                    SetCategoryState(catinfo.parent, -1)
                    catinfo.parent = parentId
                End If
            End If
            If sourceIds IsNot Nothing Then
                sourceIds.Add(srcid)
            End If

            ' increment source count
            '-------------------------
            ncat += 1

        Loop

        ' end of array
        '-------------
        ReadToken()
        Return True

    End Function
    Private Function ReadSource(ByRef sourceId As Integer,
                                ByRef sourceDescription As String,
                                ByRef sourceLink As String) As Boolean

        ' verify that we are looking for a source object
        '-----------------------------------------------
        ReadToken()
        If t <> JsonTokenType.JSON_OBJECT_BEGIN Then Return False
        ' sourceId is reset, so an object without "id" makes this return False, which aborts the
        ' whole sources array.
        sourceId = -1

        ' loop through name-value pairs and ignore values that we don't care about
        '-------------------------------------------------------------------------
        Do

            ' read name of next field
            '------------------------
            ReadToken()
            If t = JsonTokenType.JSON_OBJECT_END Then Exit Do
            If t <> JsonTokenType.JSON_FIELDNAME Then Return False

            ' store data in cache arrays
            '---------------------------
            If val = "id" Then

                ' read name
                ReadToken()
                If t <> JsonTokenType.JSON_NUMBER Then Return False
                sourceId = CType(val, Integer)

            ElseIf val = "name" Then

                ' read title
                ReadToken()
                If t <> JsonTokenType.JSON_STRING Then Return False
                sourceDescription = CType(val, String)

            ElseIf val = "link" Then

                ' read link
                ReadToken()
                If t <> JsonTokenType.JSON_STRING Then Return False
                sourceLink = CType(val, String)

            Else

                ' ignore items that don't fit into the above-specified entries
                '-------------------------------------------------------------
                j.SkipValue()

            End If
        Loop

        ' completed reading source
        '-------------------------
        Return (sourceId >= 0)

    End Function

    ' read FRED releases reply into memory
    ' ------------------------------------
    Public Function ReadReleasesReply(ByVal parentId As Integer, Optional ByRef releaseIds As ArrayList = Nothing) As Object

        ' read json file header
        '----------------------
        ReadToken()
        If t <> JsonTokenType.JSON_OBJECT_BEGIN Then Return False

        ' for each top-level field in json object, look for release data
        '--------------------------------------------------------------
        Dim releaseFound As Boolean = False
        Do

            ReadToken()
            If t = JsonTokenType.JSON_OBJECT_END Then Exit Do
            If t <> JsonTokenType.JSON_FIELDNAME Then Return False
            If val = "releases" Then
                releaseFound = True
                ReadReleasesArray(parentId, releaseIds)
            Else
                j.SkipValue()
            End If
        Loop

        ' check for end of object
        ReadToken()
        If t <> JsonTokenType.JSON_EOF Then Return False

        ' done
        Return releaseFound

    End Function
    Public Function ReadReleasesArray(ByVal parentId As Integer, Optional ByRef releaseIds As ArrayList = Nothing) As Boolean

        ' open the releases array
        '------------------------
        ReadToken()
        If t <> JsonTokenType.JSON_ARRAY_BEGIN Then Return False

        ' loop through release data
        '--------------------------
        Dim ncat As Integer = 0
        Do

            ' look for next release
            '-----------------------
            PeekToken()
            If t = JsonTokenType.JSON_ARRAY_END Then Exit Do

            ' read release data
            '-------------------
            Dim catid As Integer = -1
            Dim catdesc As String = Nothing
            Dim catlink As String = Nothing
            If Not ReadRelease(catid, catdesc, catlink) Then Return False

            ' look for release in our cache and create it if it's not defined
            '----------------------------------------------------------------
            Dim relid As Integer = catid + 200000000
            Dim catinfo As FredCategoryInfo = cachedCategoryInfo(relid)
            If catinfo Is Nothing Then
                catinfo = New FredCategoryInfo
                ' Unlike a new source, a new release always takes parentId, including -1.
                catinfo.parent = parentId
                catinfo.description = catdesc
                catinfo.link = catlink
                cachedCategoryInfo.Add(relid, catinfo)
            Else
                If parentId >= 0 AndAlso catinfo.parent <> parentId Then
                    SetCategoryState(catinfo.parent, -1)
                    catinfo.parent = parentId
                End If
                ' An entry first created from a release-date reply has no link. It gets one from
                ' the first releases reply that carries one, and a link already set is never
                ' replaced.
                If Len(catinfo.link) = 0 Then catinfo.link = catlink
            End If
            If releaseIds IsNot Nothing Then
                releaseIds.Add(relid)
            End If

            ' increment release count
            '-------------------------
            ncat += 1

        Loop

        ' end of array
        '-------------
        ReadToken()
        Return True

    End Function
    Private Function ReadRelease(ByRef releaseId As Integer,
                                 ByRef releaseDescription As String,
                                 ByRef releaseLink As String) As Boolean

        ' verify that we are looking for a release object
        '------------------------------------------------
        ReadToken()
        If t <> JsonTokenType.JSON_OBJECT_BEGIN Then Return False
        releaseId = -1

        ' loop through name-value pairs and ignore values that we don't care about
        '-------------------------------------------------------------------------
        Do

            ' read name of next field
            '------------------------
            ReadToken()
            If t = JsonTokenType.JSON_OBJECT_END Then Exit Do
            If t <> JsonTokenType.JSON_FIELDNAME Then Return False

            ' store data in cache arrays
            '---------------------------
            If val = "id" Then

                ' read name
                ReadToken()
                If t <> JsonTokenType.JSON_NUMBER Then Return False
                releaseId = CType(val, Integer)

            ElseIf val = "name" Then

                ' read title
                ReadToken()
                If t <> JsonTokenType.JSON_STRING Then Return False
                releaseDescription = CType(val, String)

            ElseIf val = "link" Then

                ' read link
                ReadToken()
                If t <> JsonTokenType.JSON_STRING Then Return False
                releaseLink = CType(val, String)

            Else

                ' ignore items that don't fit into the above-specified entries
                '-------------------------------------------------------------
                j.SkipValue()

            End If
        Loop

        ' completed reading release
        '--------------------------
        Return (releaseId >= 0)

    End Function

    ' read FRED release dates reply into memory
    ' -----------------------------------------
    Public Function ReadReleasesDatesReply(ByVal parentId As Integer, Optional ByRef releaseIds As ArrayList = Nothing) As Object

        ' read json file header
        ReadToken()
        If t <> JsonTokenType.JSON_OBJECT_BEGIN Then Return False

        ' for each top-level field in json object, look for release data
        '--------------------------------------------------------------
        Dim releaseFound As Boolean = False
        Do

            ReadToken()
            If t = JsonTokenType.JSON_OBJECT_END Then Exit Do
            If t <> JsonTokenType.JSON_FIELDNAME Then Return False
            If val = "release_dates" Then
                releaseFound = True
                ReadReleasesDatesArray(parentId, releaseIds)
            Else
                j.SkipValue()
            End If
        Loop

        ' check for end of object
        ReadToken()
        If t <> JsonTokenType.JSON_EOF Then Return False

        ' done
        Return releaseFound

    End Function
    Public Function ReadReleasesDatesArray(ByVal parentId As Integer, Optional ByRef releaseIds As ArrayList = Nothing) As Boolean

        ' open the release dates array
        '-----------------------------
        ReadToken()
        If t <> JsonTokenType.JSON_ARRAY_BEGIN Then Return False

        ' loop through release date data
        '-------------------------------
        Dim ncat As Integer = 0
        Do

            ' look for next release date
            '--------------------------
            PeekToken()
            If t = JsonTokenType.JSON_ARRAY_END Then Exit Do

            ' read release date data
            '-----------------------
            Dim catid As Integer = -1
            Dim catdesc As String = Nothing
            Dim catdate As Date = Nothing
            If Not ReadReleasesDate(catid, catdesc, catdate) Then Return False

            ' look for release in our cache and create it if it's not defined
            '----------------------------------------------------------------
            Dim relid As Integer = catid + 200000000
            Dim catinfo As FredCategoryInfo = cachedCategoryInfo(relid)
            If catinfo Is Nothing Then
                catinfo = New FredCategoryInfo
                catinfo.parent = parentId
                catinfo.description = catdesc
                cachedCategoryInfo.Add(relid, catinfo)
            ElseIf parentId >= 0 AndAlso catinfo.parent <> parentId Then
                SetCategoryState(catinfo.parent, -1)
                catinfo.parent = parentId
            End If
            If releaseIds IsNot Nothing Then
                releaseIds.Add(relid)
            End If

            ' increment release count
            '-------------------------
            ncat += 1

        Loop

        ' end of array
        '-------------
        ReadToken()
        Return True

    End Function
    Private Function ReadReleasesDate(ByRef releaseId As Integer,
                                 ByRef releaseDescription As String,
                                 ByRef releaseDate As Date) As Boolean

        ' verify that we are looking for a release date object
        '-----------------------------------------------------
        ReadToken()
        If t <> JsonTokenType.JSON_OBJECT_BEGIN Then Return False
        releaseId = -1

        ' loop through name-value pairs and ignore values that we don't care about
        '-------------------------------------------------------------------------
        Do

            ' read name of next field
            '------------------------
            ReadToken()
            If t = JsonTokenType.JSON_OBJECT_END Then Exit Do
            If t <> JsonTokenType.JSON_FIELDNAME Then Return False

            ' store data in cache arrays
            '---------------------------
            If val = "release_id" Then

                ' read id
                ReadToken()
                If t <> JsonTokenType.JSON_NUMBER Then Return False
                releaseId = CType(val, Integer)

            ElseIf val = "release_name" Then

                ' read title
                ReadToken()
                If t <> JsonTokenType.JSON_STRING Then Return False
                releaseDescription = CType(val, String)

            ElseIf val = "date" Then

                ' read date
                ReadToken()
                If t <> JsonTokenType.JSON_STRING Then Return False
                releaseDate = CType(val, Date)

            Else

                ' ignore items that don't fit into the above-specified entries
                '-------------------------------------------------------------
                j.SkipValue()

            End If
        Loop

        ' completed reading release
        '--------------------------
        Return (releaseId >= 0)

    End Function

    ' Add a category to the cached category info 
    ' ------------------------------------------
    Public Function AddCategory(ByVal categoryId As Integer,
                                 ByVal description As String,
                                 Optional ByVal parentId As Integer = -1) As Boolean

        ' look for category in our cache and create it if it's not defined
        '------------------------------------------------------------------
        Dim catinfo As FredCategoryInfo = cachedCategoryInfo(categoryId)
        ' An already cached category is left unchanged, including its description and parent, and
        ' False is returned.
        If catinfo Is Nothing Then
            catinfo = New FredCategoryInfo
            ' -1 marks the new category as not on the spreadsheet.
            catinfo.location = -1
            catinfo.parent = parentId
            catinfo.description = description
            cachedCategoryInfo.Add(categoryId, catinfo)
            Return True
        End If

        ' indicate no information added
        Return False

    End Function

    ' Find the category which is an ancestor of all other categories
    ' ------------------------------------------------------------------
    Public Function GetRootCategory() As Integer

        ' initialize work variables
        Dim catinfo As FredCategoryInfo = Nothing
        Dim catprev, cat As Integer
        Dim troot As Integer = -1

        ' for each category in the table
        Dim e As IDictionaryEnumerator = cachedCategoryInfo.GetEnumerator
        While e.MoveNext

            ' get key and value of category record in table
            cat = CType(e.Key, Integer)
            catinfo = CType(e.Value, FredCategoryInfo)

            ' loop up tree until we find something with no parent
            Do
                catprev = cat
                cat = catinfo.parent
                catinfo = cachedCategoryInfo(cat)
            Loop Until catinfo Is Nothing

            ' check if we've found a root category
            If troot >= 0 And catprev <> troot Then
                Me.DebugBreak()
            End If
            troot = catprev

        End While

        ' done
        Return troot

    End Function

    ' get location field of a cached category information
    ' ---------------------------------------------------
    Public Function GetCategoryState(ByVal categoryid As Integer) As Integer

        ' 1  = location on spreadsheet
        ' 0  = not on spreadsheet
        ' -1 = category not found
        '------------------------------
        Dim info As FredCategoryInfo = cachedCategoryInfo(categoryid)
        If info IsNot Nothing Then
            ' Any location >= 0, including 0, counts as on the spreadsheet.
            If info.location >= 0 Then
                Return 1
            Else
                Return 0
            End If
        End If
        Return -1

    End Function

    ' set location field of a cached category information
    ' ----------------------------------------------------
    Public Sub SetCategoryState(ByVal categoryId As Integer, Optional ByVal location As Integer = 0)

        ' look up category in our cache and set its location
        ' --------------------------------------------------
        Dim info As FredCategoryInfo = cachedCategoryInfo(categoryId)
        ' The default location 0 counts as on the spreadsheet; pass -1 to mark a category off it.
        ' Unknown ids are ignored.
        If info IsNot Nothing Then
            info.location = location
        End If

    End Sub

    ' return parent of object in category tree
    ' ----------------------------------------
    Public Function GetCategoryParent(ByVal categoryId As Integer) As Integer

        ' look up information in our cache and retrieve the parent
        '---------------------------------------------------------
        Dim info As FredCategoryInfo = cachedCategoryInfo(categoryId)
        If info IsNot Nothing Then
            Return info.parent
        Else
            Return -1
        End If

    End Function

    ' set parent of a category
    ' ------------------------
    Public Sub SetCategoryParent(ByVal categoryId As Integer, ByVal parentId As Integer)

        ' look up information in our cache and retrieve its parent
        '---------------------------------------------------------
        Dim info As FredCategoryInfo = cachedCategoryInfo(categoryId)
        ' The old parent is marked off the spreadsheet only when the parent actually changes.
        ' Unknown ids are ignored.
        If info IsNot Nothing Then

            ' save parent
            If info.parent <> parentId Then

                ' set current entry to non-spreadsheet location
                ' ---------------------------------------------
                SetCategoryState(info.parent, -1)
                info.parent = parentId
            End If
        End If
    End Sub

    ' return descriptions of object in category tree
    ' ---------------------------------------------
    Public Function GetCategoryDescription(ByVal categoryId As Integer, ByRef Parentid As Integer) As String


        ' look up information in our cache and retrieve the description
        '--------------------------------------------------------------
        Dim info As FredCategoryInfo = cachedCategoryInfo(categoryId)
        If info IsNot Nothing Then


            ' add to output tables
            Parentid = info.parent
            Return info.description

        End If

        ' Category not yet cached
        Parentid = -1
        Return Nothing
    End Function

    ' return link of object in category tree
    ' --------------------------------------
    Public Function GetCategoryLink(ByVal categoryId As Integer) As String

        ' look up information in our cache and retrieve the link
        '-------------------------------------------------------
        Dim info As FredCategoryInfo = cachedCategoryInfo(categoryId)
        If info IsNot Nothing Then
            Return info.link
        End If

        ' Category not yet cached
        Return Nothing
    End Function

    ' return descriptions of object in category tree
    ' ---------------------------------------------
    Public Function GetCategoryInfo(ByVal categoryid As Integer,
                                    ByRef parentId As Integer,
                                    ByRef description As String,
                                    ByRef categoryPath As String,
                                    ByRef childIds() As Integer,
                                    ByRef childDescriptions() As String,
                                    ByRef childSeriesNames() As String,
                                    ByRef childSeriesDescriptions() As String) As Boolean

        ' look up information in our cache and retrieve the children
        '-----------------------------------------------------------
        Dim info As FredCategoryInfo = cachedCategoryInfo(categoryid)
        If info IsNot Nothing Then

            ' save description and parent
            parentId = info.parent
            description = info.description

            ' gather child categories
            ' -----------------------
            Dim children As New ArrayList
            Dim z As IDictionaryEnumerator = cachedCategoryInfo.GetEnumerator
            ' Child categories come out in Hashtable enumeration order, which is not sorted.
            While z.MoveNext
                ' info is reused here; parentId and description were already copied out above.
                info = z.Value
                If info.parent = categoryid Then
                    children.Add(z.Key)
                End If
            End While

            ' load child id and descriptions into arrays
            ' -------------------------------------------
            Dim nSub As Integer = children.Count
            ' With no children, an upper bound of -1 yields empty arrays rather than Nothing.
            ReDim childIds(nSub - 1)
            ReDim childDescriptions(nSub - 1)
            Dim isub As Integer = 0
            For Each k As Object In children
                childIds(isub) = k
                info = cachedCategoryInfo(k)
                childDescriptions(isub) = info.description
                isub += 1
            Next k

            ' do series
            ' ---------
            Dim seriesInfo As FredSeriesInfo = Nothing
            Dim childData As New SortedList
            z = cachedSeriesInfo.GetEnumerator
            While z.MoveNext
                seriesInfo = z.Value
                If seriesInfo.parent = categoryid Then
                    ' Child series are ordered by their position in the reply they were last read
                    ' from. SortedList keys must be unique, so Add throws ArgumentException if two
                    ' child series share a location.
                    childData.Add(seriesInfo.location, z.Key)
                End If
            End While

            ' load child series into series names and descriptions
            Dim nSer As Integer = childData.Count
            ReDim childSeriesNames(nSer - 1)
            ReDim childSeriesDescriptions(nSer - 1)
            isub = 0
            z = childData.GetEnumerator
            While z.MoveNext
                Dim serid As Object = z.Current.Value
                childSeriesNames(isub) = serid
                seriesInfo = cachedSeriesInfo(serid)
                ' Example: description "Rate" with freqShort "M", saShort "SA" and unitsShort "%"
                ' gives "Rate (M,SA,%)". A missing short field shows as empty text between the
                ' commas.
                childSeriesDescriptions(isub) = seriesInfo.description & " (" & seriesInfo.freqShort & "," & seriesInfo.saShort & "," & seriesInfo.unitsShort & ")"
                isub += 1
            End While

            ' get category path
            ' -----------------
            categoryPath = GetCategoryPath(categoryid)

            ' done
            ' ----
            Return True

        End If

        ' Category not yet cached
        Return False

    End Function

    ' Get path to root node
    ' ---------------------
    Public Function GetCategoryPath(ByVal categoryId As Integer, Optional ByVal delim As String = " > ") As String

        ' initialize work variables
        Dim path As String = Nothing
        Dim catinfo As FredCategoryInfo = cachedCategoryInfo(categoryId)

        ' loop up tree for path
        Do While catinfo IsNot Nothing
            If path Is Nothing Then
                path = catinfo.description
            Else
                path = catinfo.description & delim & path
            End If
            ' The path is built root first by prefixing each ancestor. Example: C under B under
            ' root A gives "A > B > C". An uncached id gives Nothing, and a cycle in parent links
            ' would never end.
            catinfo = cachedCategoryInfo(catinfo.parent)
        Loop

        ' done
        Return path

    End Function

    ' return counts of cached objects
    ' -------------------------------
    Public Sub GetCachedObjectCounts(ByRef seriesCount As Integer,
                                     ByRef categoryCount As Integer)

        ' count series and categories that we've got stored
        seriesCount = cachedSeriesInfo.Count
        categoryCount = cachedCategoryInfo.Count

    End Sub

    ' initialize tag group table with built-in values
    ' -----------------------------------------------
    Public Shared Sub InitializeTagGroupTable()

        ' if table already initialized, there's nothing to do
        '----------------------------------------------------
        If TagGroupTable IsNot Nothing Then Exit Sub

        ' create the table
        '-----------------
        TagGroupTable = New ArrayList
        ' These seven groups always come first; tags replies can append unknown groups after them.
        ' Because of the check above, repeated calls do nothing.
        TagGroupTable.Add(New FredTagGroupInfo("freq", "Frequency", Nothing, True))
        TagGroupTable.Add(New FredTagGroupInfo("seas", "Seasonality", Nothing, True))
        TagGroupTable.Add(New FredTagGroupInfo("geot", "Geography Type", Nothing, False))
        TagGroupTable.Add(New FredTagGroupInfo("geo", "Geography", "popularity", True))
        TagGroupTable.Add(New FredTagGroupInfo("src", "Source", "seriesCount", True))
        TagGroupTable.Add(New FredTagGroupInfo("rls", "Release", "seriesCount", True))
        TagGroupTable.Add(New FredTagGroupInfo("gen", "Concept", "popularity", False))

        ' create an empty tag table
        TagTable = New Hashtable

    End Sub

    ' return array of all tagGroups (e.g. freq, seas, geot, etc. as strings)
    ' ------------------------------------------------------------------------
    Public Shared Function GetTagGroups(Optional ByVal forAddFilter As Boolean = False) As String()

        ' make sure that the group table has been (1) initialized
        '--------------------------------------------------------
        InitializeTagGroupTable()

        ' count the number of suitable tag groups
        Dim group As FredTagGroupInfo
        Dim ngroup As Integer = 0
        For igroup As Integer = 0 To TagGroupTable.Count - 1
            group = CType(TagGroupTable(igroup), FredTagGroupInfo)
            If Not forAddFilter OrElse group.includeTagInAddFilter Then
                ngroup = ngroup + 1
            End If
        Next igroup

        ' create list of tag groups 
        '---------------------------
        Dim tgList(ngroup - 1) As String
        ' Both passes apply the same filter, so the array is exactly filled. forAddFilter keeps
        ' only groups flagged includeTagInAddFilter.
        ngroup = 0
        For igroup As Integer = 0 To TagGroupTable.Count - 1
            group = CType(TagGroupTable(igroup), FredTagGroupInfo)
            If Not forAddFilter OrElse group.includeTagInAddFilter Then
                tgList(ngroup) = group.tagGroupId
                ngroup = ngroup + 1
            End If
        Next igroup

        ' done
        Return tgList
    End Function

    ' return information about a tagGroup to enable the forming of query items
    ' --------------------------------------------------------------------------------
    Public Shared Function TagGroupLookup(ByVal groupId As String) As FredTagGroupInfo

        ' make sure that the group table has been (1) initialized
        '--------------------------------------------------------
        InitializeTagGroupTable()

        ' look for desired group
        '-----------------------
        For Each group As FredTagGroupInfo In TagGroupTable
            If group.tagGroupId = groupId Then
                Return group
            End If
        Next group

        ' not found
        Return Nothing
    End Function

    ' return information about a tag
    ' -----------------------------------------
    Public Shared Function TagLookup(ByVal tagId As String) As FredTagInfo

        ' make sure that the group table has been (1) initialized
        '--------------------------------------------------------
        InitializeTagGroupTable()

        ' look for desired tag
        '---------------------
        Return TagTable(tagId)

    End Function

    ' return list of items in a tag group (limited to itemLimit items in sort order)
    ' ------------------------------------------------------------------------------
    Public Shared Function TagGroupContents(ByVal groupId As String, ByVal itemLimit As Integer, ByRef limitExceeded As Boolean, ByVal requiredItem As String) As String()

        ' create a temporary list of tagIds in the groupId
        '-------------------------------------------------
        Dim list As New ArrayList
        ' TagTable is used here without InitializeTagGroupTable, so that call or a tags reply must
        ' already have created it.
        Dim z As IDictionaryEnumerator = TagTable.GetEnumerator
        While z.MoveNext
            Dim entry As Object = z.Current
            Dim tag As FredTagInfo = entry.Value
            If tag.parent = groupId Then list.Add(entry.Key)
        End While

        ' set the limitExceeded status
        If list.Count > itemLimit Then
            ' Only past the limit is the group's sort field used and requiredItem applied. Within
            ' the limit the full list is sorted alphabetically and requiredItem is ignored.
            limitExceeded = True

            ' sort list into popularity order
            Dim group As FredTagGroupInfo = TagGroupLookup(groupId)
            ' Tags are sorted by the group's sort field, highest first, then cut to itemLimit. A
            ' group with no sort field (freq, seas and groups a reply added) sorts by popularity.
            list.Sort(New tagComparer(If(group.tagSortField, "popularity"), True))

            ' if list is too long, truncate it
            '-----------------------------------
            list.RemoveRange(itemLimit, list.Count - itemLimit)

            ' append required item 
            If Len(requiredItem) > 0 Then
                Dim k As Integer = list.IndexOf(requiredItem)
                If k >= 0 Then
                    list.RemoveAt(k)
                End If
                ' The required item is moved or added at the front, so the list can hold itemLimit
                ' + 1 entries. Example: with limit 3 and the required item outside the top 3, 4
                ' entries are returned.
                list.Insert(0, requiredItem)
            End If

        Else

            ' all items, no drop
            limitExceeded = False

            ' sort list in alphabetical order
            list.Sort()

        End If

        ' Copy ordered items to an array
        Dim alist(list.Count - 1) As String
        For k As Integer = 0 To list.Count - 1
            alist(k) = CType(list(k), String)
        Next

        ' done
        Return alist
    End Function

    ' compare tags on a sort field
    ' ----------------------------
    Public Class tagComparer
        Implements System.Collections.IComparer
        Private sortField As String
        Private descending As Boolean
        Public Sub New(_sortField As String, _descending As Boolean)
            sortField = _sortField
            descending = _descending
        End Sub
        ''' <summary>
        ''' x and y are tag ids, looked up in the Shared TagTable; both must be present there.
        ''' </summary>
        Public Function Compare(x As Object, y As Object) As Integer Implements System.Collections.IComparer.Compare

            ' get tags
            Dim xtag As FredTagInfo = CType(FredParser.TagTable(x), FredTagInfo)
            Dim ytag As FredTagInfo = CType(FredParser.TagTable(y), FredTagInfo)

            ' determine sorting direction
            Dim sign As Integer = 1
            ' A sign of -1 reverses every comparison, so with descending True larger counts or
            ' popularity sort first.
            If descending Then sign = -1

            ' compare tags on designated sort field
            If sortField = "seriesCount" Then
                If xtag.seriesCount < ytag.seriesCount Then
                    Compare = -1 * sign
                ElseIf xtag.seriesCount > ytag.seriesCount Then
                    Compare = 1 * sign
                Else
                    Compare = 0
                End If
            ElseIf sortField = "popularity" Then
                If xtag.popularity < ytag.popularity Then
                    Compare = -1 * sign
                ElseIf xtag.popularity > ytag.popularity Then
                    Compare = 1 * sign
                Else
                    Compare = 0
                End If
            Else

                ' unknown sort comparison
                Debugger.Break()
                ' An unknown sort field treats all tags as equal after the break, leaving their
                ' order to the sort.
                Compare = 0

            End If

        End Function
    End Class

    ' Read tags reply
    ' ---------------
    Public Function ReadTagsReply(ByRef tagsRead As Integer, Optional ByRef tagIds As ArrayList = Nothing) As Boolean

        ' initialize tagTable if none existing
        ' ------------------------------------
        InitializeTagGroupTable()

        ' read tags object
        '-----------------
        ReadToken()
        If t <> JsonTokenType.JSON_OBJECT_BEGIN Then Return False
        tagsRead = 0
        Dim tagFound As Boolean = False
        Do

            ' look for tag information
            '-------------------
            ReadToken()
            If t = JsonTokenType.JSON_OBJECT_END Then Exit Do
            If t <> JsonTokenType.JSON_FIELDNAME Then Return False
            If val = "tags" Then

                ' the command we requested has been received
                '--------------------------------------------
                tagFound = True
                If Not ReadTagsArray(tagsRead, tagIds) Then Return False

            Else
                j.SkipValue()
            End If
        Loop

        ' check that this is the end of the file
        ReadToken()
        If t <> JsonTokenType.JSON_EOF Then Return False

        ' done
        Return tagFound
    End Function

    ' Read array of tags
    ' ------------------
    Public Function ReadTagsArray(ByRef tagCount As Integer, Optional ByRef tagIds As ArrayList = Nothing) As Boolean

        ' read array of tags from Fred
        '-----------------------------
        ReadToken()
        If t <> JsonTokenType.JSON_ARRAY_BEGIN Then Return False
        ' tagCount is ByRef and reset here, so the caller sees how many tags were read even after
        ' a False return.
        tagCount = 0

        While True

            ' look for next tag
            PeekToken()
            If t = JsonTokenType.JSON_ARRAY_END Then Exit While

            ' read next tag
            Dim tagId As String = Nothing
            Dim parent As String = Nothing
            Dim desc As String = Nothing
            ' Assigning Nothing to these numeric locals gives 0, so a tag without popularity or
            ' series_count stores 0.
            Dim popularity As Double = Nothing
            Dim seriesCount As Integer = Nothing
            If Not ReadTag(tagId, parent, desc, popularity, seriesCount) Then Return False

            ' check for tag either adding a new one
            ' or modifying maybe existing one
            ' -------------------------------------
            Dim tagInfo As FredTagInfo = CType(TagTable(tagId), FredTagInfo)
            ' A new tag records its position in this reply as location. An existing tag keeps its
            ' group, description and popularity; only location and series count are refreshed.
            If tagInfo Is Nothing Then
                tagInfo = New FredTagInfo
                tagInfo.parent = parent
                tagInfo.description = desc
                tagInfo.location = tagCount
                tagInfo.popularity = popularity
                tagInfo.seriesCount = seriesCount
                TagTable.Add(tagId, tagInfo)

                ' create a tag group entry if not existing
                Dim tagGroupInfo As FredTagGroupInfo = TagGroupLookup(parent)
                ' A group missing from the built-in list gets an entry with no name or sort field,
                ' and it is excluded from the add-filter list.
                If tagGroupInfo Is Nothing Then

                    ' add a new entry for non-defined group
                    tagGroupInfo = New FredTagGroupInfo(parent, Nothing, Nothing, False)
                    TagGroupTable.Add(tagGroupInfo)

                End If

            Else

                ' update existing tag info
                tagInfo.location = tagCount
                tagInfo.seriesCount = seriesCount
            End If

            ' add tag to list of tags
            ' -----------------------
            If tagIds IsNot Nothing Then
                tagIds.Add(tagId)
            End If

            ' increment number of tags read
            tagCount += 1

        End While

        ' end of array
        ReadToken()

        ' done
        Return True
    End Function

    ' Read tag
    ' --------
    Private Function ReadTag(ByRef tagId As String,
                             ByRef tagGroup As String,
                             ByRef tagDescription As String,
                             ByRef Popularity As Double,
                             ByRef seriesCount As Integer) As Boolean

        ' verify that we are looking for a tag
        ReadToken()
        If t <> JsonTokenType.JSON_OBJECT_BEGIN Then Return False
        ' Only the id is reset. Group, description, popularity and count keep the caller's values
        ' when their fields are missing. A missing name returns False, which ends the whole array.
        tagId = Nothing

        ' loop through name-value pairs and ignore values that we don't care about
        Do

            ' read name of next field
            ReadToken()
            If t = JsonTokenType.JSON_OBJECT_END Then Exit Do
            If t <> JsonTokenType.JSON_FIELDNAME Then Return False

            ' store data in cache arrays
            If val = "name" Then

                ' read name
                ReadToken()
                If t <> JsonTokenType.JSON_STRING Then Return False
                tagId = CType(val, String)

            ElseIf val = "group_id" Then

                ' read group
                ReadToken()
                If t <> JsonTokenType.JSON_STRING Then Return False
                tagGroup = CType(val, String)

            ElseIf val = "notes" Then

                ' read notes
                ReadToken()
                If t <> JsonTokenType.JSON_STRING Then Return False
                tagDescription = CType(val, String)

            ElseIf val = "popularity" Then

                ' read popularity
                ReadToken()
                If t <> JsonTokenType.JSON_NUMBER Then Return False
                Popularity = CType(val, Double)

            ElseIf val = "series_count" Then

                ' read series count
                ReadToken()
                If t <> JsonTokenType.JSON_NUMBER Then Return False
                seriesCount = CType(val, Integer)

            Else

                ' ignore items that don't fit into the above-specified entries
                j.SkipValue()

            End If
        Loop

        ' completed reading tag
        Return Len(tagId) > 0

    End Function
End Class

''' <summary>
''' Serves EViews database calls against Bloomberg through a shared DatabaseManager, which holds the
''' session, services, timeout settings, field lists and the choices from the last search. The
''' constructor normalizes and checks the sector. Both read entry points first call
''' ReadObjectAttributesCore, which sends one ReferenceDataRequest, fills the attribute table and
''' derives the source frequency and start and end dates from the history start fields. ReadObject
''' then either returns a known scalar value or sends a HistoricalDataRequest or an
''' IntradayBarRequest and collects values with matching dates. Searches fill a result table that
''' SearchNext walks, and the write, copy and delete calls do nothing.
''' </summary>
Public Class Database
  Implements EViewsEdx.IDatabase

  ''' <summary>
  ''' Shared manager that every request, error and search setting here goes through; instances using
  ''' the same manager see each other's last search sector and dialog choices.
  ''' </summary>
  Private manager As DatabaseManager
  ''' <summary>
  ''' Sector in proper case, or empty when none or "None" was given; passed to ParseObjectId as the
  ''' default sector for every object id this instance reads.
  ''' </summary>
  Private databaseId As String

  ''' <summary>
  ''' Compact form used for the startDate of historical requests, matching the literal "18800101"
  ''' fallback used there.
  ''' </summary>
  Private Const isoDateFormatShort As String = "yyyyMMdd"
  Private Const isoDateFormatLong As String = "yyyy-MM-dd"
  Private Const bloombergDateFormat As String = "M/d/yyyy"
  Private Const altBloombergDateFormat As String = "d/M/yyyy"

  ''' <summary>
  ''' Two-column result table filled by SearchByAttributes, with the symbol in column 0 and the
  ''' description in column 1; SearchNext reads rows 0 up to searchResultCount minus 1.
  ''' </summary>
  Private searchResults As Object
  ''' <summary>
  ''' Number of filled result rows. SearchAbort sets it to -1, so SearchNext then returns False for
  ''' any position.
  ''' </summary>
  Private searchResultCount As Integer
  ''' <summary>
  ''' Row that SearchNext returns next. It is set to -1 when a search is sent and to 0 when a
  ''' results message arrives.
  ''' </summary>
  Private currentSearchResult As Integer
  Private fieldHashTable As System.Collections.Hashtable

  ''' <summary>
  ''' US English culture used for every exact date parse, so reading text dates does not depend on
  ''' the user's own culture settings.
  ''' </summary>
  Private USCultInfo As System.Globalization.CultureInfo

  Public Declare Function GetModuleHandle Lib "kernel32" Alias "GetModuleHandleA" (ByVal lpModuleName As String) As Long
  Public Declare Function GetModuleFileName Lib "kernel32" Alias "GetModuleFileNameA" (ByVal hModule As Long, ByVal lpFileName As String, ByVal nSize As Long) As Long

  ''' <summary>
  ''' Proper-cases and validates the sector, records it as the manager's search sector if none is
  ''' recorded yet, and only then asks the manager to open its session on the given server and port.
  ''' </summary>
  Public Sub New(ByRef mgr As DatabaseManager, ByVal dbid As String, ByVal server As String, ByVal port As Integer)
    manager = mgr
    USCultInfo = System.Globalization.CultureInfo.CreateSpecificCulture("en-US")
    ' Trimmed and proper-cased, so " equity " and "EQUITY" both become "Equity"; "none" in any
    ' case becomes "None" and is then cleared to mean no sector.
    databaseId = StrConv(Trim(dbid), VbStrConv.ProperCase)
    If databaseId = "None" Then
      databaseId = ""
    End If

    ' Checked before OpenSession, so a sector the manager rejects fails with a COMException before
    ' any session is opened.
    If Len(databaseId) > 0 And Not manager.IsYellowKey(databaseId) Then
      Throw New System.Runtime.InteropServices.COMException("Invalid sector '" & databaseId & "'", -2147219387)
    End If

    ' Only the first sector recorded becomes the default filter for SearchByAttributes; later
    ' instances leave an existing value alone until the browse dialog replaces it.
    If Len(manager.lastYellowKeySearch) = 0 Then
      manager.lastYellowKeySearch = databaseId
    End If

    manager.OpenSession(server, port)
  End Sub

  ''' <summary>
  ''' Passes the error element to the manager along with the kind of failure ("response", "security"
  ''' or "field") and the security or field it concerns.
  ''' </summary>
  Private Sub ProcessError(ByVal exception As Bloomberglp.Blpapi.Element,
                           ByVal elementType As String,
                           ByVal elementValue As String)
    manager.ProcessError(exception, elementType, elementValue)
  End Sub


  Public Sub BeginWrite(ByVal label As String) Implements EViewsEdx.IDatabase.BeginWrite
    ' Do nothing.
  End Sub
  Public Sub Close() Implements EViewsEdx.IDatabase.Close
    ' Do nothing.
  End Sub

  ''' <summary>
  ''' Returns without effect and leaves destObjectId as passed.
  ''' </summary>
  Public Sub CopyObject(ByVal srcObjectId As String, ByRef destObjectId As String, Optional ByVal overwrite As Boolean = False) Implements EViewsEdx.IDatabase.CopyObject
  End Sub
  Public Sub DeleteObject(ByVal objectId As String) Implements EViewsEdx.IDatabase.DeleteObject
  End Sub
  ''' <summary>
  ''' Returns Nothing for every command id; GetCommandIds likewise reports no commands.
  ''' </summary>
  Public Function DoCommand(ByVal commandId As String, ByVal args As Object) As Object Implements EViewsEdx.IDatabase.DoCommand
    Return Nothing
  End Function

  Public Sub EndWrite(ByVal reserved As Integer) Implements EViewsEdx.IDatabase.EndWrite
    ' Do nothing.
  End Sub

  ''' <summary>
  ''' No database-level attributes are reported.
  ''' </summary>
  Public Function GetAttributes() As Object Implements EViewsEdx.IDatabase.GetAttributes
    Return Nothing
  End Function

  Public Function GetCommandIds() As Object Implements EViewsEdx.IDatabase.GetCommandIds
    Return Nothing
  End Function

  Public Sub ListObjectAttributes(ByRef attributeList As String, ByVal delim As String, ByRef scanForCustom As Boolean) Implements EViewsEdx.IDatabase.ListObjectAttributes
    ' Do nothing.  We do not support custom user fields.
  End Sub

  ''' <summary>
  ''' Linear search of column 0 of a two-column table, returning column 1 of the first match, or
  ''' Nothing when the name is absent. Callers depend on Len(Nothing) being 0, so a missing field
  ''' and an empty one follow the same fallback path.
  ''' </summary>
  Private Function GetAttribute(ByRef attr As Object, ByVal fieldName As String) As Object
    Dim i As Integer
    For i = 0 To attr.GetLength(0) - 1
      If attr(i, 0) = fieldName Then
        Return attr(i, 1)
      End If
    Next
    Return Nothing
  End Function

  ''' <summary>
  ''' Replaces the value of an existing name; otherwise writes the pair into the first row whose
  ''' name is empty or Nothing. This depends on the spare rows that ReadObjectAttributesCore leaves
  ''' after the fields it keeps.
  ''' </summary>
  Private Sub SetAttribute(ByRef attr As Object, ByVal fieldName As String, ByVal fieldVal As Object)
    Dim i As Integer
    For i = 0 To attr.GetLength(0) - 1
      If attr(i, 0) = fieldName Then
        attr(i, 1) = fieldVal
        Exit Sub
      ElseIf Len(attr(i, 0)) = 0 Then
        Exit For
      End If
    Next
    ' After Exit For, i is the first free row. For example, with three kept fields followed by
    ' cleared rows, "type" lands in row 3.
    attr(i, 0) = fieldName
    attr(i, 1) = fieldVal
  End Sub

  ' Parses the data format returned by Bloomberg into a format that can be directly input
  ' to EViews.  Also returns the requested data frequency (and convets to upper case),
  ' as a string.  Extracts the date range and frequence suffix (if present).
  Public Function ParseDestFreqInfo(ByRef destFreqStep As Integer,
                                       ByRef destFreqSuffix As String,
                                        ByRef destStart As Date,
                                        ByRef destEnd As Date,
                                       ByVal destFreqInfo As String) As String
    Dim strs As Object
    Dim freqstr As String
    Dim rawfreq As String
    Dim lparen As Integer
    Dim prefixLength As Integer

    ' An empty string, or one starting with "U", yields step 1, no suffix and an empty letter, and
    ' leaves destStart and destEnd as the caller passed them.
    If Len(destFreqInfo) > 0 And
       Left(destFreqInfo, 1) <> "U" Then
      ' The expected form is "<freq> <start> <end>" separated by single spaces. The two dates go
      ' through VB's implicit String-to-Date conversion, which follows the current culture.
      strs = destFreqInfo.Split(" "c)
      freqstr = strs(0)

      destStart = strs(1)
      destEnd = strs(2)

      ' A suffix can follow in parentheses. For "5D(1-5)", lparen is 2, rawfreq is "5D" and the
      ' suffix is Substring(3, 3), which is "1-5", without the closing parenthesis. A "(" in the
      ' first position is not treated as a suffix.
      lparen = freqstr.IndexOf("(")
      If lparen > 0 Then
        rawfreq = Left(freqstr, lparen)
        destFreqSuffix = freqstr.Substring(lparen + 1, Len(freqstr
                     ) - lparen - 2)
      Else
        rawfreq = freqstr
        destFreqSuffix = ""
      End If

      prefixLength = Len(rawfreq)

      ' Shrinks the prefix until it is numeric. For "12MIN", the candidates "12MIN", "12MI" and
      ' "12M" fail and "12" passes, so the step is 12 and the letter is "MIN". With no leading
      ' digits, prefixLength reaches 0 and the step defaults to 1.
      While prefixLength >= 1
        If IsNumeric(Left(rawfreq, prefixLength)) Then Exit While
        prefixLength -= 1
      End While
      Dim freqletter As String
      freqletter = rawfreq.Substring(prefixLength)

      If prefixLength > 0 Then
        destFreqStep = Left(rawfreq, prefixLength)
      Else
        destFreqStep = 1
      End If
      ' Upper-cased, so "m" and "M" both select monthly in the callers' comparisons.
      ParseDestFreqInfo = freqletter.ToUpper()
    Else
      destFreqStep = 1
      destFreqSuffix = ""
      ParseDestFreqInfo = ""
    End If
  End Function

  ' Makes the Bloomberg request needed to read an EViews object, and returns
  ' the resulting attributes and value at the current date. Also extracts the source
  ' frequency of the data.  Handles coercion of data to the required frequency
  ' if a destination frequency is specified.
  ' Stores information representing the security ID, the yellow key, and the field ID
  ' in the output variables yfsymbol, yfsuffix, and fieldId, respectively.
  ' Returns the number of rows used for the attribute table, so that the client can add
  ' additional entries beyond the end.
  '
  ' Optionally takes a field to retrieve, in which case the destFreqInfo is ignored
  ' and the input freq and date range might not be correct.  This option should
  ' be used with care.  It's assumed if it is used with isKnownScalar, that there
  ' is no historical data for the given date, and a valid static field value exists,
  ' so that the historical date request is not made and an empty date range is returned.
  ' If the field has to return the starting and ending dates without retrieving historical
  ' date, then isKnownScalar should be false.
  Public Function ReadObjectAttributesCore(ByRef srcFreq As String,
                                        ByRef srcStartdate As Date,
                                        ByRef srcEndDate As Date,
                                          ByVal objectId As String, ByVal destFreqInfo As String,
                                        ByRef attr As Object,
                                        ByVal userFieldName As String,
                                        ByRef fieldVal As Object, ByVal isKnownScalar As Boolean) As Integer

    Dim sym As String = Nothing
    Dim series As String = Nothing
    Dim fieldid As String = Nothing
    Dim request As Bloomberglp.Blpapi.Request
    Dim reqElem As Bloomberglp.Blpapi.Element
    Dim [overrides] As System.Collections.Hashtable = Nothing
    Dim bbergSym As String
    Dim destFreqLetter As String
    Dim destFreqStep As Integer
    Dim destFreqSuffix As String = Nothing
    Dim destStart As Date
    Dim destEnd As Date
    Dim sfields As String()
    Dim staticFields As System.Collections.ArrayList

    ' Returns the security string to request and sets series and fieldid by reference; series
    ' selects the sector field list and the index-only fields below.
    bbergSym = manager.ParseObjectId(sym, series, fieldid, [overrides], objectId, databaseId)

    ' A field named inside the object id takes precedence over userFieldName.
    If Len(fieldid) = 0 Then
      fieldid = userFieldName
    End If

    ' Only the letter is used in this method, to choose which history start field describes the
    ' source range.
    destFreqLetter = ParseDestFreqInfo(destFreqStep, destFreqSuffix, destStart, destEnd, destFreqInfo)

    ' A single ReferenceDataRequest for the one security carries every static field, metadata
    ' field and the requested field together.
    request = manager.GetRefService().CreateRequest("ReferenceDataRequest")
    request.GetElement("securities").AppendValue(bbergSym)
    reqElem = request.GetElement("fields")

    ' We need to map the field names for some static fields if they are different
    ' from the standard Bloomberg field names.  We'll save the respective
    ' names in a hash table
    Dim fieldHash As New System.Collections.Hashtable()
    Dim fieldCount As Integer = 0

    ' For a known scalar the configured static lists are skipped, so only the metadata fields and
    ' the requested field are fetched.
    If Not isKnownScalar Then
      ' Add in the set of static fields requested by the user.
      sfields = manager.StaticFieldListByYellowKey("All")
      If Not sfields Is Nothing Then
        For Each staticField As String In sfields
          Dim userFieldNameTemp As String = Nothing
          Dim bbergFieldId As String
          ' The returned id is what gets requested, and userFieldNameTemp, when it is not empty,
          ' becomes that field's display name in the attribute table.
          bbergFieldId = manager.SplitFieldSpec(userFieldNameTemp, staticField)
          reqElem.AppendValue(bbergFieldId)
          ' Hashtable.Add throws an ArgumentException if the "All" list gives an alias to the same
          ' id twice; the sector loop below uses the indexer and overwrites instead.
          If Len(userFieldNameTemp) > 0 Then
            ' A field given an alias in both the "All" list and the sector list takes the
            ' sector's, set in the loop below.
            fieldHash.Add(bbergFieldId, userFieldNameTemp)
          End If
        Next
        fieldCount += sfields.Count
      End If

      ' Sector-specific fields are appended after the common ones, with the sector taken from the
      ' parsed object id.
      sfields = manager.StaticFieldListByYellowKey(series)
      If Not sfields Is Nothing Then
        For Each staticField As String In sfields
          Dim userFieldNameTemp As String = Nothing
          Dim bbergFieldId As String
          bbergFieldId = manager.SplitFieldSpec(userFieldNameTemp, staticField)
          reqElem.AppendValue(bbergFieldId)
          If Len(userFieldNameTemp) > 0 Then
            fieldHash(bbergFieldId) = userFieldNameTemp
          End If
        Next
        fieldCount += sfields.Count
      End If
    End If

    ' Find some fields whether for data or static
    staticFields = New Collections.ArrayList()
    ' These metadata fields are always requested. At the end, trailing attribute rows whose names
    ' appear in this list are removed, so the caller usually sees them only through srcFreq,
    ' srcStartdate and srcEndDate.
    staticFields.Add("HISTORY_START_DT")
    staticFields.Add("LAST_UPDATE_DT")
    staticFields.Add("LAST_UPDATE_DATE_EOD")
    ' Index securities also report their own frequency and a history start for each frequency,
    ' which are used to derive the source range.
    If series = "Index" Then
      staticFields.Add("INDX_FREQ")
      staticFields.Add("INDX_HIST_START_DT")
      staticFields.Add("INDX_HIST_START_DT_DAILY")
      staticFields.Add("INDX_HIST_START_DT_WEEKLY")
      staticFields.Add("INDX_HIST_START_DT_MONTHLY")
      staticFields.Add("INDX_HIST_START_DT_QUARTERLY")
      staticFields.Add("INDX_HIST_START_DT_YEARLY")
    End If

    ' The requested field is added to the same list, so it is also checked when trailing rows are
    ' trimmed; its value still reaches the caller through fieldVal.
    If Len(fieldid) > 0 Then
      staticFields.Add(fieldid)
    End If

    For Each staticField As Object In staticFields
      reqElem.AppendValue(staticField)
    Next

    ' Make the request
    manager.session.SendRequest(request, Nothing)

    ' Handle response, get data
    ' Get date format. Apply '/' to date format and find out if it uses '/' preceeding the
    ' year component of the date.  Modify as necessary to determine parsing format
    ' for date string.

    Dim dateFormatString As String
    Dim dateFormatStringPrepared As String

    ' The culture's short date pattern decides how slash-separated text dates are read. For
    ' example, "dd.MM.yyyy" is handled as "dd/MM/yyyy".
    dateFormatString = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern

    If dateFormatString.Contains(".") Then
      dateFormatString = Replace(dateFormatString, ".", "/")
    End If

    ' Dashes become slashes unless the first dash is at index 3. For example, "dd-MM-yyyy" becomes
    ' "dd/MM/yyyy" and "yyyy-MM-dd" becomes "yyyy/MM/dd".
    If dateFormatString.Contains("-") And Not dateFormatString.IndexOf("-") = 3 Then
      dateFormatString = Replace(dateFormatString, "-", "/")
    End If

    ' Escaping makes "/" a literal character in .NET format strings rather than the culture's date
    ' separator. This pattern is used to format HISTORY_START_DT further down.
    dateFormatStringPrepared = Replace(dateFormatString, "/", "\/")
    Replace(dateFormatStringPrepared, "yyyy", "yy")

    ' Gather all possible formats for allowing parsing to check the format against
    ' all options
    Dim dMonthYearFormatStringList As String() = {"d\/M\/yyyy", "dd\/MM\/yyyy", "d\/M\/yy", "dd\/MM\/yy"}
    Dim MdYearFormatStringList As String() = {"M\/d\/yyyy", "MM\/dd\/yyyy", "M\/d\/yy", "MM\/dd\/yy"}
    Dim yyMdFormatStringList As String() = {"yyyy\/M\/d", "yyyy\/MM\/dd", "yy\/M\/d", "yy\/MM\/dd"}

    ' Only the first character of the pattern is checked: "d" means day first, "y" means year
    ' first, and anything else is read as month first.
    Dim startsWithDayMonth As Boolean = Mid(dateFormatString, 1, 1) = "d"
    Dim startsWithYear As Boolean = Mid(dateFormatString, 1, 1) = "y"

    ' Now get the data
    Dim i As Integer
    Dim timeoutCount As Integer
    Dim rowCount As Integer
    Dim eventObj As Bloomberglp.Blpapi.Event
    ' rowCount ends as the number of fields in the last security element handled, which is also
    ' the number of attr rows before the three spare ones.
    rowCount = 0
    timeoutCount = 0
    Do
      ' Only consecutive TIMEOUT events add up, because any other event resets timeoutCount.
      ' With an interval of 500 and a total of 5000, the eleventh timeout in a row throws.
      eventObj = manager.session.NextEvent(manager.timeOutInterval)
      If eventObj.Type = Bloomberglp.Blpapi.Event.EventType.TIMEOUT Then
        timeoutCount += manager.timeOutInterval
        If timeoutCount > manager.timeOutTotal Then
          Throw New System.Runtime.InteropServices.COMException(manager.timeOutMessage, -2147219387)
        End If
      Else
        timeoutCount = 0
      End If

      ' Partial and final responses both carry data, and the loop ends only after the RESPONSE
      ' event has been processed.
      If eventObj.Type = Bloomberglp.Blpapi.Event.EventType.PARTIAL_RESPONSE Or
         eventObj.Type = Bloomberglp.Blpapi.Event.EventType.RESPONSE Then
        For Each msg As Bloomberglp.Blpapi.Message In eventObj
          If msg.HasElement("responseError") Then
            Dim errorElement As Bloomberglp.Blpapi.Element
            errorElement = msg.GetElement("responseError")
            ProcessError(errorElement, "response", "")
          Else
            Dim securityList As Bloomberglp.Blpapi.Element
            securityList = msg.GetElement("securityData")
            For i = 0 To securityList.NumValues - 1
              Dim securityElement As Bloomberglp.Blpapi.Element
              ' New index to securityList value is in object form.
              securityElement = securityList.Item(i)
              Dim security As String
              Dim sequenceNumber As Integer
              security = securityElement.GetElementAsString("security")
              sequenceNumber = securityElement.GetElementAsString("sequenceNumber")
              If securityElement.HasElement("securityError") Then
                Dim errorElement As Bloomberglp.Blpapi.Element
                errorElement = securityElement.GetElement("securityError")
                ProcessError(errorElement, "security", security)
              Else
                Dim fieldSet As Bloomberglp.Blpapi.Element
                Dim numValues As Integer

                ' Verify no specific errors regarding our specific data item/field ID.
                Dim securityExceptionArray As Bloomberglp.Blpapi.Element
                securityExceptionArray = securityElement.GetElement("fieldExceptions")
                Dim j As Integer
                For j = 0 To securityExceptionArray.NumValues - 1
                  Dim securityException As Bloomberglp.Blpapi.Element
                  Dim exceptionFieldId As String
                  securityException = securityExceptionArray.GetValueAsElement(j)
                  exceptionFieldId = securityException.GetElementAsString("fieldId")
                  ' Throw the error only if the user-specified static field is in the exception
                  ' list and it is a genuine exception and not because the static field is not applicable
                  ' to a Reference data request.
                  If Len(fieldid) > 0 And exceptionFieldId = fieldid Then
                    Dim errorElement As Bloomberglp.Blpapi.Element
                    errorElement = securityException.GetElement("errorInfo")
                    ' Some fields will never pass the exception test for reference data,
                    ' so fields not applicable to reference data are not reported.
                    If Not errorElement.HasElement("subcategory") OrElse
                       Not errorElement.GetElementAsString("subcategory") = "NOT_APPLICABLE_TO_REF_DATA" Then
                      ProcessError(errorElement, "field", fieldid)
                    End If
                  End If
                Next

                ' fieldData holds one element for each returned field, named by its Bloomberg id.
                fieldSet = securityElement.GetElement("fieldData")
                numValues = fieldSet.NumElements

                rowCount = numValues

                ' Upper bound numValues + 2 gives numValues rows plus three spare rows, where
                ' ReadObjectAttributes appends freq, start and end or SetAttribute appends type.
                ' With one security requested, this runs once per read.
                attr = New Object(numValues - 1 + 3, 1) {}

                Dim j2 As Integer
                For j2 = 0 To numValues - 1
                  Dim field2 As Bloomberglp.Blpapi.Element
                  field2 = fieldSet.GetElement(j2)
                  Dim fieldName As String
                  fieldName = field2.Name().ToString()

                  ' Values are normalized: Bloomberg datetimes become .NET dates, numeric values
                  ' become doubles, and everything else is kept as text.
                  Dim bbergVal As Object = field2.GetValue()
                  Dim newFieldVal As Object = Nothing
                  If (TypeOf (bbergVal) Is Bloomberglp.Blpapi.Datetime) Then
                    newFieldVal = field2.GetValueAsTime().ToSystemDateTime()
                  ElseIf IsNumeric(bbergVal) Then
                    newFieldVal = field2.GetValueAsFloat64()
                  Else
                    newFieldVal = field2.GetValueAsString()
                    Dim strFieldVal As String = newFieldVal

                    ' When the culture puts the day first, a text value with slashes at positions
                    ' 3 and 6 has its first two parts swapped, so "ab/cd/rest" becomes
                    ' "cd/ab/rest" and can be read by the day-first formats.
                    If startsWithDayMonth And Mid(strFieldVal, 3, 1) = "/" And
                       Mid(strFieldVal, 6, 1) = "/" Then
                      Dim dateLast As Integer = strFieldVal.Length
                      Dim dateFirst As String = Mid(strFieldVal, 1, 2)
                      Dim dateSecond As String = Mid(strFieldVal, 4, 2)
                      newFieldVal = dateSecond & "/" & dateFirst & "/" & Mid(strFieldVal, 7, dateLast - 6)
                    End If

                    ' Text longer than 100 characters is wrapped by the manager at a width of 80.
                    If Len(newFieldVal) > 100 Then
                      newFieldVal = manager.WordWrap(newFieldVal, 80)
                    End If
                  End If

                  ' Compared with the raw Bloomberg name before the alias lookup, so fieldVal is
                  ' found even when the field has a display name.
                  If fieldName = fieldid Then
                    ' Save in user-specified string field ID.
                    fieldVal = newFieldVal
                  End If

                  If fieldHash.ContainsKey(fieldName) Then
                    fieldName = fieldHash.Item(fieldName)
                  End If

                  ' Row j2 mirrors element j2 of fieldData, stored under its display name when it
                  ' has one.
                  attr(j2, 0) = fieldName
                  attr(j2, 1) = newFieldVal
                Next
              End If
            Next
          End If
        Next
      End If
    Loop Until eventObj.Type = Bloomberglp.Blpapi.Event.EventType.RESPONSE

    ' Try to determine the datarange and frequency from the specified metadata
    Dim rawDataRange As String
    rawDataRange = ""

    ' The destination letter first picks the matching history start. Letters starting with "D", as
    ' well as "T" and "BM", read the daily field, "W" and "F" the weekly field, "Q" and "S" the
    ' quarterly field, "M" the monthly field and "A" the yearly field.
    If Len(destFreqLetter) > 0 Then
      If Left(destFreqLetter, 1) = "D" Or
         destFreqLetter = "T" Or
         destFreqLetter = "BM" Then    ' Daily
        rawDataRange = GetAttribute(attr, "INDX_HIST_START_DT_DAILY")
      ElseIf destFreqLetter = "W" Or
         destFreqLetter = "F" Then    ' Weekly
        rawDataRange = GetAttribute(attr, "INDX_HIST_START_DT_WEEKLY")
      ElseIf destFreqLetter = "M" Then ' Monthly
        rawDataRange = GetAttribute(attr, "INDX_HIST_START_DT_MONTHLY")
      ElseIf destFreqLetter = "Q" Or
         destFreqLetter = "S" Then    ' Quarterly
        rawDataRange = GetAttribute(attr, "INDX_HIST_START_DT_QUARTERLY")
      ElseIf destFreqLetter = "A" Then ' Annual
        rawDataRange = GetAttribute(attr, "INDX_HIST_START_DT_YEARLY")
      End If
    End If

    ' Otherwise the index's own INDX_FREQ picks the field. If that field is empty, a general start
    ' is used with INDX_FREQ appended, so an index with no start fields at all and a "Monthly"
    ' frequency gives "1880-01-01 Monthly".
    If Len(rawDataRange) = 0 Then
      Dim indexFreq As String = GetAttribute(attr, "INDX_FREQ")
      If Len(indexFreq) > 0 Then
        If indexFreq = "Daily" Or indexFreq = "Intraday" Then
          rawDataRange = GetAttribute(attr, "INDX_HIST_START_DT_DAILY")
        ElseIf Left(indexFreq, 6) = "Weekly" Then
          rawDataRange = GetAttribute(attr, "INDX_HIST_START_DT_WEEKLY")
        ElseIf indexFreq = "Monthly" Then
          rawDataRange = GetAttribute(attr, "INDX_HIST_START_DT_MONTHLY")
        ElseIf indexFreq = "Quarterly" Then
          rawDataRange = GetAttribute(attr, "INDX_HIST_START_DT_QUARTERLY")
        ElseIf indexFreq = "Yearly" Then
          rawDataRange = GetAttribute(attr, "INDX_HIST_START_DT_YEARLY")
        End If
        If Len(rawDataRange) = 0 Then
          ' Use the most restrictive range
          rawDataRange = GetAttribute(attr, "INDX_HIST_START_DT")
          If Len(rawDataRange) = 0 Then
            rawDataRange = GetAttribute(attr, "HISTORY_START_DT")
            If Len(rawDataRange) = 0 Then
              ' Make it up as a daily date and work with whole date spacings correctly
              rawDataRange = "1880-01-01"
            End If
          End If
          rawDataRange = rawDataRange & " " & indexFreq
        End If
      End If
    End If

    ' Next, the first non-empty history start is taken, trying daily, then weekly, monthly,
    ' quarterly and yearly.
    If Len(rawDataRange) = 0 Then
      rawDataRange = GetAttribute(attr, "INDX_HIST_START_DT_DAILY")
      If Len(rawDataRange) = 0 Then
        rawDataRange = GetAttribute(attr, "INDX_HIST_START_DT_WEEKLY")
        If Len(rawDataRange) = 0 Then
          rawDataRange = GetAttribute(attr, "INDX_HIST_START_DT_MONTHLY")
          If Len(rawDataRange) = 0 Then
            rawDataRange = GetAttribute(attr, "INDX_HIST_START_DT_QUARTERLY")
            If Len(rawDataRange) = 0 Then
              rawDataRange = GetAttribute(attr, "INDX_HIST_START_DT_YEARLY")
            End If
          End If
        End If
      End If
    End If

    ' Last resort: a general start date with " Daily" appended as the frequency.
    If Len(rawDataRange) = 0 Then
      rawDataRange = GetAttribute(attr, "INDX_HIST_START_DT")
      If Len(rawDataRange) > 0 Then
        ' Just default to daily frequency
        rawDataRange = rawDataRange & " Daily"
      End If

      If Len(rawDataRange) = 0 Then
        ' Formatted with the culture pattern using literal slashes, so the text matches one of the
        ' format lists used to parse it below.
        rawDataRange = CDate(GetAttribute(attr, "HISTORY_START_DT")).ToString(dateFormatStringPrepared)
        If Len(rawDataRange) > 0 Then
          ' Just default to daily frequency
          rawDataRange = rawDataRange & " Daily"
        End If
      End If
    End If

    ' Assign source frequency and start date from form "<startdate> <freq>" if available
    If Len(rawDataRange) > 0 Then
      ' A space, or else a tab, separates the date from the frequency. Without either, the whole
      ' text is taken as the date and srcFreq keeps the caller's value.
      Dim spaceIndex As Integer = rawDataRange.IndexOf(" ")
      If spaceIndex = -1 Then
        spaceIndex = rawDataRange.IndexOf(vbTab)
      End If

      Dim rawDate As String = rawDataRange
      If spaceIndex <> -1 Then
        rawDate = Left(rawDataRange, spaceIndex)
      End If

      ' A dash after the first character means the ISO form yyyy-MM-dd. Otherwise the slash
      ' layouts for the culture's leading component are tried.
      If rawDate.IndexOf("-") > 0 Then
        srcStartdate = Date.ParseExact(rawDate, isoDateFormatLong, USCultInfo)
      Else
        Try
          If startsWithDayMonth Then
            srcStartdate = Date.ParseExact(rawDate, dMonthYearFormatStringList, USCultInfo, System.Globalization.DateTimeStyles.None)
          ElseIf startsWithYear Then
            srcStartdate = Date.ParseExact(rawDate, yyMdFormatStringList, USCultInfo, System.Globalization.DateTimeStyles.None)
          Else
            srcStartdate = Date.ParseExact(rawDate, MdYearFormatStringList, USCultInfo, System.Globalization.DateTimeStyles.None)
          End If

        Catch ex As Exception
          ' Year-first cultures get a second try with the month-first layouts, and if that also
          ' fails the first exception is rethrown. For other cultures the catch ends without
          ' assigning, which leaves srcStartdate as it was.
          Try
            If startsWithYear Then
              srcStartdate = Date.ParseExact(rawDate, MdYearFormatStringList, USCultInfo, System.Globalization.DateTimeStyles.None)
            End If
          Catch ex2 As Exception
            Throw ex
          End Try
        End Try
      End If
      If spaceIndex <> -1 Then
        ' Everything after the separator, upper-cased. ReadObject compares it with spellings such
        ' as "DAILY", "WEEKLY" and "INTRADAY".
        srcFreq = rawDataRange.Substring(spaceIndex + 1).ToUpper()
      End If
    Else
      ' Assigning Nothing to a Date gives its default value, which callers test with "<> Nothing".
      srcFreq = Nothing
      srcStartdate = Nothing
    End If

    Dim lastUpdateDate As Object = GetAttribute(attr, "LAST_UPDATE_DT")
    If lastUpdateDate IsNot Nothing Then
      srcEndDate = lastUpdateDate ' Get the date directly, not as a string to test
    Else
      srcEndDate = Nothing
    End If

    ' Clears trailing rows named after metadata fields and lowers the count, stopping at the first
    ' other row from the end, so metadata rows in the middle stay. For example, rows A, B,
    ' HISTORY_START_DT, LAST_UPDATE_DT leave a count of 2.
    While rowCount > 0
      If staticFields.Contains(attr(rowCount - 1, 0)) Then ' Remove this element
        attr(rowCount - 1, 0) = Nothing
        attr(rowCount - 1, 1) = Nothing
        rowCount -= 1
      Else
        Exit While
      End If
    End While

    ' The count of kept rows, which is also the index of the first free row for the caller to
    ' append to.
    Return rowCount
  End Function

  ''' <summary>
  ''' Runs the core read as a non-scalar, so the full static lists are requested, then appends range
  ''' rows after the kept fields. The three spare rows, plus any stripped rows, have room for them.
  ''' </summary>
  Public Sub ReadObjectAttributes(ByVal objectId As String,
                                  ByVal destFreqInfo As String,
                                  ByRef attr As Object) Implements EViewsEdx.IDatabase.ReadObjectAttributes

    Dim index As Integer
    Dim srcFreq As String = ""
    Dim srcStartDate As Date = Nothing
    Dim srcEndDate As Date = Nothing
    Dim fieldVal As Object = Nothing
    Dim sym As String = Nothing
    Dim series As String = Nothing
    Dim fieldid As String = Nothing
    Dim [overrides] As System.Collections.Hashtable = Nothing

    ' As in ReadObject, the id gets its default sector before the core reads the sector's fields.
    index = ReadObjectAttributesCore(srcFreq, srcStartDate, srcEndDate, manager.ParseObjectId(sym, series, fieldid, [overrides], objectId, databaseId), destFreqInfo, attr, fieldid, fieldVal, False)

    ' If no start date was derived, no range rows are added, even when a frequency was found.
    If srcStartDate <> Nothing Then
      If Len(srcFreq) > 0 Then
        attr(index, 0) = "freq"
        attr(index, 1) = srcFreq ' Add range attribute
        index += 1
      End If

      ' Start dates at or before 1800-01-01, including the Date default, are not reported, and end
      ' is only ever reported together with start.
      If srcStartDate <> Nothing And srcStartDate > "1800-01-01" Then
        attr(index, 0) = "start"
        attr(index, 1) = srcStartDate ' Add range attribute
        index += 1
        If srcEndDate <> Nothing Then ' For now provide it, but it elongates requests considerably
          attr(index, 0) = "end"
          attr(index, 1) = srcEndDate ' Add range attribute
          index += 1
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Reads the attributes, then either returns a scalar value directly or fetches history. Intraday
  ''' bars are requested only when the letter is H, MIN or SEC, the source frequency is empty, DAILY
  ''' or INTRADAY, and the field maps to a bar field; every other case becomes a
  ''' HistoricalDataRequest.
  ''' </summary>
  Public Sub ReadObject(ByVal objectId As String,
                        ByVal destFreqInfo As String,
                        ByRef attr As Object,
                        ByRef vals As Object,
                        ByRef ids As Object) Implements EViewsEdx.IDatabase.ReadObject
    Dim sym As String = Nothing
    Dim series As String = Nothing
    Dim fieldid As String = Nothing
    Dim [overrides] As System.Collections.Hashtable = Nothing
    Dim bbergSym As String
    Dim isScalarField As Boolean
    Dim srcFreq As String = ""
    Dim srcStartDate As Date
    Dim srcEndDate As Date
    Dim fieldVal As Object = Nothing

    bbergSym = manager.ParseObjectId(sym, series, fieldid, [overrides], objectId, databaseId)
    isScalarField = False
    ' notHistoricalFieldTable gains fields whose historical request was rejected further down, so
    ' later reads of the same field take the scalar path straight away.
    If Len(fieldid) > 0 And manager.notHistoricalFieldTable.Contains(fieldid) Then
      isScalarField = True
    End If

    ReadObjectAttributesCore(srcFreq, srcStartDate, srcEndDate, bbergSym, destFreqInfo, attr, fieldid, fieldVal, isScalarField)

    ' A known scalar with no value from the reference request falls through to a normal historical
    ' read.
    If isScalarField And Not (fieldVal Is Nothing) Then
      ' This attribute is known to be scalar (not change over time), so set the vals object
      ' to the retrieved attribute, ids to Nothing, and don't
      ' bother to read historical data, as we would normally.
      vals = fieldVal
      ids = Nothing
      ' Numbers and dates are tagged "scalar" and anything else "string", using a spare attribute
      ' row.
      If IsNumeric(fieldVal) Or IsDate(fieldVal) Then
        SetAttribute(attr, "type", "scalar")
      Else
        SetAttribute(attr, "type", "string")
      End If
      Exit Sub
    End If

    ' Load the data
    Dim destFreqStep As Integer
    Dim destFreqSuffix As String = Nothing
    Dim destStart As Date
    Dim destEnd As Date

    Dim destFreqLetter As String
    ' Parsed again here for the step and the explicit start and end, which the core read does not
    ' use.
    destFreqLetter = ParseDestFreqInfo(destFreqStep, destFreqSuffix, destStart, destEnd, destFreqInfo)

    Dim intradayRequest As Boolean
    ' Only H, MIN and SEC count as intraday; a plain "M" means monthly.
    intradayRequest = (destFreqLetter = "H" Or destFreqLetter = "MIN" Or destFreqLetter = "SEC")

    ' Check for some known failures
    Dim rangeIsKnown As Boolean
    ' The derived range counts as unknown when the destination asks for the source's own
    ' frequency, when the source is INTRADAY, or when the source is empty and the destination is
    ' daily or intraday. In those cases the requested dates bound it.
    rangeIsKnown = True ' Assume is known
    If Len(srcFreq) = 0 Then
      If intradayRequest Or Left(destFreqLetter, 1) = "D" Then
        rangeIsKnown = False
      End If
    ElseIf srcFreq = "DAILY" Then
      If Left(destFreqLetter, 1) = "D" Then
        rangeIsKnown = False
      End If
    ElseIf srcFreq = "WEEKLY" Then
      If destFreqLetter = "W" Or destFreqLetter = "F" Then
        rangeIsKnown = False
      End If
    ElseIf srcFreq = "MONTHLY" Then
      If destFreqLetter = "M" Then
        rangeIsKnown = False
      End If
    ElseIf srcFreq = "QUARTERLY" Then
      If destFreqLetter = "Q" Or destFreqLetter = "S" Then
        rangeIsKnown = False
      End If
    ElseIf srcFreq = "YEARLY" Then
      If destFreqLetter = "A" Then
        rangeIsKnown = False
      End If
    ElseIf srcFreq = "INTRADAY" Then
      rangeIsKnown = False
    End If

    If Not rangeIsKnown Then
      ' Takes the later of the two starts and the earlier of the two ends, and a missing derived
      ' date is always replaced by the requested one.
      If srcStartDate = Nothing Or destStart > srcStartDate Then
        srcStartDate = destStart
      End If
      If srcEndDate = Nothing Or destEnd < srcEndDate Then
        srcEndDate = destEnd
      End If
    End If

    Dim destFieldID As String = ""  ' The bloomberg field id for the request. This
    ' should only change for intraday data.

    If intradayRequest Then
      ' Accepts either the short name or the PX_ name for each bar field. Any other field leaves
      ' destFieldID empty, which sends the read down the historical path.
      If Len(fieldid) = 0 Then
        destFieldID = "close"
      ElseIf fieldid = "CLOSE" Or fieldid = "PX_CLOSE" Then
        destFieldID = "close"
      ElseIf fieldid = "OPEN" Or fieldid = "PX_OPEN" Then
        destFieldID = "open"
      ElseIf fieldid = "HIGH" Or fieldid = "PX_HIGH" Then
        destFieldID = "high"
      ElseIf fieldid = "LOW" Or fieldid = "PX_LOW" Then
        destFieldID = "low"
      ElseIf fieldid = "NUMEVENTS" Or fieldid = "TICKCOUNT" Then
        destFieldID = "numEvents"
      ElseIf fieldid = "VOLUME" Or fieldid = "PX_VOLUME" Then
        destFieldID = "volume"
      ElseIf fieldid = "VALUE" Then
        destFieldID = "value"
      End If
    End If

    Dim request As Bloomberglp.Blpapi.Request
    Dim enumer As System.Collections.IDictionaryEnumerator

    If Not intradayRequest Or
       (Len(srcFreq) > 0 And srcFreq <> "DAILY" And srcFreq <> "INTRADAY") Or
         Len(destFieldID) = 0 Then
      ' Periodicity must be a plain word: an empty or INTRADAY source becomes DAILY, and any value
      ' starting with WEEKLY is shortened to WEEKLY.
      If Len(srcFreq) = 0 Or srcFreq = "INTRADAY" Then
        srcFreq = "DAILY"
      ElseIf Left(srcFreq, 6) = "WEEKLY" Then
        srcFreq = "WEEKLY"
      End If

      request = manager.GetRefService().CreateRequest("HistoricalDataRequest")
      request.GetElement("securities").AppendValue(bbergSym)

      ' fieldid is replaced in place, so the value lookup below and any entry added to
      ' notHistoricalFieldTable use PX_LAST.
      If Len(fieldid) = 0 Then
        fieldid = "PX_LAST"
      ElseIf fieldid = "CLOSE" Then
        fieldid = "PX_LAST"
      End If

      request.GetElement("fields").AppendValue(fieldid)
      ' The history comes back at the source frequency, not the destination frequency.
      request.Set("periodicitySelection", srcFreq)
      ' Errors for non-trading days behave as an empty value (known non-trading day).
      request.Set("nonTradingDayFillOption", "ACTIVE_DAYS_ONLY")
      request.Set("nonTradingDayFillMethod", "NIL_VALUE")

      ' For our purposes, 100,000 data points in one call is sufficient. No need to break it up into daily
      ' segements with looping.  Just one call.
      request.Set("maxDataPoints", 100000)

      ' A missing start falls back to the same earliest start used by the core read.
      Dim startDateString As String
      If srcStartDate <> Nothing Then
        startDateString = srcStartDate.ToString(isoDateFormatShort)
      Else
        startDateString = "18800101"
      End If
      request.Set("startDate", startDateString)

      ' Add in optional overrides.
      Dim overrideElement As Bloomberglp.Blpapi.Element
      Dim pair As Object
      overrideElement = request.GetElement("overrides")
      ' Known override keys map to request options, with Y/YES and N/NO turned into booleans and
      ' other values passed on as text. Any other key is added to the overrides array as a
      ' fieldId/value pair.
      enumer = [overrides].GetEnumerator()
      While enumer.MoveNext()
        pair = enumer.Current
        If pair.Key = "FX" Or pair.Key = "CURR" Or pair.Key = "CURRENCY" Then
          request.Set("currency", pair.Value.ToString())
        ElseIf pair.Key = "USEDPDF" Then
          If pair.Value = "Y" Or pair.Value = "YES" Then
            request.Set("adjustmentFollowDPDF", True)
          ElseIf pair.Value = "N" Or pair.Value = "NO" Then
            request.Set("adjustmentFollowDPDF", False)
          Else
            request.Set("adjustmentFollowDPDF", pair.Value.ToString())
          End If
        ElseIf pair.Key = "CSHADJNORMAL" Then
          If pair.Value = "Y" Or pair.Value = "YES" Then
            request.Set("adjustmentNormal", True)
          ElseIf pair.Value = "N" Or pair.Value = "NO" Then
            request.Set("adjustmentNormal", False)
          Else
            request.Set("adjustmentNormal", pair.Value.ToString())
          End If
        ElseIf pair.Key = "CSHADJABNORMAL" Then
          If pair.Value = "Y" Or pair.Value = "YES" Then
            request.Set("adjustmentAbnormal", True)
          ElseIf pair.Value = "N" Or pair.Value = "NO" Then
            request.Set("adjustmentAbnormal", False)
          Else
            request.Set("adjustmentAbnormal", pair.Value.ToString())
          End If
        ElseIf pair.Key = "CAPCHG" Then
          If pair.Value = "Y" Or pair.Value = "YES" Then
            request.Set("adjustmentSplit", True)
          ElseIf pair.Value = "N" Or pair.Value = "NO" Then
            request.Set("adjustmentSplit", False)
          Else
            request.Set("adjustmentSplit", pair.Value.ToString())
          End If
        ElseIf pair.Key = "QUOTE" Then
          If pair.Value = "C" Or pair.Value = "CLOSE" Then
            request.Set("overrideOption", "OVERRIDE_OPTION_CLOSE")
          ElseIf pair.Value = "A" Or pair.Value = "G" Or pair.Value = "AVERAGE" Then ' G takes it out of context of second quote, but it ovverrides first quote so close enough.
            request.Set("overrideOption", "OVERRIDE_OPTION_GPA")
          Else
            request.Set("overrideOption", pair.Value.ToString())
          End If
        ElseIf pair.Key = "QUOTETYPE" Or pair.Key = "QTTYP" Then
          If pair.Value = "Y" Or pair.Value = "YIELD" Then
            request.Set("pricingOption", "PRICING_OPTION_YIELD")
          ElseIf pair.Value = "P" Or pair.Value = "PRICE" Then
            request.Set("pricingOption", "PRICING_OPTION_PRICE")
          Else
            request.Set("pricingOption", pair.Value.ToString())
          End If

        Else
          ' Handle other overrides by setting the values directly
          Dim overrideRequest As Bloomberglp.Blpapi.Element
          overrideRequest = overrideElement.AppendElement()
          overrideRequest.SetElement("fieldId", pair.Key)
          overrideRequest.SetElement("value", pair.Value)
        End If
      End While

      manager.session.SendRequest(request, Nothing)

      ' Read the data for non-intraday values
      Dim timeoutCount As Integer
      Dim eventObj As Bloomberglp.Blpapi.Event
      ' Set when Bloomberg rejects the field as "Not valid historical field"; with no rows
      ' returned, the field is then remembered and served as a scalar.
      Dim fieldNotFound As Boolean
      fieldNotFound = False
      timeoutCount = 0
      Do
        eventObj = manager.session.NextEvent(manager.timeOutInterval)
        If eventObj.Type = Bloomberglp.Blpapi.Event.EventType.TIMEOUT Then
          timeoutCount += manager.timeOutInterval
          If timeoutCount > manager.timeOutTotal Then
            Throw New System.Runtime.InteropServices.COMException(manager.timeOutMessage, -2147219387)
          End If
        Else
          timeoutCount = 0
        End If

        If eventObj.Type = Bloomberglp.Blpapi.Event.EventType.PARTIAL_RESPONSE Or
           eventObj.Type = Bloomberglp.Blpapi.Event.EventType.RESPONSE Then
          For Each msg As Bloomberglp.Blpapi.Message In eventObj
            If msg.HasElement("responseError") Then
              Dim errorElement As Bloomberglp.Blpapi.Element
              errorElement = msg.GetElement("responseError")
              ProcessError(errorElement, "response", "")
            Else
              Dim securityList As Bloomberglp.Blpapi.Element
              ' A historical response carries a single securityData element rather than an array,
              ' so its parts are read from it directly.
              securityList = msg.GetElement("securityData")
              Dim security As String
              Dim sequenceNumber As Integer
              Dim securityElement As Bloomberglp.Blpapi.Element
              securityElement = securityList.GetElement("security")
              security = securityElement.GetValueAsString()
              sequenceNumber = securityList.GetElementAsString("sequenceNumber")
              If securityList.HasElement("securityError") Then
                Dim errorElement As Bloomberglp.Blpapi.Element
                errorElement = securityList.GetElement("securityError")
                ProcessError(errorElement, "security", security)
              Else

                ' Verify no specific errors regarding our specific data item/field ID.
                Dim securityExceptionArray As Bloomberglp.Blpapi.Element
                Dim j As Integer
                securityExceptionArray = securityList.GetElement("fieldExceptions")
                For j = 0 To securityExceptionArray.NumValues - 1
                  Dim securityException As Bloomberglp.Blpapi.Element
                  Dim exceptionFieldId As String
                  securityException = securityExceptionArray.GetValueAsElement(j)
                  exceptionFieldId = securityException.GetElementAsString("fieldId")
                  Dim ErrorInfo As Bloomberglp.Blpapi.Element
                  ErrorInfo = securityException.GetElement("errorInfo")
                  If ErrorInfo.GetElementAsString("message") = "Not valid historical field" Then
                    ' This is the only exception that should be ignored.
                    fieldNotFound = True
                  Else
                    ProcessError(ErrorInfo, "field", exceptionFieldId)
                  End If
                Next
                Dim fieldSet As Bloomberglp.Blpapi.Element
                Dim numValues As Integer
                fieldSet = securityList.GetElement("fieldData")
                numValues = fieldSet.NumValues

                ' Parallel arrays: ids(k) holds the date of vals(k).
                vals = New Double(numValues - 1) {}
                ids = New Date(numValues - 1) {}

                ' Do something with history data for this valuation
                Dim k As Integer
                For k = 0 To numValues - 1
                  Dim field As Bloomberglp.Blpapi.Element
                  Dim timeValue As Bloomberglp.Blpapi.Datetime

                  field = fieldSet.GetValueAsElement(k)
                  timeValue = field.GetElement("date").GetValueAsDatetime()
                  ids(k) = timeValue.ToSystemDateTime()
                  ' Each row's value is read by the requested field id as a double.
                  vals(k) = field.GetElement(fieldid).GetValueAsFloat64()
                Next
              End If
            End If
          Next
        End If
      Loop Until eventObj.Type = Bloomberglp.Blpapi.Event.EventType.RESPONSE

      ' With no history rows, a rejected field or any reference value is returned as a scalar.
      ' Otherwise a single missing-value point dated at srcStartDate is returned, so the caller
      ' still gets a series.
      If vals.GetLength(0) = 0 Then
        ' One dummy record set for static data
        If fieldNotFound Then
          ' Set up the static attribute as a data range of one record.
          manager.notHistoricalFieldTable.Add(fieldid)
        End If

        If fieldNotFound Or Not (fieldVal Is Nothing) Then
          vals = fieldVal ' This corresponds to a typically removed static attribute
          ids = Nothing
          If IsNumeric(fieldVal) Or IsDate(fieldVal) Then
            SetAttribute(attr, "type", "scalar")
          Else
            SetAttribute(attr, "type", "string")
          End If
          Exit Sub
        End If

        vals = New Double(0) {}
        vals(0) = "NaN"
        ids = New Date(0) {}
        ids(0) = srcStartDate
      End If

    Else ' This is an intraday request
      Dim multiplier As Integer

      ' The interval is in minutes, so "2H" gives 2 × 60 = 120 and "15MIN" gives 15, while SEC
      ' uses 1.
      If destFreqLetter = "H" Then
        multiplier = destFreqStep * 60
      ElseIf destFreqLetter = "MIN" Then
        multiplier = destFreqStep
      Else
        multiplier = 1
      End If

      request = manager.GetRefService().CreateRequest("IntradayBarRequest")
      Dim securityAppender As Bloomberglp.Blpapi.Element
      securityAppender = request.GetElement("security")
      request.Set("security", bbergSym)
      request.Set("eventType", "TRADE")
      request.Set("interval", multiplier)
      ' Bars use the requested start and end directly, not the derived source range.
      request.Set("startDateTime", New Bloomberglp.Blpapi.Datetime(destStart))
      request.Set("endDateTime", New Bloomberglp.Blpapi.Datetime(destEnd))
      request.Set("gapFillInitialBar", False)

      Dim pair As Object
      enumer = [overrides].GetEnumerator()
      ' Only the adjustment options and EVENT are accepted here; any other key throws a
      ' COMException that names the key in upper case.
      While enumer.MoveNext()
        pair = enumer.Current
        If pair.Key = "CSHADJNORMAL" Then
          If pair.Value = "Y" Or pair.Value = "YES" Then
            request.Set("adjustmentNormal", True)
          ElseIf pair.Value = "N" Or pair.Value = "NO" Then
            request.Set("adjustmentNormal", False)
          Else
            request.Set("adjustmentNormal", pair.Value.ToString())
          End If
        ElseIf pair.Key = "CSHADJABNORMAL" Then
          If pair.Value = "Y" Or pair.Value = "YES" Then
            request.Set("adjustmentAbnormal", True)
          ElseIf pair.Value = "N" Or pair.Value = "NO" Then
            request.Set("adjustmentAbnormal", False)
          Else
            request.Set("adjustmentAbnormal", pair.Value.ToString())
          End If
        ElseIf pair.Key = "CAPCHG" Then
          If pair.Value = "Y" Or pair.Value = "YES" Then
            request.Set("adjustmentSplit", True)
          ElseIf pair.Value = "N" Or pair.Value = "NO" Then
            request.Set("adjustmentSplit", False)
          Else
            request.Set("adjustmentSplit", pair.Value.ToString())
          End If
        ElseIf pair.Key = "USEDPDF" Then
          If pair.Value = "Y" Or pair.Value = "YES" Then
            request.Set("adjustmentFollowDPDF", True)
          ElseIf pair.Value = "N" Or pair.Value = "NO" Then
            request.Set("adjustmentFollowDPDF", False)
          Else
            request.Set("adjustmentFollowDPDF", pair.Value.ToString())
          End If
        ElseIf pair.Key = "EVENT" Then
          ' EVENT replaces the default TRADE event type, upper-cased.
          request.Set("eventType", StrConv(pair.Value.ToString(), VbStrConv.Uppercase))
        Else
          Throw New System.Runtime.InteropServices.COMException("Override " & StrConv(pair.Key, VbStrConv.Uppercase) + " not supported for intraday data", -2147219387)
        End If

        ' Valid options: 'adjustmentNormal', 'adjustmentAbnormal', 'adjustmentSplit'
        '               'adjustmentFollowDPDF', .  These are adjustment booleans
        '               'eventType' (with options: TRADE, BID, ASK, BID_BEST, ASK_BEST, BEST_BID, BEST_ASK
        '               'interval' (in minutes).
      End While

      manager.session.SendRequest(request, Nothing)

      ' Collect the bar data of each response message and assemble it afterwards
      Dim msgCount As Integer
      ' Each message's bars are kept as separate arrays and joined after the final response, once
      ' the total count is known.
      Dim datelist As New Collections.ArrayList()
      Dim vallist As New Collections.ArrayList()
      Dim i As Integer
      Dim totalElements As Integer
      Dim timeoutCount As Integer
      msgCount = 0
      totalElements = 0
      Dim eventObj As Bloomberglp.Blpapi.Event
      timeoutCount = 0
      Do
        eventObj = manager.session.NextEvent(manager.timeOutInterval)
        If eventObj.Type = Bloomberglp.Blpapi.Event.EventType.TIMEOUT Then
          timeoutCount += manager.timeOutInterval
          If timeoutCount > manager.timeOutTotal Then
            Throw New System.Runtime.InteropServices.COMException(manager.timeOutMessage, -2147219387)
          End If
        Else
          timeoutCount = 0
        End If

        If eventObj.Type = Bloomberglp.Blpapi.Event.EventType.PARTIAL_RESPONSE Or
           eventObj.Type = Bloomberglp.Blpapi.Event.EventType.RESPONSE Then
          For Each msg As Bloomberglp.Blpapi.Message In eventObj
            If msg.HasElement("responseError") Then
              Dim errorElement As Bloomberglp.Blpapi.Element
              errorElement = msg.GetElement("responseError")
              ProcessError(errorElement, "response", "")
            Else
              Dim subRangeArray As Bloomberglp.Blpapi.Element
              Dim numValues As Integer
              subRangeArray = msg.GetElement("barData").GetElement("barTickData")

              ' Do something with history intraday data for this valuation
              Dim k As Integer
              numValues = subRangeArray.NumValues
              Dim subRangeDates As Date()
              Dim subRangeValues As Double()
              subRangeDates = New Date(numValues - 1) {}
              subRangeValues = New Double(numValues - 1) {}
              ' The two element names are built once per message and reused for every bar in it.
              Dim timeName As New Bloomberglp.Blpapi.Name("time")
              Dim fidName As New Bloomberglp.Blpapi.Name(destFieldID)
              For k = 0 To numValues - 1
                Dim field As Bloomberglp.Blpapi.Element
                Dim timeValue As Bloomberglp.Blpapi.Datetime
                Dim fieldValue As Double
                field = subRangeArray.GetValueAsElement(k)

                timeValue = field.GetElement(timeName).GetValueAsDatetime()
                fieldValue = field.GetElement(fidName).GetValueAsFloat64()
                subRangeDates(k) = timeValue.ToSystemDateTime()
                subRangeValues(k) = fieldValue
              Next

              datelist.Add(subRangeDates)
              vallist.Add(subRangeValues)

              msgCount += 1
              totalElements += numValues
            End If
          Next
        End If
      Loop Until eventObj.Type = Bloomberglp.Blpapi.Event.EventType.RESPONSE

      ' A single message's arrays are returned as they are. Otherwise the bars are copied in
      ' message order, so messages with 3 and 2 bars give 5 rows, with the second message at rows
      ' 3 and 4; with no messages, both arrays are empty.
      If msgCount = 1 Then
        ids = datelist.Item(0)
        vals = vallist.Item(0)
      Else
        ids = New Date(totalElements - 1) {}
        vals = New Double(totalElements - 1) {}
        Dim totcount As Integer = 0
        For i = 0 To msgCount - 1
          Dim subrange As Date()
          Dim subvals As Double()
          subrange = datelist.Item(i)
          subvals = vallist.Item(i)
          Dim num As Integer
          num = subrange.GetLength(0)
          For j As Integer = 0 To num - 1
            ids(totcount + j) = subrange(j)
            vals(totcount + j) = subvals(j)
          Next
          totcount += num
        Next
      End If
    End If
  End Sub

  Public Sub ReadObjects(objectIds As Object, destFreqInfo As Object, ByRef attr As Object, ByRef vals As Object, ByRef ids As Object) Implements EViewsEdx.IDatabase.ReadObjects
    ' If this is implement, use CType to handle array objects.  If not implemented,
    ' the --noobject option has to be specified when the dbreadobject command is called.
    ' This is the way that is normally implemented for Windows COM objects.
  End Sub

  Public Sub RenameObject(srcObjectId As String, destObjectId As String) Implements EViewsEdx.IDatabase.RenameObject
    ' Not implemented.
  End Sub

  ''' <summary>
  ''' Drops the results and sets the count to -1, so SearchNext returns False until a new search
  ''' arrives.
  ''' </summary>
  Public Sub SearchAbort() Implements EViewsEdx.IDatabase.SearchAbort
    searchResults = Nothing
    searchResultCount = -1
  End Sub

  ''' <summary>
  ''' Sends an instrumentListRequest for the search text with the manager's item limit and stores
  ''' the results for SearchNext, skipping every "(Multiple Matches)" row.
  ''' </summary>
  Public Sub SearchByAttributes(searchExpression As String, attrNames As String) Implements EViewsEdx.IDatabase.SearchByAttributes
    Dim instrumentRequest As Bloomberglp.Blpapi.Request
    instrumentRequest = manager.GetInstrumentService().CreateRequest("instrumentListRequest")
    instrumentRequest.Set("query", searchExpression & " ")
    Dim sector As String
    sector = manager.lastYellowKeySearch
    If Len(sector) > 0 And sector <> "All" Then
      ' No filter is set for an empty sector or "All"; otherwise the filter is YK_FILTER_ followed
      ' by the manager's four-letter form of the sector.
      instrumentRequest.Set("yellowKeyFilter", "YK_FILTER_" & manager.FourLetterYellowKey(sector))
    End If
    instrumentRequest.Set("maxResults", manager.lastMaxItemsReturned)


    manager.session.SendRequest(instrumentRequest, Nothing)

    Dim eventObj As Bloomberglp.Blpapi.Event
    currentSearchResult = -1
    Dim timeoutCount As Integer
    timeoutCount = 0
    Do
      eventObj = manager.session.NextEvent(manager.timeOutInterval)
      If eventObj.Type = Bloomberglp.Blpapi.Event.EventType.TIMEOUT Then
        timeoutCount += manager.timeOutInterval
        If timeoutCount > manager.timeOutTotal Then
          Throw New System.Runtime.InteropServices.COMException(manager.timeOutMessage, -2147219387)
        End If
      Else
        timeoutCount = 0
      End If

      If eventObj.Type = Bloomberglp.Blpapi.Event.EventType.PARTIAL_RESPONSE Or
         eventObj.Type = Bloomberglp.Blpapi.Event.EventType.RESPONSE Then
        For Each msg As Bloomberglp.Blpapi.Message In eventObj

          If msg.HasElement("responseError") Then
            Dim errorElement As Bloomberglp.Blpapi.Element
            errorElement = msg.GetElement("responseError")
            ProcessError(errorElement, "Response", "")
          Else
            Dim results As Bloomberglp.Blpapi.Element
            Dim numValues As Integer
            results = msg.GetElement("results")
            numValues = results.NumValues

            ' Each results message replaces the table, and skipped rows leave empty slots after
            ' searchResultCount.
            searchResults = New String(numValues - 1, 1) {}
            currentSearchResult = 0
            searchResultCount = 0
            For i As Integer = 0 To numValues - 1
              Dim result As Bloomberglp.Blpapi.Element
              result = results.Item(i)
              Dim symbol As String
              Dim description As String
              symbol = result.GetElementAsString("security")
              description = result.GetElementAsString("description")
              If description.IndexOf("(Multiple Matches)") >= 0 Then
                ' continue
              Else
                searchResults(searchResultCount, 0) = symbol
                searchResults(searchResultCount, 1) = description
                searchResultCount += 1
              End If

            Next

          End If
        Next
      End If
    Loop Until eventObj.Type = Bloomberglp.Blpapi.Event.EventType.RESPONSE

  End Sub

  ''' <summary>
  ''' On OK, stores the dialog's search text, sector, item limit and field and override specs in the
  ''' manager, runs the search and reports Name and Description as the attribute names. On cancel,
  ''' it disposes the dialog and throws a COMException with its own error code.
  ''' </summary>
  Public Function SearchByBrowser(browserArgs As Object, ByRef attrNames As String) As Object Implements EViewsEdx.IDatabase.SearchByBrowser
    Dim dialog As New BrowseDialog(manager)

    If dialog.ShowDialog = Windows.Forms.DialogResult.OK Then
      Dim searchText As String

      manager.lastInstrumentSearch = dialog.InstrumentSearchText.Text
      ' Stored before searching, because SearchByAttributes reads its sector filter from the
      ' manager.
      manager.lastYellowKeySearch = dialog.SectorList.SelectedItem
      manager.lastMaxItemsReturned = dialog.GetMaxitems()

      manager.lastFieldSpecification = dialog.fieldSpecification.Text
      manager.lastOverrideSpecification = dialog.overrideSpecification.Text

      searchText = dialog.InstrumentSearchText.Text
      ' Disposed only after all its values have been copied out.
      dialog.Dispose()
      SearchByAttributes(searchText, "Name,Description")
      attrNames = "Name,Description"
    Else
      dialog.Dispose()
      Throw New System.Runtime.InteropServices.COMException("", -2147220090)
    End If

    Return Nothing

  End Function

  ''' <summary>
  ''' Returns the next stored result, with "Description=" plus its description as attr, and advances
  ''' the position. It returns False once the position reaches searchResultCount.
  ''' </summary>
  Public Function SearchNext(ByRef objectId As String, ByRef attr As Object) As Boolean Implements EViewsEdx.IDatabase.SearchNext
    If currentSearchResult < searchResultCount Then
      objectId = searchResults(currentSearchResult, 0)
      attr = "Description=" & searchResults(currentSearchResult, 1)

      ' Convert yellow keys into the proper format as expected by the software
      ' Output  format conformation here because instruments service output varies from the input from other searh methods
      If Right(objectId, 1) = ">" Then
        Dim langle As Integer
        langle = objectId.LastIndexOf("<")
        If langle >= 0 Then
          Dim series As String
          series = StrConv(objectId.Substring(langle + 1, objectId.Length - langle - 2), VbStrConv.ProperCase)
          If manager.IsYellowKey(series) Then
            objectId = Left(objectId, langle) + " " + series
          End If
        End If
      End If

      ' The field and override specs from the last browse dialog are appended to every returned
      ' id, separated by spaces.
      If Len(manager.lastFieldSpecification) > 0 Then
        objectId = objectId & " " & manager.lastFieldSpecification
      End If

      If Len(manager.lastOverrideSpecification) > 0 Then
        objectId = objectId & " " & manager.lastOverrideSpecification
      End If

      currentSearchResult += 1
      Return True
    Else
      Return False
    End If
  End Function

  ''' <summary>
  ''' Attributes passed in are ignored.
  ''' </summary>
  Public Sub SetAttributes(attr As Object) Implements EViewsEdx.IDatabase.SetAttributes

  End Sub

  ''' <summary>
  ''' Returns without writing anything and leaves objectId as passed.
  ''' </summary>
  Public Sub WriteObject(ByRef objectId As String, attr As Object, vals As Object, ids As Object, overwriteMode As EViewsEdx.WriteType) Implements EViewsEdx.IDatabase.WriteObject

  End Sub

  Public Sub WriteObjects(ByRef errors As Object, ByRef objectIds As Object, attr As Object, vals As Object, ids As Object, overwriteMode As EViewsEdx.WriteType) Implements EViewsEdx.IDatabase.WriteObjects
    ' If this is implement, use CType to handle array objects.  If not implemented,
    ' the --noobject option has to be specified when the dbwriteobject command is called.
  End Sub
End Class

' Implements the COM-visible database manager that the host loads to expose Bloomberg reference
' data as a read-only database. It reports its attributes and the list of sector ids, turns a host
' server string into a host and port for each new Database, and splits object ids into security,
' yellow key, field and override parts. One blpapi session, opened on demand, is shared with the
' lazily cached refdata, instruments and apiflds services, and Close drops all of them together.
' Default attribute fields per yellow key live in defaultStaticFields, whose slot 0 is All and
' slot k+1 belongs to yellowKeys(k). They are loaded from a preference string, edited through a
' dialog and serialized back, while field lookups send one request and poll events until the final
' RESPONSE.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports EViewsEdx
Imports Bloomberglp.Blpapi

<ProgId("ElleZa.DatabaseManager")>
<Guid("25E8E0DB-2947-4206-A749-6E50CEB56086")>
<ClassInterface(ClassInterfaceType.None)>
<ComVisible(True)>
Public Class DatabaseManager
    Implements IDatabaseManager
    Public Const myGuid As String = "25E8E0DB-2947-4206-A749-6E50CEB56086"
    Public Const myProgId As String = "ElleZa.DatabaseManager"
    Const defaultServerHost As String = "localhost"
    Const defaultServerPort As Integer = 8194

    ''' <summary>
    ''' Both field lookups wait timeOutInterval milliseconds per NextEvent call and add that amount
    ''' for each TIMEOUT event in a row; any other event resets the count. With 100 and 30000, the
    ''' 301st consecutive timeout pushes the count to 30100 and raises a COMException carrying
    ''' timeOutMessage.
    ''' </summary>
    Public timeOutInterval As Integer = 100
    Public timeOutTotal As Integer = 30000 ' timeout value wait for 30 seconds
    Public timeOutMessage As String = "Server is not responding"

    ''' <summary>
    ''' Preference string in the form Key:FIELD(Attribute),FIELD;Key:..., parsed by
    ''' SetAttributePreferencesFromString the first time GetAttributes runs without host
    ''' preferences. Pfd and Client have no entry here, so their slots stay Nothing. None of the All
    ''' fields reappear in the other lists, so DoAllListCleanup removes nothing from this default.
    ''' </summary>
    Const defaultPreferences As String = "All:" +
"SECURITY_TYP(Security Type)," +
"CRNCY(Currency);" +
"Govt:" +
"SECURITY_DES(Description)," +
"ISSUER," +
"ISSUE_DT(Issue Date)," +
"MATURITY," +
"CPN(Coupon)," +
"CPN_TYP(Coupon Type)," +
"CPN_FREQ(Coupon Freq);" +
"Corp:" +
"SECURITY_DES(Description)," +
"ISSUER," +
"ISSUE_DT(Issue Date)," +
"MATURITY," +
"CPN(Coupon)," +
"CPN_TYP(Coupon Type)," +
"CPN_FREQ(Coupon Freq);" +
"M-Mkt:" +
"SECURITY_DES(Description)," +
"ISSUER," +
"ISSUE_DT(Issue Date)," +
"MATURITY," +
"CPN(Coupon)," +
"CPN_TYP(Coupon Type)," +
"CPN_FREQ(Coupon Freq);" +
"Mtge:" +
"SECURITY_DES(Description)," +
"ISSUER," +
"ISSUE_DT(Issue Date)," +
"MATURITY," +
"CPN(Coupon)," +
"CPN_TYP(Coupon Type)," +
"CPN_FREQ(Coupon Freq);" +
"Muni:" +
"SECURITY_DES(Description)," +
"ISSUER," +
"ISSUE_DT(Issue Date)," +
"MATURITY," +
"CPN(Coupon)," +
"CPN_TYP(Coupon Type)," +
"CPN_FREQ(Coupon Freq);" +
"Equity:" +
"NAME(Description)," +
"ISSUER;" +
"Comdty:" +
"NAME(Description);" +
"Index:" +
"LONG_COMP_NAME(Description)," +
"INDX_SOURCE(Source)," +
"INDX_UNITS(Units)," +
"SEASONALITY_AND_TRANSFORMATION(Transform)," +
"DES_NOTES(Remarks);" +
"Curncy:" +
"LONG_COMP_NAME(Description)"

    ''' <summary>
    ''' The order of this list defines the slot indexes of defaultStaticFields and the F2 to F12
    ''' mapping in FunctionKeyToYellowKey, so inserting or reordering keys shifts both.
    ''' </summary>
    Public yellowKeys As ArrayList
    Public excelOptions As ArrayList    ' excel options on the options line
    ''' <summary>
    ''' ArrayList of String() arrays with one more slot than yellowKeys: slot 0 holds the All list
    ''' and slot k+1 holds yellowKeys(k). A Nothing slot means no default fields for that key.
    ''' </summary>
    Public defaultStaticFields As ArrayList
    ''' <summary>
    ''' Set only by SetPreferences, so GetAttributes falls back to defaultPreferences only when the
    ''' host has not supplied a preference string first.
    ''' </summary>
    Public preferencesInitialized As Boolean = False

    ''' <summary>
    ''' The services below are obtained from this session and cached, so they are only valid while
    ''' this same session stays open.
    ''' </summary>
    Public session As Session
    Private refService As Service
    Private instrumentService As Service
    Private fieldService As Service

    ''' <summary>
    ''' Does nothing when a session already exists, so the server and port of the first call stay in
    ''' effect until Close. The reference data service is opened straight away, so a missing service
    ''' is reported here rather than on the first request.
    ''' </summary>
    Sub OpenSession(server As String, port As Integer)
        If session Is Nothing Then
            Dim sessionOptions = New SessionOptions
            sessionOptions.ServerHost = server
            sessionOptions.ServerPort = port
            Dim newSession = New Session(sessionOptions)
            If (Not newSession.Start()) Then
                Throw New COMException("Unable to open session. Please verify that the Bloomberg Professional software has been installed on this machine and that the Bloomberg Communication Server is listening on the specified port.", &H80040845)
            End If

            ' The session is stored only after Start succeeds, so a failed start leaves session
            ' Nothing and a later call tries again.
            session = newSession
            GetRefService()
        End If
    End Sub

    ''' <summary>
    ''' Opens the service on first use and caches it; session must already be set, since this code
    ''' calls it without a check.
    ''' </summary>
    Function GetRefService() As Service
        If refService Is Nothing Then
            If (Not session.OpenService("//blp/refdata")) Then
                Throw New COMException("Unable to open reference data service", &H80040845)
            End If
            refService = session.GetService("//blp/refdata")
        End If
        Return refService
    End Function

    Function GetInstrumentService() As Service
        If instrumentService Is Nothing Then
            If (Not session.OpenService("//blp/instruments")) Then
                Throw New COMException("Unable to open instrument list service", &H80040845)
            End If
            instrumentService = session.GetService("//blp/instruments")
        End If
        Return instrumentService
    End Function

    Function GetFieldService() As Service
        If fieldService Is Nothing Then
            If (Not session.OpenService("//blp/apiflds")) Then
                Throw New COMException("Unable to open field service", &H80040845)
            End If
            fieldService = session.GetService("//blp/apiflds")
        End If
        Return fieldService
    End Function

    ''' <summary>
    ''' The cached services are cleared along with the session because they belong to it; keeping
    ''' them would let the getters return services of a stopped session after a new OpenSession.
    ''' </summary>
    Sub Close() Implements IDatabaseManager.Close
        refService = Nothing
        instrumentService = Nothing
        fieldService = Nothing
        If (session IsNot Nothing) Then
            session.Stop()
            session = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Always ends by throwing. A subcategory such as INVALID_FIELD becomes "Invalid Field" by
    ''' turning underscores into spaces and proper-casing. When the subcategory is
    ''' NOT_APPLICABLE_TO_HIST_DATA or missing, the service's message text is used instead. The text
    ''' is followed by a space and elementValue.
    ''' </summary>
    Public Sub ProcessError(exception As Element, elementType As String, elementValue As String)
        Dim errorCode As Integer = exception.GetElementAsInt32("code")
        Dim errorMsg As String = exception.GetElementAsString("message")
        Dim errorCategory As String = exception.GetElementAsString("category")
        Dim errorString As String
        If exception.HasElement("subcategory") Then
            errorString = exception.GetElementAsString("subcategory")
            If errorString <> "NOT_APPLICABLE_TO_HIST_DATA" Then
                errorString = StrConv(errorString.Replace("_", " "), VbStrConv.ProperCase)
            Else
                errorString = errorMsg
            End If
        Else
            errorString = errorMsg
        End If
        Throw New COMException(errorString + " " + elementValue, &H80040845)
    End Sub


    ''' <summary>
    ''' Fills the list only once, so the constructor and later callers such as IsYellowKey and
    ''' GetDatabaseIds can all call it freely.
    ''' </summary>
    Private Sub FillYellowKeys()
        If yellowKeys Is Nothing Then
            yellowKeys = New ArrayList
            yellowKeys.Add("Govt")
            yellowKeys.Add("Corp")
            yellowKeys.Add("Mtge")
            yellowKeys.Add("M-Mkt")
            yellowKeys.Add("Muni")
            yellowKeys.Add("Pfd")
            yellowKeys.Add("Equity")
            yellowKeys.Add("Comdty")
            yellowKeys.Add("Index")
            yellowKeys.Add("Curncy")
            yellowKeys.Add("Client")
        End If
    End Sub
    ''' <summary>
    ''' Inverse of YellowKeyNumber: -1 gives "All" and 0 to 10 index yellowKeys. Any other value
    ''' makes the ArrayList indexer throw.
    ''' </summary>
    Public Function YellowKeyText(index As Integer) As String
        If index = -1 Then
            YellowKeyText = "All"
        Else
            YellowKeyText = yellowKeys(index)
        End If
    End Function

    ''' <summary>
    ''' Returns -1 for "All", the list index for a known key, or -2 for anything else.
    ''' StaticFieldListByYellowKey adds one to the first two results to pick a defaultStaticFields
    ''' slot. Matching is exact and case-sensitive, so "govt" gives -2.
    ''' </summary>
    Private Function YellowKeyNumber(yellowKeyText As String) As Integer
        If yellowKeyText = "All" Then
            YellowKeyNumber = -1
        Else
            Dim index = yellowKeys.IndexOf(yellowKeyText)
            If index >= 0 Then
                YellowKeyNumber = index
            Else
                YellowKeyNumber = -2
            End If
        End If
    End Function
    
    ''' <summary>
    ''' ticker is ByRef, and the aliases Crncy, Cmdty and Mmkt, and M-mkt as proper-casing leaves
    ''' M-Mkt, are rewritten to the listed spelling. Matching is case-sensitive.
    ''' </summary>
    Public Function IsYellowKey(ByRef ticker As String) As Boolean
        FillYellowKeys()
        If yellowKeys.Contains(ticker) Then
            Return True
        ElseIf ticker = "Crncy" Then
            ticker = "Curncy"
            Return True
        ElseIf ticker = "Cmdty" Then
            ticker = "Comdty"
            Return True
        ElseIf ticker = "Mmkt" OrElse ticker = "M-mkt" Then
            ticker = "M-Mkt"
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Fills the list only once. Entries are upper case, because IsExcelOption compares an
    ''' upper-cased name against them.
    ''' </summary>
    Private Sub FillExcelOptions()
        If excelOptions Is Nothing Then
            excelOptions = New ArrayList
            excelOptions.Add("ARRAY")
            excelOptions.Add("CDR")
            excelOptions.Add("COLS")
            excelOptions.Add("DATEFORMAT")
            excelOptions.Add("DTFMT")
            excelOptions.Add("DATES")
            excelOptions.Add("DTS")
            excelOptions.Add("DAYS")
            excelOptions.Add("DIRECTION")
            excelOptions.Add("DIR")
            excelOptions.Add("ORIENTATION")
            excelOptions.Add("FACTOR")
            excelOptions.Add("FILL")
            excelOptions.Add("PERIOD")
            excelOptions.Add("PER")
            excelOptions.Add("POINTS")
            excelOptions.Add("ROWS")
            excelOptions.Add("SORT")
            excelOptions.Add("TZ")
        End If
    End Sub
    ' check whether the option specified in the universe is an Excel-specific one
    ' that is, it is in the list of "excelOptions" or not
    Public Function IsExcelOption(ByRef optname As String) As Boolean
        ' Used by ParseObjectId to leave these options out of the override table. Upper-casing
        ' first makes "Dir" or "dts" match "DIR" and "DTS"; optname itself is not changed.
        FillExcelOptions()
        Dim optUpper As String

        optUpper = StrConv(optname, VbStrConv.Uppercase)
        If excelOptions.Contains(optUpper) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Most keys map to fixed four-letter codes, for example "M-Mkt" to "MMKT" and "Equity" to
    ''' "EQTY". Keys already four letters long fall through to plain upper-casing, so "Govt" becomes
    ''' "GOVT" and "Corp" becomes "CORP".
    ''' </summary>
    Public Function FourLetterYellowKey(yellowKeyText As String) As String
        If yellowKeyText = "M-Mkt" Then
            FourLetterYellowKey = "MMKT"
        ElseIf yellowKeyText = "Pfd" Then
            FourLetterYellowKey = "PRFD"
        ElseIf yellowKeyText = "Equity" Then
            FourLetterYellowKey = "EQTY"
        ElseIf yellowKeyText = "Comdty" Then
            FourLetterYellowKey = "CMDT"
        ElseIf yellowKeyText = "Curncy" Then
            FourLetterYellowKey = "CURR"
        ElseIf yellowKeyText = "Index" Then
            FourLetterYellowKey = "INDX"
        ElseIf yellowKeyText = "Client" Then
            FourLetterYellowKey = "CLNT"
        Else
            FourLetterYellowKey = StrConv(yellowKeyText, VbStrConv.Uppercase)
        End If
    End Function

    ''' <summary>
    ''' "All" maps to slot 0 and "Govt" to slot 1. An unknown key gives Nothing, as does a known key
    ''' whose slot holds no list.
    ''' </summary>
    Public Function StaticFieldListByYellowKey(yellowKeyText As String) As String()
        Dim index = YellowKeyNumber(yellowKeyText)
        If index >= -1 Then
            StaticFieldListByYellowKey = defaultStaticFields(index + 1)
        Else
            StaticFieldListByYellowKey = Nothing
        End If
    End Function

    ''' <summary>
    ''' F1 selects All and F2 to F12 follow the order of yellowKeys from Govt to Client. Any other
    ''' key returns Nothing.
    ''' </summary>
    Public Function FunctionKeyToYellowKey(keyCode As System.Windows.Forms.Keys) As String
        If keyCode = System.Windows.Forms.Keys.F1 Then
            FunctionKeyToYellowKey = "All"
        ElseIf keyCode = System.Windows.Forms.Keys.F2 Then
            FunctionKeyToYellowKey = "Govt"
        ElseIf keyCode = System.Windows.Forms.Keys.F3 Then
            FunctionKeyToYellowKey = "Corp"
        ElseIf keyCode = System.Windows.Forms.Keys.F4 Then
            FunctionKeyToYellowKey = "Mtge"
        ElseIf keyCode = System.Windows.Forms.Keys.F5 Then
            FunctionKeyToYellowKey = "M-Mkt"
        ElseIf keyCode = System.Windows.Forms.Keys.F6 Then
            FunctionKeyToYellowKey = "Muni"
        ElseIf keyCode = System.Windows.Forms.Keys.F7 Then
            FunctionKeyToYellowKey = "Pfd"
        ElseIf keyCode = System.Windows.Forms.Keys.F8 Then
            FunctionKeyToYellowKey = "Equity"
        ElseIf keyCode = System.Windows.Forms.Keys.F9 Then
            FunctionKeyToYellowKey = "Comdty"
        ElseIf keyCode = System.Windows.Forms.Keys.F10 Then
            FunctionKeyToYellowKey = "Index"
        ElseIf keyCode = System.Windows.Forms.Keys.F11 Then
            FunctionKeyToYellowKey = "Curncy"
        ElseIf keyCode = System.Windows.Forms.Keys.F12 Then
            FunctionKeyToYellowKey = "Client"
        Else
            FunctionKeyToYellowKey = Nothing
        End If
    End Function

    ''' <summary>
    ''' Needs yellowKeys filled first: one Nothing slot for All plus one per yellow key gives 12
    ''' slots for the 11 keys.
    ''' </summary>
    Private Sub LoadDefaultStaticFields()
        If defaultStaticFields Is Nothing Then
            defaultStaticFields = New ArrayList
            defaultStaticFields.Add(Nothing)

            For Each yellowKey In yellowKeys
                defaultStaticFields.Add(Nothing)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Copies each slot's array element by element, because DoAllListCleanup and the dialog may
    ''' change arrays in place. The copy can then restore the exact earlier lists on cancel. Nothing
    ''' slots stay Nothing.
    ''' </summary>
    Private Function CloneDefaultFields()
        Dim flds As Object = New ArrayList
        For Each ykDefaults As String() In defaultStaticFields
            Dim clonedDefaults As String() = Nothing
            If ykDefaults IsNot Nothing Then
                ReDim clonedDefaults(ykDefaults.Count - 1)
                For i = 0 To ykDefaults.Count - 1
                    clonedDefaults(i) = ykDefaults(i)
                Next
            End If
            flds.Add(clonedDefaults)
        Next
        Return flds
    End Function

    ''' <summary>
    ''' FillYellowKeys must run before LoadDefaultStaticFields, which sizes its slots by iterating
    ''' yellowKeys.
    ''' </summary>
    Public Sub New()
        FillYellowKeys()
        LoadDefaultStaticFields()
    End Sub

    Public notHistoricalFieldTable As HashSet(Of String) = New HashSet(Of String)
    Public lastInstrumentSearch As String
    Public lastYellowKeySearch As String
    Public lastMaxItemsReturned As Integer = 25
    Public lastFieldSpecification As String
    Public lastOverrideSpecification As String

    ''' <summary>
    ''' Only the first &lt;...&gt; tag is examined, and only eighths, quarters and halves are
    ''' converted. For example "T 4&lt;1/2&gt; Govt" becomes "T 4.5 Govt", while an unknown fraction
    ''' such as "&lt;1/16&gt;" or an unclosed "&lt;" leaves the string unchanged.
    ''' </summary>
    Public Function ReplaceFractions(fractionId As String) As String
        Dim openTag = fractionId.IndexOf("<")
        If openTag >= 0 Then
            Dim closeTag = fractionId.IndexOf(">", openTag + 1)
            If closeTag >= 0 Then
                Dim fraction As String = fractionId.Substring(openTag + 1, closeTag - openTag - 1)
                Dim decimals = ""
                If fraction = "1/8" Then
                    decimals = ".125"
                ElseIf fraction = "1/4" Then
                    decimals = ".25"
                ElseIf fraction = "3/8" Then
                    decimals = ".375"
                ElseIf fraction = "1/2" Then
                    decimals = ".5"
                ElseIf fraction = "5/8" Then
                    decimals = ".625"
                ElseIf fraction = "3/4" Then
                    decimals = ".75"
                ElseIf fraction = "7/8" Then
                    decimals = ".875"
                Else
                    decimals = ""
                End If
                If Len(decimals) > 0 Then
                    fractionId = Left(fractionId, openTag) + decimals + fractionId.Substring(closeTag + 1)
                End If
            End If
        End If
        ReplaceFractions = fractionId
    End Function

    ''' <summary>
    ''' Removes one pair of surrounding double quotes, so "ABC" in quotes becomes ABC. A value
    ''' quoted on one side only is returned as is.
    ''' </summary>
    Private Function StripQuotes(ByRef val As String) As String
        If Left(val, 1) = """" And Right(val, 1) = """" Then
            StripQuotes = val.Substring(1, Len(val) - 2)
        Else
            StripQuotes = val
        End If
    End Function

    ' this function splits the ObjectId into a security name and yellow key name
    ' to construct the ObjectId from the security name, yellow key name and field name caller can pass null and blank
    ' to extract the field name , security name and security key, just pass strings for security name and yellow key, and a null for the field names.  field name can be omitted
    ' this routine will deal equally well with a full EViews-wizard generated @BDH string or a simple Bloomberg query string, or a combination.  
    ' No other types of strings should be passed
    Public Function ParseObjectId(ByRef securityName As String, ByRef yellowKeyName As String, ByRef fieldName As String, ByRef overrideTable As Hashtable, objectId As String, ByRef defaultKey As String) As Object
        ' Length is checked first so that a lone quote character is not stripped into a
        ' negative-length Mid.
        If Len(objectId) >= 2 And (Left(objectId, 1) = """") And (Right(objectId, 1) = """") Then
            ' strip off the quotes if they are on the object
            objectId = Mid(objectId, 2, Len(objectId) - 2)
        End If
        ' Fractions are rewritten before any splitting, so a security such as "T 4<1/2> Govt" is
        ' parsed as "T 4.5 Govt".
        objectId = ReplaceFractions(objectId)
        ' The table is cleared when reused, so the caller sees only the overrides of this object
        ' id.
        If (overrideTable Is Nothing) Then
            overrideTable = New Hashtable
        Else
            overrideTable.Clear()
        End If
        Dim objectIdName As String = Nothing
        If ((Left(objectId, 5) = "@BDH(") And (Right(objectId, 1) = ")")) Then
            ' if this is a EViews generated @BDH then strip it off, and 1st two arguments are security and field
            Dim quotedFields As String() = objectId.Substring(5, Len(objectId) - 6).Replace("""""", """").Split(",")
            Dim fieldCount As Integer = quotedFields.Count
            If fieldCount >= 1 Then
                objectIdName = StripQuotes(quotedFields(0))
                ' split a trailing yellow key off the security
                Dim keySeparator As Integer = objectIdName.LastIndexOf(" ")
                If keySeparator > 0 Then
                    ' Proper-casing lets "EQUITY" or "equity" match "Equity", and IsYellowKey may
                    ' rewrite an alias such as "Crncy" to "Curncy". In the example, securityName
                    ' becomes "XYZ US" and yellowKeyName becomes "Equity".
                    Dim keyText As String = StrConv(objectIdName.Substring(keySeparator + 1), VbStrConv.ProperCase)
                    If IsYellowKey(keyText) Then
                        yellowKeyName = keyText
                        securityName = Left(objectIdName, keySeparator)
                    Else
                        yellowKeyName = ""
                        securityName = objectIdName
                    End If
                End If
                If fieldCount >= 2 Then
                    fieldName = StripQuotes(quotedFields(1))
                    ' PX_LAST is cleared because it is treated as the default field, so
                    ' ProposeName then names the series after the security alone.
                    If fieldName = "PX_LAST" Then fieldName = Nothing
                    If fieldCount >= 5 Then
                        ' Pieces 2 and 3 are not read here; name=value pairs start at piece 4. In
                        ' the example CRNCY=EUR is added to the table while DIR=V is skipped as an
                        ' Excel option. A repeated override name makes Hashtable.Add throw.
                        For i = 4 To fieldCount - 1
                            Dim fieldString As String = StripQuotes(quotedFields(i))
                            Dim equalSign As Integer = fieldString.IndexOf("=")
                            If equalSign > 0 Then
                                Dim overrideName As String = Left(fieldString, equalSign)
                                Dim overrideValue As String = fieldString.Substring(equalSign + 1)
                                If IsExcelOption(overrideName) = False Then
                                    overrideTable.Add(overrideName, overrideValue)
                                End If
                            End If
                        Next
                    End If
                End If
            End If
            ' The whole first argument, security plus yellow key, is returned as the object id
            ' name.
            ParseObjectId = objectIdName
        Else
            ' scan backwards from the end of the string to locate overrides. These always come after everything else
            ' and occur in backward order
            Dim lastRealCharacter As Integer = Len(objectId)
            Dim firstSpace As Integer = objectId.LastIndexOf(" ")
            While firstSpace > 0
                Dim fieldString As String = objectId.Substring(firstSpace + 1, lastRealCharacter - (firstSpace + 1))
                Dim equalSign As Integer = fieldString.IndexOf("=")
                If equalSign <= 0 Then
                    Exit While ' no error needed here, because at worst it is just a haywire field name, but we won't treat this as an error through here
                End If
                Dim overrideName As String = Left(fieldString, equalSign)
                Dim overrideValue As String = fieldString.Substring(equalSign + 1)
                overrideTable.Add(overrideName, overrideValue)
                ' lastRealCharacter marks where the remaining id ends, so each pass takes the next
                ' token to the left and the final Left trims every override off.
                lastRealCharacter = firstSpace
                firstSpace = objectId.LastIndexOf(" ", firstSpace - 1)
            End While
            objectId = Trim(Left(objectId, lastRealCharacter))
            ' locate the space separating the security and yellow key from the field
            Dim separator As Integer = objectId.LastIndexOf(" ")
            If separator > 0 Then
                ' there is a space
                Dim field As String = StrConv(objectId.Substring(separator + 1), VbStrConv.ProperCase)
                Dim yellowKey As String = Nothing
                ' try to locate the previous space to see if there are two words before the field
                Dim previousSeparator = objectId.LastIndexOf(" ", separator - 1)
                If previousSeparator > 0 Then
                    yellowKey = StrConv(objectId.Substring(previousSeparator + 1, separator - previousSeparator - 1), VbStrConv.ProperCase)
                End If
                ' if a real yellow key appears immediately before the field name, we assume that is the yellow key 
                ' otherwise we assume the pattern is SECURITY OPTION FIELD
                If (Not IsYellowKey(yellowKey)) AndAlso IsYellowKey(field) Then
                    objectIdName = objectId
                    securityName = Left(objectId, separator)
                    yellowKeyName = field
                    fieldName = ""
                    ParseObjectId = objectIdName
                    Exit Function
                ElseIf IsYellowKey(yellowKey) Then
                    ' if a real yellowkey precedes, they field is "OPTION FIELD"
                    objectIdName = Left(objectId, separator)
                    securityName = Left(objectId, previousSeparator)
                    yellowKeyName = yellowKey
                    fieldName = field.ToUpper()
                    ParseObjectId = objectIdName
                    Exit Function
                End If
            End If
            ' no "field name" as such was found. If yellowkey is blank, and there is a default yellow key, append that
            fieldName = ""
            If Len(defaultKey) > 0 Then
                For Each yellowKey In yellowKeys
                    If objectId.IndexOf(" " & yellowKey) > 0 Then
                        yellowKeyName = yellowKey
                        Exit For
                    End If
                Next
            End If
            ' yellowkey is not blank - then objectId is the security name as passed
            If Len(yellowKeyName) > 0 Then
                objectIdName = objectId
                securityName = objectId
                yellowKeyName = ""
                fieldName = ""
            Else
                objectIdName = objectId + " " + defaultKey
                securityName = objectId
            End If
            ParseObjectId = objectIdName
        End If
    End Function

    Public Sub AdjustSearchNamePattern(ByRef objectIdPattern As String) Implements IDatabaseManager.AdjustSearchNamePattern
        ' No-op
    End Sub


    ''' <summary>
    ''' Inverse of SetAttributePreferencesFromString. The first pass counts non-empty slots to size
    ''' the result, and the second joins each slot's fields with commas under its key name.
    ''' yellowNum - 1 maps slot 0 to "All" through YellowKeyText(-1). For example, All holding CRNCY
    ''' and Corp holding ISSUER and MATURITY give "All:CRNCY;Corp:ISSUER,MATURITY", and no lists at
    ''' all give an empty string.
    ''' </summary>
    Public Function GetAttributePreferenceString() As String
        ' Dimension the list of entries in the preference list, which is the number of static fields
        Dim attributeCount As Integer = 0
        For Each defaultFieldArray As Object In defaultStaticFields
            If defaultFieldArray IsNot Nothing Then
                Dim tempFieldArray As String() = defaultFieldArray
                If tempFieldArray.Count > 0 Then
                    attributeCount = attributeCount + 1
                End If
            End If
        Next
        Dim preferenceList(0 To attributeCount - 1) As String
        Dim yellowNum As Integer = 0
        Dim preferenceIndex As Integer = 0
        For Each defaultFieldArray As Object In defaultStaticFields
            ' Ignore nothing entries
            If defaultFieldArray IsNot Nothing Then
                Dim tempFieldArray As String() = defaultFieldArray
                If tempFieldArray.Count > 0 Then
                    Dim tempArrayText As String = String.Join(",", tempFieldArray)
                    preferenceList(preferenceIndex) = YellowKeyText(yellowNum - 1) + ":" + tempArrayText
                    preferenceIndex = preferenceIndex + 1
                End If
            End If
            yellowNum = yellowNum + 1
        Next
        Return String.Join(";", preferenceList)
    End Function

    Public Function ConfigurePreferences(server As String, username As String, password As String, ByRef prefs As String) As Boolean Implements IDatabaseManager.ConfigurePreferences
        ' The dialog looks fields up, so the host's server is opened here when no database has been.
        If session Is Nothing Then OpenDb("", OpenCreateMode.FileOpen, ReadWriteMode.FileReadOnly, server, username, password)
        ' The fields are cloned before the dialog opens, so a cancel can put back the lists as
        ' they were even when the dialog changed them in place.
        Dim dlg = New defaultFieldsDialog(Me)
        Dim oldDefaults = CloneDefaultFields()
        Dim r = dlg.ShowDialog
        dlg.Dispose()
        If r = DialogResult.OK Then
            ' On OK the edited lists are returned to the host as a preference string that
            ' SetPreferences can later read back.
            prefs = GetAttributePreferenceString()
            Return True
        Else
            defaultStaticFields = oldDefaults
            Return False
        End If
    End Function

    ' remove redundant names from the "ALL" listing
    ' if a field name appears in the ALL list, it cannot occur again in the other lists
    Public Sub DoAllListCleanup()
        ' Slot 0 is the All list. Fields are compared as whole specs, bracketed attribute
        ' included, so with All holding CRNCY(Currency) and Govt holding ISSUER and
        ' CRNCY(Currency), Govt is reduced to ISSUER alone.
        Dim allList As String() = defaultStaticFields.Item(0)
        If allList IsNot Nothing AndAlso allList.Count > 0 Then
            For i = 1 To defaultStaticFields.Count - 1
                Dim fldNum As Integer = 0
                Dim nameArray As String() = defaultStaticFields.Item(i)
                If nameArray IsNot Nothing Then
                    For j = 0 To nameArray.Count - 1
                        Dim fld As String = nameArray(j)
                        If allList.Contains(fld) Then
                            ' Matches are blanked in place first and counted, so the shorter array
                            ' can be sized exactly and then filled with the non-blank entries in
                            ' their original order.
                            nameArray(j) = ""
                            fldNum = fldNum + 1
                        End If
                    Next
                    If fldNum > 0 Then
                        Dim shortArray(0 To nameArray.Count - 1 - fldNum) As String
                        Dim k As Integer = 0
                        For Each el As String In nameArray
                            If Len(el) > 0 Then
                                shortArray(k) = el
                                k = k + 1
                            End If
                        Next
                        defaultStaticFields(i) = shortArray
                    End If
                End If
            Next
        End If
    End Sub


    ''' <summary>
    ''' Assumes the closing bracket is the last character. For "COMPANY_CORP_TICKER(Ticker)" the
    ''' bracket is at 19, the return value is "COMPANY_CORP_TICKER" and eviewsName gets the six
    ''' characters "Ticker". A spec without a bracket is returned whole with eviewsName set to
    ''' Nothing.
    ''' </summary>
    Public Function SplitFieldSpec(ByRef eviewsName As String, ByVal fieldSpec As String) As String
        ' fieldSpec is a string of the form "COMPANY_CORP_TICKER(Ticker)"
        ' the answer returned is should just be the part before the open bracket "COMPANY_CORP_TICKER"
        ' the optional name attribute will be returned in the first argument, or Nothing if absent
        Dim bracket As Integer
        bracket = fieldSpec.IndexOf("(")
        If bracket >= 0 Then
            SplitFieldSpec = Left(fieldSpec, bracket)
            eviewsName = fieldSpec.Substring(bracket + 1, Len(fieldSpec) - bracket - 2)
            Return SplitFieldSpec
        End If

        SplitFieldSpec = fieldSpec
        eviewsName = Nothing
        Return SplitFieldSpec
    End Function

    Public Function SetAttributePreferencesFromString(prefs As String, validateOnly As Boolean) As Boolean
        ' prefs is a string of the form "All:field1,field2,field2;Govt:..."
        ' if validateOnly is true, then  string validation is all that is done
        Dim regex As System.Text.RegularExpressions.Regex
        regex = New System.Text.RegularExpressions.Regex("^[0-9A-Za-z_ ]+$")

        ' A trailing semicolon is dropped, so it does not yield an empty last section. Sections
        ' without a colon and sections whose key YellowKeyNumber does not know (-2) are skipped
        ' without a message.
        prefs = prefs.Trim()
        If Right(prefs, 1) = ";" Then
            prefs = Left(prefs, Len(prefs) - 1)
        End If
        Dim validatedFields As ArrayList = New ArrayList
        Dim fieldCount As Integer = 0   ' used only in validateOnly mode
        Dim ykstrings As String() = prefs.Split(";")
        For Each ykstring As String In ykstrings
            Dim colonIndex As Integer
            colonIndex = ykstring.IndexOf(":")
            If colonIndex >= 0 Then
                Dim ykText As String = Left(ykstring, colonIndex).Trim()
                ' get the yellow key "Field1, Field2, Field3 etc"
                ' StrConv starts a word only after a space, so the letter after the hyphen of
                ' M-Mkt is raised again.
                Dim yk As Integer = YellowKeyNumber(StrConv(ykText, VbStrConv.ProperCase).Replace("M-mkt", "M-Mkt"))
                If yk >= -1 Then
                    Dim fieldstring As String = ykstring.Substring(colonIndex + 1)
                    ' get rid of the blank elements if there are any
                    While (fieldstring.IndexOf(",,") >= 0)
                        fieldstring = fieldstring.Replace(",,", ",")
                    End While
                    fieldstring = fieldstring.Trim(",")
                    If Len(fieldstring) > 0 Then

                        Dim fieldnames As String() = fieldstring.Split(",")
                        For i = 0 To fieldnames.Count - 1
                            Dim openBracket As Integer
                            Dim eviewsName As String = fieldnames(i)
                            eviewsName = eviewsName.Trim()
                            openBracket = eviewsName.IndexOf("(")
                            ' A bracketed entry such as " cpn ( Coupon ) " is normalized to
                            ' "CPN(Coupon)". Both parts must consist of letters, digits,
                            ' underscores or spaces, otherwise a message box is shown and False is
                            ' returned at once.
                            If openBracket >= 0 And Right(eviewsName, 1) = ")" Then
                                Dim BloombergName As String = Left(eviewsName, openBracket).Trim.ToUpper
                                Dim EviewsAttribute As String = eviewsName.Substring(openBracket + 1, Len(eviewsName) - openBracket - 2).Trim
                                If Not regex.IsMatch(BloombergName) Then
                                    MsgBox(BloombergName + " is not a valid Bloomberg field name", vbExclamation)
                                    Return False
                                End If
                                If Not regex.IsMatch(EviewsAttribute) Then
                                    MsgBox(EviewsAttribute + " is not a valid EViews attribute name", vbExclamation)
                                    Return False
                                End If
                                eviewsName = BloombergName + "(" + EviewsAttribute + ")"
                            Else
                                eviewsName = eviewsName.ToUpper()
                                If Not regex.IsMatch(eviewsName) Then
                                    MsgBox(eviewsName + " is not a valid Bloomberg field name", vbExclamation)
                                    Return False
                                End If
                            End If
                            fieldnames(i) = eviewsName
                        Next

                        If Not validateOnly Then
                            ' Writes the slot as soon as each section is validated. yk + 1 turns
                            ' -1 for All into slot 0.
                            defaultStaticFields(yk + 1) = fieldnames
                        Else
                            validatedFields.Add(fieldnames)
                            fieldCount = fieldCount + fieldnames.Count
                        End If
                    ElseIf Not validateOnly Then
                        ' no fields for this yellow key
                        defaultStaticFields(yk + 1) = Nothing
                    End If
                End If
            End If
        Next
        If Not validateOnly Then
            ' Cleanup runs once after all sections are stored, so the All list is complete before
            ' duplicates are removed from the other keys.
            DoAllListCleanup()
        Else
            ' Validation mode also checks the names against the field service. The attribute
            ' suffixes are removed, the names are upper-cased and deduplicated into an array sized
            ' by the total count, and the array is then cut to the unique names. This needs an
            ' open session, because GetFieldService uses it.
            Dim uniqueFieldNames(0 To fieldCount - 1) As String
            Dim currIndex As Integer = 0
            For Each fieldArray As Object In validatedFields

                For Each fld As String In fieldArray
                    ' strip off the bracketed attribute suffix
                    Dim openBracket = fld.IndexOf("(")
                    If openBracket >= 0 Then
                        fld = Left(fld, openBracket)
                    End If

                    fld = fld.Trim.ToUpper
                    If Not uniqueFieldNames.Contains(fld) Then
                        uniqueFieldNames(currIndex) = fld.Trim
                        currIndex = currIndex + 1
                    End If
                Next
            Next
            ReDim Preserve uniqueFieldNames(currIndex - 1)

            ' assumeNoErrors is False, so each reply is placed by name. A name the service rejects
            ' keeps isValid unset, and that triggers the message below.
            Dim fldInfo As BloomFieldInfo() = GetFieldInfo(uniqueFieldNames, False, False)

            For Each fi As BloomFieldInfo In fldInfo
                If Not fi.isValid Then
                    MsgBox(fi.mnemonic + " is not a valid Bloomberg field name", vbExclamation)
                    Return False
                End If
            Next
        End If

        Return True
    End Function

    ''' <summary>
    ''' Strings that start with "{" are not treated as preference lists and leave the flag unset, so
    ''' GetAttributes still loads defaultPreferences.
    ''' </summary>
    Public Sub SetPreferences(prefs As String) Implements IDatabaseManager.SetPreferences
        ' if the "prefs" string starts with a "{" it is not treated as a preference list
        If Len(prefs) > 0 And Not prefs.StartsWith("{") Then
            SetAttributePreferencesFromString(prefs, False)
            preferencesInitialized = True
        End If
    End Sub

    ''' <summary>
    ''' Copy, delete and rename of databases are not supported; these methods just return False.
    ''' </summary>
    Public Function CopyDb(srcDatabaseId As String, destDatabaseId As String, server As String, username As String, password As String, overwrite As Boolean) As Boolean Implements IDatabaseManager.CopyDb
        Return False
    End Function

    Public Function DeleteDb(databaseId As String, server As String, username As String, password As String) As Boolean Implements IDatabaseManager.DeleteDb
        Return False
    End Function
    Public Sub ParseClientInfo(ByRef appName As String, ByRef appVersion As Double, ByRef buildDate As Date, clientInfo As String)
        ' receive a "client info" string and convert it into the name, version and date
        Dim versionString As String
        Dim ch As String
        Dim position As Integer

        ' The first space-separated token holds name and version, and the second, when present, is
        ' converted to a Date. The version loop tries ever longer suffixes of the first token and
        ' keeps the last numeric one. For "EViews10" the suffixes "0" and "10" are numeric and
        ' "s10" is not, so appName is "EViews" and appVersion is 10. With no numeric suffix,
        ' appVersion stays -1 and appName is left unchanged.
        Dim tokens As String() = clientInfo.Split(" ")
        If tokens.Count >= 2 Then
            buildDate = tokens(1)
        Else
            buildDate = Nothing
        End If

        If tokens.Count >= 1 Then
            versionString = tokens(0)
            position = Len(versionString)
            appVersion = -1.0
            While position > 0
                ch = versionString.Substring(position - 1)
                If IsNumeric(ch) Then
                    appName = Left(versionString, position - 1)
                    appVersion = ch
                End If
                position = position - 1
            End While
        Else
            appName = Nothing
            appVersion = -1.0
        End If
    End Sub

    Public Function GetAttributes(clientInfo As String) As Object Implements IDatabaseManager.GetAttributes
        Dim appName As String = Nothing
        Dim appVersion As Double = 0
        Dim appBuildDate As Date = Nothing
        ParseClientInfo(appName, appVersion, appBuildDate, clientInfo)

        ' The host must identify itself as EViews version 8 or later and pass the build date check
        ' below. Otherwise a message box is shown and a COMException stops initialization.
        If (appName <> "EViews") Or (appVersion < 8) Then
            MsgBox("The Bloomberg Database Extension requires version 8 of EViews.", vbInformation)
            Throw New System.Runtime.InteropServices.COMException("Unable to initialize the Bloomberg Database Extension", &H80040843)
        ElseIf appBuildDate < CDate("2014-09-01") Then
            MsgBox("The Bloomberg Database Extension requires a newer build of EViews. Please use Help/EViews Update from your EViews menus to update to the latest build.", vbInformation)
            Throw New System.Runtime.InteropServices.COMException("Unable to initialize the Bloomberg Database Extension", &H80040843)
        End If

        ' Default preferences are loaded only when the host has not already supplied them through
        ' SetPreferences.
        If Not preferencesInitialized Then
            SetPreferences(defaultPreferences)
        End If
        ' Comma-separated key=value attributes describing the database type to the host:
        ' read-only, no create, browser search on name, and a login made of server and dbid with
        ' the server defaulting to localhost:8194.
        GetAttributes = "name=Bloomberg, " &
"description=Bloomberg Database, " &
"type=bloom, " &
"login=server|dbid, " &
"server=" & defaultServerHost & ":" & defaultServerPort & ", " &
"dbids,dbid=None,dbidlabel=Default Sector, " &
"nocreate, " &
"readonly, " &
"search=browser, " &
"searchattr=name," &
"dotnet=46," &
"sig=YOUR_EXTENSION_SIGNATURE"
    End Function

    ''' <summary>
    ''' Lists every yellow key in list order, each followed by a line feed, as the database ids the
    ''' host may choose; "All" is not among them. The server and credentials are not used.
    ''' </summary>
    Public Function GetDatabaseIds(server As String, username As String, password As String) As Object Implements IDatabaseManager.GetDatabaseIds
        Dim dblist As String
        FillYellowKeys()
        dblist = ""
        For Each yellowKey In yellowKeys
            dblist = dblist & yellowKey & vbLf
        Next
        GetDatabaseIds = dblist
    End Function

    ''' <summary>
    ''' A server string such as "myhost:8200" is split at the first colon and the port text
    ''' converted to an integer. A string without a colon, or with one at position 0, is used whole
    ''' as the host with port 8194. An empty string selects localhost:8194.
    ''' </summary>
    Public Function OpenDb(databaseId As String, oc_mode As OpenCreateMode, rw_mode As ReadWriteMode, server As String, username As String, password As String) As IDatabase Implements IDatabaseManager.OpenDb
        Dim bloomServer As String
        Dim bloomPort As Integer
        Dim colon As Integer
        If Len(server) > 0 Then
            colon = server.IndexOf(":")
            If colon > 0 Then
                bloomServer = Left(server, colon)
                bloomPort = server.Substring(colon + 1)
            Else
                bloomServer = server
                bloomPort = defaultServerPort
            End If
        Else
            bloomServer = defaultServerHost
            bloomPort = defaultServerPort
        End If
        Return New Database(Me, databaseId, bloomServer, bloomPort)
    End Function

    ''' <summary>
    ''' Only EViews database and workfile destinations are renamed. The object id becomes "security
    ''' field", or just the security when no field is parsed, for example "XYZ US Equity PX_VOLUME"
    ''' becomes "XYZ US PX_VOLUME". The return value is False in every case.
    ''' </summary>
    Public Function ProposeName(ByRef objectId As String, destFormat As DbFormat, destFreqInfo As String) As Boolean Implements IDatabaseManager.ProposeName
        If destFormat <> 0 AndAlso (destFormat = DbFormat.EViewsDatabase Or destFormat = DbFormat.EViewsWorkfile) Then
            Dim securityName As String = Nothing
            Dim yellowKeyName As String = Nothing
            Dim fieldName As String = Nothing
            Dim optionTable As Hashtable = Nothing
            ParseObjectId(securityName, yellowKeyName, fieldName, optionTable, objectId, "")
            If Len(fieldName) > 0 Then
                objectId = securityName + " " + fieldName
            Else
                objectId = securityName
            End If
        End If
        Return False
    End Function

    Public Function RenameDb(srcDatabaseId As String, destDatabaseId As String, server As String, username As String, password As String) As Boolean Implements IDatabaseManager.RenameDb
        Return False
    End Function

    ''' <summary>
    ''' With no names, an empty array is returned without contacting the service. Otherwise one
    ''' FieldInfoRequest is sent with every name as an "id", and events are read until the final
    ''' RESPONSE. Each reply fills one slot of the result, which has one slot per requested name.
    ''' </summary>
    Public Function GetFieldInfo(fieldNames() As String, includeDocumentation As Boolean, assumeNoErrors As Boolean) As BloomFieldInfo()
        Dim fldCount As Integer = 0
        If fieldNames IsNot Nothing Then
            fldCount = fieldNames.Count
        End If

        Dim outInfo(0 To fldCount - 1) As BloomFieldInfo

        If fldCount > 0 Then
            Dim request As Request = GetFieldService.CreateRequest("FieldInfoRequest")
            For Each str As String In fieldNames
                request.Append("id", str)
            Next

            request.Set("returnFieldDocumentation", includeDocumentation)

            session.SendRequest(request, Nothing)

            Dim ev As [Event]
            Dim timeoutCount As Integer = 0

            Do
                ev = session.NextEvent(timeOutInterval)

                If ev.Type = [Event].EventType.TIMEOUT Then
                    timeoutCount = timeoutCount + timeOutInterval
                    If timeoutCount > timeOutTotal Then
                        Throw New COMException(timeOutMessage, &H80040845)
                    End If
                Else
                    timeoutCount = 0
                End If

                If ev.Type = [Event].EventType.RESPONSE Or ev.Type = [Event].EventType.PARTIAL_RESPONSE Then
                    ' For each message in the event...
                    For Each msg As Bloomberglp.Blpapi.Message In ev


                        If (msg.HasElement("fieldSearchError")) Then
                            Dim fieldSearchError = msg.GetElement("fieldSearchError")
                            ProcessError(fieldSearchError, "response", "")
                        Else

                            ' Process the single FieldInfoListService.FieldInfoRequest response

                            Dim fieldData As Element = msg.GetElement("fieldData")


                            ' For each item of fieldData...
                            For i = 0 To fieldData.NumValues - 1
                                Dim fieldDataEntry As Element = fieldData.Item(i)
                                Dim fldName As String = fieldDataEntry.GetElementAsString("id")


                                ' Item is an array whose each element holds information for
                                ' each field in the request, including invalid ones.
                                ' Process according to whether the field is valid or not.

                                Dim outEntry = New BloomFieldInfo

                                ' For a rejected field only the requested id is recorded as the
                                ' mnemonic. isValid is left at its default, which is how
                                ' SetAttributePreferencesFromString detects the bad name.
                                If fieldDataEntry.HasElement("fieldError") Then
                                    Dim fieldError = fieldDataEntry.GetElement("fieldError")

                                    outEntry.mnemonic = fldName
                                Else
                                    ' processing field info
                                    Dim fieldInfo = fieldDataEntry.GetElement("fieldInfo")
                                    outEntry.mnemonic = fieldInfo.GetElementAsString("mnemonic")
                                    outEntry.dataType = fieldInfo.GetElementAsString("datatype")
                                    outEntry.description = fieldInfo.GetElementAsString("description")
                                    outEntry.ftype = fieldInfo.GetElementAsString("ftype")
                                    Dim fieldProperties = fieldInfo.GetElement("property")
                                    Dim categoryNameList = fieldInfo.GetElement("categoryName")

                                    Dim overrideList = fieldInfo.GetElement("overrides")
                                    Dim overrideCount = overrideList.NumValues
                                    If overrideCount > 0 Then
                                        Dim ovrString(0 To overrideCount - 1) As String
                                        For j = 0 To overrideCount - 1
                                            ovrString(j) = CStr(overrideList(j))
                                        Next
                                        outEntry.overrideList = ovrString
                                    End If


                                    If includeDocumentation Then
                                        outEntry.documentation = fieldInfo.GetElementAsString("documentation")
                                    End If
                                    outEntry.isValid = True
                                End If

                                ' With assumeNoErrors the reply order is trusted. Otherwise the
                                ' requested name, upper-cased, is matched against the returned
                                ' mnemonic, so a request for "px_last" answered as PX_LAST lands
                                ' in slot 0 when it was asked for first.
                                If assumeNoErrors Then
                                    outInfo(i) = outEntry
                                Else
                                    Dim j As Integer
                                    For j = 0 To fieldNames.Count - 1
                                        If fieldNames(j).ToUpper = outEntry.mnemonic Then
                                            Exit For
                                        End If
                                    Next
                                    ' A field asked for by an id or alias comes back under its
                                    ' mnemonic, which no name matches; it keeps its reply position.
                                    If j = fieldNames.Count Then j = i
                                    outInfo(j) = outEntry
                                End If
                            Next
                        End If
                    Next
                End If
            Loop While ev.Type <> [Event].EventType.RESPONSE
        End If
        GetFieldInfo = outInfo
    End Function

    ''' <summary>
    ''' Convenience for one field: the name is wrapped in a one-element array and the reply taken in
    ''' order, so slot 0 is always the answer.
    ''' </summary>
    Public Function GetFieldInfo(fieldName As String, includeDocumentation As Boolean) As BloomFieldInfo
        GetFieldInfo = GetFieldInfo({fieldName}, includeDocumentation, True)(0)
    End Function

    ''' <summary>
    ''' Sends one FieldSearchRequest and collects every returned entry in reply order, including
    ''' rejected ones marked isValid False. The field type filter is set only when given, while the
    ''' product type is always set.
    ''' </summary>
    Public Function SearchFieldInfo(searchSpec As String, includeYellowKeyText As String, includeFieldType As String, includeDocumentation As Boolean) As ArrayList
        Dim outList = New ArrayList
        Dim request As Request = GetFieldService.CreateRequest("FieldSearchRequest")
        request.Set("searchSpec", searchSpec)
        Dim include As Element = request.GetElement("include")
        If Len(includeFieldType) > 0 Then
            include.SetElement("fieldType", includeFieldType)
        End If
        ' The search filter expects the "Cmdty" spelling rather than the yellow key name "Comdty",
        ' so only that key is translated.
        If includeYellowKeyText = "Comdty" Then
            includeYellowKeyText = "Cmdty"
        End If
        include.SetElement("productType", includeYellowKeyText)
        request.Set("returnFieldDocumentation", includeDocumentation)

        session.SendRequest(request, Nothing)

        Dim ev As [Event]
        Dim timeoutCount As Integer = 0

        ' Uses the same polling as GetFieldInfo: TIMEOUT events add to a running wait that any
        ' other event resets, and the loop ends only on a RESPONSE event.
        Do
            ev = session.NextEvent(timeOutInterval)

            If ev.Type = [Event].EventType.TIMEOUT Then
                timeoutCount = timeoutCount + timeOutInterval
                If timeoutCount > timeOutTotal Then
                    Throw New COMException(timeOutMessage, &H80040845)
                End If
            Else
                timeoutCount = 0
            End If
            If ev.Type = [Event].EventType.RESPONSE Or ev.Type = [Event].EventType.PARTIAL_RESPONSE Then
                ' For each message in the event...
                For Each msg As Bloomberglp.Blpapi.Message In ev
                    If msg.HasElement("fieldSearchError") Then
                        Dim fieldSearchError = msg.GetElement("fieldSearchError")
                        ProcessError(fieldSearchError, "response", "")
                    Else

                        ' Process the single FieldInfoListService.FieldSearchRequest response

                        Dim fieldData As Element = msg.GetElement("fieldData")


                        ' For each item of fieldData...
                        For i = 0 To fieldData.NumValues - 1
                            Dim fieldDataEntry As Element = fieldData.Item(i)
                            Dim fldName As String = fieldDataEntry.GetElementAsString("id")


                            ' Item is an array whose each element holds information for
                            ' each field in the request, including invalid ones.
                            ' Process according to whether the field is valid or not.

                            Dim outEntry = New BloomFieldInfo

                            If fieldDataEntry.HasElement("fieldError") Then
                                Dim fieldError = fieldDataEntry.GetElement("fieldError")

                                outEntry.isValid = False
                            Else
                                ' processing field info
                                Dim fieldInfo = fieldDataEntry.GetElement("fieldInfo")
                                outEntry.mnemonic = fieldInfo.GetElementAsString("mnemonic")
                                outEntry.dataType = fieldInfo.GetElementAsString("datatype")
                                outEntry.description = fieldInfo.GetElementAsString("description")
                                outEntry.ftype = fieldInfo.GetElementAsString("ftype")
                                Dim categoryNameList = fieldInfo.GetElement("categoryName")

                                Dim overrideList = fieldInfo.GetElement("overrides")
                                Dim overrideCount = overrideList.NumValues
                                If overrideCount > 0 Then
                                    Dim ovrString(0 To overrideCount - 1) As String
                                    For j = 0 To overrideCount - 1
                                        ovrString(j) = CStr(overrideList(j))
                                    Next
                                    outEntry.overrideList = ovrString
                                End If
                                If includeDocumentation Then
                                    outEntry.documentation = fieldInfo.GetElementAsString("documentation")
                                End If
                                outEntry.isValid = True
                            End If

                            outList.Add(outEntry)
                        Next
                    End If
                Next
            End If
        Loop While ev.Type <> [Event].EventType.RESPONSE

        SearchFieldInfo = outList

    End Function

    ''' <summary>
    ''' Text shorter than lineLength comes back unchanged with no line feed; otherwise every line,
    ''' the last included, ends with a line feed. For example, "alpha beta gamma" with length 8
    ''' gives "alpha ", "beta " and "gamma", each followed by a line feed. Text exactly lineLength
    ''' long gets only a trailing line feed.
    ''' </summary>
    Public Function WordWrap(input As String, lineLength As Integer) As String
        If Len(input) < lineLength Then
            WordWrap = input
            Exit Function
        End If
        Dim returnLines As ArrayList = New ArrayList
        While Len(input) > lineLength
            Dim placeHolder As String = Left(input, lineLength)
            Dim breakPos As Integer = lineLength
            ' Scans left for a space inside the first lineLength characters, and the space stays
            ' at the end of the line. If the scan reaches position 1 without one, the line is cut
            ' hard at lineLength - 1 characters, so "abcdefghij" with length 4 becomes "abc",
            ' "def" and "ghij".
            While (breakPos > 0 And placeHolder.Substring(breakPos - 1, 1) <> " ")
                breakPos -= 1
                If breakPos = 1 Then
                    breakPos = lineLength - 1
                    Exit While
                End If
            End While
            If breakPos > 0 Then
                placeHolder = Left(placeHolder, breakPos)
            End If
            returnLines.Add(placeHolder)
            ' The rest of the text is kept from the break position, so the next line starts right
            ' after the space that ended this one.
            input = input.Substring(breakPos)
        End While
        If Len(input) > 0 Then
            returnLines.Add(input)
        End If
        Dim returnText As String = ""
        For Each linePart As Object In returnLines
            returnText = returnText & linePart & vbLf
        Next
        WordWrap = returnText
    End Function
End Class

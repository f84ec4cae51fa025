' Acts as the COM-visible manager the host creates to reach the EIA extension. It stores the API
' key from preference strings or a dialog, checks the host's name, version and build in
' GetAttributes, sets a process-wide web proxy from the client options, and opens ServerDatabase
' sessions. OpenDb needs a key to be set first, through SetPreferences or ConfigurePreferences.
' Write, copy, rename and delete operations return False because the database is read-only.
Imports System.Net
Imports System.Runtime.InteropServices

<ProgId("EdxEia.ServerDatabaseManagerV1")>
<ClassInterface(ClassInterfaceType.None)>
<ComVisible(True)>
Public Class ServerDatabaseManager
    Implements EViewsEdx.IDatabaseManager

    Public Const myProgId As String = "EdxEia.ServerDatabaseManagerV1" ' must match attribute's progId

    ''' <summary>
    ''' Reported to the host as server= in the GetAttributes descriptor; OpenDb passes on the server
    ''' argument it receives instead.
    ''' </summary>
    Dim defaultServerUrl As String = "api.eia.gov"
    Dim defaultApiKey As String = Nothing
    ''' <summary>
    ''' Holds the last proxy URL SetProxyServer chose; it is assigned before the proxy is built, so
    ''' it keeps that URL even if construction fails.
    ''' </summary>
    Public defaultProxyHost As String = Nothing

    Public Sub Close() Implements EViewsEdx.IDatabaseManager.Close
    End Sub

    ''' <summary>
    ''' Parses "name:value" items separated by ";", e.g. "ApiKey: abc ; Other:x" sets the key to
    ''' "abc"; only ApiKey is recognised.
    ''' </summary>
    Public Sub SetPreferences(ByVal prefs As String) _
                Implements EViewsEdx.IDatabaseManager.SetPreferences
        Dim arr As String() = prefs.Split(New Char() {";"c})
        For Each item As String In arr
            item = Trim(item)
            ' InStr is 1-based, so the name is Left(item, comma - 1) and the value starts at
            ' Mid(item, comma + 1); a bare "ApiKey" with no colon clears the key to Nothing.
            Dim comma As Integer = InStr(item, ":")
            Dim optionName As String
            Dim val As String
            If comma > 0 Then
                optionName = Trim(Left(item, comma - 1))
                val = Trim(Mid(item, comma + 1))
            Else
                optionName = item
                val = Nothing
            End If
            If optionName = "ApiKey" Then
                defaultApiKey = val
            End If

        Next
    End Sub

    ''' <summary>
    ''' Shows the key dialog prefilled with the current key; on OK it stores the key and returns the
    ''' same "ApiKey:value" form that SetPreferences parses.
    ''' </summary>
    Public Function ConfigurePreferences(ByVal server As String, ByVal username As String,
                                         ByVal password As String, ByRef prefs As String) As Boolean _
                Implements EViewsEdx.IDatabaseManager.ConfigurePreferences
        Dim f As New ServerPreferencesDialog
        f.ApiKeyTextBox.Text = defaultApiKey
        If f.ShowDialog = Windows.Forms.DialogResult.OK Then
            defaultApiKey = f.ApiKeyTextBox.Text
            prefs = "ApiKey:" & Trim(defaultApiKey)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Rejects unsupported hosts by showing a message and throwing, applies proxy options from the
    ''' client info, and returns the descriptor that marks the database read-only,
    ''' browser-searchable and not creatable.
    ''' </summary>
    Public Function GetAttributes(ByVal clientInfo As String) As Object _
                Implements EViewsEdx.IDatabaseManager.GetAttributes
        Dim appName As String = Nothing
        Dim appVersion As Double
        Dim buildDate As DateTime
        Dim opts As Hashtable = Nothing
        ParseClientInfo(appName, appVersion, buildDate, opts, clientInfo)
        If appName <> "EViews" Or appVersion < 8 Then
            MsgBox("The EIA Database Extension requires version 8.1 of EViews.", MsgBoxStyle.Information)
            Throw New COMException("Unable to initialize the EIA Database Extension", -2147219389)
        End If
        If buildDate < CDate("2014-09-15") Then
            MsgBox("The EIA Database Extension requires a newer build of EViews. Please use Help/EViews Update from your EViews menus to update to the latest build.", MsgBoxStyle.Information)
            Throw New COMException("Unable to initialize the EIA Database Extension", -2147219389)
        End If
        ' useSSL is False here, so only the plain proxyserver option or a proxy PAC is used, never
        ' proxyserverssl.
        SetProxyServer(opts, False, False)
        Return "name=EIA, description=EIA - U.S. Energy Information Administration, type=EIA, server=" & defaultServerUrl &
                    ",dbid=EIA,nocreate, copyright, readonly, search=browser, searchattr=name,dotnet=46"
    End Function

    Public Function OpenDb(ByVal databaseId As String,
           ByVal oc_mode As EViewsEdx.OpenCreateMode, ByVal rw_mode As EViewsEdx.ReadWriteMode,
           ByVal server As String, ByVal username As String, ByVal password As String) As EViewsEdx.IDatabase _
           Implements EViewsEdx.IDatabaseManager.OpenDb

        ' Opening fails with a COMException while no API key has been set.
        While Len(defaultApiKey) = 0
            Throw New COMException("", -2147219380)
        End While
        username = defaultApiKey
        ' The configured key replaces the username, and every database opened here uses API v1.
        Return New ServerDatabase(databaseId, server, username, password, ApiVersion.APIv1)
    End Function

    Public Function GetDatabaseIds(ByVal server As String, ByVal username As String,
                                   ByVal password As String) As Object _
                Implements EViewsEdx.IDatabaseManager.GetDatabaseIds
        Return Nothing
    End Function

    Public Function RenameDb(ByVal srcDatabaseId As String, ByVal destDatabaseId As String,
                             ByVal server As String, ByVal username As String,
                             ByVal password As String) As Boolean _
                Implements EViewsEdx.IDatabaseManager.RenameDb
        Return False ' readonly
    End Function

    Public Function CopyDb(ByVal srcDatabaseId As String, ByVal destDatabaseId As String,
                           ByVal server As String, ByVal username As String,
                           ByVal password As String, ByVal overwrite As Boolean) As Boolean _
                Implements EViewsEdx.IDatabaseManager.CopyDb
        Return False ' readonly
    End Function

    Public Function DeleteDb(ByVal databaseId As String, ByVal server As String,
                             ByVal username As String, ByVal password As String) As Boolean _
                Implements EViewsEdx.IDatabaseManager.DeleteDb
        Return False ' readonly
    End Function

    ''' <summary>
    ''' For EViews workfile and database targets, a trailing frequency is removed, then "." becomes
    ''' "_" and "-" becomes "$"; both branches return False.
    ''' </summary>
    Public Function ProposeName(ByRef objectId As String, ByVal destFormat As EViewsEdx.DbFormat,
                                ByVal destFreqInfo As String) As Boolean _
                Implements EViewsEdx.IDatabaseManager.ProposeName
        If destFormat = EViewsEdx.DbFormat.EViewsWorkfile Or
                destFormat = EViewsEdx.DbFormat.EViewsDatabase Then
            Dim freq As String = Split(destFreqInfo, " ")(0) ' chop extra attributes (like "restricted YES") after the freq
            ' EndsWith is case-sensitive: "PET.XYZ.M" with freq "M" becomes "PET.XYZ" and then
            ' "PET_XYZ", while "pet.xyz.m" keeps its suffix.
            If objectId.EndsWith("." & freq) Then
                objectId = Left(objectId, Len(objectId) - Len(freq) - 1)
            End If
            objectId = objectId.Replace("."c, "_"c)
            objectId = objectId.Replace("-"c, "$"c)

            Return False
        Else
            Return False
        End If
    End Function

    Public Sub AdjustSearchNamePattern(ByRef objectIdPattern As String) _
                Implements EViewsEdx.IDatabaseManager.AdjustSearchNamePattern
    End Sub

    ''' <summary>
    ''' Splits the space-separated client info into name+version, build date and a parenthesised
    ''' option list such as "(proxyserver=host:8080,proxyuser=dom\bob)".
    ''' </summary>
    Public Shared Sub ParseClientInfo(ByRef appName As String, ByRef appVersion As Double,
                                      ByRef buildDate As DateTime, ByRef opts As Hashtable, ByVal clientInfo As String)
        Dim parts As String() = clientInfo.Split(New Char() {" "c})
        If parts.Count >= 1 Then
            Dim nameAndVerno As String = parts(0)
            Dim idx As Integer = Len(nameAndVerno)
            appVersion = -1
            ' Scans from the end toward the start, and each numeric suffix overwrites the last, so
            ' the longest one wins: "EViews10" first gives "EViews1"/0, then "EViews"/10, and no
            ' longer suffix is numeric.
            While idx > 0
                Dim verString As String = nameAndVerno.Substring(idx - 1)
                If IsNumeric(verString) Then
                    appName = Left(nameAndVerno, idx - 1)
                    appVersion = CDbl(verString)
                End If
                idx -= 1
            End While
        Else
            appName = Nothing
            appVersion = -1
        End If
        If parts.Count >= 2 Then
            ' CDate throws when the second token is not a date.
            buildDate = CDate(parts(1))
        Else
            buildDate = Date.MinValue
        End If
        opts = New Hashtable
        If parts.Count >= 3 Then
            Dim optionString As String = parts(2)
            ' The option string must be wrapped in parentheses and hold at least one character
            ' inside; otherwise opts stays empty.
            If optionString.Length > 2 And
                        Left(optionString, 1) = "(" And
                        Right(optionString, 1) = ")" Then
                optionString = Mid(optionString, 2, Len(optionString) - 2)
                Dim strParts As String() = optionString.Split(New Char() {","c})
                For Each item As String In strParts
                    item = Trim(item)
                    Dim idx As Integer = item.IndexOf("=")
                    Dim optionName As String
                    Dim val As String
                    If idx >= 0 Then
                        optionName = Trim(Left(item, idx))
                        ' idx is 0-based but Mid is 1-based, so idx + 2 starts just after the "=".
                        val = Trim(Mid(item, idx + 2))
                    Else
                        optionName = item
                        val = Nothing
                    End If
                    ' Hashtable.Add throws on a repeated option name.
                    opts.Add(optionName, val)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets WebRequest.DefaultWebProxy for the whole process. A proxy PAC option takes priority
    ''' over proxyserver; if building the proxy throws after using the PAC, the call is repeated
    ''' ignoring the PAC. Returns True only when a proxy was set.
    ''' </summary>
    Public Function SetProxyServer(ByRef opts As Hashtable,
                                   ByVal useSSL As Boolean, ByVal ignoreProxyPac As Boolean) As Object
        Dim didFallback As Boolean = False
        ' A missing key gives Nothing from the Hashtable indexer, so absent options simply skip
        ' the proxy setup.
        Dim proxyPac As String = If(ignoreProxyPac, Nothing, opts("proxypac"))
        If proxyPac IsNot Nothing Or
                    opts("proxyserver") IsNot Nothing Then
            Dim proxyHost As String = Nothing
            If proxyPac IsNot Nothing Then
                proxyHost = proxyPac
                didFallback = True
            Else

                Dim proxyScheme As String
                Dim portNo As Integer
                Dim host As String
                If Not useSSL Or opts("proxyserverssl") Is Nothing Then
                    proxyScheme = "http"
                    portNo = 80
                    host = opts("proxyserver")
                Else
                    proxyScheme = "https"
                    portNo = 443
                    host = opts("proxyserverssl")
                End If
                If Not host.Contains(":") Then
                    host = host & ":" & portNo
                End If
                proxyHost = proxyScheme & "://" & host & "/"
            End If

            Dim creds As NetworkCredential = Nothing
            Dim proxyUser As String = opts("proxyuser")
            Dim proxyPwd As String = opts("proxypwd")
            If proxyUser IsNot Nothing Then
                ' "DOM\bob" is split into domain "DOM" and user "bob"; Mid(proxyUser, idx + 2)
                ' skips the backslash because Mid is 1-based.
                If Not proxyUser.Contains("\") Then
                    creds = New System.Net.NetworkCredential(proxyUser, proxyPwd)
                Else
                    Dim idx = proxyUser.IndexOf("\"c)
                    Dim domain As String = Left(proxyUser, idx)
                    proxyUser = Mid(proxyUser, idx + 2)
                    creds = New System.Net.NetworkCredential(proxyUser, proxyPwd, domain)
                End If
            End If

            defaultProxyHost = proxyHost
            Try
                If creds IsNot Nothing Then
                    System.Net.WebRequest.DefaultWebProxy =
                                        New WebProxy(proxyHost, False, Nothing, creds)
                Else
                    System.Net.WebRequest.DefaultWebProxy =
                                        New WebProxy(proxyHost, False)
                End If
            Catch ex As Exception
                ' The retry passes ignoreProxyPac = True, so it uses only proxyserver and returns
                ' False if that option is absent.
                If didFallback Then
                    Return SetProxyServer(opts, useSSL, True)
                Else
                    Return False
                End If
            End Try
            Return True

        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns the key set by SetPreferences or ConfigurePreferences, or Nothing if none has been
    ''' set.
    ''' </summary>
    Public Function GetApiKey() As Object
        Return defaultApiKey
    End Function

End Class

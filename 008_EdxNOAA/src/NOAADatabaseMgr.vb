Imports System.Runtime.InteropServices

''' <summary>
''' The host creates this manager by its ProgId to check the client, keep the API key (a token
''' sent with every request) and open the read-only NOAA Climate Data Online database.
''' </summary>
<ProgId("EdxNOAA.NOAADatabaseMgr")>
<ClassInterface(ClassInterfaceType.None)>
<ComVisible(False)>
Public Class NOAADatabaseMgr
    Implements EViewsEdx.IDatabaseManager

    Public Const myProgId As String = "EdxNOAA.NOAADatabaseMgr" ' must match attribute's progId

    ''' <summary>
    ''' ServerURL is the full base URL; "/datasets", "/locations", "/data" etc. are appended to it.
    ''' </summary>
    Public Class NOAAPrefs
        Public ServerURL As String
        Public APIKey As String
    End Class

    Public Const defaultServerUrl As String = "https://www.ncei.noaa.gov/cdo-web/api/v2"
    Public mPrefs As New NOAAPrefs With {.ServerURL = defaultServerUrl}

    Public Sub Close() Implements EViewsEdx.IDatabaseManager.Close
    End Sub

    ''' <summary>
    ''' Items are ";"-separated and split at the first ":". Only "ApiKey" is used; "ApiKey" without
    ''' ":" clears the key.
    ''' </summary>
    Public Sub SetPreferences(ByVal prefs As String) Implements EViewsEdx.IDatabaseManager.SetPreferences
        For Each item As String In prefs.Split(";"c)
            item = Trim(item)
            Dim colon As Integer = InStr(item, ":")
            Dim optionName As String = If(colon > 0, Trim(Left(item, colon - 1)), item)
            If optionName = "ApiKey" Then
                mPrefs.APIKey = If(colon > 0, Trim(Mid(item, colon + 1)), Nothing)
            End If
        Next
    End Sub

    Public Function ConfigurePreferences(ByVal server As String, ByVal username As String,
                                         ByVal password As String, ByRef prefs As String) As Boolean _
                Implements EViewsEdx.IDatabaseManager.ConfigurePreferences
        Dim key As String = InputBox("NOAA Climate Data Online token (API key):", "NOAA Preferences", mPrefs.APIKey)
        If key = "" Then
            Return False
        End If
        mPrefs.APIKey = Trim(key)
        ' Written in the format SetPreferences reads back.
        prefs = "ApiKey:" & mPrefs.APIKey
        Return True
    End Function

    ''' <summary>
    ''' clientInfo is "NameVersion buildDate [(options)]", e.g. "EViews13 2024-06-01".
    ''' </summary>
    Public Function GetAttributes(ByVal clientInfo As String) As Object _
                Implements EViewsEdx.IDatabaseManager.GetAttributes
        Dim parts As String() = Trim(clientInfo).Split(" "c)
        Dim appName As String = parts(0).TrimEnd("0123456789.".ToCharArray())
        Dim appVersion As Double = Val(Mid(parts(0), appName.Length + 1))
        Dim buildDate As Date = Date.MinValue
        If parts.Length >= 2 Then Date.TryParse(parts(1), Globalization.CultureInfo.InvariantCulture,
                                                Globalization.DateTimeStyles.None, buildDate)
        If appName <> "EViews" Or appVersion < 8 Or buildDate < CDate("2014-09-15") Then
            MsgBox("The NOAA Database Extension requires a newer version of EViews.", MsgBoxStyle.Information)
            Throw New COMException("Unable to initialize the NOAA Database Extension", -2147219389)
        End If
        Return "name=NOAA, description=NOAA - Climate Data Online, type=NOAA, server=" & defaultServerUrl &
               ",dbid=NOAA,nocreate, copyright, readonly, search=browser, dotnet=46"
    End Function

    ''' <summary>
    ''' server is the full base URL; an empty one keeps the default. A missing key throws before
    ''' any database is created.
    ''' </summary>
    Public Function OpenDb(ByVal databaseId As String,
           ByVal oc_mode As EViewsEdx.OpenCreateMode, ByVal rw_mode As EViewsEdx.ReadWriteMode,
           ByVal server As String, ByVal username As String, ByVal password As String) As EViewsEdx.IDatabase _
           Implements EViewsEdx.IDatabaseManager.OpenDb
        If Len(mPrefs.APIKey) = 0 Then
            Throw New COMException("A NOAA token (API key) is needed: set it in the preferences.", -2147219380)
        End If
        If Len(server) > 0 Then
            mPrefs.ServerURL = server.TrimEnd("/"c)
        End If
        Return New NOAADatabase(Me)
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
    ''' "GHCND:USW00094728.TMAX.GHCND.20200101" becomes "USW00094728_TMAX": the station without its
    ''' prefix and the data type.
    ''' </summary>
    Public Function ProposeName(ByRef objectId As String, ByVal destFormat As EViewsEdx.DbFormat,
                                ByVal destFreqInfo As String) As Boolean _
                Implements EViewsEdx.IDatabaseManager.ProposeName
        Dim parts As String() = objectId.Split("."c)
        If parts.Length >= 2 Then
            objectId = parts(0).Substring(parts(0).IndexOf(":"c) + 1) & "_" & parts(1)
        End If
        objectId = Text.RegularExpressions.Regex.Replace(objectId, "[^A-Za-z0-9_]", "_")
        Return False
    End Function

    Public Sub AdjustSearchNamePattern(ByRef objectIdPattern As String) _
                Implements EViewsEdx.IDatabaseManager.AdjustSearchNamePattern
    End Sub

End Class

Imports System.Runtime.InteropServices

''' <summary>
''' The host creates this manager by its ProgId to check the client, keep the API key (the UserID
''' sent with every request) and open the read-only BEA database.
''' </summary>
<ProgId("CysaTix.BEADatabaseMgr")>
<ClassInterface(ClassInterfaceType.None)>
<ComVisible(False)>
Public Class BEADatabaseMgr
    Implements EViewsEdx.IDatabaseManager

    Public Const myProgId As String = "CysaTix.BEADatabaseMgr" ' must match attribute's progId

    ''' <summary>
    ''' ServerURL is the full URL of the data service; "?UserID=...&amp;method=..." is appended to it.
    ''' The dataset picker sets parser, which the later pickers use.
    ''' </summary>
    Public Class BEAPrefs
        Public ServerURL As String
        Public APIKey As String
        Public parser As clsJsonResponseReader
    End Class

    Public Const defaultServerUrl As String = "https://apps.bea.gov/api/data"
    Dim defaultApiKey As String = Nothing

    Public Sub Close() Implements EViewsEdx.IDatabaseManager.Close
    End Sub

    ''' <summary>
    ''' Items are ";"-separated and split at the first ":"; only "ApiKey" is used, and a later one
    ''' overrides. "ApiKey" without ":" clears the key.
    ''' </summary>
    Public Sub SetPreferences(ByVal prefs As String) _
                Implements EViewsEdx.IDatabaseManager.SetPreferences
        For Each item As String In prefs.Split(";"c)
            item = Trim(item)
            Dim colon As Integer = InStr(item, ":")
            Dim optionName As String = If(colon > 0, Trim(Left(item, colon - 1)), item)
            If optionName = "ApiKey" Then
                defaultApiKey = If(colon > 0, Trim(Mid(item, colon + 1)), Nothing)
            End If
        Next
    End Sub

    Public Function ConfigurePreferences(ByVal server As String, ByVal username As String,
                                         ByVal password As String, ByRef prefs As String) As Boolean _
                Implements EViewsEdx.IDatabaseManager.ConfigurePreferences
        Dim key As String = InputBox("BEA API key (UserID):", "Bureau of Economic Analysis", defaultApiKey)
        ' InputBox gives "" on Cancel, which leaves both the key and prefs unchanged.
        If key.Length = 0 Then
            Return False
        End If
        defaultApiKey = Trim(key)
        prefs = "ApiKey:" & defaultApiKey
        Return True
    End Function

    Public Function GetAttributes(ByVal clientInfo As String) As Object _
                Implements EViewsEdx.IDatabaseManager.GetAttributes
        Dim parts As String() = Trim(clientInfo).Split(" "c)
        Dim appName As String = parts(0).TrimEnd("0123456789.".ToCharArray())
        Dim appVersion As Double = Val(Mid(parts(0), appName.Length + 1))
        If appName <> "EViews" Or appVersion < 8 Then
            MsgBox("The BEA Database Extension requires version 8.1 of EViews.", MsgBoxStyle.Information)
            Throw New COMException("Unable to initialize the BEA Database Extension", -2147219389)
        End If
        Return "name=BEA, description=BEA - U.S. Bureau of Economic Analysis, type=BEA, server=" & defaultServerUrl &
                    ",dbid=BEA,nocreate, copyright, readonly, search=browser, searchattr=name,dotnet=46"
    End Function

    ''' <summary>
    ''' The server argument is the full service URL; an empty one means the agency's own.
    ''' </summary>
    Public Function OpenDb(ByVal databaseId As String,
           ByVal oc_mode As EViewsEdx.OpenCreateMode, ByVal rw_mode As EViewsEdx.ReadWriteMode,
           ByVal server As String, ByVal username As String, ByVal password As String) As EViewsEdx.IDatabase _
           Implements EViewsEdx.IDatabaseManager.OpenDb
        If Len(defaultApiKey) = 0 Then
            Throw New COMException("", -2147219380)
        End If
        Dim prefs As New BEAPrefs
        prefs.ServerURL = If(Len(server) > 0, server, defaultServerUrl)
        prefs.APIKey = defaultApiKey
        prefs.parser = New clsJsonResponseReader(prefs)
        Return New BEADatabase(prefs)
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
    ''' Ids hold "__", "=" and "."; each character that can't be in a name becomes "_", e.g.
    ''' "NIPA__TableName=T10105.Frequency=A" becomes "NIPA__TableName_T10105_Frequency_A".
    ''' </summary>
    Public Function ProposeName(ByRef objectId As String, ByVal destFormat As EViewsEdx.DbFormat,
                                ByVal destFreqInfo As String) As Boolean _
                Implements EViewsEdx.IDatabaseManager.ProposeName
        objectId = Text.RegularExpressions.Regex.Replace(objectId, "[^A-Za-z0-9_]", "_")
        Return False
    End Function

    Public Sub AdjustSearchNamePattern(ByRef objectIdPattern As String) _
                Implements EViewsEdx.IDatabaseManager.AdjustSearchNamePattern
    End Sub

End Class

Imports System.Net

''' <summary>
''' The local web API stand-in the test command starts (EDX_TEST_SERVER), with its test token; its
''' self-signed certificate is accepted for loopback hosts only.
''' </summary>
Public Module Server
    Public Const Token As String = "EdxNoaaTestToken"

    Sub New()
        ServicePointManager.ServerCertificateValidationCallback =
            Function(sender, cert, chain, errors) errors = Security.SslPolicyErrors.None OrElse
                (TypeOf sender Is HttpWebRequest AndAlso CType(sender, HttpWebRequest).RequestUri.IsLoopback)
    End Sub

    Public Function BaseUrl() As String
        Dim server As String = Environment.GetEnvironmentVariable("EDX_TEST_SERVER")
        If String.IsNullOrEmpty(server) Then server = "https://127.0.0.1:5443"
        Return server.TrimEnd("/"c) & "/noaa/cdo-web/api/v2"
    End Function

    Public Function Prefs(Optional key As String = Token) As NOAADatabaseMgr.NOAAPrefs
        Return New NOAADatabaseMgr.NOAAPrefs With {.ServerURL = BaseUrl(), .APIKey = key}
    End Function

    ''' <summary>The manager as the host joins it: handshake, key, open.</summary>
    Public Function OpenDb(mgr As NOAADatabaseMgr) As EViewsEdx.IDatabase
        mgr.GetAttributes("EViews13 2024-06-01")
        mgr.SetPreferences("ApiKey:" & Token)
        Return mgr.OpenDb("NOAA", EViewsEdx.OpenCreateMode.FileOpen, EViewsEdx.ReadWriteMode.FileReadOnly, BaseUrl(), "", "")
    End Function

    Public Function AttrOf(attrs As Object, name As String) As Object
        For i As Integer = 0 To attrs.GetLength(0) - 1
            If attrs(i, 0) = name Then Return attrs(i, 1)
        Next
        Return Nothing
    End Function
End Module

Imports System.Net

<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

Module Helpers
    Public Const Key As String = "BEA-TEST-KEY-0001"

    ''' <summary>The BEA service of the local web API stand-in; its self-signed certificate is accepted for loopback only.</summary>
    Public ReadOnly Property Server As String
        Get
            ServicePointManager.SecurityProtocol = ServicePointManager.SecurityProtocol Or SecurityProtocolType.Tls12
            ServicePointManager.ServerCertificateValidationCallback =
                Function(sender, cert, chain, errors) errors = Security.SslPolicyErrors.None OrElse
                    (TypeOf sender Is HttpWebRequest AndAlso {"127.0.0.1", "localhost"}.Contains(CType(sender, HttpWebRequest).RequestUri.Host))
            Return If(Environment.GetEnvironmentVariable("EDX_TEST_SERVER"), "https://127.0.0.1:5443").TrimEnd("/"c) & "/bea/api/data"
        End Get
    End Property

    ''' <summary>Opens the database as the host does: key through the preferences, then the server URL.</summary>
    Public Function Open() As IDatabase
        Dim mgr As New CysaTix.BEADatabaseMgr
        mgr.SetPreferences("ApiKey:" & Key)
        Return mgr.OpenDb("BEA", OpenCreateMode.FileOpen, ReadWriteMode.FileReadOnly, Server, "", "")
    End Function

    Public Function AttrValue(ByVal attr As Object, ByVal name As String) As Object
        For i As Integer = 0 To attr.GetUpperBound(0)
            If attr(i, 0) = name Then Return attr(i, 1)
        Next
        Return Nothing
    End Function

    Public Function Find(Of T As Control)(ByVal ctl As Control, ByVal name As String) As T
        Return CType(ctl.Controls.Find(name, True).FirstOrDefault(), T)
    End Function
End Module

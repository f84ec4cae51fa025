Imports System.Net
Imports System.Net.Security

''' <summary>The local web API stand-in (started by the test command) and the host's side of the jobs.</summary>
Module Web
    ''' <summary>
    ''' The key carried by the default preferences string.
    ''' </summary>
    Public Const Key As String = "TESTKEY"

    ''' <summary>host:port of EDX_TEST_SERVER, the form the host passes as the server setting.</summary>
    Public ReadOnly Property HostPort As String
        Get
            ' EDX_TEST_SERVER overrides the default URL. Authority keeps only the host and port.
            Return New Uri(If(Environment.GetEnvironmentVariable("EDX_TEST_SERVER"), "https://127.0.0.1:5443")).Authority
        End Get
    End Property

    ''' <summary>
    ''' A module's constructor runs once before any member is first used, so these settings are in
    ''' place before any test's first request.
    ''' </summary>
    Sub New()
        ' The stand-in's certificate is self-signed: accepted for loopback only, as the host stand-in does.
        ServicePointManager.SecurityProtocol = ServicePointManager.SecurityProtocol Or SecurityProtocolType.Tls12
        ' A certificate passes when its chain checks out without errors. Otherwise it passes only
        ' when the sender is an HttpWebRequest whose URI is loopback, and any other sender fails.
        ServicePointManager.ServerCertificateValidationCallback =
            Function(sender, cert, chain, errors) errors = SslPolicyErrors.None OrElse
                (TypeOf sender Is HttpWebRequest AndAlso CType(sender, HttpWebRequest).RequestUri.IsLoopback)
    End Sub

    ''' <summary>
    ''' Runs the handshake and then sets the preferences before handing the manager out, so every
    ''' test starts from the same configured state.
    ''' </summary>
    Public Function Manager(ByVal v2 As Boolean, Optional ByVal prefs As String = "ApiKey:" & Key) As IDatabaseManager
        Dim m As IDatabaseManager = If(v2, New EdxEia.ServerDatabaseManagerV2(), New EdxEia.ServerDatabaseManager())
        m.GetAttributes("EViews13 2024-06-01")
        m.SetPreferences(prefs)
        Return m
    End Function

    Public Function Open(ByVal m As IDatabaseManager, ByVal v2 As Boolean) As IDatabase
        ' The server setting is host:port followed by /eia/v2 or /eia, depending on the API
        ' version.
        Return m.OpenDb("EIA", OpenCreateMode.FileOpen, ReadWriteMode.FileReadOnly, HostPort & If(v2, "/eia/v2", "/eia"), "", "")
    End Function

    ''' <summary>
    ''' Looks a name up in the two-column attribute array, returning Nothing when it is absent.
    ''' </summary>
    Public Function AttrValue(ByVal attr As Object, ByVal name As String) As Object
        For i As Integer = 0 To attr.GetUpperBound(0)
            If attr(i, 0) = name Then Return attr(i, 1)
        Next
        Return Nothing
    End Function

    Public Function Find(Of T As Control)(ByVal root As Control, ByVal name As String) As T
        ' Filters by type, so a same-named control of another type is skipped. Throws if no
        ' control matches.
        Return root.Controls.Find(name, True).OfType(Of T)().First()
    End Function

    ''' <summary>
    ''' Polls done about every 20 ms while pumping messages so asynchronous UI work can finish.
    ''' Returns True as soon as done holds, or False once ms milliseconds (20 s by default) have
    ''' passed.
    ''' </summary>
    Public Function PumpUntil(ByVal done As Func(Of Boolean), Optional ByVal ms As Integer = 20000) As Boolean
        Dim sw As Stopwatch = Stopwatch.StartNew()
        While Not done()
            If sw.ElapsedMilliseconds > ms Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Return True
    End Function

    ''' <summary>Acts on the next form of type T that is shown (a modal dialog runs its own message loop).</summary>
    Public Sub WhenShown(Of T As Form)(ByVal act As Action(Of T))
        ' A timer is used because a modal ShowDialog blocks the caller, while the tick still runs
        ' inside the dialog's loop.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   Dim f As T = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(x) x.Visible)
                                   If f Is Nothing Then Return
                                   ' Stopped before act, so messages pumped inside act cannot
                                   ' start a second tick for the same form.
                                   timer.Stop()
                                   act(f)
                               End Sub
        timer.Start()
    End Sub

    ''' <summary>Answers the browser's messages as the host does: reads the selection through SearchNext.</summary>
    Public Class Host
        Public Db As IDatabase
        Public Messages As New List(Of String)
        Public Selected As New List(Of String)
        Public Read As New Dictionary(Of String, Object)

        Public Sub OnBrowserEvent(ByVal id As MessageId, ByVal args As Object, ByRef result As Object)
            Messages.Add(id.ToString())
            ' Size and exit messages carry no selection, so the search is not drained for them.
            If id = MessageId.UserControlSize OrElse id = MessageId.Exit Then Return
            ' The current message is last in Messages, so Count - 2 is the previous one. An export
            ' that directly follows AddSelected reuses the ids read then, and any other message
            ' re-reads the selection.
            If id <> MessageId.ExportToWorkfile OrElse Messages.Count < 2 OrElse Messages(Messages.Count - 2) <> "AddSelected" Then
                Selected.Clear()
                Dim sid As String = Nothing, attr As Object = Nothing
                While Db.SearchNext(sid, attr)
                    Selected.Add(sid)
                End While
            End If
            If id = MessageId.ExportToWorkfile Then
                For Each s As String In Selected
                    Dim attr As Object = Nothing, vals As Object = Nothing, ids As Object = Nothing
                    Db.ReadObject(s, "", attr, vals, ids)
                    ' Stored in the order attributes, values, ids. The tests index 1 for values
                    ' and 2 for ids.
                    Read(s) = New Object() {attr, vals, ids}
                Next
            End If
        End Sub
    End Class
End Module

Imports System.Net

<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

Module Helpers
    Public Const Key As String = "BEA-TEST-KEY-0001"

    Sub New()
        ' The local web API stand-in's certificate is self-signed: accepted for loopback only.
        ServicePointManager.SecurityProtocol = ServicePointManager.SecurityProtocol Or SecurityProtocolType.Tls12
        ServicePointManager.ServerCertificateValidationCallback =
            Function(sender, cert, chain, errors) errors = Security.SslPolicyErrors.None OrElse
                (TypeOf sender Is HttpWebRequest AndAlso {"127.0.0.1", "localhost"}.Contains(CType(sender, HttpWebRequest).RequestUri.Host))
    End Sub

    ''' <summary>The BEA service of the local web API stand-in.</summary>
    Public ReadOnly Property Server As String
        Get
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

    ''' <summary>
    ''' Runs the browse as a user meets it: every 300 ms, unless a download is showing, onTick gets the
    ''' visible dataset, parameter and series pickers (Nothing for one not shown). After limit seconds
    ''' every dialog is ended, so a dialog loop left running fails the test instead of hanging it.
    ''' </summary>
    Public Function Browse(ByVal db As IDatabase, ByVal limit As Integer,
                           ByVal onTick As Action(Of CysaTix.frmPickDataset, CysaTix.frmPickDatasetParameters, CysaTix.frmPickSeries)) As Object
        Dim clock = Diagnostics.Stopwatch.StartNew()
        Dim timer As New Timer With {.Interval = 300}
        AddHandler timer.Tick,
            Sub()
                If clock.Elapsed.TotalSeconds > limit Then Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList().ForEach(Sub(f) f.DialogResult = DialogResult.Cancel)
                Dim shown = Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso f.Enabled).ToList()
                If shown.Any(Function(f) TypeOf f Is EdxNOAA.frmWait) Then Return
                onTick(shown.OfType(Of CysaTix.frmPickDataset)().FirstOrDefault(), shown.OfType(Of CysaTix.frmPickDatasetParameters)().FirstOrDefault(),
                       shown.OfType(Of CysaTix.frmPickSeries)().FirstOrDefault())
            End Sub
        timer.Start()
        Dim attrNames As String = Nothing
        Try
            Return db.SearchByBrowser(Nothing, attrNames)
        Finally
            timer.Stop()
        End Try
    End Function

    ''' <summary>Selects NIPA in the dataset picker once its list has loaded; False before.</summary>
    Public Function PickNipa(ByVal ds As CysaTix.frmPickDataset) As Boolean
        Dim grid = Find(Of DataGridView)(ds, "DataSetsGridView")
        If grid.RowCount = 0 Then Return False
        grid.ClearSelection()
        grid.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells(0).Value) = "NIPA").Selected = True
        Return True
    End Function

    ''' <summary>Chooses table T10105 in the parameter picker once its parameters are shown; False before.</summary>
    Public Function PickT10105(ByVal prm As CysaTix.frmPickDatasetParameters) As Boolean
        If Find(Of ComboBox)(prm, "Frequency") Is Nothing Then Return False
        Dim table = Find(Of ComboBox)(prm, "TableName")
        table.SelectedIndex = table.Items.Cast(Of String)().ToList().FindIndex(Function(s) s.StartsWith("T10105"))
        Return True
    End Function
End Module

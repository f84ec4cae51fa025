Imports System.Runtime.InteropServices
Imports Xunit

''' <summary>The jobs, driven through BEADatabaseMgr as the host drives them, against the local server.</summary>
Public Class JobTests
    <Fact>
    Public Sub HandshakeGivesCurrentClientTheCapabilities()
        ' The client info gives app name EViews, version 13 and a build date, and the handshake
        ' must answer with the BEA type and the browser search capability.
        Dim caps As String = New CysaTix.BEADatabaseMgr().GetAttributes("EViews13 2024-06-01")
        Assert.Contains("type=BEA", caps)
        Assert.Contains("search=browser", caps)
    End Sub

    <Fact>
    Public Sub OpenNeedsTheKeySetThroughThePreferences()
        Dim mgr As New CysaTix.BEADatabaseMgr
        ' With no key set through the preferences, OpenDb must fail with this error code instead
        ' of returning a database.
        Dim ex = Assert.Throws(Of COMException)(Function() mgr.OpenDb("BEA", OpenCreateMode.FileOpen, ReadWriteMode.FileReadOnly, Server, "", ""))
        Assert.Equal(-2147219380, ex.ErrorCode)
        ' An unrelated item before the key and a space after its colon must not stop the key from
        ' being taken.
        mgr.SetPreferences("proxy:x; ApiKey: " & Key)
        Assert.IsType(Of CysaTix.BEADatabase)(mgr.OpenDb("BEA", OpenCreateMode.FileOpen, ReadWriteMode.FileReadOnly, Server, "", ""))
    End Sub

    <Fact>
    Public Sub ReadFetchesEveryYearOfTheSeries()
        Dim attr As Object = Nothing, vals As Object = Nothing, ids As Object = Nothing
        ' The object id is the dataset, "__", then "."-separated name=value parameters.
        Open().ReadObject("GDPbyIndustry__TableID=5.Industry=11.Frequency=A", "A", attr, vals, ids)
        ' Eight consecutive years 2017 to 2024 are expected, so vals(7) is the 2024 value.
        Assert.Equal(Enumerable.Range(2017, 8).Select(Function(y) y.ToString()), CType(ids, String()))
        Assert.Equal(1162.8, vals(7))
        Assert.Equal("A", AttrValue(attr, "freq"))
        Assert.Equal("Percent", AttrValue(attr, "units"))
    End Sub

    <Fact>
    Public Sub ReadReportsTheServersErrorAndMissingData()
        Dim db As IDatabase = Open()
        Dim attr As Object = Nothing, vals As Object = Nothing, ids As Object = Nothing
        ' Asking for quarterly data from a table that lacks it must surface the server's own
        ' message.
        Dim ex = Assert.Throws(Of COMException)(Sub() db.ReadObject("GDPbyIndustry__TableID=5.Industry=11.Frequency=Q", "Q", attr, vals, ids))
        Assert.StartsWith("Frequency Q is not available for 5", ex.Message)
        ex = Assert.Throws(Of COMException)(Sub() db.ReadObject("ITA__Indicator=ExpGds.AreaOrCountry=Japan.Frequency=A", "A", attr, vals, ids))
        Assert.Equal("No available data.", ex.Message)
    End Sub

    ''' <summary>Closing the parameter picker's, then the series picker's window ends the browse with nothing selected.</summary>
    <Fact>
    Public Sub ClosingALaterPickersWindowEndsTheBrowse()
        ' Each pass opens a fresh database and closes a different picker's window instead of
        ' clicking on.
        For Each closeAt In {GetType(CysaTix.frmPickDatasetParameters), GetType(CysaTix.frmPickSeries)}
            Dim db As IDatabase = Open()
            ' Ticks repeat every 300 ms while a form stays shown, so each form is acted on only
            ' once.
            Dim acted As New HashSet(Of Form)
            Dim act = Sub(f As Form, name As String)
                          ' The click or close is posted rather than run inside the tick, so the
                          ' tick handler returns before the next picker's dialog loop starts.
                          If acted.Add(f) Then f.BeginInvoke(CType(Sub() If f.GetType() Is closeAt Then f.Close() Else Find(Of Button)(f, name).PerformClick(), MethodInvoker))
                      End Sub
            Dim clock = Diagnostics.Stopwatch.StartNew()
            Browse(db, 30, Sub(ds, prm, ser)
                               If ds IsNot Nothing AndAlso PickNipa(ds) Then
                                   act(ds, "btnNext")
                               ElseIf prm IsNot Nothing AndAlso PickT10105(prm) Then
                                   act(prm, "btnNext")
                               ElseIf ser IsNot Nothing AndAlso Find(Of DataGridView)(ser, "SeriesDataGridView").RowCount = 2 Then
                                   act(ser, "btnSelect")
                               End If
                           End Sub)
            ' Browse cancels every dialog after 30 s, so finishing sooner shows that the close
            ' itself ended the browse.
            Assert.True(clock.Elapsed.TotalSeconds < 30, closeAt.Name & " closed, the browse went on")
            Dim id As String = Nothing, attr As Object = Nothing
            Assert.False(db.SearchNext(id, attr))
        Next
    End Sub

    ''' <summary>
    ''' Through the three pickers as a user goes: NIPA, then table T10105 with every frequency, then
    ''' back and forward again, then only the quarterly series. The host gets it through SearchNext
    ''' and reads it.
    ''' </summary>
    <Fact>
    Public Sub BrowseHandsThePickedSeriesToTheHost()
        Dim db As IDatabase = Open()
        ' stage follows the walk: 0 dataset picker, 1 and 3 parameter picker, 2 series picker
        ' before Back, 4 after, and 5 selected.
        Dim stage As Integer = 0, listed As New List(Of String)
        Dim click = Sub(f As Form, name As String) f.BeginInvoke(CType(Sub() Find(Of Button)(f, name).PerformClick(), MethodInvoker))
        Assert.Null(Browse(db, 60, Sub(ds, prm, ser)
                                       If stage = 0 AndAlso ds IsNot Nothing AndAlso PickNipa(ds) Then
                                           listed = Find(Of DataGridView)(ds, "DataSetsGridView").Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(0).Value)).ToList()
                                           stage = 1 : click(ds, "btnNext")
                                       ElseIf (stage = 1 OrElse stage = 3) AndAlso prm IsNot Nothing AndAlso PickT10105(prm) Then
                                           ' Every frequency is expected by default, which is why
                                           ' the series list holds two rows.
                                           Assert.Equal("ALL", Find(Of ComboBox)(prm, "Frequency").Text)
                                           stage += 1 : click(prm, "btnNext")
                                       ElseIf stage = 2 AndAlso ser IsNot Nothing AndAlso Find(Of DataGridView)(ser, "SeriesDataGridView").RowCount = 2 Then
                                           stage = 3 : click(ser, "btnBack")
                                       ElseIf stage = 4 AndAlso ser IsNot Nothing AndAlso Find(Of DataGridView)(ser, "SeriesDataGridView").RowCount = 2 Then
                                           ' Unticking select-all first leaves row 1, the
                                           ' quarterly series, as the only one ticked.
                                           Find(Of CheckBox)(ser, "SelectAllCB").Checked = False
                                           Find(Of DataGridView)(ser, "SeriesDataGridView").Rows(1).Cells(0).Value = True
                                           stage = 5 : click(ser, "btnSelect")
                                       End If
                                   End Sub))
        ' Browse returning with stage 5 shows every step ran before the dialogs closed.
        Assert.Equal(5, stage)
        ' The dataset ids are listed in sorted order.
        Assert.Equal({"GDPbyIndustry", "ITA", "NIPA", "RegionalData"}, listed)
        ' The picked dataset is remembered for the current user.
        Assert.Equal("NIPA", Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\CysaTix", "LastDatasetID", ""))

        Dim id As String = Nothing, attr As Object = Nothing, found As New List(Of String)
        While db.SearchNext(id, attr)
            found.Add(id)
            Assert.Equal("Q", AttrValue(attr, "freq"))
        End While
        ' Only the quarterly series comes back, under an id with TableName and Frequency=Q.
        Assert.Equal({"NIPA__TableName=T10105.Frequency=Q"}, found)
        Dim vals As Object = Nothing, ids As Object = Nothing
        db.ReadObject(found(0), "Q", attr, vals, ids)
        ' Forty quarters ending 2024Q4 is ten years of data.
        Assert.Equal(40, vals.Length)
        Assert.Equal("2024Q4", ids(39))
    End Sub
End Class

Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The browse job: the category browser under Xvfb, answered as the host answers it.</summary>
Public Class BrowseTests
    ''' <summary>
    ''' Assigned before the browser is created, because the event handler reads the selection back
    ''' through it.
    ''' </summary>
    Private db As IDatabase
    Private messages As New List(Of String)
    Private selected As New List(Of String)

    ''' <summary>
    ''' Logs each message as its name plus the argument's text. On AddSelected it drains SearchNext,
    ''' which is how the host receives the chosen ids.
    ''' </summary>
    Private Sub OnBrowserEvent(ByVal id As MessageId, ByVal args As Object, ByRef result As Object)
        messages.Add(id.ToString() & If(args Is Nothing, "", " " & CStr(args)))
        If id = MessageId.AddSelected Then
            Dim sid As String = Nothing, attr As Object = Nothing
            While db.SearchNext(sid, attr)
                selected.Add(sid)
            End While
        End If
    End Sub

    ''' <summary>
    ''' Searches every descendant and takes the first match, throwing if none has the name.
    ''' </summary>
    Private Function Find(Of T As Control)(ByVal ctl As Control, ByVal name As String) As T
        Return CType(ctl.Controls.Find(name, True)(0), T)
    End Function

    <Fact>
    Public Sub BrowseMovesThroughCategoriesAndHandsSelectionToHost()
        db = Open(SamplePath)
        Dim attrNames As String = Nothing
        Dim ctl As EdxEia.CategoryBrowserControl = db.SearchByBrowser(Nothing, attrNames)
        ' These are the attribute names the browser reports for each selected series.
        Assert.Equal("name,description,freq,last_update", attrNames)
        AddHandler ctl.BrowserEvent, AddressOf OnBrowserEvent
        Using f As New Form With {.ClientSize = ctl.Size}
            ctl.Dock = DockStyle.Fill
            f.Controls.Add(ctl)
            f.Show()
            Application.DoEvents()
            Dim tree = Find(Of TreeView)(ctl, "CategoryTree"), list = Find(Of ListView)(ctl, "SeriesList")
            ' The first message raised once the control is shown reports its size.
            Assert.Equal("UserControlSize 680x440", messages(0))
            Assert.Equal("EIA Bulk Sample", Find(Of Label)(ctl, "PathLabel").Text)
            ' choose Petroleum, then its child Spot Prices
            tree.SelectedNode = tree.Nodes(0).Nodes("2")
            ' Node keys are category ids: "4" sits under "2", which sits under the root node.
            tree.SelectedNode = tree.Nodes(0).Nodes("2").Nodes("4")
            Assert.Equal("EIA Bulk Sample > Petroleum > Spot Prices", Find(Of Label)(ctl, "PathLabel").Text)
            ' The Spot Prices category holds two series.
            Assert.Equal(2, list.Items.Count)
            list.Items.Cast(Of ListViewItem)().First(Function(it) it.Text = "PET.RWTC.A").Selected = True
            Find(Of Button)(ctl, "AddButton").PerformClick()
            Assert.Equal({"PET.RWTC.A"}, selected)
            ' Up moves to the parent category, whose id is 2.
            Find(Of Button)(ctl, "UpButton").PerformClick()
            Assert.Equal(2, ctl.CurrentCategory)
            Find(Of Button)(ctl, "CloseButton").PerformClick()
            Assert.Equal("Exit", messages.Last())
        End Using
        ' the next browser opens where this one was left
        Dim again As EdxEia.CategoryBrowserControl = db.SearchByBrowser(Nothing, attrNames)
        Using f As New Form
            f.Controls.Add(again)
            f.Show()
            Application.DoEvents()
            Assert.Equal(2, again.CurrentCategory)
        End Using
    End Sub
End Class

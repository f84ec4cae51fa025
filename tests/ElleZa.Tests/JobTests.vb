Imports System.Runtime.InteropServices
Imports EViewsEdx
Imports ElleZa
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Each job as the host runs it, through IDatabaseManager and IDatabase.</summary>
Public Class JobTests
    ''' <summary>
    ''' This is the client string sent in the handshake. The handshake test shows that an older
    ''' client string is refused.
    ''' </summary>
    Const Client As String = "EViews13 2024-06-01"

    ''' <summary>
    ''' Every test that uses a manager goes through this handshake before opening a database.
    ''' </summary>
    Private Shared Function Manager() As IDatabaseManager
        Dim mgr As IDatabaseManager = New DatabaseManager()
        mgr.GetAttributes(Client)
        Return mgr
    End Function

    ''' <summary>
    ''' The sector name is passed as the database name, and the database is opened for reading only,
    ''' with the remaining arguments empty.
    ''' </summary>
    Private Shared Function Open(mgr As IDatabaseManager, sector As String) As IDatabase
        Return mgr.OpenDb(sector, OpenCreateMode.FileOpen, ReadWriteMode.FileReadOnly, "", "", "")
    End Function

    ''' <summary>
    ''' Attribute tables are two-dimensional arrays of name and value rows. This returns the value
    ''' of the first row whose name matches and Nothing when there is none. The = on Object values
    ''' is late-bound.
    ''' </summary>
    Private Shared Function Lookup(table As Object, name As String) As Object
        For i = 0 To table.GetLength(0) - 1
            If table(i, 0) = name Then Return table(i, 1)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The freq argument holds a frequency code followed by a start and an end date. ReadObject
    ''' fills attr, vals and ids by reference, and ids holds the observation dates.
    ''' </summary>
    Private Shared Function Read(db As IDatabase, id As String, freq As String, Optional ByRef attr As Object = Nothing, Optional ByRef ids As Object = Nothing) As Object
        Dim vals As Object = Nothing
        db.ReadObject(id, freq, attr, vals, ids)
        Return vals
    End Function

    <Fact>
    Sub HandshakeAcceptsACurrentClientAndRefusesAnOldOne()
        Dim mgr As IDatabaseManager = New DatabaseManager()
        ' A current client's attributes include "search=browser". An old client raises a
        ' COMException after a message box that the Dialogs helper answers with OK, and Done
        ' confirms that box appeared.
        Assert.Contains("search=browser", CStr(mgr.GetAttributes(Client)))
        Using d = New Dialogs().Press("OK")
            Assert.Throws(Of COMException)(Function() mgr.GetAttributes("EViews7 2012-01-01"))
            Assert.True(d.Done)
        End Using
    End Sub

    <Fact>
    Sub SectorListNamesEveryYellowKey()
        ' The ids arrive separated by newlines, and the empty entry after the last newline is
        ' dropped. The sectors must come back in exactly this order.
        Dim ids = CStr(Manager().GetDatabaseIds("", "", "")).Split(vbLf).Where(Function(s) s <> "").ToArray()
        Assert.Equal({"Govt", "Corp", "Mtge", "M-Mkt", "Muni", "Pfd", "Equity", "Comdty", "Index", "Curncy", "Client"}, ids)
    End Sub

    <Fact>
    Sub ConfigureDefaultFieldsThenCancelKeepsThem()
        Dim mgr = Manager()
        Dim prefs As String = Nothing
        ' The steps run in queue order, and each one waits until its form is the topmost enabled
        ' form, so the order of Answer calls must match the order in which the dialogs open.
        Using d = New Dialogs()
            d.Answer(Of defaultFieldsDialog)(Sub(f)
                                                 f.Ctl(Of ComboBox)("sectorList").SelectedIndex = 7   ' Equity
                                                 ' The add button opens the field browser, which the
                                                 ' next step drives.
                                                 f.Ctl(Of Button)("addButton").PerformClick()
                                             End Sub)
            d.Answer(Of fieldBrowse)(Sub(f)
                                         f.Ctl(Of TextBox)("FieldSearchBox").Text = "country"
                                         f.Ctl(Of Button)("searchButton").PerformClick()
                                         f.Ctl(Of ListView)("fieldList").Pick(0)
                                         f.Ctl(Of Button)("okButton").PerformClick()
                                     End Sub)
            ' This picks the third field of the Equity list. The rename dialog is matched by its
            ' title because it has no dedicated type here.
            d.Answer(Of defaultFieldsDialog)(Sub(f)
                                                 f.Ctl(Of ListView)("fieldList").Pick(2)
                                                 f.Ctl(Of Button)("RenameButton").PerformClick()
                                             End Sub)
            d.Answer(Function(f) f.Text = "Rename Attribute", Sub(f)
                                                                  f.Controls.OfType(Of TextBox)().First().Text = "Domicile"
                                                                  f.AcceptButton.PerformClick()
                                                              End Sub)
            ' The field just renamed is moved up one place. The field then at index 2 is removed,
            ' and Edit All opens the whole preference string as text.
            d.Answer(Of defaultFieldsDialog)(Sub(f)
                                                 f.Ctl(Of Button)("upButton").PerformClick()
                                                 f.Ctl(Of ListView)("fieldList").Pick(2)
                                                 f.Ctl(Of Button)("removeButton").PerformClick()
                                                 f.Ctl(Of Button)("editAllButton").PerformClick()
                                             End Sub)
            d.Answer(Of EditAllDialog)(Sub(f)
                                           Dim box = f.Ctl(Of TextBox)("preferenceTextBox")
                                           ' Replace changes every occurrence of "All:", inserting
                                           ' PX_LAST with its display name at the head of that
                                           ' section.
                                           box.Text = box.Text.Replace("All:", "All:PX_LAST(Last Price),")
                                           f.Ctl(Of Button)("OKButton").PerformClick()
                                       End Sub)
            d.Answer(Of defaultFieldsDialog)(Sub(f) f.Ctl(Of Button)("okButton").PerformClick())
            ' ConfigurePreferences returns only after the dialogs close. It gives True on OK and
            ' passes the new string out through prefs.
            Assert.True(mgr.ConfigurePreferences("", "", "", prefs))
            Assert.True(d.Done)
        End Using
        ' Sections are written as a sector name and a colon followed by comma-separated
        ' FIELD(Display Name) entries, with a semicolon between sections and All first. The Equity
        ' section must end up with exactly these two fields.
        Assert.StartsWith("All:PX_LAST(Last Price),SECURITY_TYP(Security Type),CRNCY(Currency);Govt:", prefs)
        Assert.Contains(";Equity:NAME(Description),COUNTRY(Domicile);", prefs)

        Dim attr As Object = Nothing
        ' A database opened after the change uses the new preferences: attributes appear under
        ' their display names, the field added to All is included, and ISSUER is absent.
        Open(mgr, "Equity").ReadObjectAttributes("IBM US Equity", "", attr)
        Assert.Equal("US", Lookup(attr, "Domicile"))
        Assert.Equal(138.46, Lookup(attr, "Last Price"))
        Assert.Null(Lookup(attr, "ISSUER"))

        Dim kept As String = prefs
        Using d = New Dialogs()
            ' Removing a field and then pressing cancel brings up a confirmation that is answered
            ' Yes. ConfigurePreferences then returns False, and the stored preference string must
            ' equal the one accepted before.
            d.Answer(Of defaultFieldsDialog)(Sub(f)
                                                 f.Ctl(Of ListView)("fieldList").Pick(0)
                                                 f.Ctl(Of Button)("removeButton").PerformClick()
                                                 f.Ctl(Of Button)("myCancelButton").PerformClick()
                                             End Sub).Press("Yes")
            Assert.False(mgr.ConfigurePreferences("", "", "", prefs))
            Assert.True(d.Done)
        End Using
        Assert.Equal(kept, CType(mgr, DatabaseManager).GetAttributePreferenceString())
    End Sub

    <Fact>
    Sub ReadHistoryDailyAndMonthly()
        Dim db = Open(Manager(), "Index")
        Dim ids As Object = Nothing
        ' A daily read over five weekdays gives one date per day.
        Dim daily As Double() = Read(db, "SPX Index", "D 2024-06-24 2024-06-28", Nothing, ids)
        Assert.Equal({#6/24/2024#, #6/25/2024#, #6/26/2024#, #6/27/2024#, #6/28/2024#}, CType(ids, Date()))
        ' A monthly read over six months gives one value per month, each dated at month end. The
        ' last monthly value equals the last daily value in the range.
        Dim monthly As Double() = Read(db, "SPX Index", "M 2024-01-01 2024-06-28", Nothing, ids)
        Assert.Equal(6, monthly.Length)
        Assert.Equal(#5/31/2024#, ids(4))
        Assert.Equal(daily(4), monthly(5))
    End Sub

    <Fact>
    Sub ReadIntradayBars()
        Dim db = Open(Manager(), "Equity")
        Dim ids As Object = Nothing
        ' Five-minute bars over one session number 78, which is six and a half hours times twelve.
        Dim fine As Double() = Read(db, "IBM US Equity", "5MIN 2024-06-03 2024-06-04", Nothing, ids)
        Assert.Equal(78, fine.Length)
        Assert.Equal(#6/3/2024 9:30:00 AM#, ids(0))
        ' The trailing CLOSE names the field. Thirty-minute bars number 13, and the first one
        ' equals the sixth five-minute bar, so a coarse bar takes the value of the last fine bar
        ' inside it. The second coarse bar is stamped half an hour after the first.
        Dim coarse As Double() = Read(db, "IBM US Equity CLOSE", "30MIN 2024-06-03 2024-06-04", Nothing, ids)
        Assert.Equal(13, coarse.Length)
        Assert.Equal(fine(5), coarse(0))
        Assert.Equal(#6/3/2024 10:00:00 AM#, ids(1))
    End Sub

    <Fact>
    Sub FieldWithoutHistoryGivesItsStaticValue()
        Dim attr As Object = Nothing
        Dim ids As Object = Nothing
        ' Read with a daily range, a field without history returns its single number, leaves ids
        ' as Nothing and marks its type as scalar.
        Assert.Equal(4.5, Read(Open(Manager(), "Govt"), "T 4.5 11/15/33 Govt CPN", "D 2024-01-01 2024-06-28", attr, ids))
        Assert.Null(ids)
        Assert.Equal("scalar", Lookup(attr, "type"))
    End Sub

    <Fact>
    Sub ReadStaticAttributes()
        Dim attr As Object = Nothing
        ' Static attributes include the frequency as a word and the start and end as Date values.
        Open(Manager(), "Index").ReadObjectAttributes("CPI YOY Index", "", attr)
        Assert.Equal("Bureau of Labor Statistics", Lookup(attr, "Source"))
        Assert.Equal("MONTHLY", Lookup(attr, "freq"))
        Assert.Equal(#1/31/2021#, Lookup(attr, "start"))
        Assert.Equal(#5/31/2024#, Lookup(attr, "end"))
    End Sub

    <Fact>
    Sub ReadAttributesOfAnIdWithoutItsSectorWord()
        ' An id without its trailing sector word is read in the sector of the open database, so
        ' both forms must give equal attribute tables.
        Dim db = Open(Manager(), "Index")
        Dim bare As Object = Nothing, full As Object = Nothing
        db.ReadObjectAttributes("CPI YOY", "", bare)
        db.ReadObjectAttributes("CPI YOY Index", "", full)
        Assert.Equal("MONTHLY", Lookup(bare, "freq"))
        Assert.Equal(full, bare)
    End Sub

    <Fact>
    Sub BrowseThenSearchNext()
        Dim db = Open(Manager(), "Equity")
        Dim shown As String() = Nothing
        Dim attrNames As String = Nothing
        ' The browse dialog searches for "corp", and the field browser picks the first "estimate"
        ' field. The override browser then lists that field's overrides, and one of them is given
        ' a value before OK is pressed.
        Using d = New Dialogs()
            d.Answer(Of BrowseDialog)(Sub(f)
                                          f.Ctl(Of TextBox)("InstrumentSearchText").Text = "corp"
                                          f.Ctl(Of Button)("fieldBrowseButton").PerformClick()
                                      End Sub)
            d.Answer(Of fieldBrowse)(Sub(f)
                                         f.Ctl(Of TextBox)("FieldSearchBox").Text = "estimate"
                                         f.Ctl(Of Button)("searchButton").PerformClick()
                                         f.Ctl(Of ListView)("fieldList").Pick(0)
                                         f.Ctl(Of Button)("okButton").PerformClick()
                                     End Sub)
            d.Answer(Of BrowseDialog)(Sub(f) f.Ctl(Of Button)("overrideBrowseButton").PerformClick())
            d.Answer(Of overrideBrowseDialog)(Sub(f)
                                                  shown = f.Ctl(Of ListView)("fieldList").Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray()
                                                  f.Ctl(Of TextBox)("OverrideTextBox").Text = "BEST_FPERIOD_OVERRIDE=2FY"
                                                  f.Ctl(Of Button)("okButton").PerformClick()
                                              End Sub)
            d.Answer(Of BrowseDialog)(Sub(f) f.Ctl(Of Button)("OKButton").PerformClick())
            ' SearchByBrowser returns Nothing here. Its matches are fetched afterwards with
            ' SearchNext until it returns False.
            Assert.Null(db.SearchByBrowser(Nothing, attrNames))
            Assert.True(d.Done)
        End Using
        Assert.Equal({"BEST_FPERIOD_OVERRIDE", "BEST_DATA_SOURCE_OVERRIDE"}, shown)
        Dim found As New List(Of String)
        Dim id As String = Nothing
        Dim attr As Object = Nothing
        While db.SearchNext(id, attr)
            found.Add(id)
        End While
        ' Each id found joins the security, the field and the override that was entered.
        Assert.Equal({"IBM US Equity BEST_EPS BEST_FPERIOD_OVERRIDE=2FY", "MSFT US Equity BEST_EPS BEST_FPERIOD_OVERRIDE=2FY"}, found)
        ' Reading the same day with the override must give a different value from reading without
        ' it.
        Assert.NotEqual(Read(db, "IBM US Equity BEST_EPS", "D 2024-06-28 2024-06-28")(0), Read(db, found(0), "D 2024-06-28 2024-06-28")(0))
    End Sub

    <Fact>
    Sub ProposeNameDropsTheYellowKey()
        Dim mgr = Manager()
        Dim name = "IBM US Equity PX_LAST"
        ' ProposeName rewrites the name by reference and drops the sector word, and for the
        ' workfile format this call returns False. For a formula, only the first word of the
        ' security is kept.
        Assert.False(mgr.ProposeName(name, DbFormat.EViewsWorkfile, ""))
        Assert.Equal("IBM US PX_LAST", name)
        name = "@BDH(""EURUSD Crncy"",""PX_LAST"",,,""QUOTE=C"")"
        mgr.ProposeName(name, DbFormat.EViewsDatabase, "")
        Assert.Equal("EURUSD", name)
        name = "SPX Index"
        mgr.ProposeName(name, DbFormat.EViewsDatabase, "")
        Assert.Equal("SPX", name)
    End Sub

    <Fact>
    Sub ErrorsNameTheUnknownSecurityFieldAndSector()
        Dim mgr = Manager()
        Dim db = Open(mgr, "Equity")
        ' Each COMException message names the unknown security without its field, the unknown
        ' field, and the quoted sector. An unknown sector fails at OpenDb itself.
        Assert.Equal("Invalid Security IBMX US Equity", Assert.Throws(Of COMException)(Sub() Read(db, "IBMX US Equity PX_LAST", "D 2024-06-24 2024-06-28")).Message)
        Assert.Equal("Invalid Field PX_LASTX", Assert.Throws(Of COMException)(Sub() Read(db, "IBM US Equity PX_LASTX", "D 2024-06-24 2024-06-28")).Message)
        Assert.Equal("Invalid sector 'Bogus'", Assert.Throws(Of COMException)(Function() Open(mgr, "Bogus")).Message)
    End Sub
End Class

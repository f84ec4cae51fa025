Imports EViewsEdx
Imports ElleZa
Imports Xunit

''' <summary>The rules the jobs rest on: object id forms, the preference string, the frequency choice.</summary>
Public Class RuleTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so preferences set on this manager last only
    ''' within one test method.
    ''' </summary>
    Private ReadOnly mgr As New DatabaseManager()

    ''' <summary>
    ''' Returns the parsed name, its two parts, the field and the overrides as one array, so each
    ''' case is checked with a single Equal.
    ''' </summary>
    Private Function Parse(id As String, Optional defaultKey As String = "") As String()
        Dim sec As String = Nothing, key As String = Nothing, fld As String = Nothing
        Dim table As Hashtable = Nothing
        Dim name As String = mgr.ParseObjectId(sec, key, fld, table, id, defaultKey)
        ' Overrides are sorted by key, so the order they were typed in does not affect the
        ' comparison.
        Dim pairs = table.Keys.Cast(Of String)().OrderBy(Function(k) k).Select(Function(k) k & "=" & table(k))
        Return {name, sec, key, fld, String.Join(" ", pairs)}
    End Function

    <Fact>
    Sub ParseObjectIdForms()
        Assert.Equal({"IBM US Equity", "IBM US", "Equity", "", ""}, Parse("IBM US Equity"))
        Assert.Equal({"IBM US Equity", "IBM US", "Equity", "PX_LAST", "CURRENCY=EUR QUOTE=C"}, Parse("IBM US Equity PX_LAST QUOTE=C CURRENCY=EUR"))
        ' Inside a quoted @BDH formula, the fraction 4<1/2> comes back as 4.5 and only SETTLE_DT
        ' is kept as an override.
        Assert.Equal({"T 4.5 11/15/33 Govt", "T 4.5 11/15/33", "Govt", "YLD_YTM_MID", "SETTLE_DT=20240105"},
                     Parse("""@BDH(""""T 4<1/2> 11/15/33 Govt"""",""""YLD_YTM_MID"""",""""20240101"""","""""""",""""SETTLE_DT=20240105"""",""""DTS=Y"""")"""))
        Assert.Equal({"SPX Index", "SPX", "Index", Nothing, ""}, Parse("@BDH(""SPX Index"",""PX_LAST"")"))
        ' The misspelt key Crncy comes back as Curncy in both the name and the key part.
        Assert.Equal({"EURUSD Crncy", "EURUSD", "Curncy", "", ""}, Parse("EURUSD Crncy"))
        ' The default key is added to the name, while the key part stays Nothing.
        Assert.Equal({"IBM US Equity", "IBM US", Nothing, "", ""}, Parse("IBM US", "Equity"))
        ' Giving QUOTE twice is rejected rather than letting one value win.
        Assert.Throws(Of ArgumentException)(Function() Parse("IBM US Equity PX_LAST QUOTE=C QUOTE=G"))
    End Sub

    <Fact>
    Sub PreferenceStringRoundTrip()
        ' Spaces, case, empty entries and the unknown Bogus group are all dropped, and CRNCY under
        ' Equity is removed because All already lists it.
        Assert.True(mgr.SetAttributePreferencesFromString(" all : crncy ( Currency ) ,, security_typ ;equity:NAME(Description),CRNCY(Currency);Bogus:X;", False))
        Dim prefs = mgr.GetAttributePreferenceString()
        Assert.Equal("All:CRNCY(Currency),SECURITY_TYP;Equity:NAME(Description)", prefs)
        Dim other As New DatabaseManager()
        other.SetPreferences(prefs)
        Assert.Equal(prefs, other.GetAttributePreferenceString())
        ' A JSON-shaped string leaves the existing preferences as they were.
        other.SetPreferences("{""json"":1}")
        Assert.Equal(prefs, other.GetAttributePreferenceString())

        mgr.OpenDb("", OpenCreateMode.FileOpen, ReadWriteMode.FileReadOnly, "", "", "")
        ' Two OK presses are queued for dialogs shown during these calls, and Done checks that
        ' both were used.
        Using d = New Dialogs().Press("OK").Press("OK")
            Assert.False(mgr.SetAttributePreferencesFromString("All:PX-LAST", False))
            Assert.True(mgr.SetAttributePreferencesFromString("All:PX_LAST(Price),NAME;Equity:name", True))
            ' a field given by its id comes back under its mnemonic
            Assert.True(mgr.SetAttributePreferencesFromString("All:PR901(Price)", True))
            Assert.False(mgr.SetAttributePreferencesFromString("All:PX_LAST,NOT_A_FIELD", True))
            Assert.True(d.Done)
        End Using
        ' The calls that returned True with True as the second argument still left the stored
        ' preferences unchanged.
        Assert.Equal(prefs, mgr.GetAttributePreferenceString())
    End Sub

    <Fact>
    Sub FrequencyChoice()
        Dim db As New Database(mgr, "Index", "localhost", 8194)
        Dim n As Integer, suffix As String = Nothing, first As Date, last As Date
        Assert.Equal("MIN", db.ParseDestFreqInfo(n, suffix, first, last, "15MIN 2024-06-03 2024-06-04"))
        Assert.Equal(15, n)
        Assert.Equal("W", db.ParseDestFreqInfo(n, suffix, first, last, "W(2) 2020-01-01 2020-12-31"))
        ' W(2) gives a count of 1 and the suffix "2", and the end date is parsed from the spec.
        Assert.Equal({"1", "2", "2020-12-31"}, {CStr(n), suffix, last.ToString("yyyy-MM-dd")})
        Assert.Equal("", db.ParseDestFreqInfo(n, suffix, first, last, "U"))

        ' The source frequency comes from the index field that matches the destination, then INDX_FREQ,
        ' then daily from HISTORY_START_DT.
        Dim freq As String = Nothing, attr As Object = Nothing, value As Object = Nothing
        ' Each row holds the security, the destination spec, the expected source frequency and the
        ' first date.
        For Each c In {({"SPX Index", "Q 2022-01-01 2024-06-28", "QUARTERLY", "2021-03-31"}),
                       ({"CPI YOY Index", "D 2022-01-01 2024-06-28", "MONTHLY", "2021-01-31"}),
                       ({"GC1 Comdty", "A 2022-01-01 2024-06-28", "DAILY", "2021-01-04"})}
            db.ReadObjectAttributesCore(freq, first, last, c(0), c(1), attr, Nothing, value, False)
            Assert.Equal({c(2), c(3)}, {freq, first.ToString("yyyy-MM-dd")})
        Next
    End Sub
End Class

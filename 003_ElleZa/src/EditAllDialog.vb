''' <summary>
''' Lets the user edit a DatabaseManager's attribute preferences as multi-line text. The constructor
''' breaks the compact string into lines after each colon, semicolon and comma. On OK, every line
''' break and one trailing semicolon are removed, and the result goes to
''' SetAttributePreferencesFromString. The dialog closes with OK only if that call returns True.
''' </summary>
Public Class EditAllDialog
    Dim manager As DatabaseManager

    Public Sub New(ByVal mgr As DatabaseManager, ByVal prefs As String)
        InitializeComponent()
        manager = mgr
        Dim Newline As String = vbNewLine
        prefs = prefs.Replace(":", ":" + Newline)
        prefs = prefs.Replace(";", ";" + Newline + Newline)
        prefs = prefs.Replace(",", "," + Newline)
        ' The added trailing semicolon makes the last entry end like the others; OKButton_Click
        ' strips it again before parsing.
        prefs = prefs + ";" + Newline
        preferenceTextBox.Text = prefs
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Dim input As String
        input = preferenceTextBox.Text
        input = input.Replace(vbNewLine, Nothing)
        ' Lone CR or LF characters are also removed, so line breaks the user typed in either form
        ' do not reach the parser.
        input = input.Replace(vbCr, Nothing)
        input = input.Replace(vbLf, Nothing)
        If Strings.Right(input, 1) = ";" Then
            input = Strings.Left(input, Len(input) - 1)
        End If
        ' On False the dialog stays open with the user's text unchanged, so it can be corrected.
        If (manager.SetAttributePreferencesFromString(input, True)) Then
            preferenceTextBox.Text = input
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub
End Class

''' <summary>
''' Asks for the API key the web database sends with every request.
''' </summary>
Public Class ServerPreferencesDialog
    Inherits Form

    Public WithEvents ApiKeyTextBox As New TextBox
    Public WithEvents OK_Button As New Button
    Public WithEvents Cancel_Button As New Button

    Public Sub New()
        Text = "EIA Preferences"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False : MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(380, 100)
        Dim lbl As New Label With {.Text = "API key:", .Location = New Point(12, 15), .AutoSize = True}
        ApiKeyTextBox.SetBounds(80, 12, 288, 20)
        OK_Button.Text = "OK" : OK_Button.SetBounds(212, 60, 75, 25)
        OK_Button.DialogResult = DialogResult.OK
        Cancel_Button.Text = "Cancel" : Cancel_Button.SetBounds(293, 60, 75, 25)
        Cancel_Button.DialogResult = DialogResult.Cancel
        Controls.AddRange(New Control() {lbl, ApiKeyTextBox, OK_Button, Cancel_Button})
        AcceptButton = OK_Button
        CancelButton = Cancel_Button
    End Sub
End Class

''' <summary>
''' Asks for the start date, and with CheckBox1 ticked an end date, when a dataset spans more
''' years than one query may ask for. The pickers are bounded by the dataset's mindate and maxdate;
''' the start proposed is yrsPerQuery years before the end.
''' </summary>
Public Class frmSelectDateRange
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' WithEvents is needed so that the CheckedChanged handler below runs and enables the end
    ''' picker.
    ''' </summary>
    Friend WithEvents CheckBox1 As New CheckBox
    Friend StartDatePicker As New DateTimePicker
    Friend EndDatePicker As New DateTimePicker
    Private InfoLabel As New Label
    Private StartLabel As New Label
    Private btnOK As New Button
    Private btnCancel As New Button

    Public Sub New(ByVal attrs As Hashtable)
        ' The mindate and maxdate texts parse to the bounds of both pickers, so the construction
        ' fails if the entry lacks either text or has one that cannot be read.
        Dim minDate As Date = Date.Parse(attrs("mindate"))
        Dim maxDate As Date = Date.Parse(attrs("maxdate"))
        Text = "Select Date Range"
        ClientSize = New System.Drawing.Size(420, 170)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MinimizeBox = False
        MaximizeBox = False
        InfoLabel.SetBounds(12, 10, 400, 36)
        InfoLabel.Text = attrs("name") & ": data from " & minDate.ToShortDateString() & " to " & maxDate.ToShortDateString() & "."
        StartLabel.SetBounds(12, 52, 110, 22)
        StartLabel.Text = "Start date:"
        CheckBox1.SetBounds(12, 86, 110, 22)
        CheckBox1.Text = "End date:"
        For Each picker As DateTimePicker In {StartDatePicker, EndDatePicker}
            picker.Format = DateTimePickerFormat.Short
            ' Both bounds are set before any Value is assigned below, because a DateTimePicker
            ' rejects a value outside MinDate..MaxDate.
            picker.MinDate = minDate
            picker.MaxDate = maxDate
        Next
        StartDatePicker.SetBounds(130, 50, 150, 22)
        EndDatePicker.SetBounds(130, 84, 150, 22)
        ' The proposed start covers exactly yrsPerQuery years, both ends included: a maxdate of
        ' 2020-12-31 with yrsPerQuery 1 gives 2019-12-31 + 1 day = 2020-01-01. A dataset shorter
        ' than that span starts at its mindate.
        Dim proposed As Date = maxDate.AddYears(-CInt(attrs("yrsPerQuery"))).AddDays(1)
        StartDatePicker.Value = If(proposed < minDate, minDate, proposed)
        EndDatePicker.Value = maxDate
        ' The end picker stays at maxdate and disabled until CheckBox1 is ticked.
        EndDatePicker.Enabled = False
        btnOK.SetBounds(226, 130, 90, 28)
        btnOK.Text = "OK"
        btnOK.DialogResult = DialogResult.OK
        btnCancel.SetBounds(322, 130, 90, 28)
        btnCancel.Text = "Cancel"
        btnCancel.DialogResult = DialogResult.Cancel
        AcceptButton = btnOK
        CancelButton = btnCancel
        Controls.AddRange(New Control() {InfoLabel, StartLabel, StartDatePicker, CheckBox1, EndDatePicker, btnOK, btnCancel})
    End Sub

    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        EndDatePicker.Enabled = CheckBox1.Checked
    End Sub

End Class

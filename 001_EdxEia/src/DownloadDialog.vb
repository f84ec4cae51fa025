Imports System.ComponentModel
Imports System.Net

''' <summary>
''' Downloads a category's bulk file, as the manifest names it, to a place the user picks. The
''' file keeps its own name unless the user changes it.
''' </summary>
Public Class DownloadDialog
    Inherits Form

    Private mUrl As String
    Private WithEvents mClient As WebClient = Nothing
    Private PathTextBox As New TextBox
    Private WithEvents BrowseButton As New Button
    Private WithEvents DownloadButton As New Button
    Private WithEvents CloseButton As New Button
    Private Progress As New ProgressBar
    Private StatusLabel As New Label

    Public Sub New(ByVal url As String, ByVal fileName As String, ByVal modified As DateTime)
        mUrl = url
        Text = "Download " & fileName
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False : MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(460, 150)
        Dim info As New Label With {.Location = New Point(12, 12), .AutoSize = True,
            .Text = fileName & "   (last modified " & modified.ToString("yyyy-MM-dd HH:mm") & ")"}
        PathTextBox.SetBounds(12, 38, 350, 20)
        PathTextBox.Text = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), fileName)
        BrowseButton.Text = "Browse..." : BrowseButton.SetBounds(370, 36, 78, 24)
        Progress.SetBounds(12, 68, 436, 18)
        StatusLabel.SetBounds(12, 92, 436, 18)
        DownloadButton.Text = "Download" : DownloadButton.SetBounds(288, 116, 78, 25)
        CloseButton.Text = "Cancel" : CloseButton.SetBounds(370, 116, 78, 25)
        Controls.AddRange(New Control() {info, PathTextBox, BrowseButton, Progress, StatusLabel, DownloadButton, CloseButton})
        AcceptButton = DownloadButton
    End Sub

    Private Sub BrowseButton_Click(sender As Object, e As EventArgs) Handles BrowseButton.Click
        Using dlg As New SaveFileDialog
            dlg.FileName = IO.Path.GetFileName(PathTextBox.Text)
            If dlg.ShowDialog(Me) = DialogResult.OK Then PathTextBox.Text = dlg.FileName
        End Using
    End Sub

    Private Sub DownloadButton_Click(sender As Object, e As EventArgs) Handles DownloadButton.Click
        DownloadButton.Enabled = False
        PathTextBox.Enabled = False
        StatusLabel.Text = "Downloading..."
        mClient = New WebClient
        mClient.DownloadFileAsync(New Uri(mUrl), PathTextBox.Text)
    End Sub

    Private Sub mClient_DownloadProgressChanged(sender As Object, e As DownloadProgressChangedEventArgs) Handles mClient.DownloadProgressChanged
        Progress.Value = Math.Max(0, Math.Min(100, e.ProgressPercentage))
    End Sub

    Private Sub mClient_DownloadFileCompleted(sender As Object, e As AsyncCompletedEventArgs) Handles mClient.DownloadFileCompleted
        If e.Cancelled Then
            StatusLabel.Text = "Download cancelled."
        ElseIf e.Error IsNot Nothing Then
            StatusLabel.Text = "Download failed: " & e.Error.Message
        Else
            Progress.Value = 100
            StatusLabel.Text = "Saved to " & PathTextBox.Text
        End If
        mClient.Dispose()
        mClient = Nothing
        DownloadButton.Enabled = e.Error IsNot Nothing Or e.Cancelled
        PathTextBox.Enabled = DownloadButton.Enabled
        CloseButton.Text = "Close"
    End Sub

    Private Sub CloseButton_Click(sender As Object, e As EventArgs) Handles CloseButton.Click
        If mClient IsNot Nothing Then mClient.CancelAsync() Else Close()
    End Sub
End Class

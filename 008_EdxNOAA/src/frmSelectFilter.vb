''' <summary>
''' Holds the picker screens one after the other: each screen hides itself and adds the next,
''' which fills the form. The last screen writes the picked series into seriesSelected and closes
''' the form.
''' </summary>
Public Class frmSelectFilter
    Inherits System.Windows.Forms.Form

    Public seriesSelected As New Dictionary(Of String, SeriesAttributes)

    Public Sub New(ByVal vsTitle As String)
        Me.Text = vsTitle
        Me.ClientSize = New System.Drawing.Size(740, 560)
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
    End Sub

    Private Sub frmSelectFilter_ControlAdded(sender As Object, e As ControlEventArgs) Handles Me.ControlAdded
        e.Control.Dock = DockStyle.Fill
    End Sub

End Class

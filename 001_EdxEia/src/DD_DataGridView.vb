''' <summary>
''' A grid whose rows can be dragged together: with AllowMultiRowDrag set, a press on a row that is
''' already selected keeps the whole selection, so the drag started from it carries every selected
''' row. A click that ends without moving still selects just that row.
''' </summary>
Public Class DD_DataGridView
    Inherits DataGridView

    Public Property AllowMultiRowDrag As Boolean = False
    Private mHeldDown As MouseEventArgs = Nothing

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        Dim hit As HitTestInfo = HitTest(e.X, e.Y)
        If AllowMultiRowDrag AndAlso ModifierKeys = Keys.None AndAlso hit.RowIndex >= 0 AndAlso
                Rows(hit.RowIndex).Selected AndAlso SelectedRows.Count > 1 Then
            ' hold the press back until we know whether it is a click or a drag
            mHeldDown = e
            Return
        End If
        mHeldDown = Nothing
        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
        If mHeldDown IsNot Nothing Then
            MyBase.OnMouseDown(mHeldDown)
            mHeldDown = Nothing
        End If
        MyBase.OnMouseUp(e)
    End Sub

    Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
        If mHeldDown IsNot Nothing AndAlso e.Button = MouseButtons.None Then mHeldDown = Nothing
        MyBase.OnMouseMove(e)
    End Sub
End Class

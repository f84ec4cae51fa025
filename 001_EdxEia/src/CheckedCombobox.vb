''' <summary>
''' A drop-down list whose entries carry a check box. Choosing an entry toggles its check;
''' CheckedItems lists the checked entries in list order and the closed box shows them joined by
''' commas. Each change of the checks raises TextChanged.
''' </summary>
Public Class CheckedCombobox
    Inherits ComboBox

    Private mChecked As New List(Of String)

    Public Sub New()
        DrawMode = DrawMode.OwnerDrawVariable
        DropDownStyle = ComboBoxStyle.DropDownList
    End Sub

    ''' <summary>The entries of the list, checked or not.</summary>
    Public ReadOnly Property CheckedComboboxItems As ComboBox.ObjectCollection
        Get
            Return Items
        End Get
    End Property

    Public ReadOnly Property CheckedItems As List(Of String)
        Get
            Return (From s In Items.Cast(Of Object)() Where mChecked.Contains(CStr(s)) Select CStr(s)).ToList()
        End Get
    End Property

    Public Sub SetItemChecked(index As Integer, value As Boolean)
        Dim s As String = CStr(Items(index))
        If value AndAlso Not mChecked.Contains(s) Then mChecked.Add(s)
        If Not value Then mChecked.Remove(s)
        Invalidate()
        OnTextChanged(EventArgs.Empty)
    End Sub

    Protected Overrides Sub OnSelectionChangeCommitted(e As EventArgs)
        If SelectedIndex >= 0 Then SetItemChecked(SelectedIndex, Not mChecked.Contains(CStr(SelectedItem)))
        MyBase.OnSelectionChangeCommitted(e)
    End Sub

    Protected Overrides Sub OnDrawItem(e As DrawItemEventArgs)
        e.DrawBackground()
        If e.Index >= 0 Then
            Dim text As String
            If (e.State And DrawItemState.ComboBoxEdit) = DrawItemState.ComboBoxEdit Then
                text = String.Join(", ", CheckedItems)
            Else
                Dim s As String = CStr(Items(e.Index))
                CheckBoxRenderer.DrawCheckBox(e.Graphics, New Point(e.Bounds.X + 1, e.Bounds.Y + 1),
                    If(mChecked.Contains(s), VisualStyles.CheckBoxState.CheckedNormal, VisualStyles.CheckBoxState.UncheckedNormal))
                text = "     " & s
            End If
            TextRenderer.DrawText(e.Graphics, text, Font, e.Bounds, e.ForeColor, TextFormatFlags.Left)
        End If
        e.DrawFocusRectangle()
    End Sub
End Class

Public Class ucDimension
    Public mDimensionValuesList As List(Of facetItem) 'full list of dimension choices


    Public Sub New(ByVal vDimensionLabel As String, ByRef rdimensionValues As List(Of facetItem))

        ' This call is required by the designer.
        InitializeComponent()

        ' Holds the caller's list itself, so entries added before the first timer tick still
        ' appear in the drop-down.
        mDimensionValuesList = rdimensionValues
        DimensionLabel.Text = vDimensionLabel

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Event SelectDimensionEvent(dimLabel As String, dimValue As String) 'user chose dimension value
    Public Event SelectDimensionsEvent(dimLabel As String, dimValues() As String) 'user chose dimension values

    Private Sub ucDimensionLoad(sender As Object, e As EventArgs) Handles Me.Load
        Timer1.Enabled = True
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        'Timer set to go off immediately when user control is instantiated. This allows parent to finish instantiating (if dimension is added programmatically)
        Timer1.Enabled = False 'turn it off so it only goes off once

        'This code fills the list of values in the dimension
        For Each dVal As facetItem In mDimensionValuesList
            Dim sText As String = dVal.id & " - " & dVal.name

            DimensionCheckedCombobox.CheckedComboboxItems.Add(sText)

        Next

        ' An empty dimension leaves no selection.
        If mDimensionValuesList.Count > 0 Then
            DimensionCheckedCombobox.SelectedIndex = 0
        End If
    End Sub

    Private Sub DimensionCheckedCombobox_DropDown(sender As Object, e As EventArgs) Handles DimensionCheckedCombobox.DropDown
        'Handles dimension combobox drop down event
        'This code causes the box to extend the width of the Checked combobox control if any item text is wider than the control

        Dim senderComboBox As CheckedCombobox = CType(sender, CheckedCombobox)
        Dim tWidth As Integer = senderComboBox.DropDownWidth
        Dim g As Graphics = senderComboBox.CreateGraphics()
        Dim Font As Font = senderComboBox.Font

        For Each s As String In senderComboBox.Items
            Dim newWidth As Integer
            newWidth = CInt(g.MeasureString(s, Font).Width)
            If tWidth < newWidth Then
                ' Adds 20 pixels of padding. With the 162-pixel control and a 200-pixel entry, the
                ' list becomes 220 wide.
                tWidth = newWidth + 20
            End If
        Next

        g.Dispose()
        senderComboBox.DropDownWidth = tWidth
    End Sub

    Private Sub DimensionCheckedCombobox_TextChanged(sender As Object, e As EventArgs) Handles DimensionCheckedCombobox.TextChanged
        ' Fires on every text change and reports all checked codes, so an empty array means
        ' nothing is checked.
        Dim dimValues() As String = DimensionCheckedCombobox.CheckedItems.ToArray()
        Dim dimLabel As String = DimensionLabel.Text

        Dim valids As New List(Of String)

        For Each dVal As String In dimValues
            ' Item text is "id - name", so the code is whatever comes before the first dash,
            ' trimmed; "12 - Coal" gives "12".
            Dim val As String = dVal.Split("-"c)(0).TrimEnd()
            valids.Add(val)
        Next

        RaiseEvent SelectDimensionsEvent(dimLabel, valids.ToArray())
    End Sub

End Class

Imports Bloomberglp.Blpapi
Public Class overrideBrowseDialog
    Private manager As DatabaseManager
    Private fieldName As String
    Private overrideSpec As String
    Public isValid = True
    Sub New(theManager As DatabaseManager, theFieldName As String, theOverrideSpec As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        manager = theManager
        ' The field name is trimmed and upper-cased once here, so the label and the lookup both
        ' use the same form.
        fieldName = theFieldName.Trim.ToUpper()
        overrideSpec = theOverrideSpec.Trim()
        FieldLabel.Text = "Overrides available for field " & fieldName & ":"
        OverrideTextBox.Text = overrideSpec

        fieldList.View = View.Details
        fieldList.ShowItemToolTips = True
        fieldList.Columns.Add("Name", 220)
        fieldList.Columns.Add("Description", 220)
        isValid = True ' Assume success
        'If things worked, build the list
        If (Not PopulateList()) Then
            MsgBox("Invalid field name " & fieldName, MsgBoxStyle.Exclamation)
            Me.DialogResult = DialogResult.Cancel
            isValid = False  'But this said no
        End If
    End Sub
    Private Function PopulateList() As Boolean
        Dim result As Boolean = False
        ' An empty field name skips the lookup and returns False, so the constructor reports it as
        ' invalid.
        If Len(fieldName) > 0 Then
            Me.Cursor = Cursors.WaitCursor
            Dim info As BloomFieldInfo = manager.GetFieldInfo(fieldName, False)
            If info.isValid Then
                ' Problem here is that the overrideList may not be only overrides that applyu to this macro. It is only
                ' overrides that apply to this field. A true macro does not specify only relevant overrides - the datamodel
                ' does and even that has time dependency. For purposes of using the list as a valid set of overrides it is fine
                Dim overrideList As BloomFieldInfo() = manager.GetFieldInfo(info.overrideList, True, True)
                fieldList.Items.Clear()
                Dim i As Integer
                For i = 0 To overrideList.Count() - 1

                    ' Upper bound 1 gives two entries, one for each column added in the
                    ' constructor: Name and Description.
                    Dim whichValue(1) As String
                    whichValue(0) = overrideList(i).mnemonic
                    whichValue(1) = overrideList(i).description
                    Dim listRow = New ListViewItem(whichValue)
                    ' The tooltip only shows because ShowItemToolTips is set in the constructor.
                    listRow.ToolTipText = overrideList(i).documentation
                    fieldList.Items.Add(listRow)
                Next
                result = True
            End If
            ' The cursor is restored whether or not the field info was valid.
            Me.Cursor = Cursors.Default
        End If
        Return (result)
    End Function

    Private Sub fieldList_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles fieldList.MouseDoubleClick
        Dim theItems As ListView.SelectedListViewItemCollection = fieldList.SelectedItems()
        If theItems.Count() > 0 Then
            Dim whichItem As ListViewItem = theItems.Item(0)
            ' The mnemonic is appended with a trailing "=" for the user to type the value, so
            ' "A=1" becomes "A=1 B=". Repeated double-clicks add duplicates.
            OverrideTextBox.Text = OverrideTextBox.Text & " " & whichItem.Text & "="
        End If
    End Sub

    Private Sub SynchronizeFieldListWithOverrideText()
        Dim text As String = OverrideTextBox.Text
        Dim start As Integer = OverrideTextBox.SelectionStart
        Dim whichOverrideStart = text.LastIndexOf(" ", start)
        Dim whichEqualsSign = text.LastIndexOf("=", start)


    End Sub

    Private Sub OverrideTextBox_KeyPress(sender As Object, e As KeyPressEventArgs) Handles OverrideTextBox.KeyPress
        SynchronizeFieldListWithOverrideText()

    End Sub
End Class

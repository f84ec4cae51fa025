' Collects the settings for an instrument search (search text, sector, field, override and maximum
' item count), starting from the values last stored on the shared DatabaseManager. The sector list
' holds "All" followed by the manager's yellowKeys, so a list index minus one gives the matching
' yellowKeys position. A sector word typed at the end of the search text is moved into the list by
' StripYellowKey, both on OK and when a key maps to a sector name. The two browse buttons open
' child dialogs and copy what the user picks back into the text boxes.
Imports System.Windows.Forms
Public Class BrowseDialog
    Dim manager As DatabaseManager

    Public Sub New(ByRef mgr As DatabaseManager)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        manager = mgr
        InstrumentSearchText.Text = manager.lastInstrumentSearch
        fieldSpecification.Text = manager.lastFieldSpecification
        overrideSpecification.Text = manager.lastOverrideSpecification

        ' ysel stays 0 ("All") when no key matches the last search; k starts at 1 because "All"
        ' takes index 0.
        Dim ysel As Integer = 0

        SectorList.Items.Add("All")
        Dim k As Integer = 1
        For Each ks As Object In manager.yellowKeys

            SectorList.Items.Add(ks)
            If ks = manager.lastYellowKeySearch Then
                ysel = k
            End If
            k = k + 1
        Next

        SectorList.SelectedIndex = ysel
        SetMaxItems(manager.lastMaxItemsReturned)
    End Sub

    Sub SetMaxItems(ByVal val As Integer)
        Dim v As String
        ' The number is turned into text so it can match one of the list's string entries.
        v = val
        itemsReturnedList.SelectedItem = v
    End Sub

    Function GetMaxitems() As Integer
        ' The selected entry's text is converted to an Integer on return.
        Return itemsReturnedList.SelectedItem
    End Function

    Private Sub OKButton_Click(sender As Object, e As EventArgs) Handles OKButton.Click
        StripYellowKey()
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub CancelButton_Click(sender As Object, e As EventArgs) Handles myCancelButton.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub fieldBrowseButton_Click(sender As Object, e As EventArgs) Handles fieldBrowseButton.Click
        ' Subtracting one skips the leading "All" entry.
        Dim fdlg As New fieldBrowse(manager, manager.YellowKeyText(Me.SectorList.SelectedIndex - 1), "All", Me.fieldSpecification.Text)

        ' Call the ShowDialog method to show the dialog box.

        Dim fl() As String

        If fdlg.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            fl = fdlg.GetSelectedFieldNames
            If fl IsNot Nothing Then
                If fl.Count > 0 Then
                    ' Only the first selected field name is kept.
                    fieldSpecification.Text = fl(0)
                End If
            End If
        End If
        fdlg.Dispose()


    End Sub

    Private Sub overrideBrowseButton_Click(sender As Object, e As EventArgs) Handles overrideBrowseButton.Click
        Dim fieldName As String

        fieldName = fieldSpecification.Text
        ' With no field given, overrides are browsed for PX_LAST.
        If Len(fieldName) = 0 Then
            fieldName = "PX_LAST"
        End If

        ' The wait cursor covers only the construction of the child dialog, which shows only if
        ' isValid.
        Me.Cursor = Cursors.WaitCursor

        Dim bdl As New overrideBrowseDialog(manager, fieldName, overrideSpecification.Text)

        Me.Cursor = Cursors.Default
        If bdl.isValid Then


            If bdl.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                Me.overrideSpecification.Text = bdl.OverrideTextBox.Text
            End If

        End If
        bdl.Dispose()
    End Sub


    Sub StripYellowKey()
        Dim inp As String = InstrumentSearchText.Text.Trim
        ' Worked example: "IBM US Equity" splits at the last space, and "Equity" is proper-cased.
        ' If it is a yellow key, it is selected in the list and the text becomes "IBM US".
        Dim j As Integer = inp.LastIndexOf(" ")
        If j >= 0 Then
            Dim yks As String
            yks = StrConv(inp.Substring(j + 1), VbStrConv.ProperCase)
            If manager.IsYellowKey(yks) Then
                Me.SectorList.SelectedIndex = SectorList.FindString(yks)
                InstrumentSearchText.Text = inp.Substring(0, j)
            End If
        End If
    End Sub
    Private Sub InstrumentSearchText_KeyDown(sender As Object, e As KeyEventArgs) Handles InstrumentSearchText.KeyDown
        If e.Modifiers = 0 Then
            Dim tstr As String = manager.FunctionKeyToYellowKey(e.KeyCode)
            If Len(tstr) > 0 Then
                ' Any existing trailing key is removed first, so the lowercase key is not appended
                ' twice; 999 puts the caret at the end.
                StripYellowKey()
                InstrumentSearchText.Text = InstrumentSearchText.Text & " " & StrConv(tstr, VbStrConv.Lowercase)
                InstrumentSearchText.SelectionStart = 999
                SectorList.SelectedIndex = SectorList.FindString(tstr)
                e.SuppressKeyPress = True
            End If

        End If
    End Sub

    ''' <summary>
    ''' This handler uses the same key mapping as the text box but leaves the search text unchanged.
    ''' </summary>
    Private Sub SectorList_KeyDown(sender As Object, e As KeyEventArgs) Handles SectorList.KeyDown
        If e.Modifiers = 0 Then
            Dim tstr As String = manager.FunctionKeyToYellowKey(e.KeyCode)
            If Len(tstr) > 0 Then
                SectorList.SelectedIndex = SectorList.FindString(tstr)
                e.SuppressKeyPress = True
            End If
        End If
    End Sub
End Class

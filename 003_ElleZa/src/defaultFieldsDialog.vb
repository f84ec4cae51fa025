''' <summary>
''' A dialog for editing the lists of default static fields that the DatabaseManager keeps for each
''' sector: "All" at index 0, then one entry per yellow key. Only one sector's list is shown at a
''' time. SynchronizeFieldList writes the shown rows back into manager.defaultStaticFields before it
''' loads another sector, and OK and Edit All flush the rows by passing -1. Each row holds the
''' attribute name in column 0, a description in column 1 and the mnemonic in a third subitem that
''' has no column of its own. The add, remove, move and rename handlers set hasEdits, which Cancel
''' checks before it closes the dialog.
''' </summary>
Public Class defaultFieldsDialog

    Dim manager As DatabaseManager
    ''' <summary>
    ''' Index into both sectorList and defaultStaticFields, where 0 is All; -1 means no list is
    ''' loaded, so SynchronizeFieldList has nothing to save.
    ''' </summary>
    Dim currentSector As Integer = -1
    Dim hasEdits = False

    ''' <summary>
    ''' Rebuilds the rows from field specs; a Nothing array leaves the list empty.
    ''' </summary>
    Sub PopulateFieldList(ByRef fieldNames() As String)
        fieldList.Items.Clear()
        If Not fieldNames Is Nothing Then
            For Each fieldSpec In fieldNames
                Dim fieldName As String = Nothing
                Dim mnemonic As String = manager.SplitFieldSpec(fieldName, fieldSpec)
                Dim f(2) As String
                ' When SplitFieldSpec leaves fieldName empty, the mnemonic also serves as the
                ' displayed name.
                If Len(fieldName) > 0 Then
                    f(0) = fieldName
                Else
                    f(0) = mnemonic
                End If
                ' Placeholder until LookupDescriptions fills in the description.
                f(1) = "..."
                f(2) = mnemonic
                Dim li As New ListViewItem(f)
                fieldList.Items.Add(li)
            Next
        End If
    End Sub

    ''' <summary>
    ''' With bloombergOnly True each entry is a bare mnemonic; with False a renamed row becomes a
    ''' spec, e.g. mnemonic CRNCY named Currency gives "CRNCY(Currency)", while an unrenamed row
    ''' stays "CRNCY". An empty list gives a zero-length array.
    ''' </summary>
    Public Function RetrieveFieldList(bloombergOnly As Boolean) As String()
        Dim fieldNames(fieldList.Items.Count - 1) As String
        Dim indx = 0
        For Each li As ListViewItem In fieldList.Items
            With li.SubItems
                Dim mnemonic = .Item(2).Text
                If Not bloombergOnly Then
                    Dim att = .Item(0).Text
                    If att <> mnemonic Then mnemonic = mnemonic & "(" & att & ")"
                End If
                fieldNames(indx) = mnemonic
                indx = indx + 1
            End With
        Next
        Return fieldNames
    End Function

    ''' <summary>
    ''' Assumes GetFieldInfo returns one info per name in the same order, so infos(i) describes row
    ''' i.
    ''' </summary>
    Sub LookupDescriptions()
        Dim fieldNames = RetrieveFieldList(True)
        Dim infos = manager.GetFieldInfo(fieldNames, True, False)
        Dim numFields = fieldNames.Count
        For indx = 0 To numFields - 1
            Dim info = infos(indx)
            Dim li = fieldList.Items(indx)
            li.SubItems(1).Text = info.description
            li.ToolTipText = "Bloomberg Field: " & info.mnemonic & vbNewLine & vbNewLine & info.documentation
        Next
    End Sub

    ''' <summary>
    ''' Selecting the same sector again does nothing. Otherwise the old list is saved before the new
    ''' one is loaded, so no edits are lost on a switch.
    ''' </summary>
    Private Sub SynchronizeFieldList(newSector As Integer)
        If newSector <> currentSector Then
            If currentSector >= 0 Then
                manager.defaultStaticFields.Item(currentSector) = RetrieveFieldList(False)
                ' Saving the All list also runs the manager's cleanup for that list.
                If currentSector = 0 Then manager.DoAllListCleanup()
            End If
            currentSector = newSector
            If newSector >= 0 Then
                Dim fieldNames As String() = manager.defaultStaticFields.Item(currentSector)
                Me.PopulateFieldList(fieldNames)
                LookupDescriptions()
            End If
        End If
    End Sub

    Sub New(ByRef mgr As DatabaseManager)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        manager = mgr

        fieldList.View = View.Details
        fieldList.ShowItemToolTips = True
        fieldList.Columns.Add("Name", 90)
        ' The description column takes the remaining width, less a 5-pixel margin; the mnemonic
        ' subitem gets no column.
        fieldList.Columns.Add("Description", fieldList.Width - 5 - 90)

        Dim initialSelection = 0
        ' Because "All" sits at position 0, the sector at list position k is yellowKeys(k - 1);
        ' addButton_Click relies on this offset. The initial selection is the last searched yellow
        ' key, or All if none matches.
        sectorList.Items.Add("All")
        Dim listIndex = 1

        For Each sector In manager.yellowKeys
            sectorList.Items.Add(sector)
            If sector = manager.lastYellowKeySearch Then initialSelection = listIndex
            listIndex = listIndex + 1
        Next

        currentSector = -1 ' make sure that SynchronizeFieldList starts with a clean slate
        ' Setting SelectedIndex raises SelectedValueChanged, which loads the list through
        ' SynchronizeFieldList; hasEdits is cleared after that load.
        sectorList.SelectedIndex = initialSelection
        hasEdits = False

    End Sub

    Private Sub sectorList_SelectedValueChanged(sender As Object, e As EventArgs) Handles sectorList.SelectedValueChanged
        SynchronizeFieldList(sectorList.SelectedIndex)
    End Sub

    Private Sub addButton_Click(sender As Object, e As EventArgs) Handles addButton.Click
        ' Subtracts one from currentSector to skip the All entry when picking the yellow key for
        ' the field browser.
        Dim fb As New fieldBrowse(manager, manager.YellowKeyText(currentSector - 1), "Static", Nothing)
        If fb.ShowDialog = Windows.Forms.DialogResult.OK Then
            Dim names = fb.GetSelectedFieldNames
            If Not names Is Nothing Then
                For Each fieldName In names
                    ' Mnemonics are compared in upper case.
                    fieldName = StrConv(fieldName, VbStrConv.Uppercase)
                    Dim info = manager.GetFieldInfo(fieldName, True)
                    If info.isValid Then
                        Dim doIt = True
                        ' A specific sector rejects fields already in the All list as last saved
                        ' to the manager; on All itself, only the sector's own list is checked for
                        ' duplicates.
                        If currentSector > 0 Then
                            Dim allFields As String() = manager.defaultStaticFields.Item(0)
                            If Not allFields Is Nothing Then
                                ' All entries may carry a name, as in "CRNCY(Currency)", so their
                                ' mnemonics are compared.
                                If allFields.Any(Function(f) manager.SplitFieldSpec(Nothing, f) = fieldName) Then
                                    MsgBox("Field '" & fieldName & "' has already been added to All sectors", vbExclamation)
                                    doIt = False
                                End If
                            End If
                        End If
                        If doIt Then
                            ' Compares mnemonics only, so a renamed row still counts as a
                            ' duplicate.
                            If RetrieveFieldList(True).Contains(fieldName) Then
                                MsgBox("Field '" & fieldName & "' has already been added to this sector", vbExclamation)
                                doIt = False
                            End If
                        End If
                        If doIt Then
                            Dim z(2) As String
                            z(0) = info.mnemonic
                            z(1) = info.description
                            z(2) = info.mnemonic
                            Dim lvi As New ListViewItem(z)
                            lvi.ToolTipText = info.documentation
                            Dim selectedIndexes = fieldList.SelectedIndices
                            Dim didInsert As Boolean = False
                            ' The new row goes before the first selected row unless that row is
                            ' the last one, in which case it is appended. E.g. with 3 rows, a
                            ' selection at 1 inserts at 1, and a selection at 2 appends at 3.
                            If selectedIndexes.Count >= 1 Then
                                Dim subscript = selectedIndexes.Item(0)
                                If subscript < (fieldList.Items.Count - 1) Then
                                    fieldList.Items.Insert(subscript, lvi)
                                    didInsert = True
                                End If
                            End If
                            If Not didInsert Then fieldList.Items.Add(lvi)
                            hasEdits = True
                        End If
                    Else
                        MsgBox("Invalid field name: " & fieldName, vbExclamation)
                    End If
                Next
            End If
        End If
        fb.Dispose()
    End Sub

    Private Sub removeButton_Click(sender As Object, e As EventArgs) Handles removeButton.Click
        Dim selectedIndexes = fieldList.SelectedIndices
        Dim selectedIndex As Integer = -1
        ' Remembers the first selected position, so the row that moves into that slot gets
        ' selected; e.g. removing row 2 of 5 selects what was row 3.
        If selectedIndexes.Count >= 1 Then selectedIndex = selectedIndexes(0)

        Dim selectedItems = fieldList.SelectedItems
        For Each item In selectedItems
            fieldList.Items.Remove(item)
            hasEdits = True
        Next

        If selectedIndex >= 0 And selectedIndex < fieldList.Items.Count Then
            fieldList.Items(selectedIndex).Selected = True
        End If
    End Sub

    Private Sub upButton_Click(sender As Object, e As EventArgs) Handles upButton.Click
        Dim selectedIndexes = fieldList.SelectedIndices
        ' Moving needs exactly one selected row; the top row cannot go up.
        If selectedIndexes.Count = 1 Then
            Dim subscript = selectedIndexes.Item(0)
            If subscript > 0 Then
                Dim z As ListViewItem = fieldList.Items(subscript)
                fieldList.Items.RemoveAt(subscript)
                fieldList.Items.Insert(subscript - 1, z)
                hasEdits = True
            End If
        End If
    End Sub

    Private Sub downButton_Click(sender As Object, e As EventArgs) Handles downButton.Click
        Dim selectedIndexes = fieldList.SelectedIndices
        If selectedIndexes.Count = 1 Then
            Dim subscript = selectedIndexes.Item(0)
            ' The last row cannot move down.
            If subscript < (fieldList.Items.Count - 1) Then
                Dim z As ListViewItem = fieldList.Items(subscript)
                fieldList.Items.RemoveAt(subscript)
                fieldList.Items.Insert(subscript + 1, z)
                hasEdits = True
            End If
        End If
    End Sub

    Private Sub okButton_Click(sender As Object, e As EventArgs) Handles okButton.Click
        ' Passing -1 saves the shown list to the manager without loading another one.
        SynchronizeFieldList(-1)
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub cancelButton_Click(sender As Object, e As EventArgs) Handles myCancelButton.Click
        Dim reply As MsgBoxResult
        ' Without edits the dialog closes at once; with edits it closes only if the user confirms.
        If hasEdits = True Then
            reply = MsgBox("Discard all edits?", MsgBoxStyle.YesNo)
        Else
            reply = MsgBoxResult.Yes
        End If
        If reply = MsgBoxResult.Yes Then
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        End If
    End Sub

    Private Sub RenameButton_Click(sender As Object, e As EventArgs) Handles RenameButton.Click
        Dim selectedIndexes = fieldList.SelectedIndices
        If selectedIndexes.Count = 1 Then
            Dim subscript = selectedIndexes.Item(0)
            Dim li As ListViewItem = fieldList.Items(subscript)
            With li.SubItems
                Dim mnemonic = .Item(2).Text
                Dim attribute = .Item(0).Text
                ' Only the name in column 0 changes and the mnemonic stays in subitem 2, so the
                ' row is saved as "MNEMONIC(newName)". Empty input, which InputBox also returns on
                ' cancel, leaves the name as it was.
                Dim newAtt = InputBox("Enter name to be used for EViews attribute containing the value from Bloomberg field " & mnemonic & ":", "Rename Attribute", attribute)
                If Len(newAtt) > 0 Then
                    li.Text = newAtt
                    hasEdits = True
                End If
            End With
        End If
    End Sub

    Private Sub editAllButton_Click(sender As Object, e As EventArgs) Handles editAllButton.Click
        ' The shown list is saved first so the preference string reflects it. If the text was
        ' changed and accepted, the sector is reloaded from the manager; currentSector is -1 at
        ' that point, so the reload runs. Otherwise currentSector is restored directly, because
        ' the rows on screen still match what was saved.
        Dim restoreSector = currentSector
        SynchronizeFieldList(-1)
        Dim settings As String = manager.GetAttributePreferenceString()
        Dim eg As New EditAllDialog(manager, settings)
        If eg.ShowDialog() = Windows.Forms.DialogResult.OK And eg.preferenceTextBox.Text <> settings Then
            manager.SetAttributePreferencesFromString(eg.preferenceTextBox.Text, False)
            SynchronizeFieldList(restoreSector)
            hasEdits = True
        Else
            currentSector = restoreSector
        End If
    End Sub

    Private Sub fieldList_KeyDown(sender As Object, e As KeyEventArgs) Handles fieldList.KeyDown
        ' The Delete key does the same as the remove button.
        If e.KeyCode = Keys.Delete Then removeButton_Click(sender, e)
    End Sub

    Private Sub sectorList_KeyDown(sender As Object, e As KeyEventArgs) Handles sectorList.KeyDown
        ' Only unmodified keys are mapped. FindString selects the first sector whose text starts
        ' with the yellow key, which switches the list through SelectedValueChanged. Suppressing
        ' the key press keeps the list from also handling the key itself.
        If e.Modifiers = 0 Then
            Dim s As String = manager.FunctionKeyToYellowKey(e.KeyCode)
            If Len(s) > 0 Then
                sectorList.SelectedIndex = sectorList.FindString(s)
                e.SuppressKeyPress = True
            End If
        End If
    End Sub

End Class

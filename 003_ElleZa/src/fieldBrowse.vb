Public Class fieldBrowse
    Dim manager As DatabaseManager
    Dim yellowKeyFilter As String
    Dim fieldTypeFilter As String

    Public Sub New(ByRef mgr As DatabaseManager, ByVal yellowKeyText As String, ByVal fieldType As String, _
                    ByVal initialSearchText As String)
        InitializeComponent()
        manager = mgr
        yellowKeyFilter = yellowKeyText
        fieldTypeFilter = fieldType
        fieldList.View = Windows.Forms.View.Details
        ' Without this, the documentation set as ToolTipText on each row would never be shown.
        fieldList.ShowItemToolTips = True
        fieldList.Columns.Add("Name", 110)
        fieldList.Columns.Add("Description", 200)

        FieldSearchBox.Text = initialSearchText
    End Sub

    ''' <summary>
    ''' Returns the selected mnemonics. With no selection it returns the trimmed, uppercased search
    ''' text, or Nothing when the box is blank.
    ''' </summary>
    Public Function GetSelectedFieldNames() As String()
        Dim arrSize As Integer ' Size of array of field names
        Dim sel As System.Object ' Collection of selected fields
        Dim selItem As System.Windows.Forms.ListViewItem ' One selected field
        ' sel is typed Object, so Count and sel(i) are late-bound.
        sel = Me.fieldList.SelectedItems
        If sel.Count > 0 Then
            ' arrSize is an upper bound, not a length: 3 selected rows give arrSize 2 and retval(0
            ' To 2).
            arrSize = sel.Count - 1
        Else
            ' No selection: fall back to the text typed in the search box.
            Dim searchText As String = FieldSearchBox.Text.Trim().ToUpper()
            If Len(searchText) > 0 Then
                Return New String() {searchText}
            Else
                Return Nothing
            End If
        End If
        Dim retval() As String
        ReDim retval(arrSize)
        For i As Integer = 0 To (Me.fieldList.SelectedItems.Count - 1)
            selItem = sel(i)
            retval(i) = selItem.Text
        Next i
        Return retval
    End Function

    Private Sub okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles okButton.Click
        ' Handle click from OK button or double-click from list
        Dim retval As Boolean
        ' A blank box is accepted, and GetSelectedFieldNames then returns Nothing.
        If ((fieldList.SelectedItems.Count > 0) Or (Len(Trim(FieldSearchBox.Text)) = 0)) Then
            ' Search is being cleared without selecting a field name. 
            retval = True
        Else
            ' Look at the search text box. Ignore search results. 
            retval = False
            ' Search results are eliminated on the premise that a previous search always succeeded, 
            ' and when a search succeeds, it also downloads the field info into the meta-database. 
            ' It is assumed that if FieldSearchBox.Text is in search results, it is also in the meta-database. 
            For i = 0 To fieldList.Items.Count - 1
                If fieldList.Items(i).Text.ToUpper = FieldSearchBox.Text.ToUpper Then
                    retval = True
                    Exit For
                End If
            Next
            ' The service is queried only when the text matches no listed result. On success the
            ' box holds the trimmed uppercase name that GetSelectedFieldNames will return.
            If Not retval Then
                Dim uppercaseInput As String = FieldSearchBox.Text.ToUpper
                uppercaseInput = uppercaseInput.Trim.ToUpper
                retval = manager.GetFieldInfo(uppercaseInput, True).isValid
                If retval Then
                    FieldSearchBox.Text = uppercaseInput
                End If
            End If
        End If
        If retval Then
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Else
            MsgBox("Invalid field name: " & FieldSearchBox.Text, vbExclamation)
        End If
    End Sub

    Private Sub searchButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles searchButton.Click
        If Len(Trim(FieldSearchBox.Text)) > 0 Then
            ' Perform searches. 
            ' Put cursor in "Wait" state. 
            Me.Cursor = Cursors.WaitCursor
            Dim resultInfo As ArrayList = manager.SearchFieldInfo(FieldSearchBox.Text, _
                                                                  Me.yellowKeyFilter, Me.fieldTypeFilter, False)
            Me.Cursor = Cursors.Default
            ' Clear list display... 
            fieldList.Items.Clear()
            ' ...then regenerate it. 
            For i As Integer = 0 To resultInfo.Count - 1
                Dim row(1) As String
                row(0) = resultInfo(i).Mnemonic
                row(1) = resultInfo(i).Description
                Dim listItem As New ListViewItem(row)
                listItem.ToolTipText = resultInfo(i).Documentation
                fieldList.Items.Add(listItem)
            Next i
            ' Full info is fetched for at most 25 rows. With 40 results, rows 25 to 39 keep the
            ' tooltip from the search. With none, fNam(-1) is an empty array and the loop below is
            ' skipped.
            Dim outSize As Integer = fieldList.Items.Count
            If outSize > 25 Then
                outSize = 25
            End If
            Dim fNam(outSize - 1) As String
            For i As Integer = 0 To outSize - 1
                fNam(i) = resultInfo(i).Mnemonic
            Next i
            ' Get full field info for this list of fields.
            Dim fInfo() As BloomFieldInfo
            fInfo = manager.GetFieldInfo(fNam, True, False)
            For i As Integer = 0 To outSize - 1
                ' Rows are matched by position, so fInfo(i) is taken to describe fNam(i).
                fieldList.Items(i).ToolTipText = fInfo(i).documentation
            Next i
        Else
            ' When search box is blank, clear the field search results.
            fieldList.Items.Clear()
        End If

    End Sub
    
    Private Sub fieldBrowse_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    Private Sub fieldList_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles fieldList.MouseDoubleClick
        ' Double-click goes through the same validation as OK.
        okButton_Click(sender, e)
    End Sub
End Class

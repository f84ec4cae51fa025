' Shows a dialog that fetches the values of one facet for the selected route from the server and
' lists them as checkable entries. Entries whose ids were selected earlier start out checked.
' Loading begins through a one-shot timer started in Load, so the dialog can appear before the
' blocking fetch. Save rebuilds the selected id list from the checked display strings and hides
' the dialog. Callers then read that list through GetfacetCheckedItems.
Imports System.Windows.Forms

Public Class SelectFiltersByFacet
    Private mPrefs As EiaPrefs
    Private mfrmParent As BrowseControl
    Private mRoutesSelected As String
    Private mFacetObject As facetObject
    Public parser As EiaParser
    Public mSelectedFacetValues As List(Of String)
    Private mfacetvaluesPreviousSelected As List(Of String)

    Sub New(ByVal frmParent As System.Windows.Forms.UserControl, ByRef rPrefs As EiaPrefs, routesSelected As String, facetObject As facetObject,
            facetvaluesPreviousSelected As List(Of String))
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        mPrefs = rPrefs
        mfrmParent = frmParent
        mRoutesSelected = routesSelected
        mFacetObject = facetObject
        parser = mPrefs.parser
        mfacetvaluesPreviousSelected = facetvaluesPreviousSelected
        Me.Text = "Filter by facet: " & facetObject.description & " (" & facetObject.id & ")"
    End Sub
    Private Sub SelectFiltersByFacet_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'load the facets from the API
        Timer1.Interval = 100
        Timer1.Enabled = True
    End Sub
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' Disabled first so the fetch runs only once.
        Timer1.Enabled = False
        'load the facet detail fields
        LoadFacetDetail()
    End Sub
    Private Sub LoadFacetDetail()
        'load the facets (values for given facet)
        Dim url = "https://" & mPrefs.ServerURL & "/" & mRoutesSelected
        url += "/facet/" & mFacetObject.id & "?api_key=" & mPrefs.APIKey
        Dim buf As Byte() = Nothing
        Me.Cursor = Cursors.WaitCursor
        ' Lets the wait cursor appear before the blocking fetch.
        Application.DoEvents()
        ' If the fetch fails, the list stays empty and the cursor is still restored.
        If parser.FetchUrl(url, buf, True) Then
            Dim facets = parser.ParseFacetInformation(buf)
            For Each fitem In facets

                ' Each value shows as "name (id)" and is checked only when its id was previously
                ' selected. A null previous list leaves all entries unchecked.
                If Not mfacetvaluesPreviousSelected Is Nothing Then
                    If mfacetvaluesPreviousSelected.Contains(fitem.id) Then
                        FacetValuesCheckedListBox.Items.Add(fitem.name & " (" & fitem.id & ")", True)
                    Else
                        FacetValuesCheckedListBox.Items.Add(fitem.name & " (" & fitem.id & ")")
                    End If
                Else
                    FacetValuesCheckedListBox.Items.Add(fitem.name & " (" & fitem.id & ")")
                End If

            Next

        End If
        Me.Cursor = Cursors.Default

    End Sub
    Private Sub SaveBtn_Click(sender As Object, e As EventArgs) Handles SaveBtn.Click
        'create list of checked items
        CreateFacetCheckedItemList()
        DialogResult = DialogResult.OK
        ' Hidden rather than closed, so the caller can still read the selection.
        Me.Hide()
    End Sub



    Private Sub CreateFacetCheckedItemList()
        ' Rebuilt on each save, replacing any earlier list.
        mSelectedFacetValues = New List(Of String)
        For k As Integer = 0 To FacetValuesCheckedListBox.CheckedItems.Count - 1
            Dim value As String = FacetValuesCheckedListBox.CheckedItems(k)
            ' Takes the text between the last "(" and the final character, for example "Item A
            ' (X1)" gives LastIndexOf 7 and Substring(8, 11-7-2=2), which is "X1".
            value = value.Substring(value.LastIndexOf("(") + 1, value.Length - value.LastIndexOf("(") - 2)
            mSelectedFacetValues.Add(value)
        Next
    End Sub

    Public Sub SetCheckedValues(facetvalues As List(Of String))
        If Not facetvalues Is Nothing AndAlso facetvalues.Count > 0 Then
            For Each value In facetvalues
                Dim obj = (From itm In FacetValuesCheckedListBox.Items Where itm.ToString() Like value)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Returns Nothing until Save or Cancel has set the list.
    ''' </summary>
    Public Function GetfacetCheckedItems() As List(Of String)
        Return mSelectedFacetValues
    End Function

    Private Sub FlipBtn_Click(sender As Object, e As EventArgs) Handles FlipBtn.Click
        If FacetValuesCheckedListBox.Items.Count > 0 Then
            For r As Integer = 0 To FacetValuesCheckedListBox.Items.Count - 1
                FacetValuesCheckedListBox.SetItemChecked(r, Not FacetValuesCheckedListBox.GetItemChecked(r))
            Next
        End If
    End Sub

    Private Sub ClearBtn_Click(sender As Object, e As EventArgs) Handles ClearBtn.Click
        If FacetValuesCheckedListBox.Items.Count > 0 Then
            For r As Integer = 0 To FacetValuesCheckedListBox.Items.Count - 1
                FacetValuesCheckedListBox.SetItemChecked(r, False)
            Next
        End If
    End Sub

    Private Sub CancelBtn_Click(sender As Object, e As EventArgs) Handles CancelBtn.Click
        ' Cancel before any save returns the previous selection, while a list from an earlier save
        ' is kept.
        If mSelectedFacetValues Is Nothing Then mSelectedFacetValues = mfacetvaluesPreviousSelected
        DialogResult = DialogResult.Cancel
        Me.Hide()
    End Sub
End Class

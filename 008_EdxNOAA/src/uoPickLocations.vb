' Lets the user choose locations of one category for a dataset and passes them to a data-type
' picker placed on the parent form. On load it fetches the dataset's location categories into a
' combo box. Picking a category fetches one page of up to 1000 locations, and the paging buttons
' and page box keep offset and pageNumber in step. A filter instead queues one request per page
' for a progress-dialog job, and a timer merges the downloaded pages from a shared table, keeping
' matching names. Checked names persist in selectedLocationsList across pages and filters, and
' allLocationsHT maps each name seen to its id so btnNext can build request parameters.
Imports System.Collections
Imports System.Windows.Forms
Imports NOAADatabaseMgr


Public Class uoPickLocations
    Private mPrefs As NOAAPrefs
    Public datasetId As String
    Private datasetName As String
    ''' <summary>
    ''' Maps each category's display text, as shown in the combo box, to the id sent in location
    ''' requests.
    ''' </summary>
    Private locationCategoriesHT As Hashtable
    Public locationCategoryId As String
    Private locationCategoryName As String

    Private parser As clsJsonResponseReader
    ''' <summary>
    ''' Page size sent as the limit parameter, and the step by which offset moves between pages.
    ''' </summary>
    Private Const Limit As Integer = 1000
    Private pageNumber As Integer = 1
    Private totalPages As Integer = 1
    ''' <summary>
    ''' One-based record offset of the current page: page n starts at (n - 1) * 1000 + 1, so page 3
    ''' starts at 2001.
    ''' </summary>
    Private offset As Integer = 1
    ''' <summary>
    ''' Name-to-id table for every location seen under the current category, read by btnNext_Click
    ''' to turn checked names into ids.
    ''' </summary>
    Private allLocationsHT As Hashtable = New Hashtable
    ''' <summary>
    ''' Holds location names, not ids, so a checked item stays recognisable when the list is rebuilt
    ''' for another page or filter.
    ''' </summary>
    Private selectedLocationsList As List(Of String) = New List(Of String)
    Private mfrmParent As Form

    Private mdatasetAttributes As Hashtable

    ''' <summary>
    ''' Shared with the download job, which fills it with raw responses; Timer3_Tick drains it and
    ''' clears it after each pass.
    ''' </summary>
    Private locationResponsesStringsHT As Hashtable = New Hashtable
    ''' <summary>
    ''' Total result count reported by the server for the last parsed response, shown as the
    ''' denominator in the selections label.
    ''' </summary>
    Private miResultCount As Integer = 0
    ''' <summary>
    ''' Set while RestoreSelectAllCB changes the select-all box from code, so its CheckedChanged
    ''' handler does not re-check every item.
    ''' </summary>
    Private mbSkipCheckChange As Boolean

    Public Sub New(ByVal frmParent As Form, ByVal vparser As clsJsonResponseReader, ByRef rPrefs As NOAAPrefs,
                   ByVal vDatasetId As String, datasetAttributes As Hashtable)
        MyBase.New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        mbSkipCheckChange = False

        parser = vparser
        mPrefs = rPrefs

        datasetId = vDatasetId
        pageNumber = 1

        mdatasetAttributes = datasetAttributes

        ' The attributes table must hold a "name" entry; the full table is passed on to the next
        ' picker in btnNext_Click.
        datasetName = datasetAttributes("name")

        mfrmParent = frmParent
    End Sub

    Private Sub pickLocations_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LoadLocationCategories()
    End Sub

    ''' <summary>
    ''' Requests the categories available for this dataset, sorted by name, and lists their display
    ''' texts in the combo box.
    ''' </summary>
    Private Sub LoadLocationCategories()
        Dim URLRequest As String, locationCategoriesResponse As String = "", lMessages As String = ""
        Dim errorMessage As String = ""

        URLRequest = mPrefs.ServerURL & "/locationcategories?sortfield=name&sortorder=asc" &
                     "&datasetid=" & datasetId

        LocationCategoriesCB.Items.Clear()

        locationCategoriesHT = New Hashtable()
        locationCategoriesResponse = parser.DownloadData(Nothing, URLRequest, lMessages, "Location Categories", errorMessage, True)
        ' DownloadData signals a cancelled download with this text; the combo box is then left
        ' empty.
        If locationCategoriesResponse.Equals("User cancelled") Then
            Exit Sub
        End If

        ' Any message from the download is treated as an error and shown, and no categories are
        ' listed.
        If lMessages.Length > 0 Then
            MsgBox(lMessages, MsgBoxStyle.Critical, "NOAA Database Error")
            Exit Sub
        Else
            If locationCategoriesResponse.Length > 0 And Not locationCategoriesResponse.Equals("{}") Then ' (empty json)
                locationCategoriesHT = parser.ParseLocationCategoriesResponse(locationCategoriesResponse)
                Dim hashEnumerator As IDictionaryEnumerator = locationCategoriesHT.GetEnumerator()
                While hashEnumerator.MoveNext()
                    Dim entry As DictionaryEntry = hashEnumerator.Current
                    LocationCategoriesCB.Items.Add(entry.Key)
                End While
                ' Selecting the first entry raises SelectedIndexChanged, which loads that
                ' category's first page of locations.
                LocationCategoriesCB.SelectedIndex = 0
            End If
        End If

    End Sub


    ''' <summary>
    ''' Switching category starts over at page 1 with an empty name-to-id table, because ids belong
    ''' to the chosen category.
    ''' </summary>
    Private Sub LocationCategoriesCB_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LocationCategoriesCB.SelectedIndexChanged

        locationCategoryId = locationCategoriesHT(LocationCategoriesCB.SelectedItem)
        locationCategoryName = LocationCategoriesCB.SelectedItem.ToString
        offset = 1
        pageNumber = 1
        allLocationsHT.Clear()

        UpdateLocations()
        selectedLocationsList.Clear()
        ' The label now reports zero selections against the count from the load just done.
        UpdateLabel()
    End Sub

    Private Sub UpdateLocations()
        LoadLocations()
        FilterTB.Focus()
    End Sub

    ''' <summary>
    ''' Fetches the page at the current offset and rebuilds the list, re-checking names already
    ''' selected and recording each name's id.
    ''' </summary>
    Private Sub LoadLocations()
        Dim URLRequest As String, locationsResponse As String = ""
        Dim lMessages As String = ""
        Dim locationId As String, location As String
        Dim errorMessage As String = ""
        Dim locationsHT As New Hashtable

        URLRequest = mPrefs.ServerURL

        LocationsListBox.Items.Clear()

        URLRequest = URLRequest & "/locations?sortfield=name&sortorder=asc&limit=" & Limit.ToString & "&offset=" & offset &
            "&locationcategoryid=" & locationCategoryId & "&datasetid=" & datasetId

        ' The category name is passed as the download's caption; a cancel leaves the list cleared.
        locationsResponse = parser.DownloadData(Nothing, URLRequest, lMessages, locationCategoryName, errorMessage, True)
        If locationsResponse.Equals("User cancelled") Then
            Exit Sub
        End If

        If lMessages.Length > 0 Then
            MsgBox(lMessages, MsgBoxStyle.Critical, "NOAA Database Error")
            Exit Sub
        Else

            Label1.Text = "All " & locationCategoryName
            chckSelectAll.Text = clsUtil.MakePluralLocationCategoryName(locationCategoryName)

            If locationsResponse.Length > 0 And Not locationsResponse.Equals("{}") Then ' (empty json)
                miResultCount = parser.GetResultSetCount(locationsResponse)
                ' Rounds the page count up: 2500 results give 2500 \ 1000 + 1 = 3 pages, 2000 give
                ' exactly 2, and 0 give 0.
                If miResultCount Mod Limit > 0 Then
                    totalPages = miResultCount \ Limit + 1
                Else
                    totalPages = miResultCount \ Limit
                End If

                TotalPagesTB.Text = pageNumber & "/" & totalPages

                locationsHT = parser.ParseResultsArrayResponse(locationsResponse, Nothing)
                Dim hashEnumerator As IDictionaryEnumerator = locationsHT.GetEnumerator()
                While hashEnumerator.MoveNext()
                    Dim entry As DictionaryEntry = hashEnumerator.Current
                    locationId = entry.Key
                    location = entry.Value

                    ' Restores the check mark from selectedLocationsList so selections survive
                    ' paging; SetItemChecked raises ItemCheck, which finds the name already listed
                    ' and leaves the list unchanged.
                    Dim selected As Boolean = selectedLocationsList.Contains(location)

                    LocationsListBox.Items.Add(location)
                    If selected Then
                        ' FindString does a case-insensitive prefix search and returns the first
                        ' matching item, or -1 when none matches.
                        Dim i As Integer = LocationsListBox.FindString(location)
                        If i <> -1 Then
                            LocationsListBox.SetItemChecked(i, True)
                        End If
                    End If
                    ' Keyed by name, so a name seen again keeps the first id stored for it. The
                    ' table is cleared when the category changes, so it grows across pages only.
                    If (allLocationsHT(location) Is Nothing) Then
                        allLocationsHT.Add(location, locationId)
                    End If

                End While
                ' Syncs the select-all box with this page's check marks without checking the other
                ' items.
                RestoreSelectAllCB()

                ' Selects the first checked item so the list scrolls to show it.
                If LocationsListBox.CheckedItems.Count > 0 Then
                    For i = 0 To LocationsListBox.Items.Count - 1
                        If (LocationsListBox.GetItemChecked(i)) Then
                            LocationsListBox.SelectedIndex = i
                            Exit For
                        End If
                    Next
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' ItemCheck fires before the new state is applied, so GetItemCheckState returns the old state:
    ''' an item that was Checked is being unchecked and its name is removed, otherwise it is being
    ''' checked and its name is added.
    ''' </summary>
    Private Sub LocationsListBox_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles LocationsListBox.ItemCheck
        Dim selected As Boolean = False
        Dim itemChecked As Boolean = False
        Dim index As Integer = e.Index
        Dim checkState As CheckState = LocationsListBox.GetItemCheckState(index)
        Dim locationValue As String = LocationsListBox.Items.Item(e.Index).ToString

        If selectedLocationsList.Count > 0 Then
            ' Guards the Add and Remove below so a name is never listed twice and never removed
            ' when absent.
            itemChecked = selectedLocationsList.Contains(locationValue)
        End If

        If checkState = CheckState.Checked Then
            If itemChecked Then
                selectedLocationsList.Remove(locationValue)
            End If
        Else
            If Not itemChecked Then
                selectedLocationsList.Add(locationValue)
            End If
        End If

        UpdateLabel()
    End Sub

    Private Sub UpdateLabel()
        Dim selectionsCount As Integer = selectedLocationsList.Count
        ' Shows, for example, "3 / 2500" followed by the plural category name and "selected.".
        SelectionsLabel.Text = selectionsCount & " / " & miResultCount & " " & clsUtil.MakePluralLocationCategoryName(locationCategoryName) & " selected."

    End Sub

    Private Sub RestoreSelectAllCB()
        Dim allChecked As Boolean = False

        ' All visible items checked counts as "all selected"; an empty list leaves the box
        ' unchecked.
        If LocationsListBox.Items.Count = LocationsListBox.CheckedItems.Count Then
            If LocationsListBox.Items.Count > 0 Then
                allChecked = True
            End If
        End If

        mbSkipCheckChange = True
        chckSelectAll.Checked = allChecked
        mbSkipCheckChange = False

    End Sub

    Private Sub FilterTB_KeyDown(sender As Object, e As KeyEventArgs) Handles FilterTB.KeyDown
        If e.KeyCode = Keys.Enter Then
            btnFilter_Click(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' With no filter text it reloads the first unfiltered page; otherwise it downloads every page
    ''' and keeps only matching names.
    ''' </summary>
    Private Sub btnFilter_Click(sender As Object, e As EventArgs) Handles btnFilter.Click

        LocationsListBox.Items.Clear()
        chckSelectAll.Enabled = True

        Dim filterString As String = FilterTB.Text
        Dim prefix As String = mPrefs.ServerURL, param As String

        offset = 1
        LocationsListBox.Enabled = True

        If filterString = "" Then
            pageNumber = 1
            LoadLocations()
            FoundLB.Visible = False
            Exit Sub
        End If

        ' filter entered
        Dim queueUrl As New List(Of String)

        ' Queues one URL per page of the last unfiltered count, at offsets 1, 1001, 2001 and so
        ' on; a count of 0 pages queues nothing.
        For i As Integer = 1 To totalPages
            param = mPrefs.ServerURL


            param = param & ("/locations?sortfield=name&sortorder=asc&limit=" & Limit.ToString & "&offset=" & offset &
                             "&locationcategoryid=" & locationCategoryId & "&datasetid=" & datasetId)
            queueUrl.Add(param)

            offset = offset + Limit

        Next
        ' Paging after the filter text is cleared starts again from the first page.
        offset = 1
        pageNumber = 1

        ' While the modal progress dialog runs, Timer3 merges downloaded pages every half second,
        ' so matches appear before the job ends.
        Timer3.Interval = 500

        Timer3.Enabled = True

        LocationsListBox.Items.Clear()

        ' The job writes each page's response into locationResponsesStringsHT, which Timer3_Tick
        ' reads and clears.
        Dim job As IJob = New jobDownloadLocationData(locationResponsesStringsHT, queueUrl.Count,
                                                      "Getting " & clsUtil.MakePluralLocationCategoryName(locationCategoryName) & " results", queueUrl,
                                                      locationCategoryId, filterString, parser.GetRegistrationKey(), parser)

        PerformAction(job)


    End Sub

    ''' <summary>
    ''' Runs the job in a modal progress dialog; returns True only when the job finished and a
    ''' non-empty filter matched nothing, and False otherwise, including on cancel.
    ''' </summary>
    Public Function PerformAction(ByRef rJob As IJob) As Object
        Dim lJob As BaseJob = rJob
        Dim rc As DialogResult

        Dim frmJobProgress As FrmJobProgress = New FrmJobProgress(lJob)
        rJob = lJob

        frmJobProgress.StartPosition = FormStartPosition.CenterParent

        rc = frmJobProgress.ShowDialog(Me)
        frmJobProgress.Dispose()

        If rc = DialogResult.Cancel Then
            Return False
        ElseIf rc = DialogResult.OK Then
            ' The timer is stopped first so the final merge below runs once, on this thread, after
            ' the dialog has closed.
            Timer3.Enabled = False
            ' Pages that arrived after the last tick are merged now.
            Timer3_Tick(Me, EventArgs.Empty)

            ' An empty list after a filter gets one placeholder line, and the list is disabled so
            ' it cannot be checked.
            If LocationsListBox.Items.Count = 0 Then
                If FilterTB.TextLength > 0 Then
                    chckSelectAll.Enabled = False
                    Dim noResults As String = "No Results found"
                    If locationCategoryId.Equals("CITY") Then
                        noResults = noResults & ". Results for Cities may also be found in the Zip Code category."
                    End If

                    Dim loc As Integer = LocationsListBox.Items.Add(noResults)
                    LocationsListBox.SetItemCheckState(loc, CheckState.Unchecked)
                    LocationsListBox.Enabled = False
                    Return True
                End If
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Merges each downloaded page into the list, adding names that contain the filter text
    ''' case-insensitively, and updates the page box and found count.
    ''' </summary>
    Private Sub Timer3_Tick(sender As Object, e As EventArgs) Handles Timer3.Tick

        Dim index As Integer = -1
        Dim locationsHT As Hashtable = New Hashtable
        Dim filterString As String = FilterTB.Text, count As Integer = 0, matches As Hashtable = New Hashtable
        ' totalPages keeps the unfiltered page count, which the next filter run fetches.
        Dim matchPages As Integer

        For Each entry As DictionaryEntry In locationResponsesStringsHT
            Dim locationsResponse As String = entry.Value
            If locationsResponse.Length > 0 And Not locationsResponse.Equals("{}") Then 'empty json
                ' Each response carries the full result count, so totalPages again reflects the
                ' whole unfiltered set.
                miResultCount = parser.GetResultSetCount(locationsResponse)
                If miResultCount Mod Limit > 0 Then
                    totalPages = miResultCount \ Limit + 1
                Else
                    totalPages = miResultCount \ Limit
                End If

                locationsHT = parser.ParseResultsArrayResponse(locationsResponse, Nothing)
            End If
            For Each entry1 As DictionaryEntry In locationsHT
                Dim locationId As String = entry1.Key
                Dim locationName As String = entry1.Value

                ' Lower-casing both sides makes the match case-insensitive: a filter of "spr"
                ' matches "Springfield".
                filterString = LCase(filterString)
                If LCase(locationName).Contains(filterString) Then
                    count = count + 1
                    ' Matches are keyed by name, so a name seen on several pages or ticks is
                    ' counted once.
                    If matches(locationName) Is Nothing Then
                        matches.Add(locationName, locationId)
                    End If
                    If allLocationsHT(locationName) Is Nothing Then
                        allLocationsHT.Add(locationName, locationId)
                    End If
                    ' Names already listed are skipped, so a later tick or the final merge does
                    ' not add duplicates.
                    If Not LocationsListBox.Items.Contains(locationName) Then

                        index = LocationsListBox.Items.Add(locationName)
                        If selectedLocationsList.Contains(locationName) Then
                            LocationsListBox.SetItemChecked(index, True)
                        End If
                    End If
                End If
            Next
            RestoreSelectAllCB()
        Next
        ' Scrolls so the last added name is the top visible item, and lets the form repaint while
        ' the dialog is still open.
        If index > -1 Then
            LocationsListBox.TopIndex = index
            Application.DoEvents()
        End If

        If matches.Count > 0 Then
            pageNumber = 1
            ' Page count of the matches: under 1000 give 1 page, 2300 give 2300 \ 1000 + 1 = 3.
            If matches.Count < Limit Then
                matchPages = 1
            ElseIf matches.Count Mod Limit > 0 Then
                matchPages = matches.Count \ Limit + 1
            Else
                matchPages = matches.Count \ Limit
            End If
            TotalPagesTB.Text = pageNumber & "/" & matchPages

            UpdateLabel()
        End If

        If matches.Count = 0 Then
            If FilterTB.TextLength > 0 Then
                TotalPagesTB.Text = "1/1"
            End If

        End If

        If FilterTB.TextLength > 0 Then
            FoundLB.Visible = True
            FoundLB.Text = LocationsListBox.Items.Count & " items(s) found"
        End If

        ' Cleared so the next tick handles only pages that arrived since this one.
        locationResponsesStringsHT.Clear()

    End Sub

    ''' <summary>
    ''' Applies the box's state to the visible items only; each SetItemChecked raises ItemCheck,
    ''' which keeps selectedLocationsList in step.
    ''' </summary>
    Private Sub chckSelectAll_CheckedChanged(sender As Object, e As EventArgs) Handles chckSelectAll.CheckedChanged
        If mbSkipCheckChange Then
        Else
            For i As Integer = 0 To LocationsListBox.Items.Count - 1
                LocationsListBox.SetItemChecked(i, IIf(chckSelectAll.CheckState = CheckState.Checked, True, False))
            Next
            UpdateLabel()
        End If

    End Sub

    ''' <summary>
    ''' With filter text present, paging reruns the whole filter instead of moving the offset.
    ''' </summary>
    Private Sub NextPage_Click(sender As Object, e As EventArgs) Handles NextPage.Click
        If FilterTB.TextLength = 0 Then
            If pageNumber < totalPages Then
                offset = offset + Limit
                pageNumber = pageNumber + 1
                LoadLocations()
            End If
        Else
            btnFilter_Click(sender, e)
        End If

    End Sub

    ''' <summary>
    ''' Page 1 resets offset straight to 1; other pages step it back by one page size.
    ''' </summary>
    Private Sub PreviousPage_Click(sender As Object, e As EventArgs) Handles PreviousPage.Click
        If FilterTB.TextLength = 0 Then
            If pageNumber > 1 Then
                pageNumber = pageNumber - 1
                If pageNumber = 1 Then
                    offset = 1
                Else
                    offset = offset - Limit
                End If
                LoadLocations()
            End If
        Else
            btnFilter_Click(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Accepts "3/7" or "3" on Enter, clamps the number to 1..totalPages, and loads that page: page
    ''' 3 gives offset 3 * 1000 - 1000 + 1 = 2001.
    ''' </summary>
    Private Sub TotalPagesTB_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TotalPagesTB.KeyPress
        Dim slashIndex As Integer
        Dim pageS As String
        TotalPagesTB.Focus()
        If e.KeyChar = ChrW(Keys.Enter) Then
            e.Handled = True
            slashIndex = TotalPagesTB.Text.IndexOf("/")
            If (slashIndex > 0) Then
                pageS = TotalPagesTB.Text.Substring(0, slashIndex)
                pageNumber = myCInt(pageS)
            Else
                pageNumber = myCInt(TotalPagesTB.Text)
            End If

            If (pageNumber < 1) Then
                pageNumber = 1
            ElseIf (pageNumber > totalPages) Then
                pageNumber = totalPages
            End If

            offset = (pageNumber * Limit) - Limit + 1
            LoadLocations()
        End If

    End Sub

    ''' <summary>
    ''' Returns 0 for Nothing, DBNull or a value that fails conversion, so non-numeric page text
    ''' becomes 0 and is then clamped to page 1.
    ''' </summary>
    Function myCInt(ByRef rObj As Object) As Integer
        Dim iRet As Integer
        Try
            If (rObj Is Nothing) Then
                iRet = 0
            Else
                If (rObj Is DBNull.Value) Then
                    iRet = 0
                Else
                    iRet = rObj
                End If
            End If
        Catch ex As Exception
            iRet = 0
        End Try
        Return iRet
    End Function

    ''' <summary>
    ''' Jumps to the start of the last page: with 3 pages, offset is 2 * 1000 + 1 = 2001.
    ''' </summary>
    Private Sub LastPage_Click(sender As Object, e As EventArgs) Handles LastPage.Click
        If FilterTB.TextLength = 0 Then
            offset = (totalPages - 1) * Limit + 1
            pageNumber = totalPages
            LoadLocations()
        Else
            btnFilter_Click(sender, e)
        End If
    End Sub

    Private Sub FirstPage_Click(sender As Object, e As EventArgs) Handles FirstPage.Click
        If FilterTB.TextLength = 0 Then
            offset = 1
            pageNumber = 1
            LoadLocations()
        Else
            btnFilter_Click(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Turns each checked name into "stationid=&lt;id&gt;" for the stations category or
    ''' "locationid=&lt;id&gt;" otherwise, keeping names in the same order as the parameters.
    ''' </summary>
    Private Sub btnNext_Click(sender As Object, e As EventArgs) Handles btnNext.Click
        Dim xParams As New List(Of String)
        Dim xLocationNames As New List(Of String)

        If selectedLocationsList.Count = 0 Then
            MsgBox("You need to select at least one location.")
            Exit Sub
        End If

        For Each location As String In selectedLocationsList
            Dim value As String = allLocationsHT(location)

            If locationCategoryId.Equals("stations") Then
                xParams.Add("stationid=" & value)
            Else
                xParams.Add("locationid=" & value)
            End If
            xLocationNames.Add(location)
        Next

        ' remove old Picks
        Me.Hide()
        ' Removes the first existing picker for the same category, dataset and identical
        ' comma-joined name list before adding the new one; this control is only hidden.
        For Each ctl As Control In mfrmParent.Controls
            If (TypeOf ctl Is uoPickDataTypes) Then
                Dim UC As uoPickDataTypes = ctl
                If UC.locationCategoryId.Equals(locationCategoryId) And UC.datasetId.Equals(Me.datasetId) _
                    And Join(UC.mlocationNames.ToArray, ",").Equals(Join(xLocationNames.ToArray, ",")) Then
                    mfrmParent.Controls.Remove(ctl)
                    Exit For
                End If
            End If
        Next

        Dim newUC As New uoPickDataTypes(mfrmParent, parser, mPrefs,
                                         datasetId, mdatasetAttributes, xParams,
                                         xLocationNames, locationCategoryId,
                                         locationCategoryName)
        mfrmParent.Controls.Add(newUC)

    End Sub

    ''' <summary>
    ''' Lists only the selected names, all checked; the ItemCheck each SetItemChecked raises finds
    ''' the name already in the list and leaves it unchanged.
    ''' </summary>
    Private Sub SelectedOnly_Click(sender As Object, e As EventArgs) Handles SelectedOnly.Click
        LocationsListBox.Items.Clear()

        For Each location As String In selectedLocationsList
            Dim index As Integer

            index = LocationsListBox.Items.Add(location)
            LocationsListBox.SetItemChecked(index, True)
        Next

    End Sub
End Class

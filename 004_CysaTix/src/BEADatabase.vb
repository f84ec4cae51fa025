Imports System.Runtime.InteropServices

''' <summary>
''' Read-only database over the BEA data service; the write, copy, delete and rename members do
''' nothing. The browser (frmMain and its pickers) runs as a modal dialog; its selection is handed
''' to the host by SearchNext. A series id is "dataset__Param=Value.Param=Value...".
''' </summary>
Public Class BEADatabase
    Implements EViewsEdx.IDatabase

    ''' <summary>
    ''' Shared by reference with frmMain and the pickers, so the parser that frmPickDataset stores
    ''' in it is the one FetchSeries downloads through; ServerURL and APIKey build every request URL
    ''' here.
    ''' </summary>
    Public mPrefs As BEADatabaseMgr.BEAPrefs
    ''' <summary>
    ''' Sorted by series id; Nothing means no selection is pending. PrepareBrowseSelection fills it,
    ''' and Close, SearchAbort, SearchByBrowser and an exhausted SearchNext clear it.
    ''' </summary>
    Dim selection As SortedList = Nothing
    ''' <summary>
    ''' Position of the next entry SearchNext returns; SearchByAttributes and PrepareBrowseSelection
    ''' reset it to 0.
    ''' </summary>
    Dim searchIndex As Integer = 0

    Public Sub New(ByRef rPrefs As BEADatabaseMgr.BEAPrefs)
        mPrefs = rPrefs
    End Sub

    Public Sub Close() Implements EViewsEdx.IDatabase.Close
        ' Drops any pending selection, so a later SearchNext returns False.
        selection = Nothing
    End Sub

    Public Function GetAttributes() As Object Implements EViewsEdx.IDatabase.GetAttributes
        Return Nothing
    End Function

    ''' <summary>
    ''' Fetches every year of the series through method=GetData; ids are the periods as the
    ''' service writes them ("2020", "2020Q1", "2020M01").
    ''' </summary>
    Public Sub ReadObject(ByVal objectId As String, ByVal destFreqInfo As String,
                          ByRef attr As Object, ByRef vals As Object, ByRef ids As Object) _
        Implements EViewsEdx.IDatabase.ReadObject
        Dim periods As New List(Of String)
        Dim values As New List(Of Double)
        ' FetchSeries appends one period and one value per data row, so ids and vals come out
        ' parallel, e.g. ids(0) "2020" pairs with vals(0); destFreqInfo is not used.
        attr = FetchSeries(objectId, periods, values)
        ids = periods.ToArray()
        vals = values.ToArray()
    End Sub

    Public Sub ReadObjectAttributes(ByVal objectId As String, ByVal destFreqInfo As String,
                                    ByRef attr As Object) _
                Implements EViewsEdx.IDatabase.ReadObjectAttributes
        ' Runs the same full download as ReadObject; the filled lists are thrown away and only the
        ' attribute array is kept.
        attr = FetchSeries(objectId, New List(Of String), New List(Of Double))
    End Sub

    Private Function FetchSeries(objectId As String, periods As List(Of String), values As List(Of Double)) As Object
        Dim sep As Integer = objectId.IndexOf("__")
        ' IndexOf gives -1 when "__" is missing and 0 when it leads, which would leave an empty
        ' dataset name; both are rejected.
        If sep <= 0 Then
            Throw New COMException("", -2147220491)
        End If
        ' E.g. "NIPA__TableName=T10105.Frequency=A" gives
        ' "...&datasetname=NIPA&TableName=T10105&Frequency=A&Year=ALL&resultformat=json", since
        ' each "." of the parameter part becomes "&".
        Dim url As String = mPrefs.ServerURL & "?UserID=" & mPrefs.APIKey & "&method=GetData&datasetname=" &
            objectId.Substring(0, sep) & "&" & objectId.Substring(sep + 2).Replace(".", "&") & "&Year=ALL&resultformat=json"
        Dim errMsg As String = ""
        ' With vbShowWait False no wait dialog is shown and the request runs on the host's calling
        ' thread.
        Dim json As String = mPrefs.parser.DownloadData(Nothing, url, errMsg, "Data", "", False)
        ' A download error is raised to the host as a COMException, and the reply is not parsed.
        If errMsg.Length > 0 Then
            Throw New COMException(errMsg, -2147219387)
        End If
        Dim apiErr As APIErrorInfo = Nothing
        Dim units As String = ""
        mPrefs.parser.ParseDataValues(json, periods, values, units, apiErr)
        If apiErr IsNot Nothing Then
            ' The detail description is preferred, falling back to the general description when
            ' the reply has no detail.
            Throw New COMException(If(apiErr.errorDetailDescr, apiErr.errorDescription), -2147219387)
        End If
        ' An empty Data list is also an error, and this guarantees that periods(0) and the last
        ' period read below exist.
        If periods.Count = 0 Then
            Throw New COMException("No available data.", -2147219387)
        End If
        ' Five name/value rows: column 0 holds the attribute name and column 1 its value.
        Dim attrs As Object(,) = New Object(4, 1) {}
        attrs(0, 0) = "description"
        ' E.g. "TableName=T10105.Frequency=A" gives "TableName=T10105, Frequency=A".
        attrs(0, 1) = objectId.Substring(sep + 2).Replace(".", ", ")
        attrs(1, 0) = "freq"
        ' The frequency is judged from the first period only.
        attrs(1, 1) = FreqOf(periods(0))
        attrs(2, 0) = "units"
        attrs(2, 1) = units
        attrs(3, 0) = "start"
        attrs(3, 1) = periods(0)
        attrs(4, 0) = "end"
        attrs(4, 1) = periods(periods.Count - 1)
        Return attrs
    End Function

    ''' <summary>
    ''' "2020" is annual, "2020Q1" quarterly and "2020M01" monthly.
    ''' </summary>
    Public Shared Function FreqOf(period As String) As String
        ' Q is tested before M, and a period with neither letter, e.g. "2020", is annual.
        If period.Contains("Q") Then Return "Q"
        If period.Contains("M") Then Return "M"
        Return "A"
    End Function

    ''' <summary>
    ''' Does nothing, so the ByRef outputs come back as the host passed them.
    ''' </summary>
    Public Sub ReadObjects(ByVal objectIds As Object, ByVal destFreqInfo As Object, ByRef attr As Object,
                           ByRef vals As Object, ByRef ids As Object) Implements EViewsEdx.IDatabase.ReadObjects
    End Sub

    Public Sub SearchByAttributes(ByVal searchExpression As String, ByVal attrNames As String) _
                Implements EViewsEdx.IDatabase.SearchByAttributes
        ' The search lists the last browser selection again, unless SearchNext has already
        ' handed on all of it and dropped it.
        searchIndex = 0
    End Sub

    ''' <summary>
    ''' Hands on the selection that frmMain.PrepareCurrentSelection passed to PrepareBrowseSelection,
    ''' in id order.
    ''' </summary>
    Public Function SearchNext(ByRef objectId As String, ByRef attr As Object) As Boolean _
                Implements EViewsEdx.IDatabase.SearchNext
        ' Running out also clears the selection, so a repeated search yields nothing until the
        ' browser is used again.
        If selection Is Nothing OrElse searchIndex >= selection.Count Then
            selection = Nothing
            Return False
        End If
        ' SortedList is read by position, giving id order.
        objectId = selection.GetKey(searchIndex)
        Dim details As Hashtable = selection.GetByIndex(searchIndex)
        searchIndex += 1
        ' Uses the same name/value layout as FetchSeries; the name attribute is carried by
        ' objectId.
        attr = New Object(1, 1) {}
        attr(0, 0) = "description"
        attr(0, 1) = details("description")
        attr(1, 0) = "freq"
        attr(1, 1) = details("freq")
        Return True
    End Function

    Public Sub SearchAbort() Implements EViewsEdx.IDatabase.SearchAbort
        selection = Nothing
    End Sub

    ''' <summary>
    ''' Shows the pickers as a modal dialog and returns no control: after it closes, the host
    ''' reads the selection through SearchNext.
    ''' </summary>
    Public Function SearchByBrowser(ByVal browserArgs As Object,
                                    ByRef attrNames As String) As Object _
                Implements EViewsEdx.IDatabase.SearchByBrowser
        ' Tells the host which attributes SearchNext results carry.
        attrNames = "name,description,freq"
        ' Cleared first, so closing the browser without a selection yields an empty search rather
        ' than the previous one.
        selection = Nothing
        Dim frm As New frmMain(mPrefs, Me)
        ' Blocks; during it frmMain calls PrepareBrowseSelection on this instance, which it
        ' received as Me.
        frm.ShowDialog()
        frm.Dispose()
        Return Nothing
    End Function

    ''' <summary>
    ''' selectedItems maps each series id to a Hashtable of the picker's columns (MyCheck,
    ''' Series_Name and one per parameter, upper-cased, with "description - code" or the code).
    ''' </summary>
    Public Sub PrepareBrowseSelection(ByVal selectedItems As Hashtable)
        ' Replaces any earlier selection; keys come from a Hashtable, so SortedList.Add meets no
        ' duplicates.
        selection = New SortedList
        For Each entry As DictionaryEntry In selectedItems
            Dim cols As Hashtable = entry.Value
            Dim parts As New List(Of String)
            Dim freq As String = ""
            ' Columns are taken in name order for a stable description, e.g. FREQUENCY then
            ' TABLENAME gives "FREQUENCY: A; TABLENAME: ...".
            For Each col As String In cols.Keys.Cast(Of String).OrderBy(Function(c) c)
                If col <> "MyCheck" AndAlso col <> "Series_Name" Then
                    parts.Add(col & ": " & clsUtil.myCStr(cols(col)))
                End If
            Next
            ' Frequency comes from the id, not the columns: "Frequency=A" gives "A", and only the
            ' first letter after the 10-character prefix is kept; without that parameter freq
            ' stays "".
            For Each kv As String In CStr(entry.Key).Substring(CStr(entry.Key).IndexOf("__") + 2).Split("."c)
                If kv.ToUpper().StartsWith("FREQUENCY=") Then
                    freq = kv.Substring(10, 1).ToUpper()
                End If
            Next
            Dim details As New Hashtable
            details("description") = String.Join("; ", parts)
            details("freq") = freq
            selection.Add(entry.Key, details)
        Next
        ' SearchNext starts again from the first entry.
        searchIndex = 0
    End Sub

    Public Sub SetAttributes(ByVal attr As Object) Implements EViewsEdx.IDatabase.SetAttributes
    End Sub

    Public Sub ListObjectAttributes(ByRef attributeList As String, ByVal delim As String,
                                    ByRef scanForCustom As Boolean) _
                Implements EViewsEdx.IDatabase.ListObjectAttributes
    End Sub

    ''' <summary>
    ''' Does nothing, matching the readonly flag in the manager's GetAttributes string.
    ''' </summary>
    Public Sub WriteObject(ByRef objectId As String, ByVal attr As Object, ByVal vals As Object,
                           ByVal ids As Object, ByVal overwriteMode As EViewsEdx.WriteType) _
                Implements EViewsEdx.IDatabase.WriteObject
    End Sub

    Public Sub WriteObjects(ByRef errors As Object, ByRef objectIds As Object, ByVal attr As Object, ByVal vals As Object,
                            ByVal ids As Object, ByVal overwriteMode As EViewsEdx.WriteType) _
                Implements EViewsEdx.IDatabase.WriteObjects
    End Sub

    Public Sub BeginWrite(ByVal label As String) Implements EViewsEdx.IDatabase.BeginWrite
    End Sub

    Public Sub EndWrite(ByVal reserved As Integer) Implements EViewsEdx.IDatabase.EndWrite
    End Sub

    Public Sub CopyObject(ByVal srcObjectId As String, ByRef destObjectId As String,
                          Optional ByVal overwrite As Boolean = False) _
                Implements EViewsEdx.IDatabase.CopyObject
    End Sub

    Public Sub DeleteObject(ByVal objectId As String) Implements EViewsEdx.IDatabase.DeleteObject
    End Sub

    Public Sub RenameObject(ByVal srcObjectId As String, ByVal destObjectId As String) _
                Implements EViewsEdx.IDatabase.RenameObject
    End Sub

    Public Function GetCommandIds() As Object Implements EViewsEdx.IDatabase.GetCommandIds
        Return Nothing
    End Function

    Public Function DoCommand(ByVal commandId As String, ByVal args As Object) As Object _
                Implements EViewsEdx.IDatabase.DoCommand
        ' No commands are offered, so any commandId returns Nothing.
        Return Nothing
    End Function

End Class

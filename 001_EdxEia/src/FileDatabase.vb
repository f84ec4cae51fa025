' Exposes an EIA bulk file as a read-only EViews database and as the category source for the
' browser control. The constructor attaches a JsonReader to the file and has EiaParser scan it
' once. Reads, attribute lookups, counts and category queries then all go to that parser. Both
' search paths share one enumerator field: SearchByAttributes or PrepareBrowserSelection sets it,
' SearchNext walks it and clears it at the end, and SearchAbort clears it early. The write, copy,
' delete and rename members leave the file untouched.
Imports EViewsEdx.DbFormat
Imports EViewsEdx.ReadWriteMode
Imports EViewsEdx.WriteType

Public Class FileDatabase
    Implements EViewsEdx.IDatabase
    Implements CategoryBrowserControl.ICategorySource

    Private tokenizer As EViewsEdx.JsonReader
    Private parser As EiaParser

    ''' <summary>
    ''' Filled by the constructor's scan through ByRef arguments and only read by GetAttributes,
    ''' which adds a line for each nonzero count.
    ''' </summary>
    Private duplicateSeriesCount As Integer = 0
    Private duplicateCategoryCount As Integer = 0

    ''' <summary>
    ''' Category the browser opens on. It stays -1 until SaveStartupCategory stores one, and
    ''' GetCategoryInfo turns a negative id into the parser's root category.
    ''' </summary>
    Private browserStartupCategory As Integer = -1
    ''' <summary>
    ''' SearchNext calls MoveNext on this directly, so SearchByAttributes or PrepareBrowserSelection
    ''' has to set it first.
    ''' </summary>
    Private searchEnumerator As Collections.IDictionaryEnumerator = Nothing

    Public Sub New(ByVal filePath As String)
        tokenizer = New EViewsEdx.JsonReader()
        tokenizer.AttachToFile(filePath, "")
        parser = New EiaParser(tokenizer)
        ' This scan runs before any read or search. It also fills the two duplicate counts that
        ' GetAttributes reports. A scan that fails lets the file go before the error is passed on.
        Try
            parser.ScanBulkFile(True, duplicateSeriesCount, duplicateCategoryCount)
        Catch
            tokenizer.Detach()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Drops the parser before detaching the reader, so later calls on this object find both fields
    ''' Nothing.
    ''' </summary>
    Public Sub Close() Implements EViewsEdx.IDatabase.Close
        parser = Nothing
        tokenizer.Detach()
        tokenizer = Nothing
        GC.Collect()
    End Sub

    ''' <summary>
    ''' Builds a single name/value pair. For example, 120 series, 8 categories and 2 duplicate
    ''' series give "120 series found", "8 categories found", a blank line, and then "2 duplicate
    ''' series found".
    ''' </summary>
    Public Function GetAttributes() As Object Implements EViewsEdx.IDatabase.GetAttributes
        Dim seriesCount As Integer, categoryCount As Integer
        parser.GetCachedObjectCounts(seriesCount, categoryCount)
        Dim sDesc = seriesCount & " series found" & vbCrLf & categoryCount & " categories found"
        If (duplicateSeriesCount > 0) Then
            sDesc &= vbCrLf & vbCrLf & duplicateSeriesCount & " duplicate series found"
        End If
        If (duplicateCategoryCount > 0) Then
            sDesc &= vbCrLf & vbCrLf & duplicateCategoryCount & " duplicate categories found"
        End If
        Return New Object(,) {{"description", sDesc}}
    End Function

    Public Sub SetAttributes(ByVal attr As Object) Implements EViewsEdx.IDatabase.SetAttributes
        ' do nothing
    End Sub

    ''' <summary>
    ''' The parser fills attr, vals and ids. A False return becomes a COMException with the same
    ''' HRESULT that ReadObjectAttributes uses.
    ''' </summary>
    Public Sub ReadObject(ByVal objectId As String, ByVal destFreqInfo As String, ByRef attr As Object, ByRef vals As Object, ByRef ids As Object) Implements EViewsEdx.IDatabase.ReadObject
        If Not parser.ReadSeriesInBulkFile(objectId, attr, vals, ids) Then
            Throw New Runtime.InteropServices.COMException("", -2147220491)
        End If
    End Sub

    Public Sub ReadObjectAttributes(ByVal objectId As String, ByVal destFreqInfo As String, ByRef attr As Object) Implements EViewsEdx.IDatabase.ReadObjectAttributes
        If Not parser.ReadSeriesAttributesInBulkFile(objectId, attr) Then
            Throw New Runtime.InteropServices.COMException("", -2147220491)
        End If
    End Sub

    Public Sub ReadObjects(ByVal objectIds As Object, ByVal destFreqInfo As Object, ByRef attr As Object, ByRef vals As Object, ByRef ids As Object) Implements EViewsEdx.IDatabase.ReadObjects
        ' Not implemented
    End Sub

    ''' <summary>
    ''' The expression and attribute names are not used. The parser's cached-series enumerator
    ''' becomes the result set that SearchNext walks.
    ''' </summary>
    Public Sub SearchByAttributes(ByVal searchExpression As String, ByVal attrNames As String) Implements EViewsEdx.IDatabase.SearchByAttributes
        searchEnumerator = parser.GetCachedSeriesEnumerator()
    End Sub

    ''' <summary>
    ''' Each entry's key is the series id and its value is an EiaSeriesInfo, copied into a 5-by-2
    ''' name/value array. When entries run out, the field is cleared and False ends the search.
    ''' </summary>
    Public Function SearchNext(ByRef objectId As String, ByRef attr As Object) As Boolean Implements EViewsEdx.IDatabase.SearchNext
        If searchEnumerator.MoveNext() Then
            objectId = searchEnumerator.Key
            Dim info As EiaSeriesInfo = searchEnumerator.Value
            attr = New Object(4, 1) {}
            attr(0, 0) = "description" : attr(0, 1) = info.description
            attr(1, 0) = "freq" : attr(1, 1) = info.freq
            attr(2, 0) = "start" : attr(2, 1) = info.startText
            attr(3, 0) = "end" : attr(3, 1) = info.endText
            attr(4, 0) = "last_update" : attr(4, 1) = info.lastUpdate
            Return True
        Else
            searchEnumerator = Nothing
            Return False
        End If
    End Function

    Public Sub SearchAbort() Implements EViewsEdx.IDatabase.SearchAbort
        searchEnumerator = Nothing
    End Sub

    Public Function SearchByBrowser(ByVal browserArgs As Object, ByRef attrNames As String) As Object Implements EViewsEdx.IDatabase.SearchByBrowser
        ' These names set the grid columns. The control gets this object as its ICategorySource
        ' and opens at browserStartupCategory.
        attrNames = "name,description,freq,last_update" ' for grid view
        Return New CategoryBrowserControl(Me, browserStartupCategory, False)
    End Function

    ''' <summary>
    ''' Points the shared enumerator at just the given ids, so SearchNext returns them the same way
    ''' as an attribute search.
    ''' </summary>
    Public Sub PrepareBrowserSelection(ByVal selectedIds() As String)
        searchEnumerator = parser.GetSelectedSeriesEnumerator(selectedIds)
    End Sub

    Public Sub ListObjectAttributes(ByRef attributeList As String, ByVal delim As String, ByRef scanForCustom As Boolean) Implements EViewsEdx.IDatabase.ListObjectAttributes
        ' do nothing
    End Sub

    Public Sub WriteObject(ByRef objectId As String, ByVal attr As Object, ByVal vals As Object, ByVal ids As Object, ByVal overwriteMode As EViewsEdx.WriteType) Implements EViewsEdx.IDatabase.WriteObject
        ' Not implemented
    End Sub

    Public Sub WriteObjects(ByRef errors As Object, ByRef objectIds As Object, ByVal attr As Object, ByVal vals As Object, ByVal ids As Object, ByVal overwriteMode As EViewsEdx.WriteType) Implements EViewsEdx.IDatabase.WriteObjects
        ' Not implemented
    End Sub

    Public Sub CopyObject(ByVal srcObjectId As String, ByRef destObjectId As String, Optional ByVal overwrite As Boolean = False) Implements EViewsEdx.IDatabase.CopyObject
        ' Not implemented
    End Sub

    Public Sub DeleteObject(ByVal objectId As String) Implements EViewsEdx.IDatabase.DeleteObject
        ' Not implemented
    End Sub

    Public Sub BeginWrite(ByVal label As String) Implements EViewsEdx.IDatabase.BeginWrite
    End Sub

    Public Sub EndWrite(ByVal reserved As Integer) Implements EViewsEdx.IDatabase.EndWrite
    End Sub


    Public Sub RenameObject(ByVal srcObjectId As String, ByVal destObjectId As String) Implements EViewsEdx.IDatabase.RenameObject
        ' Not implemented
    End Sub

    Public Function GetCommandIds() As Object Implements EViewsEdx.IDatabase.GetCommandIds
        Return Nothing
    End Function

    Public Function DoCommand(ByVal commandId As String, ByVal args As Object) As Object Implements EViewsEdx.IDatabase.DoCommand
        Return Nothing
    End Function

    ''' <summary>
    ''' A negative id asks for the root category, and the id actually used is returned so the caller
    ''' learns the root's id. After the parser fills the outputs, a parent whose state is negative
    ''' is reported as -1.
    ''' </summary>
    Public Function GetCategoryInfo(ByVal id As Integer, ByRef parentId As Integer, ByRef description As String, ByRef categoryPath As String, ByRef childIds() As Integer, ByRef childDescriptions() As String, ByRef childSeriesNames() As String, ByRef childSeriesDescriptions() As String) As Integer Implements CategoryBrowserControl.ICategorySource.GetCategoryInfo
        If (id < 0) Then id = parser.GetRootCategory()
        parser.GetCategoryInfo(id, parentId, description, categoryPath, childIds, childDescriptions, childSeriesNames, childSeriesDescriptions)
        If (parser.GetCategoryState(parentId) < 0) Then parentId = -1
        Return id
    End Function

    ''' <summary>
    ''' Kept so the next SearchByBrowser opens the control at this category.
    ''' </summary>
    Public Sub SaveStartupCategory(ByVal id As Integer) Implements CategoryBrowserControl.ICategorySource.SaveStartupCategory
        browserStartupCategory = id
    End Sub

    Public Sub DownloadCategoryContent(ByVal id As Integer) Implements CategoryBrowserControl.ICategorySource.DownloadCategoryContent
    End Sub

    ''' <summary>
    ''' This method and GetApiKeyFromSourceDb both throw NotImplementedException.
    ''' </summary>
    Public Sub SearchBy(ByVal vSearchTerm As String, ByVal vKeywords As String, ByVal pageNumber As Integer, ByRef pageCount As Integer, ByRef seriesObjects As Collections.Hashtable, ByRef totalResults As Integer)
        Throw New NotImplementedException()
    End Sub

    Public Function GetApiKeyFromSourceDb() As String
        Throw New NotImplementedException()
    End Function

End Class

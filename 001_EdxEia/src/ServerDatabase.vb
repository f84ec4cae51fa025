' Serves one open EIA database session by building request URLs for either API generation,
' fetching them through the parser and passing each reply to that parser, which parses it and
' keeps series and category data for later lookups. The tokenizer is shared with the parser: for
' v1 replies the bytes are attached to the tokenizer before the parser reads them. Reads go from
' ReadObject or ReadObjectAttributes to a URL, then to FetchUrl, then to a parse step, and every
' failure becomes a COMException. Searches work through one stored enumerator, so
' SearchByAttributes or a PrepareBrowserSelection call must run before SearchNext. The browser
' controls call back through the category-source methods GetCategoryInfo, DownloadCategoryContent
' and SearchBy.
Imports System.Runtime.InteropServices

Public Class ServerDatabase
    Implements EViewsEdx.IDatabase, BrowseControl.ICategorySource, CategoryBrowserControl.ICategorySource

    ''' <summary>
    ''' Shared, so all instances use the API version passed to the most recently constructed one.
    ''' </summary>
    Public Shared mAPIVersion As ApiVersion
    Dim tokenizer As EViewsEdx.JsonReader
    ''' <summary>
    ''' Built over the tokenizer field, so the two always work on the same attached reply.
    ''' </summary>
    Dim parser As EiaParser
    Public mPrefs As EiaPrefs
    Dim serverUrl As String
    Dim mAPIKey As String
    ''' <summary>
    ''' Category the v1 browser opens at; -1 selects the root, and SaveStartupCategory updates it.
    ''' </summary>
    Dim browserStartupCategory As Integer = -1
    ''' <summary>
    ''' Source for SearchNext; it is Nothing until a search or a browser selection is prepared, and
    ''' it is cleared again when enumeration ends or is aborted.
    ''' </summary>
    Dim searchEnumerator As IDictionaryEnumerator = Nothing

    Public Sub New(ByVal defaultDb As String,
                   ByVal server As String, ByVal user As String, ByVal password As String, apiVersion As ApiVersion)
        serverUrl = server
        ' A server ending in "api.eia.gov" gets "/v2" appended whatever apiVersion is passed.
        If serverUrl.EndsWith("api.eia.gov") Then serverUrl += "/v2"
        tokenizer = New EViewsEdx.JsonReader()
        parser = New EiaParser(tokenizer)
        mAPIKey = user
        mAPIVersion = apiVersion
        mPrefs = New EiaPrefs
        mPrefs.ServerURL = serverUrl
        mPrefs.APIKey = mAPIKey
        mPrefs.parser = parser
    End Sub

    Public Sub Close() Implements EViewsEdx.IDatabase.Close
        parser = Nothing
        tokenizer.Detach()
        tokenizer = Nothing
        GC.Collect()
    End Sub

    Public Function GetAttributes() As Object Implements EViewsEdx.IDatabase.GetAttributes
        Return Nothing
    End Function

    ''' <summary>
    ''' Decides whether an id names a v2 route-based series rather than a plain series id; the ByVal
    ''' reassignment below does not change the caller's string.
    ''' </summary>
    Public Function IsV2Route(objectId As String) As Boolean
        ' A "!" counts only after the first character (IndexOf > 0), because "!" stands in for "/"
        ' in route ids such as "electricity!retail-sales__...".
        If objectId.IndexOf("!") > 0 Then
            Return True
        Else
            objectId = objectId.ToLower()
            Dim idx As Long = objectId.IndexOf("__")
            ' The prefix before "__" is compared in lower case, so "STEO__abc" gives "steo" and
            ' returns True, while "__abc" (idx 0) returns False.
            If idx > 0 Then
                Dim routeName As String = Strings.Left(objectId, CInt(idx))
                If routeName = "crude-oil-imports" OrElse
                    routeName = "international" OrElse
                    routeName = "steo" OrElse
                    routeName = "seds" OrElse
                    routeName = "total-energy" Then Return True
            End If
            Return False
        End If
    End Function

    ''' <summary>
    ''' Reads one series' attributes, values and ids; in v1 the id goes to the series endpoint and
    ''' in v2 to either the route query or the seriesid endpoint, sorted by period in descending
    ''' order.
    ''' </summary>
    Public Sub ReadObject(ByVal objectId As String, ByVal destFreqInfo As String,
                          ByRef attr As Object, ByRef vals As Object, ByRef ids As Object) _
        Implements EViewsEdx.IDatabase.ReadObject
        Dim url As String = ""
        Dim routeData As New Hashtable
        ' Object ids are uppercased for both the v1 series endpoint and the v2 seriesid endpoint;
        ' route ids keep their case for GetUrlStringFromId.
        If mAPIVersion = ApiVersion.APIv1 Then
            url = "https://" & serverUrl & "/series/?series_id=" & StrConv(objectId, VbStrConv.Uppercase) & "&api_key=" & mAPIKey
        ElseIf mAPIVersion = ApiVersion.APIv2 Then
            If IsV2Route(objectId) Then
                Dim sortString As String = "&sort[0][column]=period&sort[0][direction]=desc"
                ' GetUrlStringFromId also fills routeData with route, freq, datatype and facet
                ' values, which ParseDataResponse receives below.
                url = GetUrlStringFromId(objectId, routeData) & sortString
            Else
                url = "https://" & serverUrl & "/seriesid/" & StrConv(objectId, VbStrConv.Uppercase) & "?api_key=" & mAPIKey & "&sort[0][column]=period&sort[0][direction]=desc"
            End If
        End If

        Dim data As Byte() = Nothing
        If parser.FetchUrl(url, data, True) Then
            If mAPIVersion = ApiVersion.APIv1 Then
                tokenizer.AttachToData(data, "")
                ' ReadWebReply sets lastObjectType and lastErrorMessage; a False result falls
                ' through to the generic "unexpected reply" exception after this block.
                If parser.ReadWebReply() Then
                    If parser.lastObjectType = "series" Then
                        parser.FetchSeriesFromCache(attr, vals, ids)
                        Return
                    ElseIf parser.lastObjectType = "error" And parser.lastErrorMessage.Contains("invalid series_id") Then
                        Throw New COMException("", -2147220491)
                    ElseIf parser.lastObjectType = "error" Then
                        Throw New COMException(parser.lastErrorMessage, -2147219387)
                    Else
                        Throw New COMException("unexpected reply from server", -2147219387)
                    End If
                End If
                Throw New COMException("unexpected reply from server", -2147219387)
            ElseIf mAPIVersion = ApiVersion.APIv2 Then
                ' v2 replies go straight to the parser as bytes, without attaching them to the
                ' tokenizer.
                If Not parser.ParseDataResponse(data, routeData, vals, ids, attr) Then
                    Throw New COMException("No available data.", -2147219387)
                End If
            End If
        Else
            Throw New COMException("unable to fetch series from server", -2147219387)
        End If
    End Sub

    ''' <summary>
    ''' Turns a v2 route id into a data query, e.g.
    ''' "electricity!retail-sales__stateid=CO_sectorid=RES.price.M" gives route
    ''' "electricity/retail-sales", facets stateid=CO and sectorid=RES, data "price" and frequency
    ''' "m". An id without "." returns only the server root URL with the key.
    ''' </summary>
    Private Function GetUrlStringFromId(objectId As String, ByRef attributesFromId As Hashtable) As String
        Dim url As String = "https://" & serverUrl & "?api_key=" & mAPIKey

        If objectId.IndexOf(".") >= 0 Then
            ' The text after "__" must exist and hold at least two dots, because id(1) and the
            ' dtype length below depend on both the first and the last dot.
            Dim id As String() = objectId.Split(New String() {"__"}, StringSplitOptions.RemoveEmptyEntries)
            Dim route As String = id(0)
            route = route.Replace("!", "/")
            route = StrConv(route, VbStrConv.Lowercase)
            attributesFromId.Add("route", route)

            ' Fetches the route's metadata first, because facet names in the id are only matched
            ' against the facet ids listed for that route.
            Dim metaUrl As String = "https://" & mPrefs.ServerURL & "/" & route & "?api_key=" & mPrefs.APIKey
            Dim data As Byte() = Nothing
            Dim rInfo As EiaRouteFilters = Nothing
            If parser.FetchUrl(metaUrl, data, True) Then
                rInfo = parser.ParseRouteInformationResponse(data)
            Else
                Throw New COMException("unable to fetch route information from server", -2147219387)
            End If

            ' route information
            Dim filters As List(Of facetObject) = rInfo.facetList
            Dim freq As String = id(1).Substring(id(1).LastIndexOf(".") + 1)
            freq = StrConv(freq, VbStrConv.Lowercase)
            attributesFromId.Add("freq", freq)
            ' The datatype is the text between the first and last dots of the second part, so
            ' ".price.M" gives "price".
            Dim dtype As String = id(1).Substring(id(1).IndexOf(".") + 1, id(1).LastIndexOf(".") - id(1).IndexOf(".") - 1)
            dtype = StrConv(dtype, VbStrConv.Lowercase)
            attributesFromId.Add("datatype", dtype)

            ' Facets sit before the first dot and are joined by "_", so an underscore inside a
            ' value has to be written as "^"; it is restored below.
            Dim facets As String() = id(1).Substring(0, id(1).IndexOfAny(".")).Split(New String() {"_"}, StringSplitOptions.RemoveEmptyEntries)
            Dim filterString As String = ""
            Dim first As Boolean = True

            For Each f As String In facets
                Dim item As String() = f.Split(New String() {"="}, StringSplitOptions.RemoveEmptyEntries)
                If item.Length > 1 Then item(1) = Replace(item(1), "^", "_")
                Dim filterGroup As String = ""
                ' The first facet id that contains the name, ignoring case, wins; when none
                ' matches, filterGroup stays "" and the query uses empty brackets.
                For Each facet As facetObject In filters
                    If facet.id.IndexOf(item(0), 0, StringComparison.CurrentCultureIgnoreCase) > -1 Then
                        filterGroup = facet.id
                        Exit For
                    End If
                Next
                Dim query As String = ""
                If item.Length > 1 Then
                    ' Hashtable.Add throws when two facets resolve to the same group, including
                    ' two unmatched facets sharing the empty group.
                    attributesFromId.Add(filterGroup, item(1))
                    query = "facets[" & filterGroup & "][]=" & item(1)
                Else
                    attributesFromId.Add(filterGroup, item(0))
                    query = "facets[" & filterGroup & "][]=" & item(0)
                End If
                If Not first Then filterString &= "&"
                first = False
                filterString &= query
            Next

            url = "https://" & serverUrl & "/" & route & "/data?data[]=" & dtype & "&" &
                    filterString & "&frequency=" & freq & "&api_key=" & mAPIKey
        End If

        Return url
    End Function

    ''' <summary>
    ''' Same flow as ReadObject, but it only returns attributes: v1 adds "&amp;num=0" and passes
    ''' Nothing for the values and ids, and v2 calls ParseDataAttributesResponse.
    ''' </summary>
    Public Sub ReadObjectAttributes(ByVal objectId As String, ByVal destFreqInfo As String,
                                    ByRef attr As Object) _
                Implements EViewsEdx.IDatabase.ReadObjectAttributes
        Dim url As String = ""
        Dim routeData As New Hashtable
        If mAPIVersion = ApiVersion.APIv1 Then
            url = "https://" & serverUrl & "/series/?series_id=" & StrConv(objectId, VbStrConv.Uppercase) & "&api_key=" & mAPIKey & "&num=0"

        ElseIf mAPIVersion = ApiVersion.APIv2 Then
            If IsV2Route(objectId) Then
                Dim sortString As String = "&sort[0][column]=period&sort[0][direction]=desc"
                url = GetUrlStringFromId(objectId, routeData) & sortString
            Else
                url = "https://" & serverUrl & "/seriesid/" & StrConv(objectId, VbStrConv.Uppercase) & "?api_key=" & mAPIKey & "&sort[0][column]=period&sort[0][direction]=desc"
            End If
        End If
        Dim data As Byte() = Nothing
        If parser.FetchUrl(url, data, True) Then
            If mAPIVersion = ApiVersion.APIv1 Then
                tokenizer.AttachToData(data, "")
                If parser.ReadWebReply() Then
                    If parser.lastObjectType = "series" Then
                        parser.FetchSeriesFromCache(attr, Nothing, Nothing)
                        Return
                    ElseIf parser.lastObjectType = "error" And parser.lastErrorMessage.Contains("invalid series_id") Then
                        Throw New COMException("", -2147220491)
                    ElseIf parser.lastObjectType = "error" Then
                        Throw New COMException(parser.lastErrorMessage, -2147219387)
                    Else
                        Throw New COMException("unexpected reply from server", -2147219387)
                    End If
                End If
                Throw New COMException("unexpected reply from server", -2147219387)
            ElseIf mAPIVersion = ApiVersion.APIv2 Then
                If Not parser.ParseDataAttributesResponse(data, routeData, attr) Then
                    Throw New COMException("No available data.", -2147219387)
                End If
            End If
        Else
            Throw New COMException("unable to fetch series information from server", -2147219387)
        End If
    End Sub


    Public Sub ReadObjects(ByVal objectIds As Object, ByVal destFreqInfo As Object, ByRef attr As Object,
                           ByRef vals As Object, ByRef ids As Object) Implements EViewsEdx.IDatabase.ReadObjects
    End Sub

    ''' <summary>
    ''' The search expression and attribute names are not consulted; the results are whatever series
    ''' the parser currently holds in its cache.
    ''' </summary>
    Public Sub SearchByAttributes(ByVal searchExpression As String, ByVal attrNames As String) _
                Implements EViewsEdx.IDatabase.SearchByAttributes
        searchEnumerator = parser.GetCachedSeriesEnumerator
    End Sub

    ''' <summary>
    ''' Returns one result per call as five name/value rows; searchEnumerator must already be set by
    ''' a search or a browser selection.
    ''' </summary>
    Public Function SearchNext(ByRef objectId As String, ByRef attr As Object) As Boolean _
                Implements EViewsEdx.IDatabase.SearchNext
        If searchEnumerator.MoveNext() Then
            Dim ds As DictionaryEntry = searchEnumerator.Current
            objectId = ds.Key.ToString()
            Dim details As EiaSeriesInfo = ds.Value
            ' Bounds (4, 1) give five rows of two columns: column 0 holds the attribute name and
            ' column 1 its value.
            attr = New Object(4, 1) {}
            attr(0, 0) = "description"
            attr(0, 1) = details.description
            attr(1, 0) = "freq"
            attr(1, 1) = details.freq
            attr(2, 0) = "start"
            attr(2, 1) = details.startText
            attr(3, 0) = "end"
            attr(3, 1) = details.endText
            attr(4, 0) = "last_update"
            attr(4, 1) = details.lastUpdate
            Return True
        Else
            ' Clearing the enumerator on exhaustion means another search must be prepared before
            ' SearchNext is called again.
            searchEnumerator = Nothing
            Return False
        End If
    End Function

    Public Sub SearchAbort() Implements EViewsEdx.IDatabase.SearchAbort
        searchEnumerator = Nothing
    End Sub

    ''' <summary>
    ''' attrNames sets the columns the host shows; v1 gets the category tree control, and all other
    ''' versions get BrowseControl with the shared preferences.
    ''' </summary>
    Public Function SearchByBrowser(ByVal browserArgs As Object,
                                    ByRef attrNames As String) As Object _
                Implements EViewsEdx.IDatabase.SearchByBrowser
        attrNames = "name,description,freq,last_update"
        If mAPIVersion = ApiVersion.APIv1 Then
            Return New CategoryBrowserControl(Me, browserStartupCategory, False)
        Else
            Return New BrowseControl(Me, mPrefs)
        End If
    End Function

    ''' <summary>
    ''' Turns the ids picked in the v1 browser into the enumerator that SearchNext reads.
    ''' </summary>
    Public Sub PrepareBrowserSelection(ByVal selectedIds As String())
        searchEnumerator = parser.GetSelectedSeriesEnumerator(selectedIds)
    End Sub

    ''' <summary>
    ''' The table's values must be EiaSeriesInfo, because SearchNext casts each value to that type.
    ''' </summary>
    Public Sub PrepareBrowserSelectionV2(selectedSeries As Hashtable)
        searchEnumerator = selectedSeries.GetEnumerator
    End Sub

    Public Sub SetAttributes(ByVal attr As Object) Implements EViewsEdx.IDatabase.SetAttributes
    End Sub

    Public Sub ListObjectAttributes(ByRef attributeList As String, ByVal delim As String,
                                    ByRef scanForCustom As Boolean) _
                Implements EViewsEdx.IDatabase.ListObjectAttributes
    End Sub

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
        Return Nothing
    End Function

    ''' <summary>
    ''' Called by the v1 browser so the next SearchByBrowser opens at the category last viewed.
    ''' </summary>
    Public Sub SaveStartupCategory(ByVal categoryId As Integer) Implements CategoryBrowserControl.ICategorySource.SaveStartupCategory
        browserStartupCategory = categoryId
    End Sub

    ' categoryId < 0 means root category
    Public Function GetCategoryInfo(ByVal categoryId As Integer, ByRef parentId As Integer, ByRef description As String,
                                    ByRef categoryPath As String, ByRef childIds As Integer(),
                                    ByRef childDescriptions As String(), ByRef childSeriesNames As String(),
                                    ByRef childSeriesDescriptions As String()) As Integer _
                Implements CategoryBrowserControl.ICategorySource.GetCategoryInfo, BrowseControl.ICategorySource.GetCategoryInfo
        ' A state of zero or less means the category is not cached yet and has to be fetched;
        ' otherwise only the cached copy is read. The returned id is the one actually resolved, so
        ' a root request reports the root's real id.
        If parser.GetCategoryState(categoryId) <= 0 Then
            ' fetch the category information since we don't have it cached
            Dim url As String = ""
            If (categoryId >= 0) Then
                If mAPIVersion = ApiVersion.APIv1 Then
                    url = "https://" & serverUrl & "/category/?category_id=" & categoryId & "&api_key=" & mAPIKey
                Else
                    ' v2 categories are addressed by path: the "EIA Data Sets/" label is removed
                    ' and the rest is lowercased and appended to the server.
                    Dim path As String = parser.GetCategoryPathIds(categoryId)
                    path = path.Replace("EIA Data Sets/", "")
                    url = "https://" & serverUrl & path.ToLower() & "?api_key=" & mAPIKey
                End If
            Else
                If mAPIVersion = ApiVersion.APIv1 Then
                    url = "https://" & serverUrl & "/category/?api_key=" & mAPIKey
                ElseIf mAPIVersion = ApiVersion.APIv2 Then
                    ' The v2 root is stored under the fixed id 371, so the categoryId < 0 branch
                    ' after parsing does not run for v2.
                    categoryId = 371
                    url = "https://" & serverUrl & "?api_key=" & mAPIKey
                End If
            End If
            Dim data As Byte() = Nothing
            If parser.FetchUrl(url, data, True) Then
                If mAPIVersion = ApiVersion.APIv1 Then
                    tokenizer.AttachToData(data, "")
                    If parser.ReadWebReply() Then
                        ' For v1, a root request learns its id only from the reply, through
                        ' lastCategoryId.
                        If parser.lastObjectType = "category" Then
                            If (categoryId < 0) Then
                                ' we got the root category
                                categoryId = parser.lastCategoryId
                            End If
                            ' else: information is now parsed, we're going to use it
                        ElseIf parser.lastObjectType = "error" Then
                            Throw New COMException(parser.lastErrorMessage, -2147219387)
                        Else
                            Throw New COMException("unexpected reply from server", -2147219387)
                        End If
                    Else
                        Throw New COMException("unexpected reply from server", -2147219387)
                    End If
                ElseIf mAPIVersion = ApiVersion.APIv2 Then
                    parser.ParseDatasetsResponse(data, categoryId)

                    If (categoryId < 0) Then
                        ' we got the root category
                        categoryId = parser.lastCategoryId
                    End If
                    ' else: information is now parsed, we're going to use it
                End If
            Else
                Throw New COMException("unable to fetch category information from server", -2147219387)
            End If
        End If
        parser.GetCategoryInfo(categoryId, parentId, description, categoryPath, childIds,
                               childDescriptions, childSeriesNames, childSeriesDescriptions)
        Return categoryId
    End Function

    ''' <summary>
    ''' Downloads the bulk file for a category. It looks the file up in the bulk manifest, then
    ''' shows a modal download dialog; if the fetch fails or the manifest has no entry, nothing
    ''' happens.
    ''' </summary>
    Public Sub DownloadCategoryContent(ByVal id As Integer) Implements CategoryBrowserControl.ICategorySource.DownloadCategoryContent, BrowseControl.ICategorySource.DownloadCategoryContent

        Dim url As String = "https://" & serverUrl & "/bulk/manifest.txt"
        Dim manifest As Byte() = Nothing
        If parser.FetchUrl(url, manifest, False) Then
            tokenizer.AttachToData(manifest, "")
            Dim file As String = Nothing
            Dim fileModified As DateTime
            If parser.ReadManifest(id, file, fileModified) Then
                Dim assetUrl As String = file & "?&api_key=" & mAPIKey
                ' Mid is 1-based, so nameEnd + 2 starts just after the last "/": "a/b/PET.zip"
                ' gives "PET.zip" as the local name.
                Dim nameEnd = file.LastIndexOf("/"c)
                If nameEnd >= 0 Then
                    file = Mid(file, nameEnd + 2)
                End If
                Dim downloader As New DownloadDialog(assetUrl, file, fileModified)
                downloader.ShowDialog()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Keyword search in pages of 16. The keywords are escaped and quoted, while the search term is
    ''' inserted as given; on a failed fetch the ByRef outputs are left unchanged.
    ''' </summary>
    Public Sub SearchBy(vSearchTerm As String, vKeywords As String, ByVal pageNumber As Integer,
                        ByRef pageCount As Integer, ByRef seriesObjects As Hashtable, ByRef totalResults As Integer) _
                Implements BrowseControl.ICategorySource.SearchBy
        Dim rowsPerPage As Integer = 16
        Dim url As String = "https://" & serverUrl & "/search/?search_term=" & vSearchTerm & "&search_value=""" & Uri.EscapeDataString(vKeywords) & """&rows_per_page=" & rowsPerPage & "&page_num=" & pageNumber & "&api_key=" & mAPIKey

        Dim data As Byte() = Nothing
        If parser.FetchUrl(url, data, True) Then
            seriesObjects = parser.ParseSeriesByKeywordSearch(data, rowsPerPage, pageCount, totalResults)
        End If
    End Sub

    Public Function GetApiKeyFromSourceDb() As String _
    Implements BrowseControl.ICategorySource.GetApiKeyFromSourceDb
        Return mAPIKey
    End Function

End Class

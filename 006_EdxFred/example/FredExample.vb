' Example: parses FRED reply files with FredParser over EViewsEdx.JsonReader and prints what it read.
' Usage: FredExample.exe kind[:parent]=file ...   kinds: series observations categories children sources releases tags error
Imports EdxFred
Imports EViewsEdx

Module FredExample

    ''' <summary>
    ''' Reads each "kind[:parent]=file" argument in order into one parser. Categories gathered from
    ''' every file are printed as a tree at the end. Returns 2 without arguments, otherwise 0, even
    ''' when some replies were not understood.
    ''' </summary>
    Function Main(ByVal args() As String) As Integer
        If args.Length = 0 Then
            Console.WriteLine("usage: FredExample.exe kind[:parent]=file ...  (series observations categories children sources releases tags error)")
            Return 2
        End If
        Dim reader As New JsonReader
        Dim parser As New FredParser(reader)
        ' Category 0, named "Categories", is registered before any file is read.
        parser.AddCategory(0, "Categories")
        For Each arg As String In args
            ' Example: "categories:0=cat.json" gives eq 12, kind "categories:0", then parent 0 and
            ' kind "categories"; path is Mid from position 14, "cat.json", because Mid counts from
            ' 1.
            Dim eq As Integer = arg.IndexOf("="c)
            Dim kind As String = Left(arg, eq)
            ' -1 when the kind carries no ":parent" part.
            Dim parent As Integer = -1
            If kind.Contains(":") Then
                parent = CInt(Mid(kind, kind.IndexOf(":"c) + 2))
                kind = Left(kind, kind.IndexOf(":"c))
            End If
            Dim path As String = Mid(arg, eq + 2)
            Console.WriteLine("== " & kind & " " & path)
            reader.AttachToFile(path, "")
            Dim ok As Boolean = True
            ' Filled by the categories, sources and releases readers with the ids they read;
            ' printed after the Try block, so it still prints when a reader throws.
            Dim ids As New ArrayList
            Try
                Select Case kind
                    Case "series"
                        ok = parser.ReadSeriesAttributesReply()
                        If ok Then
                            Dim attr As Object = Nothing
                            parser.ReadSeriesAttributesFromCache(attr)
                            ' attr comes back as a two-column array of name and value rows.
                            For k As Integer = 0 To attr.GetUpperBound(0)
                                Console.WriteLine("  " & attr(k, 0) & " = " & attr(k, 1))
                            Next
                        End If
                    Case "observations"
                        ok = parser.ReadSeriesObservationsReply()
                        If ok Then
                            Dim attr As Object = Nothing, vals As Object = Nothing, obsIds As Object = Nothing
                            parser.ReadSeriesFromCache(attr, vals, obsIds)
                            For k As Integer = 0 To vals.Length - 1
                                Console.WriteLine("  " & obsIds(k) & "  " & CDbl(vals(k)).ToString(Globalization.CultureInfo.InvariantCulture))
                            Next
                        End If
                    Case "categories"
                        ok = parser.ReadCategoriesReply(parent, ids)
                    Case "children"
                        ' The parent's child series are cleared before the reply is read, and its
                        ' state is set only when the reply was understood.
                        parser.ClearChildSeries(parent)
                        ok = parser.ReadChildSeriesReply(parent)
                        If ok Then parser.SetCategoryState(parent)
                    Case "sources"
                        ok = parser.ReadSourcesReply(parent, ids)
                    Case "releases"
                        ok = parser.ReadReleasesReply(parent, ids)
                    Case "tags"
                        Dim n As Integer
                        ok = parser.ReadTagsReply(n)
                        If ok Then
                            For Each group As String In FredParser.GetTagGroups()
                                Dim more As Boolean
                                Dim items() As String = FredParser.TagGroupContents(group, 10, more, Nothing)
                                If items.Length > 0 Then Console.WriteLine("  " & group & ": " & String.Join(", ", items))
                            Next
                        End If
                    Case "error"
                        Dim code As Integer = 0, message As String = Nothing
                        ok = parser.ReadErrorReply(code, message)
                        If ok Then Console.WriteLine("  FRED error " & code & ": " & message)
                    Case Else
                        Console.WriteLine("  unknown kind " & kind)
                End Select
            Catch ex As Exception
                Console.WriteLine("  " & ex.GetType().Name & ": " & ex.Message)
            End Try
            For Each id As Integer In ids
                Dim p As Integer
                Dim d As String = parser.GetCategoryDescription(id, p)
                Console.WriteLine("  " & id & " " & d & "  parent " & p & "  " & parser.GetCategoryLink(id))
            Next
            If Not ok Then Console.WriteLine("  reply not understood")
            ' Detached so the next argument can attach to its own file.
            reader.Detach()
        Next
        Console.WriteLine("== category tree")
        PrintCategory(parser, parser.GetRootCategory(), "  ")
        Return 0
    End Function

    ''' <summary>
    ''' Depth-first, each level indented two more spaces than its parent; an id GetCategoryInfo does
    ''' not know prints nothing below it.
    ''' </summary>
    Sub PrintCategory(ByVal parser As FredParser, ByVal id As Integer, ByVal indent As String)
        Dim parentId As Integer, description As String = Nothing, path As String = Nothing
        Dim childIds() As Integer = Nothing, childDescriptions() As String = Nothing
        Dim seriesNames() As String = Nothing, seriesDescriptions() As String = Nothing
        If Not parser.GetCategoryInfo(id, parentId, description, path, childIds, childDescriptions, seriesNames, seriesDescriptions) Then Return
        Console.WriteLine(indent & id & " " & description & "   [" & path & "]")
        For k As Integer = 0 To seriesNames.Length - 1
            Console.WriteLine(indent & "  - " & seriesNames(k) & ": " & seriesDescriptions(k))
        Next
        For Each child As Integer In childIds
            PrintCategory(parser, child, indent & "  ")
        Next
    End Sub

End Module

''' <summary>
''' A process-wide cache of downloaded text is kept in a shared Hashtable keyed by URL. Each entry
''' holds the content, its content type and the time it was added. GetContent treats entries 30 or
''' more minutes old as gone and removes them. GetContentType returns the stored type without
''' checking age. Adding a URL again replaces its entry and restarts its clock.
''' </summary>
Public Class clsDownloadCache

    Private Structure CacheItem
        Dim lastdownloaded As Date
        Dim contenttype As String
        Dim contents As String
    End Structure

    Private Shared mhtList As Hashtable = New Hashtable

    Public Shared Sub AddFile(vsURL As String, vsContent As String, vsContentType As String)

        ' An existing entry is removed first because Hashtable.Add throws on a duplicate key.
        If mhtList.ContainsKey(vsURL) Then
            mhtList.Remove(vsURL)
        End If
        Dim loItem As CacheItem = Nothing
        loItem.contents = vsContent
        loItem.lastdownloaded = Now
        loItem.contenttype = vsContentType
        mhtList.Add(vsURL, loItem)

    End Sub


    ''' <summary>
    ''' Retrieve file from cache, if it's still cached.
    ''' </summary>
    ''' <param name="vsURL"></param>
    ''' <param name="rsContent"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetContent(vsURL As String, ByRef rsContent As String) As Boolean

        If Not mhtList.ContainsKey(vsURL) Then
            Return False
        End If

        Dim loItem = CType(mhtList(vsURL), CacheItem)
        ' An entry added at 10:00 is still returned at 10:29, but at 10:30 it is dropped and False
        ' is returned.
        If DateDiff(DateInterval.Minute, loItem.lastdownloaded, Now) >= 30 Then
            mhtList.Remove(vsURL)
            Return False
        End If

        rsContent = loItem.contents
        Return True

    End Function

    ''' <summary>
    ''' This returns the type even for an expired entry that GetContent has not yet removed, and
    ''' Nothing for an unknown URL.
    ''' </summary>
    Public Shared Function GetContentType(vsURL As String) As String

        If Not mhtList.ContainsKey(vsURL) Then
            Return Nothing
        End If

        Dim loItem = CType(mhtList(vsURL), CacheItem)
        Return loItem.contenttype

    End Function

End Class

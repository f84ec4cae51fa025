''' <summary>
''' Plain data holders for reading an EIA bulk file. Series and category records keep a location and
''' a parent index, both -1 by default until filled. Route descriptors, frequencies, facets and data
''' filters are grouped into the EiaRouteFilters lists. FileDatabase.SearchNext copies an
''' EiaSeriesInfo's description, freq, start, end and last update text into search results.
''' </summary>
Public Class EiaSeriesInfo
    Public location As Long = -1
    Public parent As Integer = -1
    Public description As String
    Public freq As String
    Public startText As String
    Public endText As String
    Public lastUpdate As Date
End Class

Public Class EiaCategoryInfo
    Public location As Long = -1
    Public parent As Integer = -1
    Public id As String = ""
    Public description As String
    Public notes As String
End Class

Public Class frequencyObject
    Public id As String = ""
    Public description As String = ""
    Public query As String = ""
    Public format As String = ""
End Class

Public Class facetObject
    Public id As String = ""
    Public description As String = ""
End Class

Public Class facetItem
    Public id As String = ""
    Public name As String = ""
    Public aliasName As String = ""
End Class


Public Class dataObject
    Public id As String = ""
    Public description As String = ""
End Class

''' <summary>
''' Each list starts empty rather than Nothing, so callers can add items straight away.
''' </summary>
Public Class EiaRouteFilters
    Public frequencyList As New List(Of frequencyObject)
    Public facetList As New List(Of facetObject)
    Public dataFiltersList As New List(Of KeyValuePair(Of String, String))
End Class

Public Class EiaRouteInfo
    Public id As String = ""
    Public name As String = ""
    Public description As String = ""
End Class

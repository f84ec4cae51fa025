''' <summary>
''' location and parent stay -1 until they are assigned.
''' </summary>
Public Class FredSeriesInfo
    Public location As Long = -1
    Public parent As Integer = -1
    Public description As String
    Public freq As String
    Public startText As String
    Public endText As String
    Public lastUpdate As Date
    Public freqShort As String
    Public saShort As String
    Public unitsShort As String
End Class

''' <summary>
''' Categories, sources and releases share this type; location and parent stay -1 until they are assigned.
''' </summary>
Public Class FredCategoryInfo
    Public location As Integer = -1
    Public parent As Integer = -1
    Public description As String
    Public link As String
End Class

Public Class FredTagGroupInfo
    Public tagGroupId As String
    Public name As String
    Public tagSortField As String
    Public includeTagInAddFilter As Boolean

    Sub New(ByVal tagGroupId As String, ByVal name As String, ByVal tagSortField As String, ByVal includeTagInAddFilter As Boolean)
        Me.tagGroupId = tagGroupId
        Me.name = name
        Me.tagSortField = tagSortField
        Me.includeTagInAddFilter = includeTagInAddFilter
    End Sub
End Class

''' <summary>
''' parent is the id of the tag's group; location stays -1 until it is assigned.
''' </summary>
Public Class FredTagInfo
    Public parent As String
    Public description As String
    Public location As Integer = -1
    Public popularity As Double
    Public seriesCount As Integer
End Class

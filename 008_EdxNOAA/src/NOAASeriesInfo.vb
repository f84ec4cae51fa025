''' <summary>
''' Holds series data
''' </summary>
Public Class NOAASeriesInfo
    Public seriesId As String
    Public seriesDescr As String
    Public seriesName As String
    Public seriesFreq As String
    ''' <summary>
    ''' Start and end bounds are stored as plain strings; nothing in this class parses them.
    ''' </summary>
    Public startText As String
    Public endText As String
    Public serverUrl As String
End Class

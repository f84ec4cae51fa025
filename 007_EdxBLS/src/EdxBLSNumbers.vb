''' <summary>
''' Holds the fields of a series query: series IDs are added after construction, the catalog flag is
''' always on, and the year range is derived from the end year; the second class only stores text
''' describing one series.
''' </summary>
Public Class jsondataRequest
    Public Property seriesid As List(Of String)
    Public Property registrationkey As String
    Public Property catalog As Boolean
    Public Property startyear As String
    Public Property endyear As String
    Public Const totalYearsOfData As Integer = 20

    Sub New(regKey As String, endyr As String)
        seriesid = New List(Of String)
        registrationkey = regKey
        catalog = True
        endyear = endyr
        ' The span is 20 years inclusive, so an endyr of "2023" gives 2023 - 20 + 1 = "2004"; a
        ' non-numeric endyr makes CDbl throw.
        startyear = CInt(CDbl(endyr) - totalYearsOfData + 1).ToString()
    End Sub
End Class
Public Class BLSSeriesInfo
    Public seriesId As String
    Public seriesDescr As String
    Public seriesName As String
    Public seriesFreq As String
    Public startText As String
    Public endText As String
    Private serverUrl As String
End Class

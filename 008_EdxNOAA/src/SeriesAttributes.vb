''' <summary>
''' One series picked in the station × data type table, keyed in frmSelectFilter.seriesSelected by
''' its id. The texts are for display; datasetId and seriesId are what the database reads.
''' </summary>
Public Class SeriesAttributes
    Public Dataset As String
    Public Station As String
    Public Location As String
    Public DataType As String
    Public DateStart As String
    Public DateEnd As String
    Public datasetId As String
    Public seriesId As String
End Class

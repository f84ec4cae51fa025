' Information about NOAA specific series
Public Class NOAAObjectIdentifier
    ''' <summary>
    ''' All fields are strings and stay Nothing until assigned; times are text.
    ''' </summary>
    Public stationID As String
    Public locationID As String
    Public datatypeID As String
    Public datasetID As String
    Public fromTime As String
    Public toTime As String
End Class

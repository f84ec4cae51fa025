Public Class jsondataRequest

    'Mandatory
    Public Property seriesid As List(Of String)
    'Optiona but mandatory
    Public Property registrationkey As String        'This key is specific to your account
    Public Property catalog As Boolean   'Flags whether or not the time series objects is included in the output.
    Public Property startyear As String
    Public Property endyear As String

    Public Const totalYearsOfData As Integer = 20 'how many years will result in one response (and counts towards daily limit)

    Public Sub New(regKey As String)
        ' Starts with an empty series list so ids can be added at once; catalog defaults to True.
        Me.seriesid = New List(Of String)
        Me.registrationkey = regKey
        Me.catalog = True
    End Sub

End Class

''' <summary>
''' Settings the browser views share with the database that created them: the server (host and
''' path, without scheme), the API key and the database's parser.
''' </summary>
Public Class EiaPrefs
    Public ServerURL As String = ""
    Public APIKey As String = ""
    Public parser As EiaParser
End Class

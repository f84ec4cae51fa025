Imports System.Runtime.InteropServices

''' <summary>
''' The APIv2 start: ServerDatabaseManager in all but OpenDb, whose database reads through APIv2 and
''' browses with BrowseControl.
''' </summary>
<ProgId("EdxEia.ServerDatabaseManagerV2")>
<ClassInterface(ClassInterfaceType.None)>
Public Class ServerDatabaseManagerV2
    Inherits ServerDatabaseManager
    Implements EViewsEdx.IDatabaseManager

    Public Shadows Function OpenDb(ByVal databaseId As String,
           ByVal oc_mode As EViewsEdx.OpenCreateMode, ByVal rw_mode As EViewsEdx.ReadWriteMode,
           ByVal server As String, ByVal username As String, ByVal password As String) As EViewsEdx.IDatabase _
           Implements EViewsEdx.IDatabaseManager.OpenDb
        ' The base refuses an empty key; the version is shared by every ServerDatabase.
        Dim db As EViewsEdx.IDatabase = MyBase.OpenDb(databaseId, oc_mode, rw_mode, server, username, password)
        ServerDatabase.mAPIVersion = ApiVersion.APIv2
        Return db
    End Function
End Class

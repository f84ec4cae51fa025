' Registers the EIA bulk-file extension with EViews as a COM object and opens files for it.
' GetAttributes checks the client's product, version and build, then returns a settings string.
' That string marks the format read-only and not creatable, with eia and txt extensions and all,
' attribute and browser searches. OpenDb checks that the file exists and returns a FileDatabase,
' which does all the reading. ProposeName reshapes series names for workfiles and databases; the
' other management calls decline with False or Nothing.
Imports EViewsEdx.OpenCreateMode
Imports EViewsEdx.ReadWriteMode
Imports EViewsEdx.DbFormat

<Runtime.InteropServices.ProgId(FileDatabaseManager.myProgId), _
 Runtime.InteropServices.ClassInterface(Runtime.InteropServices.ClassInterfaceType.None), _
 Runtime.InteropServices.ComVisible(True)> _
Public Class FileDatabaseManager
    Implements EViewsEdx.IDatabaseManager

    ''' <summary>
    ''' The ProgId attribute takes this constant, so COM clients create the manager by this name.
    ''' </summary>
    Public Const myProgId As String = "EdxEia.FileDatabaseManager"

    Public Sub Close() Implements EViewsEdx.IDatabaseManager.Close
        ' we don't need to do anything here
    End Sub

    Public Function GetAttributes(ByVal clientInfo As String) As Object Implements EViewsEdx.IDatabaseManager.GetAttributes
        Dim product As String = Nothing, major As Double, buildDate As Date
        Dim preferences As Hashtable = Nothing
        ' ParseClientInfo fills all four outputs from clientInfo; product and preferences start as
        ' Nothing.
        ServerDatabaseManager.ParseClientInfo(product, major, buildDate, preferences, clientInfo)

        ' check requirements
        If (product <> "EViews") Or (major < 8) Then
            ' Reached when the product is not EViews or the major version is below 8. The message
            ' box comes before the COMException so the user sees why loading stops.
            MsgBox("The EIA Database Extension requires version 8.1 of EViews.", MsgBoxStyle.Information)
            Throw New Runtime.InteropServices.COMException("Unable to initialize the EIA Database Extension", -2147219389)
        End If
        ' An older build is refused the same way, even after the version check has passed.
        If (buildDate < CDate("2014-09-15")) Then
            MsgBox("The EIA Database Extension requires a newer build of EViews. Please use Help/EViews Update from your EViews menus to update to the latest build.", MsgBoxStyle.Information)
            Throw New Runtime.InteropServices.COMException("Unable to initialize the EIA Database Extension", -2147219389)
        End If

        ' Comma-separated key=value settings and bare flags. The extlist value separates
        ' extensions with "|", and search lists its modes the same way.
        Return ("name=EIA, description=EIA Bulk File - U.S. Energy Information Administration, " & _
                "type=eiabulk, nocreate, readonly, copyright, ext = EIA,extlist = eia|txt,search=all|attr|browser, searchattr=name,dotnet=46")
    End Function

    Public Function OpenDb(ByVal databaseId As String, ByVal oc_mode As EViewsEdx.OpenCreateMode, ByVal rw_mode As EViewsEdx.ReadWriteMode, ByVal server As String, ByVal username As String, ByVal password As String) As EViewsEdx.IDatabase Implements EViewsEdx.IDatabaseManager.OpenDb
        ' The file must exist first, because the FileDatabase constructor attaches to the file and
        ' scans it at once.
        If (Not IO.File.Exists(databaseId)) Then
            Throw New IO.FileNotFoundException("Invalid file path: " & databaseId)
        End If

        Return New FileDatabase(databaseId)
    End Function

    Public Function ConfigurePreferences(ByVal server As String, ByVal username As String, ByVal password As String, ByRef prefs As String) As Boolean Implements EViewsEdx.IDatabaseManager.ConfigurePreferences
        Return False ' we don't have a preferences dialog
    End Function

    Public Sub SetPreferences(ByVal prefs As String) Implements EViewsEdx.IDatabaseManager.SetPreferences
        ' no need to add code here since we have no preference dialog
    End Sub

    Public Function GetDatabaseIds(ByVal server As String, ByVal username As String, ByVal password As String) As Object Implements EViewsEdx.IDatabaseManager.GetDatabaseIds
        Return Nothing ' we don't have an active database
    End Function

    Public Function RenameDb(ByVal srcDatabaseId As String, ByVal destDatabaseId As String, ByVal server As String, ByVal username As String, ByVal password As String) As Boolean Implements EViewsEdx.IDatabaseManager.RenameDb
        Return False ' we're not writable
    End Function

    Public Function CopyDb(ByVal srcDatabaseId As String, ByVal destDatabaseId As String, ByVal server As String, ByVal username As String, ByVal password As String, ByVal overwrite As Boolean) As Boolean Implements EViewsEdx.IDatabaseManager.CopyDb
        Return False ' we're not writable
    End Function

    Public Function DeleteDb(ByVal databaseId As String, ByVal server As String, ByVal username As String, ByVal password As String) As Boolean Implements EViewsEdx.IDatabaseManager.DeleteDb
        Return False ' we're not writable
    End Function

    Public Function ProposeName(ByRef objectId As String, ByVal destFormat As EViewsEdx.DbFormat, ByVal destFreqInfo As String) As Boolean Implements EViewsEdx.IDatabaseManager.ProposeName
        ' Only the text before the first space of destFreqInfo counts as the frequency. For
        ' example, with "M 1990" the frequency is "M", so "ELEC.GEN.M" becomes "ELEC.GEN" and then
        ' "ELEC_GEN". Each hyphen becomes "$". Other formats leave the id as it was.
        If (destFormat = EViewsEdx.DbFormat.EViewsWorkfile) Or (destFormat = EViewsEdx.DbFormat.EViewsDatabase) Then
            ' get medium frequency
            Dim freqOnly As String = Split(destFreqInfo, " ")(0)

            ' strip out frequency info
            If (objectId.EndsWith("." & freqOnly)) Then
                ' Removes the frequency plus its dot. For "ELEC.GEN.M" that is 10 - 1 - 1 = 8
                ' characters kept.
                objectId = Left(objectId, Len(objectId) - Len(freqOnly) - 1)
            End If

            ' convert invalid characters
            objectId = objectId.Replace("."c, "_"c)
            objectId = objectId.Replace("-"c, "$"c)
            ' False is returned even when the id was changed above.
            Return False ' didn't change to an approved name
        Else
            Return False
        End If
    End Function

    Public Sub AdjustSearchNamePattern(ByRef objectIdPattern As String) Implements EViewsEdx.IDatabaseManager.AdjustSearchNamePattern
    End Sub

End Class

Imports System.Reflection
Imports System.Runtime.InteropServices

Module Helpers
    Public ReadOnly Property SamplePath As String
        Get
            ' The sample file sits beside the test assembly. CodeBase is a URI, so LocalPath turns
            ' it into a file path.
            Return IO.Path.Combine(IO.Path.GetDirectoryName(New Uri(GetType(Helpers).Assembly.CodeBase).LocalPath), "eia_sample.txt")
        End Get
    End Property

    Public Function Open(ByVal path As String) As IDatabase
        ' Every file test opens read-only, with empty values for the remaining arguments.
        Return New EdxEia.FileDatabaseManager().OpenDb(path, OpenCreateMode.FileOpen, ReadWriteMode.FileReadOnly, "", "", "")
    End Function

    ''' <summary>Writes a bulk file of the given lines and returns its path.</summary>
    Public Function BulkFile(ParamArray lines() As String) As String
        ' GetTempFileName creates an empty file, and WriteAllLines replaces its contents with one
        ' bulk record per line.
        Dim path As String = IO.Path.GetTempFileName()
        IO.File.WriteAllLines(path, lines)
        Return path
    End Function

    Public Function AttrValue(ByVal attr As Object, ByVal name As String) As Object
        ' attr is a two-column array of names in column 0 and values in column 1. The first
        ' matching row wins, and Nothing is returned when none matches.
        For i As Integer = 0 To attr.GetUpperBound(0)
            If attr(i, 0) = name Then Return attr(i, 1)
        Next
        Return Nothing
    End Function

    Public Function Description(ByVal db As IDatabase) As String
        ' The database description is row 0, column 1 of its attributes.
        Return db.GetAttributes()(0, 1)
    End Function

    ''' <summary>Runs the action while a timer closes every modal dialog it opens; returns the action's exception.</summary>
    Public Function RunClosingDialogs(ByVal action As Action, ByVal dialogs As List(Of String)) As Exception
        ' Ticks arrive every 200 ms on the UI thread. While action blocks in a modal dialog, that
        ' dialog's own message loop keeps delivering them.
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal).ToList()
                                       ' Message boxes are read through a private field named
                                       ' msgbox_text. Other dialogs are recorded by their title.
                                       Dim fld = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                       dialogs.Add(If(fld IsNot Nothing, CStr(fld.GetValue(f)), f.Text))
                                       f.Close()
                                   Next
                               End Sub
        timer.Start()
        Try
            action()
            Return Nothing
        Catch ex As Exception
            Return ex
        Finally
            ' Stopped on both the success and failure paths, so it cannot close dialogs opened by
            ' a later test.
            timer.Stop()
        End Try
    End Function
End Module

''' <summary>
''' This module holds a helper that pluralizes location category names, and converters that turn
''' loosely typed values into String or Integer. For the converters, Nothing, DBNull and any failed
''' conversion all give "" or 0 instead of throwing.
''' </summary>
Public Module clsUtil

    ''' <summary>
    ''' Matching ignores case, but the fallback appends "s" to the text as given, so "State" becomes
    ''' "States"; with no declared return type the result is an Object.
    ''' </summary>
    Function MakePluralLocationCategoryName(ByVal vsName As String)
        Select Case LCase(vsName)
            Case "city"
                Return "Cities"
            Case "country"
                Return "Countries"
            Case "county"
                Return "Counties"
            Case "us territory"
                Return "US Territories"
            Case Else
                Return vsName + "s"
        End Select
    End Function

    Public Function myCStr(vObj As Object) As String
        If vObj Is Nothing Then
            Return ""
        Else
            If vObj Is DBNull.Value Then
                Return ""
            End If
        End If
        Try
            ' CType converts through the VB rules, so a boxed 5 becomes "5"; anything that cannot
            ' convert yields "".
            Return CType(vObj, String)
        Catch ex As Exception
            Return ""
        End Try
    End Function


    Public Function myCInt(vObj As Object) As Integer
        If vObj Is Nothing Then
            Return 0
        Else
            If vObj Is DBNull.Value Then
                Return 0
            End If
        End If
        Try
            ' A numeric string such as "12" becomes 12, while "abc" throws InvalidCastException
            ' and yields 0.
            Return CType(vObj, Integer)
        Catch ex As Exception
            Return 0
        End Try

    End Function
End Module

' Example: builds the BLS data request for a registration key and an end year, with any series ids after them.
' Usage: BlsExample.exe key endYear [seriesId ...]
Imports EdxBLS

Module BlsExample

    Function Main(ByVal args() As String) As Integer
        If args.Length < 2 Then
            Console.WriteLine("usage: BlsExample.exe key endYear [seriesId ...]")
            Return 2
        End If
        Try
            Dim req As New jsondataRequest(args(0), args(1))
            For k As Integer = 2 To args.Length - 1
                req.seriesid.Add(args(k))
            Next
            Console.WriteLine("registrationkey: " & req.registrationkey)
            Console.WriteLine("startyear: " & req.startyear & "  endyear: " & req.endyear & "  (" & jsondataRequest.totalYearsOfData & " years)")
            Console.WriteLine("catalog: " & req.catalog)
            Console.WriteLine("seriesid: " & String.Join(", ", req.seriesid))
            Return 0
        Catch ex As Exception
            Console.WriteLine("request not built: " & ex.GetType().Name & ": " & ex.Message)
            Return 1
        End Try
    End Function

End Module

''' <summary>
''' What the pickers need from a job once its progress dialog has closed.
''' </summary>
Public Interface IJob
    Function GetErrorMsg() As String
End Interface

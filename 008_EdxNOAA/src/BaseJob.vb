Imports System.Threading

''' <summary>
''' A job that FrmJobProgress runs on a background thread. The events only carry progress to the
''' dialog; each job sets msErrorMsg for the caller to read after the dialog closes.
''' </summary>
Public Class BaseJob
    Implements IJob

    Public Event UpdateProgress()
    Public Event ResetProgress(ByVal viWorkUnits As Integer)
    Public Event JobCompleted()
    Public Event ChangeProgressText(ByVal vsText As String)

    Protected msErrorMsg As String = ""
    Protected mbCancelled As Boolean = False
    Protected cancellationToken As CancellationToken
    Private msTitle As String
    Private mCancellationSource As New CancellationTokenSource

    Public Sub New(ByVal vsTitle As String)
        msTitle = vsTitle
        cancellationToken = mCancellationSource.Token
    End Sub

    Public Function GetTitle() As String
        Return msTitle
    End Function

    Public Function GetErrorMsg() As String Implements IJob.GetErrorMsg
        Return msErrorMsg
    End Function

    Public Overridable Sub DownloadTask(ByVal data As Object)
        RaiseJobCompleted()
    End Sub

    Public Overridable Function GetWorkUnits() As Integer
        Return 1
    End Function

    Public Sub CancelOperation()
        mbCancelled = True
        mCancellationSource.Cancel()
    End Sub

    Protected Sub RaiseUpdateProgress()
        RaiseEvent UpdateProgress()
    End Sub

    Protected Sub RaiseResetProgress(ByVal viWorkUnits As Integer)
        RaiseEvent ResetProgress(viWorkUnits)
    End Sub

    Protected Sub RaiseJobCompleted()
        RaiseEvent JobCompleted()
    End Sub

    Protected Sub RaiseChangeProgressText(ByVal vsText As String)
        RaiseEvent ChangeProgressText(vsText)
    End Sub

End Class

' Fetches one URL through NOAADownloader on a background thread while a modal wait dialog animates
' trailing dots in its label. The constructor stores the URL and registration key in a
' DownloadInputData and creates the cancellation token. Load starts the worker thread and a 400 ms
' timer. The timer waits until the worker has set its started flag under the shared lock, then
' ends the dialog with No if an error message was set or OK otherwise. The caller then reads the
' content, content type and error through the getter functions.
Imports System.Threading
Public Class frmWait
    Private miDotCnt As Integer = 0
    Private mdLastEvent As DateTime
    Public mbCancelled As Boolean
    Private msMsg As String = ""
    Private msURL As String = ""
    Private msErrorMsg As String = ""
    Private msContentType As String = ""
    Private mThrd As Thread
    Private msContents As String = ""
    Private mStatusCode As Net.HttpStatusCode = Net.HttpStatusCode.MultipleChoices
    Private mbDownloadTaskStarted As Boolean = False
    Private mObj As New Object

    Private cancellationTokenSource As CancellationTokenSource
    Private cancellationToken As CancellationToken
    Private downloadData As New DownloadInputData()


    Public Sub New(ByVal vsMsg As String, vsURL As String, registrationKey As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        miDotCnt = 0
        ' A date long in the past makes the first timer tick pass the one-second check at once.
        mdLastEvent = #1/1/1999#
        mbCancelled = False
        msMsg = "Getting " + vsMsg
        downloadData.surl = vsURL
        downloadData.vRegKey = registrationKey

        cancellationTokenSource = New CancellationTokenSource()
        cancellationToken = cancellationTokenSource.Token
    End Sub
    Public Function GetErrorMsg() As String
        GetErrorMsg = msErrorMsg
    End Function

    Public Function GetContentType() As String
        GetContentType = msContentType
    End Function
    Public Function GetContent() As String
        GetContent = msContents
    End Function
    Public Function GetResponseCode() As Net.HttpStatusCode
        GetResponseCode = mStatusCode
    End Function
    Private Sub frmWait_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Cursor = Cursors.WaitCursor
        If msMsg.Length > 0 Then
            Label1.Text = msMsg
        End If
        mbDownloadTaskStarted = False
        mThrd = New Thread(AddressOf DownloadTask)
        mThrd.IsBackground = True
        mThrd.Start(downloadData)
        TimerProgress.Interval = 400
        TimerProgress.Enabled = True
    End Sub
    Public Sub DownloadTask(data As Object)
        ' The flag is set under the same lock the timer reads it with, so the timer judges IsAlive
        ' only after the worker has actually begun.
        SyncLock mObj
            mbDownloadTaskStarted = True
        End SyncLock
        Dim downloadData As DownloadInputData = CType(data, DownloadInputData)
        Dim url As String = downloadData.surl
        ' This sets TLS 1.2 for the whole process before the request is made.
        Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
        ' The content and error fields are written without a lock, and the timer reads them only
        ' after the thread has ended.
        msContents = NOAADownloader.DownloadData(url, downloadData.vRegKey, cancellationToken, msErrorMsg)
        msContentType = clsDownloadCache.GetContentType(url)
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        TimerProgress.Enabled = False
        cmdCancel.Enabled = False
        mbCancelled = True
        Label1.Text = "Cancelling..."
        ' The token is signalled and the thread aborted only while the download is still running,
        ' and the dialog is cancelled in either case.
        If mThrd.IsAlive Then
            cancellationTokenSource.Cancel()
            mThrd.Abort()
        End If
        DialogResult = DialogResult.Cancel
        Me.Hide()
    End Sub

    Private Sub TimerProgress_Tick(sender As Object, e As EventArgs) Handles TimerProgress.Tick

        SyncLock mObj
            If mbDownloadTaskStarted = False Then
                Exit Sub
            End If
        End SyncLock
        ' When the form is shown modally, setting DialogResult closes it; the timer is disabled
        ' only on the error path.
        If mThrd.IsAlive = False Then
            If msErrorMsg.Length > 0 Then
                DialogResult = DialogResult.No
                TimerProgress.Enabled = False
            Else
                DialogResult = DialogResult.OK
            End If
            Exit Sub
        End If
        If mbCancelled = False Then
            ' The dots change at most once per second, even though the timer ticks every 400 ms.
            If DateDiff(DateInterval.Second, mdLastEvent, Now) < 1 Then
                Exit Sub
            End If
            mdLastEvent = Now
            miDotCnt += 1
            ' The count cycles 1, 2, 3, so after 3 it becomes 4 and is reset to 1, giving one dot.
            If miDotCnt = 4 Then
                miDotCnt = 1

            End If
            Dim vs As String = Label1.Text
            ' Any existing dots are removed first and then miDotCnt dots are added, so "Getting
            ' X..." becomes "Getting X" and then "Getting X.".
            Do While vs.EndsWith(".")
                vs = Mid$(vs, 1, vs.Length - 1)
            Loop

            For j As Integer = 1 To miDotCnt
                vs = vs & "."
            Next
            Label1.Text = vs
        End If
    End Sub
End Class
''' <summary>
''' Carries the URL and registration key to the worker thread as the single object argument of
''' Thread.Start.
''' </summary>
Public Class DownloadInputData
    Public surl As String
    Public vRegKey As String

End Class

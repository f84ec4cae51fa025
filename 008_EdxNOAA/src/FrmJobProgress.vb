' Runs a BaseJob's DownloadTask on a background thread and shows its progress in a bar and label
' until the job completes or the user stops it. Timer1 ticks once after load to size the bar,
' start the worker thread and start Timer2. The job's event handlers only store values in fields,
' and Timer2 copies those fields to the controls every 500 ms. Timer2 hides the form with OK once
' JobCompleted sets the done flag, while Stop aborts the thread, cancels the job and hides the
' form with Cancel.
Imports System.Threading
Public Class FrmJobProgress
    Private WithEvents mJob As BaseJob
    Private mThrd As Thread
    Private mProgressCount As Integer
    Private mbDone As Boolean
    Private msProgressString As String
    Private miWorkUnits As Integer = 0

    Private Sub FrmJobProgress_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' The unit count is read here so that the first Timer1 tick can size the bar before any
        ' progress arrives.
        miWorkUnits = mJob.GetWorkUnits
        Timer1.Interval = 100
        Timer1.Enabled = True
        Me.Text = mJob.GetTitle
    End Sub

    Public Sub New(ByRef rJob As BaseJob)
        ' This call is required by designer.
        InitializeComponent()
        ' Add any initialization after  InitializeComponent()
        mJob = rJob
        mThrd = Nothing
        mProgressCount = 0
        msProgressString = "Please Wait ..."
        mbDone = False

    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer1.Tick
        ' The bar range is reset before the thread starts; for example, 10 work units give Maximum
        ' 10 and Value 0.
        If miWorkUnits <> ProgressBar1.Maximum Then
            ProgressBar1.Maximum = miWorkUnits
            ProgressBar1.Minimum = 0
            ProgressBar1.Value = 0
        End If
        If mThrd Is Nothing Then
            ' Start is called with no argument, so StartTask receives Nothing as its data.
            mThrd = New Thread(AddressOf Me.StartTask)
            mThrd.IsBackground = True
            mThrd.Start()
            Timer2.Interval = 500
            Timer2.Enabled = True
        End If
        ' Timer1 is disabled after its first tick, so this setup runs once per load.
        Timer1.Enabled = False
    End Sub
    Private Sub StartTask(data As Object)
        mJob.DownloadTask(data)
    End Sub
    Private Sub mJob_ChangeProgressText(ByVal vsText As String) Handles mJob.ChangeProgressText
        msProgressString = vsText
    End Sub

    Private Sub mJob_JobCompleted() Handles mJob.JobCompleted
        mbDone = True
    End Sub

    ''' <summary>
    ''' A new phase restarts the count, and Timer2 resizes the bar to the new unit count on its next
    ''' tick.
    ''' </summary>
    Private Sub mJob_ResetProgress(ByVal viWorkUnits As Integer) Handles mJob.ResetProgress
        mProgressCount = 0
        miWorkUnits = viWorkUnits
    End Sub

    Private Sub mJob_UpdateProgress() Handles mJob.UpdateProgress
        mProgressCount += 1
    End Sub

    Private Sub Timer2_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer2.Tick
        If miWorkUnits <> ProgressBar1.Maximum Then ProgressBar1.Maximum = miWorkUnits

        ' A count above the maximum leaves the bar unchanged, because setting Value past Maximum
        ' throws; with Maximum 5 and a count of 6, the bar stays at 5.
        If mProgressCount <= ProgressBar1.Maximum Then
            ProgressBar1.Value = mProgressCount
        End If

        ProgressLabel.Text = msProgressString
        ' The label is refreshed before the done check, so the last text the job sent is set
        ' before the form hides.
        If mbDone = True Then
            Timer2.Enabled = False        'All done then close form
            DialogResult = DialogResult.OK
            Me.Hide()
        End If
    End Sub

    Private Sub btnStop_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnStop.Click
        msProgressString = "Cancelling..."
        Timer1.Enabled = False
        Timer2.Enabled = False
        ' The thread is aborted only if it was started and is still running, because Stop can be
        ' clicked before Timer1 has created it.
        If mThrd IsNot Nothing AndAlso mThrd.IsAlive Then
            mThrd.Abort()
        End If
        mJob.CancelOperation()
        DialogResult = DialogResult.Cancel
        Me.Hide()
    End Sub

End Class

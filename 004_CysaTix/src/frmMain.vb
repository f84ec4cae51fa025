''' <summary>
''' The browser's main window. Once shown, it opens the dataset picker as a dialog; the pickers
''' find each other through frmDict (name → form) to go back a step. The last picker hands the
''' checked series to PrepareCurrentSelection, and the window closes when the pickers are done.
''' </summary>
Public Class frmMain
    Public frmDict As New Dictionary(Of String, Form)
    Private mPrefs As BEADatabaseMgr.BEAPrefs
    Private mDb As BEADatabase

    Public Sub New(ByRef rPrefs As BEADatabaseMgr.BEAPrefs, ByRef rDb As BEADatabase)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        mPrefs = rPrefs
        mDb = rDb
    End Sub

    Private Sub frmMain_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Dim frm As New frmPickDataset(Me, mPrefs)
        frmDict.Add(frm.Name, frm)
        frm.StartPosition = FormStartPosition.CenterParent
        AddHandler frm.FormClosed, Sub() EndPickers()
        ' Blocks until the dataset picker closes, after the later pickers have returned.
        frm.ShowDialog(Me)
        frmDict.Clear()
        Me.Close()
    End Sub

    ''' <summary>
    ''' valsHT maps each checked series id to a Hashtable of its column values.
    ''' </summary>
    Public Sub PrepareCurrentSelection(valsHT As Hashtable)
        mDb.PrepareBrowseSelection(valsHT)
        EndPickers()
    End Sub

    ''' <summary>
    ''' A picker hides itself when it opens the next one or goes back; under Mono a hidden dialog
    ''' keeps its loop running, so each picker's dialog is ended here for ShowDialog to return.
    ''' Closing any picker's window ends them all, with nothing selected.
    ''' </summary>
    Public Sub EndPickers()
        For Each frm In Application.OpenForms.OfType(Of Form)().ToList()
            If frm.Modal AndAlso (TypeOf frm Is frmPickDataset OrElse TypeOf frm Is frmPickDatasetParameters OrElse TypeOf frm Is frmPickSeries) Then
                frm.DialogResult = DialogResult.Cancel
            End If
        Next
    End Sub
End Class

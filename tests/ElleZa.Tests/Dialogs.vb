Imports System.Runtime.CompilerServices

''' <summary>
''' Plays the user's part in the dialogs that the code under test shows: each step waits until the
''' topmost enabled form passes its test, then acts on it from the form's own message loop.
''' </summary>
Friend Class Dialogs
    Implements IDisposable

    Private ReadOnly steps As New Queue(Of KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form)))
    Private WithEvents timer As New Timer With {.Interval = 150}
    Private busy As Boolean

    Sub New()
        timer.Start()
    End Sub

    Function Answer(Of T As Form)(act As Action(Of T)) As Dialogs
        Return Answer(Function(f) TypeOf f Is T, Sub(f) act(CType(f, T)))
    End Function

    Function Answer(test As Func(Of Form, Boolean), act As Action(Of Form)) As Dialogs
        steps.Enqueue(New KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form))(test, act))
        Return Me
    End Function

    ''' <summary>A message box, answered with the button whose text holds the given word.</summary>
    Function Press(word As String) As Dialogs
        Return Answer(Function(f) f.GetType().Name.Contains("MessageBox"), Sub(f) f.Controls.OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = word).PerformClick())
    End Function

    ReadOnly Property Done As Boolean
        Get
            Return steps.Count = 0
        End Get
    End Property

    Private Sub Tick(sender As Object, e As EventArgs) Handles timer.Tick
        If busy OrElse steps.Count = 0 Then Return
        Dim top = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Visible AndAlso f.Enabled)
        If top Is Nothing OrElse Not steps.Peek().Key(top) Then Return
        Dim [step] = steps.Dequeue()
        busy = True
        ' Acting later, from the dialog's loop, lets the tick return while a nested dialog runs.
        top.BeginInvoke(New Action(Sub()
                                       busy = False
                                       [step].Value.Invoke(top)
                                   End Sub))
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        timer.Dispose()
    End Sub
End Class

Friend Module Find
    <Extension>
    Function Ctl(Of T As Control)(f As Form, name As String) As T
        Return CType(f.Controls.Find(name, True)(0), T)
    End Function

    <Extension>
    Sub Pick(list As ListView, index As Integer)
        For Each it As ListViewItem In list.Items
            it.Selected = (it.Index = index)
        Next
    End Sub
End Module

' Defines a COM callback interface, exposed through IUnknown rather than IDispatch, which receives
' a message id and arguments.
Imports System.Runtime.InteropServices

<ComVisible(True)> _
<Guid("DD5D56AE-A46A-44B4-BB04-68D87E30DBAD")> _
<InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
Public Interface IDatabaseBrowserEvents

    ''' <summary>
    ''' The implementer sends a reply back by assigning result, which is passed by reference.
    ''' </summary>
    Sub BrowserEvent( _
        ByVal id As EViewsEdx.MessageId, _
        ByVal commandArgs As Object, _
        ByRef result As Object)

End Interface

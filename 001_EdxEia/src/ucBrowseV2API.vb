' Provides a user control that, when loaded, fills its second panel with a docked ucSelectRoutes
' built from the parent and preferences passed to its constructor.
Imports System.Windows.Forms

Public Class ucBrowseV2API
    Private mPrefs As EiaPrefs
    Private mfrmParent As BrowseControl
    Public parser As EiaParser

    Sub New(ByVal frmParent As System.Windows.Forms.UserControl, ByRef rPrefs As EiaPrefs)

        ' These fields are set before InitializeComponent, and Load later passes them to the child
        ' control.
        mfrmParent = frmParent
        mPrefs = rPrefs
        parser = mPrefs.parser
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub


    Private Sub ucBrowseV2API_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        DisplayBrowseAPI()
    End Sub
    Private Sub DisplayBrowseAPI()
        Dim brItem As ucSelectRoutes = New ucSelectRoutes(mfrmParent, mPrefs)
        Me.Panel2.Controls.Add(brItem)
        brItem.Dock = DockStyle.Fill
    End Sub
End Class

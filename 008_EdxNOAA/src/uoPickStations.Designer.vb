<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class uoPickStations
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.btnNext = New System.Windows.Forms.Button()
        Me.richTextStationIds = New System.Windows.Forms.RichTextBox()
        Me.lblCrumb = New System.Windows.Forms.Label()
        Me.btnPaste = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'btnNext
        '
        Me.btnNext.Location = New System.Drawing.Point(581, 494)
        Me.btnNext.Margin = New System.Windows.Forms.Padding(4)
        Me.btnNext.Name = "btnNext"
        Me.btnNext.Size = New System.Drawing.Size(100, 28)
        Me.btnNext.TabIndex = 2
        Me.btnNext.Text = "Next >"
        Me.btnNext.UseVisualStyleBackColor = True
        '
        'richTextStationIds
        '
        Me.richTextStationIds.Location = New System.Drawing.Point(31, 154)
        Me.richTextStationIds.Name = "richTextStationIds"
        Me.richTextStationIds.Size = New System.Drawing.Size(650, 323)
        Me.richTextStationIds.TabIndex = 3
        Me.richTextStationIds.Text = ""
        '
        'lblCrumb
        '
        Me.lblCrumb.Location = New System.Drawing.Point(31, 17)
        Me.lblCrumb.Name = "lblCrumb"
        Me.lblCrumb.Size = New System.Drawing.Size(539, 131)
        Me.lblCrumb.TabIndex = 4
        Me.lblCrumb.Text = "Type or Paste Station IDs"
        '
        'btnPaste
        '
        Me.btnPaste.Location = New System.Drawing.Point(606, 116)
        Me.btnPaste.Name = "btnPaste"
        Me.btnPaste.Size = New System.Drawing.Size(75, 32)
        Me.btnPaste.TabIndex = 5
        Me.btnPaste.Text = "Paste"
        Me.btnPaste.UseVisualStyleBackColor = True
        '
        'uoPickStations
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.btnPaste)
        Me.Controls.Add(Me.lblCrumb)
        Me.Controls.Add(Me.richTextStationIds)
        Me.Controls.Add(Me.btnNext)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "uoPickStations"
        Me.Size = New System.Drawing.Size(711, 537)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents btnNext As Button
    Friend WithEvents richTextStationIds As RichTextBox
    Friend WithEvents lblCrumb As Label
    Friend WithEvents btnPaste As Button
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucBrowseV2API
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Browse = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Browse.SuspendLayout()
        Me.SuspendLayout()
        '
        'Browse
        '
        Me.Browse.ColumnCount = 3
        Me.Browse.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 8.0!))
        Me.Browse.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Browse.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 13.0!))
        Me.Browse.Controls.Add(Me.Panel2, 1, 0)
        Me.Browse.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Browse.Location = New System.Drawing.Point(0, 0)
        Me.Browse.Margin = New System.Windows.Forms.Padding(2)
        Me.Browse.Name = "Browse"
        Me.Browse.RowCount = 1
        Me.Browse.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Browse.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 379.0!))
        Me.Browse.Size = New System.Drawing.Size(570, 379)
        Me.Browse.TabIndex = 0
        '
        'Panel2
        '
        Me.Panel2.AutoSize = True
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(10, 2)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(2)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(545, 375)
        Me.Panel2.TabIndex = 1
        '
        'ucBrowseV2API
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Controls.Add(Me.Browse)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "ucBrowseV2API"
        Me.Size = New System.Drawing.Size(570, 379)
        Me.Browse.ResumeLayout(False)
        Me.Browse.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Browse As TableLayoutPanel
    Friend WithEvents Panel2 As Panel
End Class

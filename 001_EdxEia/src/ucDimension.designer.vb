<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucDimension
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
        Me.components = New System.ComponentModel.Container()
        Me.DimensionLabel = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.DimensionCheckedCombobox = New EdxEia.CheckedCombobox()
        Me.SuspendLayout()
        '
        'DimensionLabel
        '
        Me.DimensionLabel.AutoSize = True
        Me.DimensionLabel.Location = New System.Drawing.Point(3, 0)
        Me.DimensionLabel.Name = "DimensionLabel"
        Me.DimensionLabel.Size = New System.Drawing.Size(44, 13)
        Me.DimensionLabel.TabIndex = 1
        Me.DimensionLabel.Text = "[NAME]"
        '
        'Timer1
        '
        '
        'DimensionCheckedCombobox
        '
        Me.DimensionCheckedCombobox.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.DimensionCheckedCombobox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DimensionCheckedCombobox.FormattingEnabled = True
        Me.DimensionCheckedCombobox.Location = New System.Drawing.Point(5, 18)
        Me.DimensionCheckedCombobox.Name = "DimensionCheckedCombobox"
        Me.DimensionCheckedCombobox.Size = New System.Drawing.Size(162, 21)
        Me.DimensionCheckedCombobox.Sorted = True
        Me.DimensionCheckedCombobox.TabIndex = 0
        '
        'ucDimension
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.DimensionLabel)
        Me.Controls.Add(Me.DimensionCheckedCombobox)
        Me.Name = "ucDimension"
        Me.Size = New System.Drawing.Size(170, 40)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DimensionCheckedCombobox As CheckedCombobox
    Friend WithEvents DimensionLabel As Label
    Friend WithEvents Timer1 As Timer
End Class

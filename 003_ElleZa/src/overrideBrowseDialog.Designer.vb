<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class overrideBrowseDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Me.myCancelButton = New System.Windows.Forms.Button()
        Me.okButton = New System.Windows.Forms.Button()
        Me.fieldList = New System.Windows.Forms.ListView()
        Me.FieldLabel = New System.Windows.Forms.Label()
        Me.OverrideTextBox = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SuspendLayout
        '
        'myCancelButton
        '
        Me.myCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.myCancelButton.Location = New System.Drawing.Point(261, 320)
        Me.myCancelButton.Name = "myCancelButton"
        Me.myCancelButton.Size = New System.Drawing.Size(75, 23)
        Me.myCancelButton.TabIndex = 15
        Me.myCancelButton.Text = "Cancel"
        Me.myCancelButton.UseVisualStyleBackColor = true
        '
        'okButton
        '
        Me.okButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.okButton.Location = New System.Drawing.Point(121, 321)
        Me.okButton.Name = "okButton"
        Me.okButton.Size = New System.Drawing.Size(75, 23)
        Me.okButton.TabIndex = 14
        Me.okButton.Text = "OK"
        Me.okButton.UseVisualStyleBackColor = true
        '
        'fieldList
        '
        Me.fieldList.FullRowSelect = true
        Me.fieldList.GridLines = true
        Me.fieldList.Location = New System.Drawing.Point(15, 48)
        Me.fieldList.MultiSelect = false
        Me.fieldList.Name = "fieldList"
        Me.fieldList.Size = New System.Drawing.Size(450, 178)
        Me.fieldList.TabIndex = 13
        Me.fieldList.UseCompatibleStateImageBehavior = false
        '
        'FieldLabel
        '
        Me.FieldLabel.AutoSize = true
        Me.FieldLabel.Location = New System.Drawing.Point(15, 14)
        Me.FieldLabel.Name = "FieldLabel"
        Me.FieldLabel.Size = New System.Drawing.Size(137, 13)
        Me.FieldLabel.TabIndex = 16
        Me.FieldLabel.Text = "Overrides available for field "
        '
        'OverrideTextBox
        '
        Me.OverrideTextBox.Location = New System.Drawing.Point(18, 276)
        Me.OverrideTextBox.Name = "OverrideTextBox"
        Me.OverrideTextBox.Size = New System.Drawing.Size(447, 20)
        Me.OverrideTextBox.TabIndex = 17
        '
        'Label1
        '
        Me.Label1.AutoSize = true
        Me.Label1.Location = New System.Drawing.Point(18, 246)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(153, 13)
        Me.Label1.TabIndex = 18
        Me.Label1.Text = "Selected overrides and values:"
        '
        'overrideBrowseDialog
        '
        Me.AcceptButton = Me.okButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(477, 369)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.OverrideTextBox)
        Me.Controls.Add(Me.FieldLabel)
        Me.Controls.Add(Me.myCancelButton)
        Me.Controls.Add(Me.okButton)
        Me.Controls.Add(Me.fieldList)
        Me.Name = "overrideBrowseDialog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Select Overrides"
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
    Friend WithEvents myCancelButton As System.Windows.Forms.Button
    Friend WithEvents okButton As System.Windows.Forms.Button
    Friend WithEvents fieldList As System.Windows.Forms.ListView
    Friend WithEvents FieldLabel As Label
    Friend WithEvents OverrideTextBox As TextBox
    Friend WithEvents Label1 As Label
End Class

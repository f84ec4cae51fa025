<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fieldBrowse
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Me.fieldList = New System.Windows.Forms.ListView()
        Me.FieldSearchBox = New System.Windows.Forms.TextBox()
        Me.fieldSearchLabel = New System.Windows.Forms.Label()
        Me.myCancelButton = New System.Windows.Forms.Button()
        Me.okButton = New System.Windows.Forms.Button()
        Me.searchButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'fieldList
        '
        Me.fieldList.FullRowSelect = True
        Me.fieldList.GridLines = True
        Me.fieldList.Location = New System.Drawing.Point(25, 61)
        Me.fieldList.Name = "fieldList"
        Me.fieldList.Size = New System.Drawing.Size(343, 178)
        Me.fieldList.TabIndex = 2
        Me.fieldList.UseCompatibleStateImageBehavior = False
        '
        'FieldSearchBox
        '
        Me.FieldSearchBox.Location = New System.Drawing.Point(121, 23)
        Me.FieldSearchBox.Name = "FieldSearchBox"
        Me.FieldSearchBox.Size = New System.Drawing.Size(132, 20)
        Me.FieldSearchBox.TabIndex = 1
        '
        'fieldSearchLabel
        '
        Me.fieldSearchLabel.AutoSize = True
        Me.fieldSearchLabel.Location = New System.Drawing.Point(26, 27)
        Me.fieldSearchLabel.Name = "fieldSearchLabel"
        Me.fieldSearchLabel.Size = New System.Drawing.Size(87, 13)
        Me.fieldSearchLabel.TabIndex = 10
        Me.fieldSearchLabel.Text = "Field search text:"
        '
        'myCancelButton
        '
        Me.myCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.myCancelButton.Location = New System.Drawing.Point(218, 252)
        Me.myCancelButton.Name = "myCancelButton"
        Me.myCancelButton.Size = New System.Drawing.Size(75, 23)
        Me.myCancelButton.TabIndex = 4
        Me.myCancelButton.Text = "Cancel"
        Me.myCancelButton.UseVisualStyleBackColor = True
        '
        'okButton
        '
        Me.okButton.Location = New System.Drawing.Point(78, 253)
        Me.okButton.Name = "okButton"
        Me.okButton.Size = New System.Drawing.Size(75, 23)
        Me.okButton.TabIndex = 3
        Me.okButton.Text = "OK"
        Me.okButton.UseVisualStyleBackColor = True
        '
        'searchButton
        '
        Me.searchButton.Location = New System.Drawing.Point(281, 23)
        Me.searchButton.Name = "searchButton"
        Me.searchButton.Size = New System.Drawing.Size(58, 23)
        Me.searchButton.TabIndex = 11
        Me.searchButton.Text = "Search"
        Me.searchButton.UseVisualStyleBackColor = True
        '
        'fieldBrowse
        '
        Me.AcceptButton = Me.searchButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(395, 296)
        Me.Controls.Add(Me.searchButton)
        Me.Controls.Add(Me.myCancelButton)
        Me.Controls.Add(Me.okButton)
        Me.Controls.Add(Me.fieldSearchLabel)
        Me.Controls.Add(Me.FieldSearchBox)
        Me.Controls.Add(Me.fieldList)
        Me.Name = "fieldBrowse"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Select Field"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents fieldList As System.Windows.Forms.ListView
    Friend WithEvents FieldSearchBox As System.Windows.Forms.TextBox
    Friend WithEvents fieldSearchLabel As System.Windows.Forms.Label
    Friend WithEvents myCancelButton As System.Windows.Forms.Button
    Friend WithEvents okButton As System.Windows.Forms.Button
    Friend WithEvents searchButton As System.Windows.Forms.Button
End Class

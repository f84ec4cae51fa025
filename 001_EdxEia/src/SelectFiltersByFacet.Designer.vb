<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SelectFiltersByFacet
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
        Me.components = New System.ComponentModel.Container()
        Me.FacetValuesFlowLayoutPanel = New System.Windows.Forms.FlowLayoutPanel()
        Me.FacetValuesCheckedListBox = New System.Windows.Forms.CheckedListBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.FlipBtn = New System.Windows.Forms.Button()
        Me.ClearBtn = New System.Windows.Forms.Button()
        Me.CancelBtn = New System.Windows.Forms.Button()
        Me.SaveBtn = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.FacetValuesFlowLayoutPanel.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'FacetValuesFlowLayoutPanel
        '
        Me.FacetValuesFlowLayoutPanel.AutoScroll = True
        Me.FacetValuesFlowLayoutPanel.AutoSize = True
        Me.FacetValuesFlowLayoutPanel.Controls.Add(Me.FacetValuesCheckedListBox)
        Me.FacetValuesFlowLayoutPanel.Controls.Add(Me.Panel1)
        Me.FacetValuesFlowLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FacetValuesFlowLayoutPanel.Location = New System.Drawing.Point(0, 0)
        Me.FacetValuesFlowLayoutPanel.Margin = New System.Windows.Forms.Padding(2)
        Me.FacetValuesFlowLayoutPanel.Name = "FacetValuesFlowLayoutPanel"
        Me.FacetValuesFlowLayoutPanel.Size = New System.Drawing.Size(467, 220)
        Me.FacetValuesFlowLayoutPanel.TabIndex = 0
        '
        'FacetValuesCheckedListBox
        '
        Me.FacetValuesCheckedListBox.CheckOnClick = True
        Me.FacetValuesCheckedListBox.FormattingEnabled = True
        Me.FacetValuesCheckedListBox.Location = New System.Drawing.Point(2, 2)
        Me.FacetValuesCheckedListBox.Margin = New System.Windows.Forms.Padding(2)
        Me.FacetValuesCheckedListBox.Name = "FacetValuesCheckedListBox"
        Me.FacetValuesCheckedListBox.Size = New System.Drawing.Size(450, 184)
        Me.FacetValuesCheckedListBox.Sorted = True
        Me.FacetValuesCheckedListBox.TabIndex = 0
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.FlipBtn)
        Me.Panel1.Controls.Add(Me.ClearBtn)
        Me.Panel1.Controls.Add(Me.CancelBtn)
        Me.Panel1.Controls.Add(Me.SaveBtn)
        Me.Panel1.Location = New System.Drawing.Point(2, 190)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(2)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(456, 26)
        Me.Panel1.TabIndex = 1
        '
        'FlipBtn
        '
        Me.FlipBtn.Location = New System.Drawing.Point(67, 2)
        Me.FlipBtn.Margin = New System.Windows.Forms.Padding(2)
        Me.FlipBtn.Name = "FlipBtn"
        Me.FlipBtn.Size = New System.Drawing.Size(56, 22)
        Me.FlipBtn.TabIndex = 3
        Me.FlipBtn.Text = "Reverse"
        Me.FlipBtn.UseVisualStyleBackColor = True
        '
        'ClearBtn
        '
        Me.ClearBtn.Location = New System.Drawing.Point(8, 2)
        Me.ClearBtn.Margin = New System.Windows.Forms.Padding(2)
        Me.ClearBtn.Name = "ClearBtn"
        Me.ClearBtn.Size = New System.Drawing.Size(56, 22)
        Me.ClearBtn.TabIndex = 2
        Me.ClearBtn.Text = "Clear"
        Me.ClearBtn.UseVisualStyleBackColor = True
        '
        'CancelBtn
        '
        Me.CancelBtn.Location = New System.Drawing.Point(336, 2)
        Me.CancelBtn.Margin = New System.Windows.Forms.Padding(2)
        Me.CancelBtn.Name = "CancelBtn"
        Me.CancelBtn.Size = New System.Drawing.Size(56, 22)
        Me.CancelBtn.TabIndex = 1
        Me.CancelBtn.Text = "Cancel"
        Me.CancelBtn.UseVisualStyleBackColor = True
        '
        'SaveBtn
        '
        Me.SaveBtn.Location = New System.Drawing.Point(395, 2)
        Me.SaveBtn.Margin = New System.Windows.Forms.Padding(2)
        Me.SaveBtn.Name = "SaveBtn"
        Me.SaveBtn.Size = New System.Drawing.Size(56, 22)
        Me.SaveBtn.TabIndex = 0
        Me.SaveBtn.Text = "Select"
        Me.SaveBtn.UseVisualStyleBackColor = True
        '
        'SelectFiltersByFacet
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(467, 220)
        Me.Controls.Add(Me.FacetValuesFlowLayoutPanel)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "SelectFiltersByFacet"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.FacetValuesFlowLayoutPanel.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents FacetValuesFlowLayoutPanel As FlowLayoutPanel
    Friend WithEvents FacetValuesCheckedListBox As CheckedListBox
    Friend WithEvents Panel1 As Panel
    Friend WithEvents CancelBtn As Button
    Friend WithEvents SaveBtn As Button
    Friend WithEvents ClearBtn As Button
    Friend WithEvents FlipBtn As Button
    Friend WithEvents Timer1 As Timer
End Class

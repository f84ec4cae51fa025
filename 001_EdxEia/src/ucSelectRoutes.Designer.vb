<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucSelectRoutes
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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.BrowseAPILink = New System.Windows.Forms.LinkLabel()
        Me.NextBtn = New System.Windows.Forms.Button()
        Me.SelectRoutesGB = New System.Windows.Forms.GroupBox()
        Me.RoutesPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.FreqLbl = New System.Windows.Forms.Label()
        Me.FreqCB = New System.Windows.Forms.ComboBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.DataTypesCheckedLB = New System.Windows.Forms.CheckedListBox()
        Me.DatatypeLbl = New System.Windows.Forms.Label()
        Me.SelectFacetsGB = New System.Windows.Forms.GroupBox()
        Me.FacetsFlowLayoutPanel = New System.Windows.Forms.FlowLayoutPanel()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.SelectRoutesGB.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SelectFacetsGB.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel2, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.SelectRoutesGB, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel3, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.SelectFacetsGB, 0, 2)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(2)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 4
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(545, 313)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 2
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 78.92791!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 21.07209!))
        Me.TableLayoutPanel2.Controls.Add(Me.BrowseAPILink, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.NextBtn, 1, 0)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(2, 285)
        Me.TableLayoutPanel2.Margin = New System.Windows.Forms.Padding(2)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 1
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(541, 26)
        Me.TableLayoutPanel2.TabIndex = 1
        '
        'BrowseAPILink
        '
        Me.BrowseAPILink.Location = New System.Drawing.Point(2, 0)
        Me.BrowseAPILink.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BrowseAPILink.Name = "BrowseAPILink"
        Me.BrowseAPILink.Size = New System.Drawing.Size(90, 22)
        Me.BrowseAPILink.TabIndex = 2
        Me.BrowseAPILink.TabStop = True
        Me.BrowseAPILink.Text = "Browse EIA API"
        Me.BrowseAPILink.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'NextBtn
        '
        Me.NextBtn.Dock = System.Windows.Forms.DockStyle.Right
        Me.NextBtn.Location = New System.Drawing.Point(435, 2)
        Me.NextBtn.Margin = New System.Windows.Forms.Padding(2)
        Me.NextBtn.Name = "NextBtn"
        Me.NextBtn.Padding = New System.Windows.Forms.Padding(0, 0, 6, 0)
        Me.NextBtn.Size = New System.Drawing.Size(104, 22)
        Me.NextBtn.TabIndex = 3
        Me.NextBtn.Text = "Next>>"
        Me.NextBtn.UseVisualStyleBackColor = True
        '
        'SelectRoutesGB
        '
        Me.SelectRoutesGB.AutoSize = True
        Me.SelectRoutesGB.Controls.Add(Me.RoutesPanel)
        Me.SelectRoutesGB.Dock = System.Windows.Forms.DockStyle.Top
        Me.SelectRoutesGB.Location = New System.Drawing.Point(2, 2)
        Me.SelectRoutesGB.Margin = New System.Windows.Forms.Padding(2)
        Me.SelectRoutesGB.Name = "SelectRoutesGB"
        Me.SelectRoutesGB.Padding = New System.Windows.Forms.Padding(2)
        Me.SelectRoutesGB.Size = New System.Drawing.Size(541, 17)
        Me.SelectRoutesGB.TabIndex = 5
        Me.SelectRoutesGB.TabStop = False
        Me.SelectRoutesGB.Text = "Select Routes"
        Me.SelectRoutesGB.Visible = False
        '
        'RoutesPanel
        '
        Me.RoutesPanel.AutoSize = True
        Me.RoutesPanel.ColumnCount = 1
        Me.RoutesPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.RoutesPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.RoutesPanel.Location = New System.Drawing.Point(2, 15)
        Me.RoutesPanel.Name = "RoutesPanel"
        Me.RoutesPanel.RowCount = 1
        Me.RoutesPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.RoutesPanel.Size = New System.Drawing.Size(537, 0)
        Me.RoutesPanel.TabIndex = 2
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.ColumnCount = 1
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.Controls.Add(Me.FlowLayoutPanel1, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.Panel1, 0, 1)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(2, 23)
        Me.TableLayoutPanel3.Margin = New System.Windows.Forms.Padding(2)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 2
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 24.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 76.0!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(541, 126)
        Me.TableLayoutPanel3.TabIndex = 6
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Controls.Add(Me.FreqLbl)
        Me.FlowLayoutPanel1.Controls.Add(Me.FreqCB)
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(2, 2)
        Me.FlowLayoutPanel1.Margin = New System.Windows.Forms.Padding(2)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(537, 26)
        Me.FlowLayoutPanel1.TabIndex = 0
        '
        'FreqLbl
        '
        Me.FreqLbl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.FreqLbl.AutoSize = True
        Me.FreqLbl.Location = New System.Drawing.Point(2, 0)
        Me.FreqLbl.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.FreqLbl.Name = "FreqLbl"
        Me.FreqLbl.Size = New System.Drawing.Size(57, 25)
        Me.FreqLbl.TabIndex = 0
        Me.FreqLbl.Text = "Frequency"
        Me.FreqLbl.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.FreqLbl.Visible = False
        '
        'FreqCB
        '
        Me.FreqCB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FreqCB.FormattingEnabled = True
        Me.FreqCB.Location = New System.Drawing.Point(63, 2)
        Me.FreqCB.Margin = New System.Windows.Forms.Padding(2)
        Me.FreqCB.Name = "FreqCB"
        Me.FreqCB.Size = New System.Drawing.Size(210, 21)
        Me.FreqCB.Sorted = True
        Me.FreqCB.TabIndex = 1
        Me.FreqCB.Visible = False
        '
        'Panel1
        '
        Me.Panel1.AutoSize = True
        Me.Panel1.Controls.Add(Me.DataTypesCheckedLB)
        Me.Panel1.Controls.Add(Me.DatatypeLbl)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(2, 32)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(2)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(537, 92)
        Me.Panel1.TabIndex = 1
        '
        'DataTypesCheckedLB
        '
        Me.DataTypesCheckedLB.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DataTypesCheckedLB.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.DataTypesCheckedLB.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DataTypesCheckedLB.CheckOnClick = True
        Me.DataTypesCheckedLB.FormattingEnabled = True
        Me.DataTypesCheckedLB.Location = New System.Drawing.Point(2, 19)
        Me.DataTypesCheckedLB.Margin = New System.Windows.Forms.Padding(2)
        Me.DataTypesCheckedLB.MultiColumn = True
        Me.DataTypesCheckedLB.Name = "DataTypesCheckedLB"
        Me.DataTypesCheckedLB.Size = New System.Drawing.Size(530, 60)
        Me.DataTypesCheckedLB.TabIndex = 1
        '
        'DatatypeLbl
        '
        Me.DatatypeLbl.AutoSize = True
        Me.DatatypeLbl.Location = New System.Drawing.Point(2, 3)
        Me.DatatypeLbl.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.DatatypeLbl.Name = "DatatypeLbl"
        Me.DatatypeLbl.Padding = New System.Windows.Forms.Padding(0, 0, 0, 3)
        Me.DatatypeLbl.Size = New System.Drawing.Size(62, 16)
        Me.DatatypeLbl.TabIndex = 0
        Me.DatatypeLbl.Text = "Data Types"
        Me.DatatypeLbl.Visible = False
        '
        'SelectFacetsGB
        '
        Me.SelectFacetsGB.AutoSize = True
        Me.SelectFacetsGB.Controls.Add(Me.FacetsFlowLayoutPanel)
        Me.SelectFacetsGB.Dock = System.Windows.Forms.DockStyle.Top
        Me.SelectFacetsGB.Location = New System.Drawing.Point(2, 153)
        Me.SelectFacetsGB.Margin = New System.Windows.Forms.Padding(2)
        Me.SelectFacetsGB.Name = "SelectFacetsGB"
        Me.SelectFacetsGB.Padding = New System.Windows.Forms.Padding(2)
        Me.SelectFacetsGB.Size = New System.Drawing.Size(541, 17)
        Me.SelectFacetsGB.TabIndex = 7
        Me.SelectFacetsGB.TabStop = False
        Me.SelectFacetsGB.Text = "Select Filters"
        Me.SelectFacetsGB.Visible = False
        '
        'FacetsFlowLayoutPanel
        '
        Me.FacetsFlowLayoutPanel.AutoScroll = True
        Me.FacetsFlowLayoutPanel.AutoSize = True
        Me.FacetsFlowLayoutPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.FacetsFlowLayoutPanel.Location = New System.Drawing.Point(2, 15)
        Me.FacetsFlowLayoutPanel.Margin = New System.Windows.Forms.Padding(2)
        Me.FacetsFlowLayoutPanel.Name = "FacetsFlowLayoutPanel"
        Me.FacetsFlowLayoutPanel.Size = New System.Drawing.Size(537, 0)
        Me.FacetsFlowLayoutPanel.TabIndex = 0
        '
        'StatusStrip1
        '
        Me.StatusStrip1.GripMargin = New System.Windows.Forms.Padding(0)
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 313)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(545, 22)
        Me.StatusStrip1.SizingGrip = False
        Me.StatusStrip1.TabIndex = 1
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(499, 17)
        Me.ToolStripStatusLabel1.Spring = True
        Me.ToolStripStatusLabel1.Text = "Ready"
        Me.ToolStripStatusLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Timer1
        '
        '
        'ucSelectRoutes
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "ucSelectRoutes"
        Me.Size = New System.Drawing.Size(545, 335)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.SelectRoutesGB.ResumeLayout(False)
        Me.SelectRoutesGB.PerformLayout()
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.FlowLayoutPanel1.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.SelectFacetsGB.ResumeLayout(False)
        Me.SelectFacetsGB.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents BrowseAPILink As System.Windows.Forms.LinkLabel
    Friend WithEvents NextBtn As System.Windows.Forms.Button
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents SelectRoutesGB As System.Windows.Forms.GroupBox
    Friend WithEvents RoutesPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents FreqLbl As System.Windows.Forms.Label
    Friend WithEvents FreqCB As System.Windows.Forms.ComboBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents DataTypesCheckedLB As System.Windows.Forms.CheckedListBox
    Friend WithEvents DatatypeLbl As System.Windows.Forms.Label
    Friend WithEvents SelectFacetsGB As System.Windows.Forms.GroupBox
    Friend WithEvents FacetsFlowLayoutPanel As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel

End Class

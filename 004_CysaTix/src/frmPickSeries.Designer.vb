<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPickSeries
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
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.SelectionsLabel = New System.Windows.Forms.Label()
        Me.TotalFoundLabel = New System.Windows.Forms.Label()
        Me.btnBack = New System.Windows.Forms.Button()
        Me.btnSelect = New System.Windows.Forms.Button()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.FilterByLbl = New System.Windows.Forms.Label()
        Me.FilterTB = New System.Windows.Forms.TextBox()
        Me.ApplyFilter = New System.Windows.Forms.Button()
        Me.CrumbLabel = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.SelectAllCB = New System.Windows.Forms.CheckBox()
        Me.SeriesDataGridView = New System.Windows.Forms.DataGridView()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer3 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer4 = New System.Windows.Forms.Timer(Me.components)
        Me.TableLayoutPanel3.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.SeriesDataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.ColumnCount = 3
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.TableLayoutPanel3.Controls.Add(Me.SelectionsLabel, 0, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.TotalFoundLabel, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.btnBack, 1, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.btnSelect, 2, 1)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(49, 525)
        Me.TableLayoutPanel3.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 2
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(696, 82)
        Me.TableLayoutPanel3.TabIndex = 130
        '
        'SelectionsLabel
        '
        Me.SelectionsLabel.Dock = System.Windows.Forms.DockStyle.Left
        Me.SelectionsLabel.Location = New System.Drawing.Point(0, 46)
        Me.SelectionsLabel.Margin = New System.Windows.Forms.Padding(0, 5, 4, 5)
        Me.SelectionsLabel.Name = "SelectionsLabel"
        Me.SelectionsLabel.Size = New System.Drawing.Size(446, 31)
        Me.SelectionsLabel.TabIndex = 130
        '
        'TotalFoundLabel
        '
        Me.TotalFoundLabel.Dock = System.Windows.Forms.DockStyle.Left
        Me.TotalFoundLabel.Location = New System.Drawing.Point(0, 0)
        Me.TotalFoundLabel.Margin = New System.Windows.Forms.Padding(0, 0, 4, 0)
        Me.TotalFoundLabel.Name = "TotalFoundLabel"
        Me.TotalFoundLabel.Size = New System.Drawing.Size(446, 41)
        Me.TotalFoundLabel.TabIndex = 129
        '
        'btnBack
        '
        Me.btnBack.Location = New System.Drawing.Point(460, 46)
        Me.btnBack.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.btnBack.Name = "btnBack"
        Me.btnBack.Size = New System.Drawing.Size(111, 31)
        Me.btnBack.TabIndex = 131
        Me.btnBack.Text = "< Back"
        Me.btnBack.UseVisualStyleBackColor = True
        '
        'btnSelect
        '
        Me.btnSelect.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnSelect.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnSelect.Location = New System.Drawing.Point(581, 46)
        Me.btnSelect.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.btnSelect.Name = "btnSelect"
        Me.btnSelect.Size = New System.Drawing.Size(111, 31)
        Me.btnSelect.TabIndex = 126
        Me.btnSelect.Text = "Select"
        Me.btnSelect.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 2
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.FilterByLbl, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.FilterTB, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.ApplyFilter, 1, 1)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(49, 92)
        Me.TableLayoutPanel2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 2
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 31.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(696, 83)
        Me.TableLayoutPanel2.TabIndex = 129
        '
        'FilterByLbl
        '
        Me.FilterByLbl.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.FilterByLbl.Location = New System.Drawing.Point(0, 6)
        Me.FilterByLbl.Margin = New System.Windows.Forms.Padding(0, 5, 4, 5)
        Me.FilterByLbl.Name = "FilterByLbl"
        Me.FilterByLbl.Size = New System.Drawing.Size(572, 20)
        Me.FilterByLbl.TabIndex = 100
        Me.FilterByLbl.Text = "Filter By:"
        '
        'FilterTB
        '
        Me.FilterTB.AcceptsReturn = True
        Me.FilterTB.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.FilterTB.Location = New System.Drawing.Point(0, 52)
        Me.FilterTB.Margin = New System.Windows.Forms.Padding(0, 5, 4, 5)
        Me.FilterTB.Name = "FilterTB"
        Me.FilterTB.Size = New System.Drawing.Size(572, 26)
        Me.FilterTB.TabIndex = 101
        '
        'ApplyFilter
        '
        Me.ApplyFilter.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ApplyFilter.Location = New System.Drawing.Point(580, 50)
        Me.ApplyFilter.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ApplyFilter.Name = "ApplyFilter"
        Me.ApplyFilter.Size = New System.Drawing.Size(112, 28)
        Me.ApplyFilter.TabIndex = 102
        Me.ApplyFilter.Text = "Filter"
        Me.ApplyFilter.UseVisualStyleBackColor = True
        '
        'CrumbLabel
        '
        Me.CrumbLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CrumbLabel.Location = New System.Drawing.Point(49, 15)
        Me.CrumbLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.CrumbLabel.Name = "CrumbLabel"
        Me.CrumbLabel.Padding = New System.Windows.Forms.Padding(0, 5, 4, 5)
        Me.CrumbLabel.Size = New System.Drawing.Size(696, 65)
        Me.CrumbLabel.TabIndex = 94
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 45.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 45.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel2, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.CrumbLabel, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel3, 1, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel1, 1, 3)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 5
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 15.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 65.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 92.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(794, 612)
        Me.TableLayoutPanel1.TabIndex = 4
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.SelectAllCB)
        Me.Panel1.Controls.Add(Me.SeriesDataGridView)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(49, 185)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(696, 330)
        Me.Panel1.TabIndex = 131
        '
        'SelectAllCB
        '
        Me.SelectAllCB.AutoSize = True
        Me.SelectAllCB.Location = New System.Drawing.Point(4, 5)
        Me.SelectAllCB.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.SelectAllCB.Name = "SelectAllCB"
        Me.SelectAllCB.Size = New System.Drawing.Size(22, 21)
        Me.SelectAllCB.TabIndex = 103
        Me.SelectAllCB.UseVisualStyleBackColor = True
        '
        'SeriesDataGridView
        '
        Me.SeriesDataGridView.AllowUserToAddRows = False
        Me.SeriesDataGridView.AllowUserToDeleteRows = False
        Me.SeriesDataGridView.AllowUserToResizeColumns = False
        Me.SeriesDataGridView.AllowUserToResizeRows = False
        Me.SeriesDataGridView.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.SeriesDataGridView.BackgroundColor = System.Drawing.SystemColors.ButtonFace
        Me.SeriesDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.SeriesDataGridView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SeriesDataGridView.GridColor = System.Drawing.SystemColors.ButtonFace
        Me.SeriesDataGridView.Location = New System.Drawing.Point(0, 0)
        Me.SeriesDataGridView.Margin = New System.Windows.Forms.Padding(0, 5, 4, 5)
        Me.SeriesDataGridView.Name = "SeriesDataGridView"
        Me.SeriesDataGridView.RowHeadersVisible = False
        Me.SeriesDataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.SeriesDataGridView.Size = New System.Drawing.Size(696, 330)
        Me.SeriesDataGridView.TabIndex = 102
        '
        'frmPickSeries
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(794, 612)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "frmPickSeries"
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.SeriesDataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel3 As TableLayoutPanel
    Friend WithEvents SelectionsLabel As Label
    Friend WithEvents TotalFoundLabel As Label
    Friend WithEvents btnBack As Button
    Friend WithEvents btnSelect As Button
    Friend WithEvents TableLayoutPanel2 As TableLayoutPanel
    Friend WithEvents FilterByLbl As Label
    Friend WithEvents FilterTB As TextBox
    Friend WithEvents ApplyFilter As Button
    Friend WithEvents CrumbLabel As Label
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents Panel1 As Panel
    Friend WithEvents SelectAllCB As CheckBox
    Friend WithEvents SeriesDataGridView As DataGridView
    Friend WithEvents Timer1 As Timer
    Friend WithEvents Timer2 As Timer
    Friend WithEvents Timer3 As Timer
    Friend WithEvents Timer4 As Timer
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class uoPickStationDataTypes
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
        Me.components = New System.ComponentModel.Container()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.DataGridViewCheckBoxColumn1 = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.Timer3 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.btnBack = New System.Windows.Forms.Button()
        Me.btnFilter = New System.Windows.Forms.Button()
        Me.FindTextBox = New System.Windows.Forms.TextBox()
        Me.btnSelect = New System.Windows.Forms.Button()
        Me.SelectionsLabel = New System.Windows.Forms.Label()
        Me.StationsDataGridView = New System.Windows.Forms.DataGridView()
        Me.TotalDisplayedLabel = New System.Windows.Forms.Label()
        Me.CrumbLabel = New System.Windows.Forms.Label()
        Me.FoundLB = New System.Windows.Forms.Label()
        Me.FirstPage = New System.Windows.Forms.Button()
        Me.LastPage = New System.Windows.Forms.Button()
        Me.TotalPagesTB = New System.Windows.Forms.TextBox()
        Me.PreviousPage = New System.Windows.Forms.Button()
        Me.NextPage = New System.Windows.Forms.Button()
        CType(Me.StationsDataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(30, 156)
        Me.CheckBox1.Margin = New System.Windows.Forms.Padding(4)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(18, 17)
        Me.CheckBox1.TabIndex = 2
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'DataGridViewCheckBoxColumn1
        '
        Me.DataGridViewCheckBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DataGridViewCheckBoxColumn1.HeaderText = ""
        Me.DataGridViewCheckBoxColumn1.Name = "DataGridViewCheckBoxColumn1"
        Me.DataGridViewCheckBoxColumn1.ReadOnly = True
        Me.DataGridViewCheckBoxColumn1.TrueValue = ""
        Me.DataGridViewCheckBoxColumn1.Visible = False
        Me.DataGridViewCheckBoxColumn1.Width = 20
        '
        'btnBack
        '
        Me.btnBack.Location = New System.Drawing.Point(488, 494)
        Me.btnBack.Margin = New System.Windows.Forms.Padding(4)
        Me.btnBack.Name = "btnBack"
        Me.btnBack.Size = New System.Drawing.Size(100, 28)
        Me.btnBack.TabIndex = 3
        Me.btnBack.Text = "< Back"
        Me.btnBack.UseVisualStyleBackColor = True
        '
        'btnFilter
        '
        Me.btnFilter.Location = New System.Drawing.Point(421, 117)
        Me.btnFilter.Margin = New System.Windows.Forms.Padding(4)
        Me.btnFilter.Name = "btnFilter"
        Me.btnFilter.Size = New System.Drawing.Size(81, 28)
        Me.btnFilter.TabIndex = 1
        Me.btnFilter.Text = "Filter"
        Me.btnFilter.UseVisualStyleBackColor = True
        '
        'FindTextBox
        '
        Me.FindTextBox.Location = New System.Drawing.Point(25, 119)
        Me.FindTextBox.Margin = New System.Windows.Forms.Padding(4)
        Me.FindTextBox.Name = "FindTextBox"
        Me.FindTextBox.Size = New System.Drawing.Size(387, 22)
        Me.FindTextBox.TabIndex = 0
        '
        'btnSelect
        '
        Me.btnSelect.Location = New System.Drawing.Point(596, 494)
        Me.btnSelect.Margin = New System.Windows.Forms.Padding(4)
        Me.btnSelect.Name = "btnSelect"
        Me.btnSelect.Size = New System.Drawing.Size(100, 28)
        Me.btnSelect.TabIndex = 4
        Me.btnSelect.Text = "Select"
        Me.btnSelect.UseVisualStyleBackColor = True
        '
        'SelectionsLabel
        '
        Me.SelectionsLabel.Location = New System.Drawing.Point(25, 494)
        Me.SelectionsLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.SelectionsLabel.Name = "SelectionsLabel"
        Me.SelectionsLabel.Size = New System.Drawing.Size(261, 16)
        Me.SelectionsLabel.TabIndex = 11
        '
        'StationsDataGridView
        '
        Me.StationsDataGridView.AllowUserToAddRows = False
        Me.StationsDataGridView.AllowUserToDeleteRows = False
        Me.StationsDataGridView.AllowUserToOrderColumns = True
        Me.StationsDataGridView.AllowUserToResizeRows = False
        Me.StationsDataGridView.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.StationsDataGridView.BackgroundColor = System.Drawing.SystemColors.ButtonFace
        Me.StationsDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.StationsDataGridView.Location = New System.Drawing.Point(25, 151)
        Me.StationsDataGridView.Margin = New System.Windows.Forms.Padding(4)
        Me.StationsDataGridView.Name = "StationsDataGridView"
        Me.StationsDataGridView.RowHeadersVisible = False
        Me.StationsDataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.StationsDataGridView.Size = New System.Drawing.Size(665, 290)
        Me.StationsDataGridView.TabIndex = 61
        '
        'TotalDisplayedLabel
        '
        Me.TotalDisplayedLabel.Location = New System.Drawing.Point(25, 459)
        Me.TotalDisplayedLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.TotalDisplayedLabel.Name = "TotalDisplayedLabel"
        Me.TotalDisplayedLabel.Size = New System.Drawing.Size(205, 21)
        Me.TotalDisplayedLabel.TabIndex = 10
        '
        'CrumbLabel
        '
        Me.CrumbLabel.Location = New System.Drawing.Point(25, 10)
        Me.CrumbLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.CrumbLabel.Name = "CrumbLabel"
        Me.CrumbLabel.Size = New System.Drawing.Size(679, 90)
        Me.CrumbLabel.TabIndex = 62
        Me.CrumbLabel.Text = "Select Stations"
        '
        'FoundLB
        '
        Me.FoundLB.Location = New System.Drawing.Point(32, 455)
        Me.FoundLB.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.FoundLB.Name = "FoundLB"
        Me.FoundLB.Size = New System.Drawing.Size(205, 21)
        Me.FoundLB.TabIndex = 68
        Me.FoundLB.Visible = False
        '
        'FirstPage
        '
        Me.FirstPage.Enabled = False
        Me.FirstPage.Location = New System.Drawing.Point(245, 448)
        Me.FirstPage.Margin = New System.Windows.Forms.Padding(4)
        Me.FirstPage.Name = "FirstPage"
        Me.FirstPage.Size = New System.Drawing.Size(39, 28)
        Me.FirstPage.TabIndex = 63
        Me.FirstPage.Text = "|<"
        Me.FirstPage.UseVisualStyleBackColor = True
        '
        'LastPage
        '
        Me.LastPage.Enabled = False
        Me.LastPage.Location = New System.Drawing.Point(467, 448)
        Me.LastPage.Margin = New System.Windows.Forms.Padding(4)
        Me.LastPage.Name = "LastPage"
        Me.LastPage.Size = New System.Drawing.Size(39, 28)
        Me.LastPage.TabIndex = 67
        Me.LastPage.Text = ">|"
        Me.LastPage.UseVisualStyleBackColor = True
        '
        'TotalPagesTB
        '
        Me.TotalPagesTB.Location = New System.Drawing.Point(331, 452)
        Me.TotalPagesTB.Margin = New System.Windows.Forms.Padding(4)
        Me.TotalPagesTB.Name = "TotalPagesTB"
        Me.TotalPagesTB.ReadOnly = True
        Me.TotalPagesTB.Size = New System.Drawing.Size(88, 22)
        Me.TotalPagesTB.TabIndex = 65
        Me.TotalPagesTB.Text = "1/1"
        Me.TotalPagesTB.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'PreviousPage
        '
        Me.PreviousPage.Enabled = False
        Me.PreviousPage.Location = New System.Drawing.Point(288, 448)
        Me.PreviousPage.Margin = New System.Windows.Forms.Padding(4)
        Me.PreviousPage.Name = "PreviousPage"
        Me.PreviousPage.Size = New System.Drawing.Size(39, 28)
        Me.PreviousPage.TabIndex = 64
        Me.PreviousPage.Text = "<"
        Me.PreviousPage.UseVisualStyleBackColor = True
        '
        'NextPage
        '
        Me.NextPage.Enabled = False
        Me.NextPage.Location = New System.Drawing.Point(424, 448)
        Me.NextPage.Margin = New System.Windows.Forms.Padding(4)
        Me.NextPage.Name = "NextPage"
        Me.NextPage.Size = New System.Drawing.Size(39, 28)
        Me.NextPage.TabIndex = 66
        Me.NextPage.Text = ">"
        Me.NextPage.UseVisualStyleBackColor = True
        '
        'uoPickStationDataTypes
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.FoundLB)
        Me.Controls.Add(Me.FirstPage)
        Me.Controls.Add(Me.LastPage)
        Me.Controls.Add(Me.TotalPagesTB)
        Me.Controls.Add(Me.PreviousPage)
        Me.Controls.Add(Me.NextPage)
        Me.Controls.Add(Me.CrumbLabel)
        Me.Controls.Add(Me.TotalDisplayedLabel)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.btnBack)
        Me.Controls.Add(Me.btnFilter)
        Me.Controls.Add(Me.FindTextBox)
        Me.Controls.Add(Me.btnSelect)
        Me.Controls.Add(Me.SelectionsLabel)
        Me.Controls.Add(Me.StationsDataGridView)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "uoPickStationDataTypes"
        Me.Size = New System.Drawing.Size(719, 534)
        CType(Me.StationsDataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CheckBox1 As CheckBox
    Friend WithEvents DataGridViewCheckBoxColumn1 As DataGridViewCheckBoxColumn
    Friend WithEvents Timer3 As Timer
    Friend WithEvents Timer2 As Timer
    Friend WithEvents Timer1 As Timer
    Friend WithEvents btnBack As Button
    Friend WithEvents btnFilter As Button
    Friend WithEvents FindTextBox As TextBox
    Friend WithEvents btnSelect As Button
    Friend WithEvents SelectionsLabel As Label
    Friend WithEvents StationsDataGridView As DataGridView
    Friend WithEvents TotalDisplayedLabel As Label
    Friend WithEvents CrumbLabel As Label
    Friend WithEvents FoundLB As Label
    Friend WithEvents FirstPage As Button
    Friend WithEvents LastPage As Button
    Friend WithEvents TotalPagesTB As TextBox
    Friend WithEvents PreviousPage As Button
    Friend WithEvents NextPage As Button
End Class

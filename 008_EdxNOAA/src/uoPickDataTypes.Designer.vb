<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class uoPickDataTypes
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
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.SelectionsLabel = New System.Windows.Forms.Label()
        Me.btnBack = New System.Windows.Forms.Button()
        Me.btnNext = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.AllTab = New System.Windows.Forms.TabPage()
        Me.Desc2Label = New System.Windows.Forms.Label()
        Me.btnFilterAll = New System.Windows.Forms.Button()
        Me.FindTextBox = New System.Windows.Forms.TextBox()
        Me.AlllstCB = New System.Windows.Forms.CheckBox()
        Me.DataGridViewAll = New System.Windows.Forms.DataGridView()
        Me.SharedlstCB = New System.Windows.Forms.CheckBox()
        Me.DataGridViewCommon = New System.Windows.Forms.DataGridView()
        Me.btnFilterCommon = New System.Windows.Forms.Button()
        Me.FindSharedTextBox = New System.Windows.Forms.TextBox()
        Me.CommonTab = New System.Windows.Forms.TabPage()
        Me.DescLabel = New System.Windows.Forms.Label()
        Me.DataTypesTabControl = New System.Windows.Forms.TabControl()
        Me.TotalFoundLabel = New System.Windows.Forms.Label()
        Me.CrumbLabel = New System.Windows.Forms.Label()
        Me.Timer3 = New System.Windows.Forms.Timer(Me.components)
        Me.AllTab.SuspendLayout()
        CType(Me.DataGridViewAll, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridViewCommon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CommonTab.SuspendLayout()
        Me.DataTypesTabControl.SuspendLayout()
        Me.SuspendLayout()
        '
        'Timer2
        '
        '
        'SelectionsLabel
        '
        Me.SelectionsLabel.Location = New System.Drawing.Point(12, 401)
        Me.SelectionsLabel.Name = "SelectionsLabel"
        Me.SelectionsLabel.Size = New System.Drawing.Size(196, 13)
        Me.SelectionsLabel.TabIndex = 6
        '
        'btnBack
        '
        Me.btnBack.Location = New System.Drawing.Point(355, 401)
        Me.btnBack.Name = "btnBack"
        Me.btnBack.Size = New System.Drawing.Size(75, 23)
        Me.btnBack.TabIndex = 1
        Me.btnBack.Text = "< Back"
        Me.btnBack.UseVisualStyleBackColor = True
        '
        'btnNext
        '
        Me.btnNext.Location = New System.Drawing.Point(436, 401)
        Me.btnNext.Name = "btnNext"
        Me.btnNext.Size = New System.Drawing.Size(75, 23)
        Me.btnNext.TabIndex = 2
        Me.btnNext.Text = "Next >"
        Me.btnNext.UseVisualStyleBackColor = True
        '
        'Timer1
        '
        '
        'AllTab
        '
        Me.AllTab.Controls.Add(Me.Desc2Label)
        Me.AllTab.Controls.Add(Me.btnFilterAll)
        Me.AllTab.Controls.Add(Me.FindTextBox)
        Me.AllTab.Controls.Add(Me.AlllstCB)
        Me.AllTab.Controls.Add(Me.DataGridViewAll)
        Me.AllTab.Location = New System.Drawing.Point(4, 22)
        Me.AllTab.Name = "AllTab"
        Me.AllTab.Padding = New System.Windows.Forms.Padding(3)
        Me.AllTab.Size = New System.Drawing.Size(505, 266)
        Me.AllTab.TabIndex = 0
        Me.AllTab.Text = "All Available"
        '
        'Desc2Label
        '
        Me.Desc2Label.Location = New System.Drawing.Point(6, 11)
        Me.Desc2Label.Name = "Desc2Label"
        Me.Desc2Label.Size = New System.Drawing.Size(493, 20)
        Me.Desc2Label.TabIndex = 60
        '
        'btnFilterAll
        '
        Me.btnFilterAll.Location = New System.Drawing.Point(304, 34)
        Me.btnFilterAll.Name = "btnFilterAll"
        Me.btnFilterAll.Size = New System.Drawing.Size(63, 23)
        Me.btnFilterAll.TabIndex = 2
        Me.btnFilterAll.Text = "Filter"
        Me.btnFilterAll.UseVisualStyleBackColor = True
        '
        'FindTextBox
        '
        Me.FindTextBox.Location = New System.Drawing.Point(6, 34)
        Me.FindTextBox.Name = "FindTextBox"
        Me.FindTextBox.Size = New System.Drawing.Size(294, 20)
        Me.FindTextBox.TabIndex = 1
        '
        'AlllstCB
        '
        Me.AlllstCB.AutoSize = True
        Me.AlllstCB.Location = New System.Drawing.Point(10, 64)
        Me.AlllstCB.Name = "AlllstCB"
        Me.AlllstCB.Size = New System.Drawing.Size(15, 14)
        Me.AlllstCB.TabIndex = 3
        Me.AlllstCB.UseVisualStyleBackColor = True
        '
        'DataGridViewAll
        '
        Me.DataGridViewAll.AllowUserToAddRows = False
        Me.DataGridViewAll.AllowUserToDeleteRows = False
        Me.DataGridViewAll.AllowUserToResizeColumns = False
        Me.DataGridViewAll.AllowUserToResizeRows = False
        Me.DataGridViewAll.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.DataGridViewAll.BackgroundColor = System.Drawing.SystemColors.ButtonFace
        Me.DataGridViewAll.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridViewAll.Location = New System.Drawing.Point(6, 60)
        Me.DataGridViewAll.Name = "DataGridViewAll"
        Me.DataGridViewAll.RowHeadersVisible = False
        Me.DataGridViewAll.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridViewAll.Size = New System.Drawing.Size(493, 201)
        Me.DataGridViewAll.TabIndex = 59
        '
        'SharedlstCB
        '
        Me.SharedlstCB.AutoSize = True
        Me.SharedlstCB.Location = New System.Drawing.Point(10, 64)
        Me.SharedlstCB.Name = "SharedlstCB"
        Me.SharedlstCB.Size = New System.Drawing.Size(15, 14)
        Me.SharedlstCB.TabIndex = 3
        Me.SharedlstCB.UseVisualStyleBackColor = True
        '
        'DataGridViewCommon
        '
        Me.DataGridViewCommon.AllowUserToAddRows = False
        Me.DataGridViewCommon.AllowUserToDeleteRows = False
        Me.DataGridViewCommon.AllowUserToResizeColumns = False
        Me.DataGridViewCommon.AllowUserToResizeRows = False
        Me.DataGridViewCommon.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.DataGridViewCommon.BackgroundColor = System.Drawing.SystemColors.ButtonFace
        Me.DataGridViewCommon.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridViewCommon.Location = New System.Drawing.Point(6, 60)
        Me.DataGridViewCommon.Name = "DataGridViewCommon"
        Me.DataGridViewCommon.RowHeadersVisible = False
        Me.DataGridViewCommon.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridViewCommon.Size = New System.Drawing.Size(493, 201)
        Me.DataGridViewCommon.TabIndex = 3
        '
        'btnFilterCommon
        '
        Me.btnFilterCommon.Location = New System.Drawing.Point(304, 34)
        Me.btnFilterCommon.Name = "btnFilterCommon"
        Me.btnFilterCommon.Size = New System.Drawing.Size(61, 23)
        Me.btnFilterCommon.TabIndex = 1
        Me.btnFilterCommon.Text = "Filter"
        Me.btnFilterCommon.UseVisualStyleBackColor = True
        '
        'FindSharedTextBox
        '
        Me.FindSharedTextBox.Location = New System.Drawing.Point(6, 34)
        Me.FindSharedTextBox.Name = "FindSharedTextBox"
        Me.FindSharedTextBox.Size = New System.Drawing.Size(291, 20)
        Me.FindSharedTextBox.TabIndex = 0
        '
        'CommonTab
        '
        Me.CommonTab.BackColor = System.Drawing.SystemColors.Control
        Me.CommonTab.Controls.Add(Me.DescLabel)
        Me.CommonTab.Controls.Add(Me.btnFilterCommon)
        Me.CommonTab.Controls.Add(Me.FindSharedTextBox)
        Me.CommonTab.Controls.Add(Me.SharedlstCB)
        Me.CommonTab.Controls.Add(Me.DataGridViewCommon)
        Me.CommonTab.Location = New System.Drawing.Point(4, 22)
        Me.CommonTab.Name = "CommonTab"
        Me.CommonTab.Padding = New System.Windows.Forms.Padding(3)
        Me.CommonTab.Size = New System.Drawing.Size(505, 266)
        Me.CommonTab.TabIndex = 1
        Me.CommonTab.Text = "Shared"
        '
        'DescLabel
        '
        Me.DescLabel.Location = New System.Drawing.Point(6, 11)
        Me.DescLabel.Name = "DescLabel"
        Me.DescLabel.Size = New System.Drawing.Size(495, 20)
        Me.DescLabel.TabIndex = 4
        '
        'DataTypesTabControl
        '
        Me.DataTypesTabControl.Controls.Add(Me.CommonTab)
        Me.DataTypesTabControl.Controls.Add(Me.AllTab)
        Me.DataTypesTabControl.Location = New System.Drawing.Point(8, 68)
        Me.DataTypesTabControl.Name = "DataTypesTabControl"
        Me.DataTypesTabControl.SelectedIndex = 0
        Me.DataTypesTabControl.Size = New System.Drawing.Size(513, 292)
        Me.DataTypesTabControl.TabIndex = 0
        '
        'TotalFoundLabel
        '
        Me.TotalFoundLabel.Location = New System.Drawing.Point(12, 373)
        Me.TotalFoundLabel.Name = "TotalFoundLabel"
        Me.TotalFoundLabel.Size = New System.Drawing.Size(154, 17)
        Me.TotalFoundLabel.TabIndex = 5
        '
        'CrumbLabel
        '
        Me.CrumbLabel.Location = New System.Drawing.Point(8, 8)
        Me.CrumbLabel.Name = "CrumbLabel"
        Me.CrumbLabel.Size = New System.Drawing.Size(509, 51)
        Me.CrumbLabel.TabIndex = 7
        Me.CrumbLabel.Text = "Select Data Types:"
        '
        'Timer3
        '
        '
        'FilterDataTypesTab_Frm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.CrumbLabel)
        Me.Controls.Add(Me.TotalFoundLabel)
        Me.Controls.Add(Me.SelectionsLabel)
        Me.Controls.Add(Me.btnBack)
        Me.Controls.Add(Me.btnNext)
        Me.Controls.Add(Me.DataTypesTabControl)
        Me.Name = "FilterDataTypesTab_Frm"
        Me.Size = New System.Drawing.Size(539, 434)
        Me.AllTab.ResumeLayout(False)
        Me.AllTab.PerformLayout()
        CType(Me.DataGridViewAll, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridViewCommon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CommonTab.ResumeLayout(False)
        Me.CommonTab.PerformLayout()
        Me.DataTypesTabControl.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Timer2 As Timer
    Friend WithEvents SelectionsLabel As Label
    Friend WithEvents btnBack As Button
    Friend WithEvents btnNext As Button
    Friend WithEvents Timer1 As Timer
    Friend WithEvents AllTab As TabPage
    Friend WithEvents btnFilterAll As Button
    Friend WithEvents FindTextBox As TextBox
    Friend WithEvents AlllstCB As CheckBox
    Friend WithEvents DataGridViewAll As DataGridView
    Friend WithEvents SharedlstCB As CheckBox
    Friend WithEvents DataGridViewCommon As DataGridView
    Friend WithEvents btnFilterCommon As Button
    Friend WithEvents FindSharedTextBox As TextBox
    Friend WithEvents CommonTab As TabPage
    Friend WithEvents DataTypesTabControl As TabControl
    Friend WithEvents TotalFoundLabel As Label
    Friend WithEvents CrumbLabel As Label
    Friend WithEvents Desc2Label As Label
    Friend WithEvents DescLabel As Label
    Friend WithEvents Timer3 As Timer
End Class

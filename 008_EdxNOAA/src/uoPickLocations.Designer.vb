<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class uoPickLocations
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
        Me.Timer3 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.LocationCategoriesCB = New System.Windows.Forms.ComboBox()
        Me.btnResetSelection = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.CrumbLabel = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.chckSelectAll = New System.Windows.Forms.CheckBox()
        Me.SelectionsLabel = New System.Windows.Forms.Label()
        Me.FoundLB = New System.Windows.Forms.Label()
        Me.btnFilter = New System.Windows.Forms.Button()
        Me.FirstPage = New System.Windows.Forms.Button()
        Me.LastPage = New System.Windows.Forms.Button()
        Me.TotalPagesTB = New System.Windows.Forms.TextBox()
        Me.PreviousPage = New System.Windows.Forms.Button()
        Me.NextPage = New System.Windows.Forms.Button()
        Me.LocationsListBox = New System.Windows.Forms.CheckedListBox()
        Me.FilterTB = New System.Windows.Forms.TextBox()
        Me.btnNext = New System.Windows.Forms.Button()
        Me.SelectedOnly = New System.Windows.Forms.Button()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Timer3
        '
        '
        'Timer2
        '
        '
        'Timer1
        '
        '
        'LocationCategoriesCB
        '
        Me.LocationCategoriesCB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.LocationCategoriesCB.FormattingEnabled = True
        Me.LocationCategoriesCB.Location = New System.Drawing.Point(245, 27)
        Me.LocationCategoriesCB.Margin = New System.Windows.Forms.Padding(4)
        Me.LocationCategoriesCB.Name = "LocationCategoriesCB"
        Me.LocationCategoriesCB.Size = New System.Drawing.Size(339, 24)
        Me.LocationCategoriesCB.Sorted = True
        Me.LocationCategoriesCB.TabIndex = 109
        '
        'btnResetSelection
        '
        Me.btnResetSelection.Location = New System.Drawing.Point(610, 87)
        Me.btnResetSelection.Margin = New System.Windows.Forms.Padding(4)
        Me.btnResetSelection.Name = "btnResetSelection"
        Me.btnResetSelection.Size = New System.Drawing.Size(81, 28)
        Me.btnResetSelection.TabIndex = 107
        Me.btnResetSelection.Text = "Reset"
        Me.btnResetSelection.UseVisualStyleBackColor = True
        Me.btnResetSelection.Visible = False
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(32, 67)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(481, 17)
        Me.Label3.TabIndex = 106
        Me.Label3.Text = "Filter By:"
        '
        'CrumbLabel
        '
        Me.CrumbLabel.Location = New System.Drawing.Point(33, 30)
        Me.CrumbLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.CrumbLabel.Name = "CrumbLabel"
        Me.CrumbLabel.Size = New System.Drawing.Size(199, 19)
        Me.CrumbLabel.TabIndex = 104
        Me.CrumbLabel.Text = "Select Location Category"
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.SelectedOnly)
        Me.Panel1.Controls.Add(Me.chckSelectAll)
        Me.Panel1.Location = New System.Drawing.Point(32, 121)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(4)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(664, 30)
        Me.Panel1.TabIndex = 105
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(27, 6)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(0, 16)
        Me.Label1.TabIndex = 55
        Me.Label1.Visible = False
        '
        'chckSelectAll
        '
        Me.chckSelectAll.AutoSize = True
        Me.chckSelectAll.Location = New System.Drawing.Point(3, 6)
        Me.chckSelectAll.Margin = New System.Windows.Forms.Padding(4)
        Me.chckSelectAll.Name = "chckSelectAll"
        Me.chckSelectAll.Size = New System.Drawing.Size(129, 20)
        Me.chckSelectAll.TabIndex = 3
        Me.chckSelectAll.Text = "Select All Visible"
        Me.chckSelectAll.UseVisualStyleBackColor = True
        '
        'SelectionsLabel
        '
        Me.SelectionsLabel.Location = New System.Drawing.Point(32, 483)
        Me.SelectionsLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.SelectionsLabel.Name = "SelectionsLabel"
        Me.SelectionsLabel.Size = New System.Drawing.Size(261, 16)
        Me.SelectionsLabel.TabIndex = 101
        '
        'FoundLB
        '
        Me.FoundLB.Location = New System.Drawing.Point(32, 448)
        Me.FoundLB.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.FoundLB.Name = "FoundLB"
        Me.FoundLB.Size = New System.Drawing.Size(205, 21)
        Me.FoundLB.TabIndex = 102
        Me.FoundLB.Visible = False
        '
        'btnFilter
        '
        Me.btnFilter.Location = New System.Drawing.Point(424, 85)
        Me.btnFilter.Margin = New System.Windows.Forms.Padding(4)
        Me.btnFilter.Name = "btnFilter"
        Me.btnFilter.Size = New System.Drawing.Size(81, 28)
        Me.btnFilter.TabIndex = 94
        Me.btnFilter.Text = "Filter"
        Me.btnFilter.UseVisualStyleBackColor = True
        '
        'FirstPage
        '
        Me.FirstPage.Location = New System.Drawing.Point(245, 441)
        Me.FirstPage.Margin = New System.Windows.Forms.Padding(4)
        Me.FirstPage.Name = "FirstPage"
        Me.FirstPage.Size = New System.Drawing.Size(39, 28)
        Me.FirstPage.TabIndex = 96
        Me.FirstPage.Text = "|<"
        Me.FirstPage.UseVisualStyleBackColor = True
        '
        'LastPage
        '
        Me.LastPage.Location = New System.Drawing.Point(467, 441)
        Me.LastPage.Margin = New System.Windows.Forms.Padding(4)
        Me.LastPage.Name = "LastPage"
        Me.LastPage.Size = New System.Drawing.Size(39, 28)
        Me.LastPage.TabIndex = 100
        Me.LastPage.Text = ">|"
        Me.LastPage.UseVisualStyleBackColor = True
        '
        'TotalPagesTB
        '
        Me.TotalPagesTB.Location = New System.Drawing.Point(331, 444)
        Me.TotalPagesTB.Margin = New System.Windows.Forms.Padding(4)
        Me.TotalPagesTB.Name = "TotalPagesTB"
        Me.TotalPagesTB.ReadOnly = True
        Me.TotalPagesTB.Size = New System.Drawing.Size(88, 22)
        Me.TotalPagesTB.TabIndex = 98
        Me.TotalPagesTB.Text = "1/1"
        Me.TotalPagesTB.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'PreviousPage
        '
        Me.PreviousPage.Location = New System.Drawing.Point(288, 441)
        Me.PreviousPage.Margin = New System.Windows.Forms.Padding(4)
        Me.PreviousPage.Name = "PreviousPage"
        Me.PreviousPage.Size = New System.Drawing.Size(39, 28)
        Me.PreviousPage.TabIndex = 97
        Me.PreviousPage.Text = "<"
        Me.PreviousPage.UseVisualStyleBackColor = True
        '
        'NextPage
        '
        Me.NextPage.Location = New System.Drawing.Point(424, 441)
        Me.NextPage.Margin = New System.Windows.Forms.Padding(4)
        Me.NextPage.Name = "NextPage"
        Me.NextPage.Size = New System.Drawing.Size(39, 28)
        Me.NextPage.TabIndex = 99
        Me.NextPage.Text = ">"
        Me.NextPage.UseVisualStyleBackColor = True
        '
        'LocationsListBox
        '
        Me.LocationsListBox.CheckOnClick = True
        Me.LocationsListBox.FormattingEnabled = True
        Me.LocationsListBox.Location = New System.Drawing.Point(32, 150)
        Me.LocationsListBox.Margin = New System.Windows.Forms.Padding(4)
        Me.LocationsListBox.Name = "LocationsListBox"
        Me.LocationsListBox.Size = New System.Drawing.Size(664, 276)
        Me.LocationsListBox.Sorted = True
        Me.LocationsListBox.TabIndex = 95
        '
        'FilterTB
        '
        Me.FilterTB.AcceptsReturn = True
        Me.FilterTB.Location = New System.Drawing.Point(32, 87)
        Me.FilterTB.Margin = New System.Windows.Forms.Padding(4)
        Me.FilterTB.Name = "FilterTB"
        Me.FilterTB.Size = New System.Drawing.Size(387, 22)
        Me.FilterTB.TabIndex = 93
        '
        'btnNext
        '
        Me.btnNext.Location = New System.Drawing.Point(597, 483)
        Me.btnNext.Margin = New System.Windows.Forms.Padding(4)
        Me.btnNext.Name = "btnNext"
        Me.btnNext.Size = New System.Drawing.Size(100, 28)
        Me.btnNext.TabIndex = 103
        Me.btnNext.Text = "Next >"
        Me.btnNext.UseVisualStyleBackColor = True
        '
        'SelectedOnly
        '
        Me.SelectedOnly.Location = New System.Drawing.Point(551, 0)
        Me.SelectedOnly.Margin = New System.Windows.Forms.Padding(4)
        Me.SelectedOnly.Name = "SelectedOnly"
        Me.SelectedOnly.Size = New System.Drawing.Size(107, 28)
        Me.SelectedOnly.TabIndex = 108
        Me.SelectedOnly.Text = "See Selected"
        Me.SelectedOnly.UseVisualStyleBackColor = True
        Me.SelectedOnly.Visible = False
        '
        'uoPickLocations
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.LocationCategoriesCB)
        Me.Controls.Add(Me.btnResetSelection)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.CrumbLabel)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.SelectionsLabel)
        Me.Controls.Add(Me.FoundLB)
        Me.Controls.Add(Me.btnFilter)
        Me.Controls.Add(Me.FirstPage)
        Me.Controls.Add(Me.LastPage)
        Me.Controls.Add(Me.TotalPagesTB)
        Me.Controls.Add(Me.PreviousPage)
        Me.Controls.Add(Me.NextPage)
        Me.Controls.Add(Me.LocationsListBox)
        Me.Controls.Add(Me.FilterTB)
        Me.Controls.Add(Me.btnNext)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "uoPickLocations"
        Me.Size = New System.Drawing.Size(729, 527)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Timer3 As Timer
    Friend WithEvents Timer2 As Timer
    Friend WithEvents Timer1 As Timer
    Friend WithEvents LocationCategoriesCB As ComboBox
    Friend WithEvents btnResetSelection As Button
    Friend WithEvents Label3 As Label
    Friend WithEvents CrumbLabel As Label
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Label1 As Label
    Friend WithEvents chckSelectAll As CheckBox
    Friend WithEvents SelectionsLabel As Label
    Friend WithEvents FoundLB As Label
    Friend WithEvents btnFilter As Button
    Friend WithEvents FirstPage As Button
    Friend WithEvents LastPage As Button
    Friend WithEvents TotalPagesTB As TextBox
    Friend WithEvents PreviousPage As Button
    Friend WithEvents NextPage As Button
    Friend WithEvents LocationsListBox As CheckedListBox
    Friend WithEvents FilterTB As TextBox
    Friend WithEvents btnNext As Button
    Friend WithEvents SelectedOnly As Button
End Class

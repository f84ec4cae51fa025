<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class uoSearchPanel
    Inherits System.Windows.Forms.UserControl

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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.CrumbLabel = New System.Windows.Forms.Label()
        Me.DatasetsListView = New System.Windows.Forms.ListView()
        Me.btnLocations = New System.Windows.Forms.Button()
        Me.btnStations = New System.Windows.Forms.Button()
        Me.SelectedLabel = New System.Windows.Forms.Label()
        Me.SelectedListBox = New System.Windows.Forms.ListBox()
        Me.SuspendLayout()
        '
        'CrumbLabel
        '
        Me.CrumbLabel.Location = New System.Drawing.Point(12, 9)
        Me.CrumbLabel.Name = "CrumbLabel"
        Me.CrumbLabel.Size = New System.Drawing.Size(700, 20)
        Me.CrumbLabel.Text = "NOAA Climate Data Online: select a dataset, then pick locations or type station ids."
        '
        'DatasetsListView
        '
        Me.DatasetsListView.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.DatasetsListView.Columns.Add("Id", 120)
        Me.DatasetsListView.Columns.Add("Name", 300)
        Me.DatasetsListView.Columns.Add("Freq", 50)
        Me.DatasetsListView.Columns.Add("From", 100)
        Me.DatasetsListView.Columns.Add("To", 100)
        Me.DatasetsListView.FullRowSelect = True
        Me.DatasetsListView.HideSelection = False
        Me.DatasetsListView.Location = New System.Drawing.Point(12, 34)
        Me.DatasetsListView.MultiSelect = False
        Me.DatasetsListView.Name = "DatasetsListView"
        Me.DatasetsListView.Size = New System.Drawing.Size(700, 200)
        Me.DatasetsListView.TabIndex = 0
        Me.DatasetsListView.View = System.Windows.Forms.View.Details
        '
        'btnLocations
        '
        Me.btnLocations.Location = New System.Drawing.Point(12, 242)
        Me.btnLocations.Name = "btnLocations"
        Me.btnLocations.Size = New System.Drawing.Size(180, 28)
        Me.btnLocations.TabIndex = 1
        Me.btnLocations.Text = "Select by Location >"
        '
        'btnStations
        '
        Me.btnStations.Location = New System.Drawing.Point(200, 242)
        Me.btnStations.Name = "btnStations"
        Me.btnStations.Size = New System.Drawing.Size(180, 28)
        Me.btnStations.TabIndex = 2
        Me.btnStations.Text = "Enter Station IDs >"
        '
        'SelectedLabel
        '
        Me.SelectedLabel.Location = New System.Drawing.Point(12, 282)
        Me.SelectedLabel.Name = "SelectedLabel"
        Me.SelectedLabel.Size = New System.Drawing.Size(700, 20)
        Me.SelectedLabel.Text = "Series added:"
        '
        'SelectedListBox
        '
        Me.SelectedListBox.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.SelectedListBox.Location = New System.Drawing.Point(12, 305)
        Me.SelectedListBox.Name = "SelectedListBox"
        Me.SelectedListBox.Size = New System.Drawing.Size(700, 200)
        Me.SelectedListBox.TabIndex = 3
        '
        'uoSearchPanel
        '
        Me.Controls.Add(Me.CrumbLabel)
        Me.Controls.Add(Me.DatasetsListView)
        Me.Controls.Add(Me.btnLocations)
        Me.Controls.Add(Me.btnStations)
        Me.Controls.Add(Me.SelectedLabel)
        Me.Controls.Add(Me.SelectedListBox)
        Me.Name = "uoSearchPanel"
        Me.Size = New System.Drawing.Size(724, 520)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents CrumbLabel As System.Windows.Forms.Label
    Friend WithEvents DatasetsListView As System.Windows.Forms.ListView
    Friend WithEvents btnLocations As System.Windows.Forms.Button
    Friend WithEvents btnStations As System.Windows.Forms.Button
    Friend WithEvents SelectedLabel As System.Windows.Forms.Label
    Friend WithEvents SelectedListBox As System.Windows.Forms.ListBox
End Class

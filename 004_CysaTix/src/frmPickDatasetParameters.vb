''' <summary>
''' Second picker: one list per parameter of the dataset (Year aside, which is always ALL), each
''' offering the parameter's values and, where it accepts several, ALL. Next opens frmPickSeries
''' with the filter "Param=value&amp;Param=value".
''' </summary>
Public Class frmPickDatasetParameters

    ''' <summary>
    ''' Parent main form; its frmDict is where this picker finds the dataset picker for Back and
    ''' registers the series picker for Next.
    ''' </summary>
    Private mfrmParent As frmMain
    Public mPrefs As BEADatabaseMgr.BEAPrefs
    Private mdsInfo As DataSetInfo
    ''' <summary>
    ''' Empty until Timer1_Tick replaces it with the parsed parameter list, so Next clicked before
    ''' the downloads finish builds no filter.
    ''' </summary>
    Private mParams As New List(Of DatasetParameter)
    Private mValues As New Hashtable ' UPPER name → List(Of KeyValuePair(code, description))
    ''' <summary>
    ''' Keyed by ParameterName as the service spells it, unlike mValues, which is keyed upper-case;
    ''' a parameter gets an entry only once its values have downloaded.
    ''' </summary>
    Private mCombos As New Dictionary(Of String, ComboBox)

    Public Sub New(frmParent As Form,
                   ByRef rPrefs As BEADatabaseMgr.BEAPrefs,
                   ByRef rdsInfo As DataSetInfo)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        mfrmParent = frmParent
        mPrefs = rPrefs
        mdsInfo = rdsInfo
    End Sub

    Private Sub frmPickDatasetParameters_HandleDestroyed(sender As Object, e As EventArgs) Handles Me.HandleDestroyed
        ' Whatever way the window goes away, its DialogResult ends as Cancel.
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub frmPickDatasetParameters_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = "Bureau of Economic Analysis"
        CrumbLabel.Text = "Select Parameters:" & vbCrLf & vbCrLf & "Dataset: " & mdsInfo.dsDescription & " (" & mdsInfo.dsName & ")"
        ' The downloads run on the first tick, after the form has been shown.
        Timer1.Enabled = True
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' Disabled first so the downloads run once; the flow is the parameter list, then one
        ' GetParameterValues request per remaining parameter, each adding a label and combo row.
        Timer1.Enabled = False
        Dim url As String = mPrefs.ServerURL & "?UserID=" & mPrefs.APIKey &
            "&method=GetParameterList&datasetname=" & mdsInfo.dsName & "&resultformat=json"
        Dim sErr As String = ""
        Dim info As String = ""
        Dim s As String = mPrefs.parser.DownloadData(mfrmParent, url, sErr, "Parameters", info)
        ' DownloadData hands back this literal text when the user stops the download; leaving here
        ' leaves the form without rows.
        If s.Equals("User cancelled") Then
            Exit Sub
        End If
        If sErr.Length > 0 Then
            MsgBox(sErr, MsgBoxStyle.Critical, "BEA Database Error")
            Exit Sub
        End If
        Dim apiErr As APIErrorInfo = Nothing
        mParams = mPrefs.parser.ParseParameterListResponse(s, apiErr)
        If apiErr IsNot Nothing Then
            MsgBox(If(apiErr.errorDetailDescr, apiErr.errorDescription), MsgBoxStyle.Critical, "BEA Database Error")
            Exit Sub
        End If
        ' Year gets no row, since the series picker asks for every year.
        mParams.RemoveAll(Function(p) p.ParameterName.ToUpper() = "YEAR")

        ParamsPanel.SuspendLayout()
        ' One row per parameter plus one spare; layout is suspended so the panel arranges itself
        ' once after all rows are added.
        ParamsPanel.RowCount = mParams.Count + 1
        For Each prm In mParams
            url = mPrefs.ServerURL & "?UserID=" & mPrefs.APIKey & "&method=GetParameterValues&datasetname=" &
                mdsInfo.dsName & "&ParameterName=" & prm.ParameterName & "&resultformat=json"
            s = mPrefs.parser.DownloadData(mfrmParent, url, sErr, prm.ParameterName, info)
            If s.Equals("User cancelled") Then
                ' Stopping on cancel or error keeps the rows already built; the parameters after
                ' it get no combo, and btnNext skips them.
                Exit For
            End If
            If sErr.Length > 0 Then
                MsgBox(sErr, MsgBoxStyle.Critical, "BEA Database Error")
                Exit For
            End If
            Dim values = mPrefs.parser.ParseParameterValuesResponse(s, apiErr)
            ' Stored upper-case so btnNext finds the list under the same key.
            mValues(prm.ParameterName.ToUpper()) = values

            Dim lbl As New Label With {.Text = prm.ParameterName & If(prm.ParameterIsRequiredFlag, " *", "") &
                                       vbCrLf & prm.ParameterDescription, .Dock = DockStyle.Fill, .AutoSize = True}
            Dim cb As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Dock = DockStyle.Fill, .Name = prm.ParameterName}
            ' When offered, ALL is item 0, which shifts every value's item index up by one.
            If AllowsAll(prm) Then
                cb.Items.Add("ALL")
            End If
            For Each kv In values
                cb.Items.Add(kv.Key & " - " & kv.Value)
            Next
            ' Example: values A, B, C, default B, ALL offered gives items ALL, A, B, C; idx is 1,
            ' so SelectedIndex is 2. With no matching default the first item is picked (ALL when
            ' offered), and -1 when the list is empty.
            Dim idx As Integer = values.FindIndex(Function(kv) kv.Key.Equals(prm.ParameterDefaultValue, StringComparison.OrdinalIgnoreCase))
            cb.SelectedIndex = If(idx >= 0, idx + If(AllowsAll(prm), 1, 0), If(cb.Items.Count > 0, 0, -1))
            mCombos(prm.ParameterName) = cb
            ParamsPanel.Controls.Add(lbl)
            ParamsPanel.Controls.Add(cb)
        Next
        ParamsPanel.ResumeLayout()
        ' Counts parameters after Year's removal, including any whose rows were not built because
        ' the loop stopped.
        SelectionsLabel.Text = "Parameters: " & mParams.Count
    End Sub

    ''' <summary>
    ''' Used both to add ALL and to convert SelectedIndex back to a value position, so Load and
    ''' btnNext stay in step.
    ''' </summary>
    Private Shared Function AllowsAll(prm As DatasetParameter) As Boolean
        Return prm.MultipleAcceptedFlag OrElse prm.AllValue.Length > 0
    End Function

    ''' <summary>
    ''' "Param=value" for each parameter joined by "&amp;", in the given order, e.g.
    ''' "TableName=T10105&amp;Frequency=ALL". Year is left out (frmPickSeries asks for all years);
    ''' a parameter with no value picked too.
    ''' </summary>
    Public Shared Function BuildFilter(params As List(Of DatasetParameter)) As String
        Dim parts As New List(Of String)
        For Each prm In params
            ' Name compared upper-case so any casing of Year is dropped; an unpicked parameter
            ' (Nothing) adds no part, and with none picked the result is empty.
            If prm.ParameterName.ToUpper() <> "YEAR" AndAlso Not String.IsNullOrEmpty(prm.SelectedValue) Then
                parts.Add(prm.ParameterName & "=" & prm.SelectedValue)
            End If
        Next
        Return String.Join("&", parts)
    End Function

    Private Sub btnNext_Click(sender As Object, e As EventArgs) Handles btnNext.Click
        ' Keyed by upper-case name, so its keys stay in sorted order.
        Dim paramsList As New SortedList ' UPPER name → DatasetParameter
        Dim paramInfoHT As New Hashtable ' UPPER name → List(Of KeyValuePair(code, description))
        For Each prm In mParams
            If Not mCombos.ContainsKey(prm.ParameterName) Then
                Continue For
            End If
            Dim cb As ComboBox = mCombos(prm.ParameterName)
            Dim values As List(Of KeyValuePair(Of String, String)) = mValues(prm.ParameterName.ToUpper())
            ' Example with ALL offered: SelectedIndex 0 gives idx -1 and "ALL"; SelectedIndex 3
            ' gives values(2). Without ALL, index 0 gives values(0). SelectedIndex -1 leaves
            ' Nothing, which BuildFilter drops.
            Dim idx As Integer = cb.SelectedIndex - If(AllowsAll(prm), 1, 0)
            prm.SelectedValue = If(idx >= 0, values(idx).Key, If(cb.SelectedIndex = 0, "ALL", Nothing))
            ' prm is the same object held in mParams, so the SelectedValue set above is what
            ' BuildFilter reads.
            paramsList(prm.ParameterName.ToUpper()) = prm
            paramInfoHT(prm.ParameterName.ToUpper()) = values
        Next
        Dim filter As String = BuildFilter(mParams)
        ' With nothing picked, Next does nothing.
        If filter.Length = 0 Then
            Exit Sub
        End If

        Me.Hide()
        ' Keys are copied with ToList before removing, so every earlier series picker is dropped
        ' from frmDict and only the new one is registered.
        For Each key In mfrmParent.frmDict.Where(Function(kv) TypeOf kv.Value Is frmPickSeries).Select(Function(kv) kv.Key).ToList()
            mfrmParent.frmDict.Remove(key)
        Next
        Dim frm As New frmPickSeries(mfrmParent, mPrefs, mdsInfo, filter, paramsList, paramInfoHT)
        mfrmParent.frmDict.Add(frm.Name, frm)
        AddHandler frm.FormClosed, AddressOf mfrmParent.EndPickers
        frm.StartPosition = FormStartPosition.CenterParent
        ' The series picker opens at this form's current size.
        frm.Size = Me.Size
        ' Blocks until the series picker closes; its Back shows this form again.
        frm.ShowDialog(mfrmParent)
    End Sub

    Private Sub btnBack_Click(sender As Object, e As EventArgs) Handles btnBack.Click
        ' Only the first dataset picker found in frmDict is shown, resized to match this form.
        Me.Hide()
        For Each kvp As KeyValuePair(Of String, Form) In mfrmParent.frmDict
            If (TypeOf kvp.Value Is frmPickDataset) Then
                kvp.Value.Size = Me.Size
                kvp.Value.Show()
                ' Under Mono the form comes back disabled while this dialog's loop is still running.
                kvp.Value.Enabled = True
                Exit For
            End If
        Next
    End Sub
End Class

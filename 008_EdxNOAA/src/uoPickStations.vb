' Collects NOAA station IDs typed or pasted into a text box, then hands them on to a data-type
' picker. On Next, each whitespace-separated token becomes a "stationid=" entry. The control then
' hides itself and replaces any picker on the parent form that was built for the same dataset and
' the same station list. Parser, prefs and dataset attributes are only stored here, to be passed
' to that picker.
Imports System.Windows.Forms
Public Class uoPickStations
    Private prefs As NOAADatabaseMgr.NOAAPrefs
    Private frmParent As Form
    Private parser As clsJsonResponseReader
    Private datasetId As String
    Private datasetAttrHT As Hashtable
    Private ReadOnly limit As Integer = 1000

    Public Sub New(ByVal frmParent As System.Windows.Forms.Form, ByVal vparser As clsJsonResponseReader,
                   ByRef rPrefs As NOAADatabaseMgr.NOAAPrefs, ByVal vDatasetId As String, ByRef datasetAttrHT As Hashtable)
        ' This call is required by the designer. 
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call. 

        Me.prefs = rPrefs
        ' The parent form is kept because the next step's control is added to its Controls
        ' collection.
        Me.frmParent = frmParent
        Me.parser = vparser
        Me.datasetId = vDatasetId
        Me.datasetAttrHT = datasetAttrHT

    End Sub
    Private Sub uoPickStations_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim msg As String = "Enter or Paste Station IDs" & vbCrLf & vbCrLf _
             & "Example:" & vbCrLf & vbCrLf _
             & "    GHCND:KG000038619 " & vbCrLf _
             & "    GHCND:MXM00076805"

        msg = msg + vbCrLf & vbCrLf & "(Make sure to input each ID on a separate line for accurate processing.)"

        lblCrumb.Text = msg


    End Sub
    Private Sub GetStation(ByVal url As String)


    End Sub


    Private Sub btnNext_Click(sender As Object, e As EventArgs) Handles btnNext.Click

        ' Text holding only spaces or line breaks passes this check and yields an empty station
        ' list.
        If richTextStationIds.Text = "" Then
            MsgBox("You need to  enter station id(s)")
            Return
        End If

        Dim aSelectedStationIds As String() = GetSelectedStationIds()

        Dim stationsList As New List(Of String)

        Dim ctl As Control

        Dim upd As uoPickDataTypes
        Dim typesList As New List(Of String)

        For Each s As String In aSelectedStationIds

            stationsList.Add("stationid=" + s)

        Next s

        ' Only hidden, not removed, so it remains among the parent's controls.
        Me.Hide()

        For Each ctl In frmParent.Controls

            If TypeOf ctl Is uoPickDataTypes Then

                Dim u As uoPickDataTypes = CType(ctl, uoPickDataTypes)

                ' Lists are compared by their comma-joined text, so the same IDs in a different
                ' order count as a different picker.
                If u.locationCategoryId.Equals("stations") And u.datasetId.Equals(Me.datasetId) And
                    String.Join(",", u.mlocationsList.ToArray()).Equals(String.Join(",", stationsList.ToArray())) Then
                    frmParent.Controls.Remove(ctl)
                    ' Leaving the loop right after the removal stops enumeration over the
                    ' collection that was just changed.
                    Exit For
                End If
            End If
        Next ctl

        ' The types list starts empty for the new picker.
        upd = New uoPickDataTypes(frmParent, parser, Me.prefs, Me.datasetId, datasetAttrHT, stationsList, typesList, "stations", "stations")

        frmParent.Controls.Add(upd)

    End Sub


    Private Function GetSelectedStationIds() As String()

        Dim a As String() = Nothing

        Dim stationIdList As New List(Of String)

        For i = 0 To richTextStationIds.Lines.Length() - 1

            If richTextStationIds.Lines(i) <> "" Then

                ' Splitting on single spaces leaves empty tokens between repeated spaces, e.g. "A
                ' B" gives "A", "", "B". The check below drops them, so two IDs remain.
                a = richTextStationIds.Lines(i).Trim().Split(" ")

                For j = 0 To a.Count - 1

                    If a(j).Trim() <> "" Then
                        stationIdList.Add(a(j))
                    End If
                Next j
            End If
        Next i


        Return stationIdList.ToArray()


    End Function

    Private Sub btnPaste_Click(sender As Object, e As EventArgs) Handles btnPaste.Click

        If System.Windows.Forms.Clipboard.ContainsText Then
            ' Replaces any text already in the box rather than appending to it.
            richTextStationIds.Text = System.Windows.Forms.Clipboard.GetText()
        End If
    End Sub

End Class

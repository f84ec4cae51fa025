' This WinForms user control is exposed to COM as a database browser for EViews through the Edx
' interface. It talks to the host only by raising BrowserEvent through SendMessage, which returns
' whatever the handler stores in the ByRef result. On load it asks the host to hide its database
' window, adds a search panel and reports its starting size as recorded by SizeChanged.
' PrepareCurrentSelection turns the chosen series into per-series attribute tables for the
' database, and destroying the window handle sends Exit.
Imports EViewsEdxNet
Imports EViewsEdx
''' <summary>
''' ComSourceInterfaces lets COM clients receive BrowserEvent through the IDatabaseBrowserEvents
''' interface.
''' </summary>
<System.Runtime.InteropServices.ComSourceInterfaces(GetType(EViewsEdxNet.IDatabaseBrowserEvents))>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)>
<System.Runtime.InteropServices.ComVisible(True)>
Public Class BrowserControl
    Implements EViewsEdx.IDatabaseBrowser

    ''' <summary>
    ''' Result is ByRef so the host's handler can hand a reply back to SendMessage.
    ''' </summary>
    Event BrowserEvent(ByVal commandId As EViewsEdx.MessageId, ByVal commandArgs As Object,
                       ByRef Result As Object)

    Private mDbMgr As NOAADatabaseMgr
    Public mDb As NOAADatabase

    Public mSelectedSeriesIds As List(Of String)
    Public mDatasetAttrs As Hashtable


    ''' <summary>
    ''' Zero means no size has been recorded yet; if Load runs before any SizeChanged, the host is
    ''' told "0x0".
    ''' </summary>
    Private mInitialWidth As Integer = 0
    Private mInitialHeight As Integer = 0

    Sub New(ByRef rMgr As NOAADatabaseMgr,
            ByRef rDb As NOAADatabase)

        ' This call is required by the designer.   
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        mDbMgr = rMgr
        mDb = rDb

    End Sub

    Private Sub BrowserControl_Load(sender As Object, e As System.EventArgs) Handles Me.Load

        ' Add the search panel
        SendMessage(EViewsEdx.MessageId.HideDbWin)

        ' The panel is given this control and the manager's preferences.
        Dim loCtl = New uoSearchPanel(Me, mDbMgr.mPrefs)
        Me.Controls.Add(loCtl)
        ' The size goes out as "WidthxHeight", for example 640 and 480 become "640x480".
        SendMessage(EViewsEdx.MessageId.UserControlSize,
                    mInitialWidth.ToString + "x" + mInitialHeight.ToString)

    End Sub

    ''' <summary>
    ''' Each selected series must have its datasetId present in datasetsAttrs, because a missing
    ''' entry leaves datasetAttr as Nothing and the indexing below then throws.
    ''' </summary>
    Public Sub PrepareCurrentSelection(ByVal selectedItems As Dictionary(Of String, SeriesAttributes),
                                       ByVal datasetsAttrs As Hashtable)

        'Prepare the attributes of the selected series for the database

        Dim selectedSeriesAttrs = New Hashtable
        Dim datasetAttr As Object
        For Each itm In selectedItems

            Dim datasetId = itm.Value.datasetId
            ' datasetAttr is declared As Object, so the key lookups below are late-bound.
            datasetAttr = datasetsAttrs(datasetId)
            Dim freqName As String = datasetAttr("freq")
            Dim lastUpdate As String = datasetAttr("maxdate")
            Dim endDate As String = datasetAttr("enddate")
            Dim startDate As String = datasetAttr("startdate")

            Dim seriesAttr = New Hashtable
            Dim seriesName = itm.Key
            Dim seriesComponents = seriesName.Split("."c)
            seriesAttr.Add("description", seriesComponents(0))
            seriesAttr.Add("start", startDate)
            ' A name with exactly four dot-separated parts, such as "A.b.c.d", ends at the
            ' dataset's maxdate; any other count ends at its enddate.
            If seriesComponents.Count = 4 Then
                seriesAttr.Add("end", lastUpdate)
            Else
                seriesAttr.Add("end", endDate)
            End If

            seriesAttr.Add("last_update", lastUpdate)
            seriesAttr.Add("freq", freqName)
            selectedSeriesAttrs.Add(seriesName, seriesAttr)


        Next
        ' All selected series are handed to the database in one call, keyed by their full dotted
        ' name.
        mDb.PrepareBrowseSelection(selectedSeriesAttrs)

    End Sub

    Private Sub BrowserControl_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged

        ' Only the first size seen with a nonzero width is kept as the initial size.
        If mInitialWidth = 0 Then
            mInitialWidth = Me.Width
            mInitialHeight = Me.Height
        End If

        ' Every search panel is stretched to fill the whole control on each resize.
        For Each ctrl In Me.Controls
            If TypeOf ctrl Is uoSearchPanel Then
                ctrl.Size = Me.Size
            End If
        Next

        Return

    End Sub

    Public Sub NotifySizeChange(vsSize As String)
        SendMessage(EViewsEdx.MessageId.UserControlSize, vsSize)
    End Sub

    ''' <summary>
    ''' Messages from the host are ignored, and Nothing is always returned.
    ''' </summary>
    Public Function EViewsEvent(id As EViewsEdx.MessageId, commandArgs As Object) As Object Implements EViewsEdx.IDatabaseBrowser.EViewsEvent

        Return Nothing

    End Function

    Public Function SendMessage(ByVal commandId As EViewsEdx.MessageId, Optional ByVal commandArgs As Object = Nothing) As Object

        ' If no handler is attached, Result stays Nothing and that is what the caller gets.
        Dim Result As Object = Nothing
        RaiseEvent BrowserEvent(commandId, commandArgs, Result)
        Return Result

    End Function

    Private Sub BrowserControl_HandleDestroyed(sender As Object, e As EventArgs) Handles Me.HandleDestroyed

        SendMessage(EViewsEdx.MessageId.Exit)

    End Sub
End Class

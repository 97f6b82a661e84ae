' Hosts a map view control and reports map events in a status label. On load the control is
' initialised and, if the command line names an existing file, that file becomes overlay 0 and the
' view zooms to it. A "REQXY2LL," progress message converts grid XY to WGS84 through a frmCoordSys
' that is created on first use, which also loads a coordinate system .DAT found from the first
' overlay. After such a request a save link appears; it copies a visible DEMAND overlay into a
' newly named folder and can add the copy to the overlay list.
Imports Trimble.TPS.Windows.MapView

Public Class Form1
    Dim giClickMode As Integer
    Dim gpfrmCoordsys As frmCoordSys
    Private Sub LoadCommandLineOverlay(ByVal sOver)
        ' Redraw is suspended while the overlay is set and zoomed, so the map is drawn once by the
        ' explicit redraw at the end.
        MapView.tpsSetRedraw(False)
        MapView.tpsSetOverlay(0, sOver, True, 1, 10000) ' index, name,bVisible
        MapView.tpsZoomToOverlay(0) ' overlay index
        MapView.tpsSetRedraw(True)
        MapView.tpsRedraw()

    End Sub
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        MapView.tpsStartupOptions(MapView.enumSystemFolders.sfUSERDOCUMENTS, "")

        ' ProgData = 0, Roaming = 1, UserDocuments = 2
        MapView.tpsSetLicenceKey("YOUR-MAPVIEW-LICENCE-KEY")
        MapView.tpsInit()
        ' The whole command line is treated as one path, with quotes removed so that a quoted path
        ' containing spaces passes File.Exists. An empty or non-existent path loads nothing.
        Dim sOver As String = Command$()
        sOver = Replace(sOver, """", "")
        If IO.File.Exists(sOver) Then
            LoadCommandLineOverlay(sOver)
        End If
        Me.Text = "Quick Viewer v1.1.0"

    End Sub
    Private Sub MapView_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MapView.Load
    End Sub

    Private Sub MapView_RedrawComplete() Handles MapView.RedrawComplete
        Dim dMinE As Double
        Dim dMaxE As Double
        Dim dMinN As Double
        Dim dMaxN As Double

        ' The extents come back ByRef in the order minE, minN, maxE, maxN and are shown as
        ' "minE,minN to maxE,maxN".
        MapView.tpsGetMapExtents(dMinE, dMinN, dMaxE, dMaxN)
        lblStatus.Text = dMinE & "," & dMinN & " to " & dMaxE & "," & dMaxN


    End Sub

    ''' <summary>
    ''' Requests from the control arrive as progress message strings, and only "SYSMENU" and the
    ''' "REQXY2LL," prefix are acted on.
    ''' </summary>
    Private Sub MapView_MapProgress(ByVal strMessage As String) Handles MapView.MapProgress
        If strMessage = "SYSMENU" Then
            MsgBox("External SYSMNU request")
            MapView.tpsShowOverlayDef()
        End If
        If strMessage.StartsWith("REQXY2LL,") Then
            ' Positions 1 and 2 of the message are read as X and Y.
            Dim dX As Double = nef(1, strMessage)
            Dim dY As Double = nef(2, strMessage)
            Dim dLng As Double
            Dim dLat As Double
            ' On failure, tps_strLatLng and the label keep their previous values, yet the save
            ' link below is still shown.
            If TransformFromGridToWGS84(dX, dY, dLat, dLng) Then
                MapView.tps_strLatLng = dLat.ToString("0.0000000") & "," & dLng.ToString("0.0000000")
                lblStatus.Text = "REQ:" & MapView.tps_strLatLng
            End If
            lnkSave.Visible = True

        End If
    End Sub

    Private Sub lblStatus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblStatus.Click
        ' Whatever the label currently shows, whether extents, a click or a converted position,
        ' can be copied.
        Clipboard.SetText(lblStatus.Text)
    End Sub

    Private Sub MapView_MapClickSet(ByVal iPtId As Integer, ByVal X As Double, ByVal Y As Double, ByVal iOver As Integer, ByVal strCode As String, ByVal bIsMulti As Boolean, ByVal iLinearID As Integer) Handles MapView.MapClickSet
        Dim sAttr As String = ""
        ' An iOver of -1 skips the attribute lookup, so the label ends with an empty "Attr:".
        If iOver <> -1 Then
            sAttr = MapView.tpsGetClickedBackgroundAttribute()
        End If
        lblStatus.Text = "Over:" & iOver & " ID:" & iPtId & " XY:" & X.ToString("0.000") & ":" & Y.ToString("0.000") & " Attr:" & sAttr
    End Sub
    ''' <summary>
    ''' Only the first overlay in the list is used to locate the .DAT. An empty list returns
    ''' silently, and a failed load leaves the label at "Loading:".
    ''' </summary>
    Private Sub LoadDefaultCoordinateSystem()
        Dim sOvers As List(Of String) = MapView.tpsGetOverlayList()
        If sOvers.Count = 0 Then Exit Sub
        Dim sfile As String = jdn(sOvers.Item(0))
        Dim sFoundFile As String = gpfrmCoordsys.FindACoordSystemDat(sfile)
        If sFoundFile = "" Then
            MsgBox("No Default coordinate system at " & vbCrLf & sfile)
            Exit Sub
        End If
        lblStatus.Text = "Loading:" & sFoundFile
        ' The label is repainted before the possibly slow load blocks the UI thread.
        lblStatus.Refresh()
        ' chkExpert decides whether the user is offered to reselect the coordinate system.
        If gpfrmCoordsys.tpsLoadCoordTransformer(sFoundFile, chkExpert.Checked) Then
            lblStatus.Text = "Loaded:" & sFoundFile & " OK"
        End If

    End Sub
    Private Function TransformFromGridToWGS84(ByVal dX As Double, ByVal dY As Double, ByRef dLat As Double, ByRef dLng As Double) As Boolean
        ' The form is created and the default system is loaded only on the first call. If that
        ' load fails, later calls do not retry and conversions return False.
        If gpfrmCoordsys Is Nothing Then
            gpfrmCoordsys = New frmCoordSys
            LoadDefaultCoordinateSystem()
        End If
        If Not gpfrmCoordsys.tpsConvertXY2LL(dX, dY, dLat, dLng) Then
            Return False
        End If
        Return True

    End Function


    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Centring on GPS is switched off before the fixed position is set.
        MapView.tps_bCentreOnGPS = False
        MapView.tpsSetGPS(246427.339, 383069.864)
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        MsgBox(pocUtils.GetMyDocsFolder)
    End Sub

    Private Sub Button2_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        MsgBox(GetRegistry(True, "software\pridevik\office", "cpnpath"))

    End Sub
    ''' <summary>
    ''' Each list entry is comma-separated: field 0 is the overlay path and field 1 is "1" when
    ''' visible. The path is uppercased but sOverName is not, so callers pass it in upper case. The
    ''' first match wins.
    ''' </summary>
    Private Function FindDemandOverlay(ByVal sOverName As String, ByRef bVis As Boolean) As String
        Dim sRet As String = ""
        bVis = False
        Dim sCheck As String
        Dim sOvers As List(Of String) = MapView.tpsGetFullOverlayList()
        For Each sOver As String In sOvers
            sCheck = ef(0, sOver, ",")
            If sCheck.ToUpper.IndexOf(sOverName & ".GRP") > 0 Then
                sRet = sCheck
                If ef(1, sOver, ",") = "1" Then bVis = True
                Exit For
            End If
        Next
        Return sRet

    End Function
    ''' <summary>
    ''' The .GRP and its companion SINGLE-0.JPG are both copied. The new overlay is appended hidden,
    ''' at the index equal to the current overlay count.
    ''' </summary>
    Private Sub CopyToNewOver(ByVal sOld As String, ByVal sNew As String)
        pbFileCopy(sOld, sNew)
        pbFileCopy(jdn(sOld) & "\SINGLE-0.JPG", jdn(sNew) & "\SINGLE-0.JPG")
        If MsgBox("Add to current overlay list", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            Dim iCount As Integer = MapView.tpsGetOverlayList.Count
            MapView.tpsSetOverlay(iCount, sNew, False, 0, 100000)
        End If

    End Sub
    Private Sub SaveDemandOverlay()
        ' look for [something]\demand.GRP
        ' check if visible, if no exit
        ' ask user for new name
        ' make the overlay dir
        '  copy demand.grp to [something]\suppliedname\suppliedname.grp
        Dim bVis As Boolean = False
        Dim sOrig As String = FindDemandOverlay("DEMAND", bVis)
        ' Nothing is saved unless a DEMAND overlay exists and is visible. An empty or cancelled
        ' name aborts as well.
        If sOrig = "" Or Not bVis Then Exit Sub
        Dim sNewName As String = InputBox("Enter new overlay name", "Save Demand Overlay")
        If sNewName = "" Then Exit Sub
        ' The name is used for both the folder and the file, so entering NORTH gives
        ' ...\NORTH\NORTH.GRP.
        Dim sNewFolder = jdn(sOrig) & "\" & sNewName ' get the demand folder from the full grp path
        pbmkDir(sNewFolder)
        CopyToNewOver(sOrig, sNewFolder & "\" & sNewName & ".GRP")

    End Sub
    Private Sub lnkSave_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkSave.LinkClicked
        SaveDemandOverlay()
    End Sub
End Class

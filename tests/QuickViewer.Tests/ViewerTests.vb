' Tests of the viewer, driven as a user drives Form1: its controls found by
' name, the map stand-in's own mouse and menu handling, boxes answered by a timer.
Public Class ViewerTests
    ''' <summary>
    ''' The .DAT text the conversion tests load; it is far over 64 characters, as is the renamed
    ''' copy the reselect test makes of it.
    ''' </summary>
    Const BritishNationalGrid As String = "PROJCS[""OSGB 1936 / British National Grid"",GEOGCS[""OSGB 1936"",DATUM[""OSGB_1936"",SPHEROID[""Airy 1830"",6377563.396,299.3249646],TOWGS84[446.448,-125.157,542.06,0.15,0.247,0.842,-20.489]],PRIMEM[""Greenwich"",0],UNIT[""degree"",0.0174532925199433]],PROJECTION[""Transverse_Mercator""],PARAMETER[""latitude_of_origin"",49],PARAMETER[""central_meridian"",-2],PARAMETER[""scale_factor"",0.9996012717],PARAMETER[""false_easting"",400000],PARAMETER[""false_northing"",-100000],UNIT[""metre"",1]]"

    ' A job folder: DEMAND.GRP of three points, the middle one at the centre of their extent, with
    ' SINGLE-0.JPG beside it and, when asked, a .DAT holding British National Grid.
    Private Function MakeJobFolder(ByVal bWithDat As Boolean) As String
        ' A new GUID-named folder on each call, so tests never share job files.
        Dim sFolder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sFolder)
        ' The points step 100 in E and N, so the extent runs from 246327.339,382969.864 to
        ' 246527.339,383169.864 with the valve at its centre. Lines end in LF only, which
        ' ReadAllLines still splits.
        File.WriteAllText(Path.Combine(sFolder, "DEMAND.GRP"), "246327.339,382969.864,pole" & vbLf & "246427.339,383069.864,valve" & vbLf & "246527.339,383169.864,pole")
        ' Only its presence matters: the save test checks that it is copied beside the new
        ' overlay.
        File.WriteAllText(Path.Combine(sFolder, "SINGLE-0.JPG"), "jpeg")
        If bWithDat Then File.WriteAllText(Path.Combine(sFolder, "BNG.DAT"), BritishNationalGrid)
        Return sFolder
    End Function

    ' Form1 shown as the start shows it, with the overlay given to what frmMain_Load calls with it.
    Private Function OpenViewer(ByVal sOverlay As String) As Form1
        Dim frm As New Form1
        frm.Show()
        ' The method is private and found by name, so a rename shows up as a null reference at run
        ' time, not at compile time. Show runs the form's Load first.
        GetType(Form1).GetMethod("LoadCommandLineOverlay", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(frm, {sOverlay})
        Return frm
    End Function

    Private Function Map(ByVal frm As Form1) As MapView
        ' The string indexer searches only the form's direct children by Name, so the map must
        ' keep the name MapView and sit on the form itself.
        Return CType(frm.Controls("MapView"), MapView)
    End Function

    ' Calls a control's own protected event method, as a user's mouse or click does.
    Private Sub Raise(ByVal oControl As Control, ByVal sMethod As String, ByVal oArgs As EventArgs)
        ' NonPublic reaches protected On* methods, including those inherited from Control, which
        ' raise the same events a real click raises.
        oControl.GetType().GetMethod(sMethod, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(oControl, {oArgs})
    End Sub

    Private Sub ClickMap(ByVal frm As Form1, ByVal oButton As MouseButtons, ByVal iX As Integer, ByVal iY As Integer)
        Raise(Map(frm), "OnMouseClick", New MouseEventArgs(oButton, 1, iX, iY, 0))
    End Sub

    ' Runs the action while a timer answers every box it opens: the next text, if any, goes into the
    ' box's text box, then its accept button (OK, Yes) is pressed. Returns the boxes' captions.
    Private Function Answering(ByVal oAction As Action, ParamArray sTexts() As String) As List(Of String)
        Dim sCaptions As New List(Of String)
        ' A WinForms timer ticks on this thread, so it fires only while a message loop runs, which
        ' a modal box's own loop provides while oAction waits.
        Dim oTimer As New Timer With {.Interval = 100}
        AddHandler oTimer.Tick, Sub()
                                    ' Only modal, visible forms are answered, which leaves the
                                    ' viewer alone. ToArray copies the list because closing a box
                                    ' changes OpenForms.
                                    For Each frmBox As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal AndAlso f.Visible).ToArray()
                                        Dim txtBox As TextBox = frmBox.Controls.OfType(Of TextBox).FirstOrDefault()
                                        ' sCaptions.Count indexes sTexts, so each box uses up one
                                        ' text even without a text box: given "" and a WKT, the
                                        ' first box gets "" and the second the WKT.
                                        If txtBox IsNot Nothing AndAlso sCaptions.Count < sTexts.Length Then txtBox.Text = sTexts(sCaptions.Count)
                                        sCaptions.Add(frmBox.Text)
                                        frmBox.AcceptButton.PerformClick()
                                    Next
                                End Sub
        oTimer.Start()
        Try
            oAction()
        Finally
            ' Finally stops the timer even when the action throws, so it cannot answer boxes in
            ' later tests.
            oTimer.Dispose()
        End Try
        Return sCaptions
    End Function

    <Fact>
    Sub StartShowsTheViewer()
        Dim sTitle As String = ""
        Dim oTimer As New Timer With {.Interval = 100}
        AddHandler oTimer.Tick, Sub()
                                    For Each frm As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                        sTitle = frm.Text
                                        frm.Close()
                                    Next
                                End Sub
        oTimer.Start()
        ' Starts the program with no arguments. The call blocks until the timer has closed every
        ' form, and the title is read just before each close.
        GetType(Form1).Assembly.EntryPoint.Invoke(Nothing, {New String() {}})
        oTimer.Dispose()
        Assert.Equal("Quick Viewer v1.1.0", sTitle)
    End Sub

    <Fact>
    Sub OpensTheOverlayAtItsExtent()
        Dim sOverlay As String = Path.Combine(MakeJobFolder(False), "DEMAND.GRP")
        Using frm As Form1 = OpenViewer(sOverlay)
            Dim dMinE, dMinN, dMaxE, dMaxN As Double
            Map(frm).tpsGetMapExtents(dMinE, dMinN, dMaxE, dMaxN)
            Assert.Equal({sOverlay & ",1"}, Map(frm).tpsGetFullOverlayList())
            Assert.Equal({246327.339, 382969.864, 246527.339, 383169.864}, {dMinE, dMinN, dMaxE, dMaxN})
        End Using
    End Sub

    <Fact>
    Sub StatusShowsTheExtentsAfterARedraw()
        Using frm As Form1 = OpenViewer(Path.Combine(MakeJobFolder(False), "DEMAND.GRP"))
            Assert.Equal("246327.339,382969.864 to 246527.339,383169.864", frm.Controls("lblStatus").Text)
        End Using
    End Sub

    <Fact>
    Sub ClickSaysWhatItHits()
        Using frm As Form1 = OpenViewer(Path.Combine(MakeJobFolder(False), "DEMAND.GRP"))
            Dim oSize As Drawing.Size = Map(frm).ClientSize
            ' The extent is 200 units across W pixels, so W\2 maps to E near 246427.339, and the
            ' valve is drawn at W/2, under 5 pixels away. The regex leaves the last digits free
            ' because an odd size shifts the click by half a pixel.
            ClickMap(frm, MouseButtons.Left, oSize.Width \ 2, oSize.Height \ 2)
            Assert.Matches("^Over:0 ID:1 XY:2464\d\d\.\d{3}:3830\d\d\.\d{3} Attr:valve$", frm.Controls("lblStatus").Text)
            ClickMap(frm, MouseButtons.Left, oSize.Width \ 4, oSize.Height \ 2)
            Assert.Matches("^Over:-1 ID:-1 XY:2463\d\d\.\d{3}:3830\d\d\.\d{3} Attr:$", frm.Controls("lblStatus").Text)
        End Using
    End Sub

    <Fact>
    Sub ConvertsTheMapPointToWgs84WithTheFoldersDat()
        Using frm As Form1 = OpenViewer(Path.Combine(MakeJobFolder(True), "DEMAND.GRP"))
            Dim oSize As Drawing.Size = Map(frm).ClientSize
            ClickMap(frm, MouseButtons.Right, oSize.Width \ 2, oSize.Height \ 2)
            ' With a .DAT in the folder, the first menu item's request must open no box.
            Assert.Empty(Answering(Sub() Map(frm).ContextMenuStrip.Items(0).PerformClick()))
            Dim sLatLng As String = Map(frm).tps_strLatLng
            ' This is the valve's position. The LL2XY test converts the same figures back to
            ' within 0.02 of its grid point.
            Assert.Matches("^53\.32221\d\d,-4\.30713\d\d$", sLatLng)
            Assert.Equal("REQ:" & sLatLng, frm.Controls("lblStatus").Text)
            Assert.True(frm.Controls("lnkSave").Visible)
        End Using
    End Sub

    <Fact>
    Sub WithoutADatSaysSoAndGivesNoResult()
        Using frm As Form1 = OpenViewer(Path.Combine(MakeJobFolder(False), "DEMAND.GRP"))
            Assert.Single(Answering(Sub() Map(frm).ContextMenuStrip.Items(0).PerformClick()))
            Assert.Null(Map(frm).tps_strLatLng)
            Assert.DoesNotContain("REQ:", frm.Controls("lblStatus").Text)
            Assert.True(frm.Controls("lnkSave").Visible)
        End Using
    End Sub

    <Fact>
    Sub SystemMenuShowsAMessageThenTheOverlayDefinitions()
        Using frm As Form1 = OpenViewer(Path.Combine(MakeJobFolder(False), "DEMAND.GRP"))
            Dim sCaptions As List(Of String) = Answering(Sub() Map(frm).ContextMenuStrip.Items(1).PerformClick())
            Assert.Equal(2, sCaptions.Count)
            Assert.Equal("Overlay definitions", sCaptions(1))
        End Using
    End Sub

    <Fact>
    Sub ClickOnTheStatusCopiesIt()
        Using frm As Form1 = OpenViewer(Path.Combine(MakeJobFolder(False), "DEMAND.GRP"))
            Raise(frm.Controls("lblStatus"), "OnClick", EventArgs.Empty)
            ' Clipboard calls need an STA thread, so the runner must run this test on one.
            Assert.Equal(frm.Controls("lblStatus").Text, Clipboard.GetText())
        End Using
    End Sub

    <Fact>
    Sub SavesTheVisibleDemandOverlayUnderANewName()
        Dim sFolder As String = MakeJobFolder(False)
        Using frm As Form1 = OpenViewer(Path.Combine(sFolder, "DEMAND.GRP"))
            Dim lnkSave As LinkLabel = CType(frm.Controls("lnkSave"), LinkLabel)
            Answering(Sub() Raise(lnkSave, "OnLinkClicked", New LinkLabelLinkClickedEventArgs(lnkSave.Links(0))), "Feeder 7")
            Assert.True(File.Exists(Path.Combine(sFolder, "Feeder 7", "Feeder 7.GRP")))
            Assert.True(File.Exists(Path.Combine(sFolder, "Feeder 7", "SINGLE-0.JPG")))
            ' The copy becomes overlay 1, hidden. The expected path is joined with "\", so it
            ' matches only Windows paths.
            Assert.Equal(sFolder & "\Feeder 7\Feeder 7.GRP,0", Map(frm).tpsGetFullOverlayList()(1))
        End Using
    End Sub

    <Fact>
    Sub SavesNothingForAnEmptyNameOrAHiddenDemandOverlay()
        Dim sFolder As String = MakeJobFolder(False)
        Using frm As Form1 = OpenViewer(Path.Combine(sFolder, "DEMAND.GRP"))
            Dim lnkSave As LinkLabel = CType(frm.Controls("lnkSave"), LinkLabel)
            Dim oSave As Action = Sub() Raise(lnkSave, "OnLinkClicked", New LinkLabelLinkClickedEventArgs(lnkSave.Links(0)))
            ' An empty name opens one box and saves nothing.
            Assert.Single(Answering(oSave, ""))
            Map(frm).tpsSetOverlay(0, Path.Combine(sFolder, "DEMAND.GRP"), False, 1, 10000)
            ' With the demand overlay hidden, the link opens no box.
            Assert.Empty(Answering(oSave, "Feeder 7"))
            ' Only DEMAND.GRP and SINGLE-0.JPG remain, so neither attempt made a folder.
            Assert.Equal(2, Directory.GetFileSystemEntries(sFolder).Length)
            Assert.Single(Map(frm).tpsGetOverlayList())
        End Using
    End Sub

    <Fact>
    Sub ConvertsWgs84ToGridOnceASystemIsLoaded()
        Dim frmCoord As New frmCoordSys
        Dim dX, dY As Double
        Assert.False(frmCoord.tpsConvertLL2XY(53.32221067, -4.30713211, dX, dY))
        ' No timer answers boxes here, so this load must open none.
        Assert.True(frmCoord.tpsLoadCoordTransformer(Path.Combine(MakeJobFolder(True), "BNG.DAT"), False))
        Assert.True(frmCoord.tpsConvertLL2XY(53.32221067, -4.30713211, dX, dY))
        ' Each range is the valve's grid value plus or minus 0.02.
        Assert.InRange(dX, 246427.319, 246427.359)
        Assert.InRange(dY, 383069.844, 383069.884)
    End Sub

    <Fact>
    Sub ReselectWritesBackOnlySettingsOver64Characters()
        Dim sDat As String = Path.Combine(MakeJobFolder(True), "BNG.DAT")
        ' Call lets a method of a New expression stand as a statement. The second text is under 64
        ' characters, and the file must keep the original.
        Answering(Sub() Call New frmCoordSys().tpsLoadCoordTransformer(sDat, True), "", "PROJCS[""Too short to keep""]")
        Assert.Equal(BritishNationalGrid, File.ReadAllText(sDat))
        Dim sReselected As String = BritishNationalGrid.Replace("British National Grid", "Reselected Grid")
        Dim bLoaded As Boolean
        ' In a Sub lambda, = assigns, so bLoaded receives the load's result.
        Answering(Sub() bLoaded = New frmCoordSys().tpsLoadCoordTransformer(sDat, True), "", sReselected)
        Assert.Equal(sReselected, File.ReadAllText(sDat))
        Assert.True(bLoaded)
    End Sub
End Class

' Stand-in for Trimble's TPS MapView map control, a commercial map renderer that is not rebuilt here.
' It keeps the overlays it is given, each read as plain text with one point a line, "E,N[,attribute]"
' in invariant numbers, draws the visible overlays' points and the GPS position as small marks, and
' raises the control's events from the mouse: a left click for MapClickSet, a right click for a
' menu whose items raise MapProgress. It does no licensing: the key it is given is only kept.
Namespace Trimble.TPS.Windows
    Public Class MapView
        Inherits UserControl

        Public Enum enumSystemFolders
            sfUSERDOCUMENTS = 2
        End Enum

        Private Class MapPoint
            Public dE As Double
            Public dN As Double
            Public sAttr As String
        End Class

        Private Class Overlay
            Public sFile As String
            Public bVisible As Boolean
            Public oPoints As New List(Of MapPoint)
        End Class

        Public Event RedrawComplete()
        Public Event MapProgress(ByVal strMessage As String)
        Public Event MapClickSet(ByVal iPtId As Integer, ByVal X As Double, ByVal Y As Double, ByVal iOver As Integer, ByVal strCode As String, ByVal bIsMulti As Boolean, ByVal iLinearID As Integer)

        Public tps_strLatLng As String
        Public tps_bCentreOnGPS As Boolean

        Private m_iSystemFolder As enumSystemFolders
        Private m_sStartupText As String
        Private m_sLicenceKey As String
        Private m_bInit As Boolean
        Private m_bRedraw As Boolean = True
        Private m_oOverlays As New List(Of Overlay)
        ' The view; before any zoom it is the client rectangle, one unit a pixel.
        Private m_bZoomed As Boolean
        Private m_dMinE, m_dMinN, m_dMaxE, m_dMaxN As Double
        Private m_bGPS As Boolean
        Private m_dGpsE, m_dGpsN As Double
        Private m_sClickedAttr As String = ""
        Private m_dMenuE, m_dMenuN As Double

        Public Sub New()
            ContextMenuStrip = New ContextMenuStrip
            ContextMenuStrip.Items.Add("Lat/Lng here", Nothing, Sub() RaiseEvent MapProgress(String.Format(Globalization.CultureInfo.InvariantCulture, "REQXY2LL,{0},{1}", m_dMenuE, m_dMenuN)))
            ContextMenuStrip.Items.Add("System menu", Nothing, Sub() RaiseEvent MapProgress("SYSMENU"))
        End Sub

        Public Sub tpsStartupOptions(ByVal iFolder As enumSystemFolders, ByVal sText As String)
            m_iSystemFolder = iFolder
            m_sStartupText = sText
        End Sub

        Public Sub tpsSetLicenceKey(ByVal sKey As String)
            m_sLicenceKey = sKey
        End Sub

        Public Sub tpsInit()
            m_bInit = True
        End Sub

        Public Sub tpsSetOverlay(ByVal iIndex As Integer, ByVal sFile As String, ByVal bVisible As Boolean, ByVal iMinScale As Integer, ByVal iMaxScale As Integer)
            Dim oOver As New Overlay With {.sFile = sFile, .bVisible = bVisible}
            If IO.File.Exists(sFile) Then
                For Each sLine As String In IO.File.ReadAllLines(sFile)
                    Dim sFields() As String = sLine.Split(New Char() {","c}, 3)
                    Dim dE, dN As Double
                    If sFields.Length >= 2 AndAlso Double.TryParse(sFields(0), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, dE) _
                        AndAlso Double.TryParse(sFields(1), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, dN) Then
                        oOver.oPoints.Add(New MapPoint With {.dE = dE, .dN = dN, .sAttr = If(sFields.Length > 2, sFields(2), "")})
                    End If
                Next
            End If
            If iIndex = m_oOverlays.Count Then
                m_oOverlays.Add(oOver)
            Else
                m_oOverlays(iIndex) = oOver
            End If
        End Sub

        Public Sub tpsZoomToOverlay(ByVal iIndex As Integer)
            Dim oPoints As List(Of MapPoint) = m_oOverlays(iIndex).oPoints
            If oPoints.Count = 0 Then Exit Sub
            m_dMinE = oPoints.Min(Function(p) p.dE)
            m_dMaxE = oPoints.Max(Function(p) p.dE)
            m_dMinN = oPoints.Min(Function(p) p.dN)
            m_dMaxN = oPoints.Max(Function(p) p.dN)
            m_bZoomed = True
        End Sub

        Public Sub tpsSetRedraw(ByVal bOn As Boolean)
            m_bRedraw = bOn
        End Sub

        Public Sub tpsRedraw()
            If Not m_bRedraw Then Exit Sub
            Invalidate()
            RaiseEvent RedrawComplete()
        End Sub

        Public Sub tpsGetMapExtents(ByRef dMinE As Double, ByRef dMinN As Double, ByRef dMaxE As Double, ByRef dMaxN As Double)
            If Not m_bZoomed Then
                m_dMaxE = ClientSize.Width
                m_dMaxN = ClientSize.Height
            End If
            dMinE = m_dMinE : dMinN = m_dMinN : dMaxE = m_dMaxE : dMaxN = m_dMaxN
        End Sub

        Public Function tpsGetOverlayList() As List(Of String)
            Return m_oOverlays.Select(Function(o) o.sFile).ToList()
        End Function

        Public Function tpsGetFullOverlayList() As List(Of String)
            Return m_oOverlays.Select(Function(o) o.sFile & If(o.bVisible, ",1", ",0")).ToList()
        End Function

        ' Stands in for the control's overlay definition dialog.
        Public Sub tpsShowOverlayDef()
            MsgBox(String.Join(vbCrLf, tpsGetFullOverlayList()), MsgBoxStyle.OkOnly, "Overlay definitions")
        End Sub

        Public Function tpsGetClickedBackgroundAttribute() As String
            Return m_sClickedAttr
        End Function

        Public Sub tpsSetGPS(ByVal dE As Double, ByVal dN As Double)
            m_bGPS = True
            m_dGpsE = dE
            m_dGpsN = dN
            If tps_bCentreOnGPS Then
                Dim dMinE, dMinN, dMaxE, dMaxN As Double
                tpsGetMapExtents(dMinE, dMinN, dMaxE, dMaxN)
                m_dMinE = dE - (dMaxE - dMinE) / 2 : m_dMaxE = dE + (dMaxE - dMinE) / 2
                m_dMinN = dN - (dMaxN - dMinN) / 2 : m_dMaxN = dN + (dMaxN - dMinN) / 2
                m_bZoomed = True
            End If
            Invalidate()
        End Sub

        ' Map units a pixel across and down; a view of no width or height counts as one unit.
        Private Sub GetUnitsPerPixel(ByRef dPerPixelE As Double, ByRef dPerPixelN As Double)
            Dim dMinE, dMinN, dMaxE, dMaxN As Double
            tpsGetMapExtents(dMinE, dMinN, dMaxE, dMaxN)
            dPerPixelE = Math.Max(dMaxE - dMinE, 1) / Math.Max(ClientSize.Width, 1)
            dPerPixelN = Math.Max(dMaxN - dMinN, 1) / Math.Max(ClientSize.Height, 1)
        End Sub

        Private Function ToScreen(ByVal dE As Double, ByVal dN As Double) As PointF
            Dim dPerPixelE, dPerPixelN As Double
            GetUnitsPerPixel(dPerPixelE, dPerPixelN)
            Return New PointF(CSng((dE - m_dMinE) / dPerPixelE), CSng((m_dMaxN - dN) / dPerPixelN))
        End Function

        ' A point is hit when it is drawn within a few pixels of the click.
        Private Function IsNear(ByVal oPoint As MapPoint, ByVal ptClick As Point) As Boolean
            Dim ptScreen As PointF = ToScreen(oPoint.dE, oPoint.dN)
            Return Math.Abs(ptScreen.X - ptClick.X) < 5 AndAlso Math.Abs(ptScreen.Y - ptClick.Y) < 5
        End Function

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            For Each oOver As Overlay In m_oOverlays.Where(Function(o) o.bVisible)
                For Each oPoint As MapPoint In oOver.oPoints
                    Dim ptScreen As PointF = ToScreen(oPoint.dE, oPoint.dN)
                    e.Graphics.FillRectangle(Brushes.Blue, ptScreen.X - 2, ptScreen.Y - 2, 5, 5)
                Next
            Next
            If m_bGPS Then
                Dim ptGps As PointF = ToScreen(m_dGpsE, m_dGpsN)
                e.Graphics.DrawEllipse(Pens.Red, ptGps.X - 5, ptGps.Y - 5, 10, 10)
            End If
        End Sub

        Protected Overrides Sub OnMouseClick(ByVal e As MouseEventArgs)
            MyBase.OnMouseClick(e)
            Dim dPerPixelE, dPerPixelN As Double
            GetUnitsPerPixel(dPerPixelE, dPerPixelN)
            Dim dE As Double = m_dMinE + e.X * dPerPixelE
            Dim dN As Double = m_dMaxN - e.Y * dPerPixelN
            If e.Button = MouseButtons.Right Then
                ' The menu, shown by the control, raises its request for this point.
                m_dMenuE = dE
                m_dMenuN = dN
            ElseIf e.Button = MouseButtons.Left Then
                Dim iOver As Integer = -1
                Dim iPtId As Integer = -1
                m_sClickedAttr = ""
                For i As Integer = 0 To m_oOverlays.Count - 1
                    If m_oOverlays(i).bVisible Then
                        iPtId = m_oOverlays(i).oPoints.FindIndex(Function(p) IsNear(p, e.Location))
                        If iPtId <> -1 Then
                            iOver = i
                            m_sClickedAttr = m_oOverlays(i).oPoints(iPtId).sAttr
                            Exit For
                        End If
                    End If
                Next
                RaiseEvent MapClickSet(iPtId, dE, dN, iOver, "", False, -1)
            End If
        End Sub
    End Class
End Namespace

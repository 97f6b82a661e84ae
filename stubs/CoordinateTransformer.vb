' Stand-in for the PFTCoordinateTransformer library, which no registry serves. Its settings text is
' the OGC WKT of a projected coordinate system, with TOWGS84 for its datum shift, as a job's *.DAT
' file holds it; the transformation to and from WGS84 is done by ProjNET. It needs no coordinate
' system database: the settings carry the whole system.
Namespace PFTCoordinateTransformer
    Public Enum CoordinateTransformerErrorCode
        CoordinateTransformerNoError = 0
        CoordinateTransformerErrorTransformerFailure
        CoordinateTransformerErrorUser
        CoordinateTransformerInitializationError
        CoordinateTransformerUnknownObject
        CoordinateTransformerErrorInputError
    End Enum

    Public Class CoordinateTransformer
        Private m_sDatabase As String
        Private m_sSettings As String = ""
        Private m_oToWGS84 As ProjNet.CoordinateSystems.Transformations.ICoordinateTransformation
        Private m_oFromWGS84 As ProjNet.CoordinateSystems.Transformations.ICoordinateTransformation

        Public Sub LoadCoordinateSystemDatabase(ByVal sFile As String)
            m_sDatabase = sFile
        End Sub

        Public Function LoadTransformerSettings(ByVal sSettings As String) As CoordinateTransformerErrorCode
            Dim oSystem As ProjNet.CoordinateSystems.CoordinateSystem
            Try
                oSystem = New ProjNet.CoordinateSystems.CoordinateSystemFactory().CreateFromWkt(sSettings)
            Catch
                Return CoordinateTransformerErrorCode.CoordinateTransformerErrorInputError
            End Try
            If Not TypeOf oSystem Is ProjNet.CoordinateSystems.ProjectedCoordinateSystem Then
                Return CoordinateTransformerErrorCode.CoordinateTransformerUnknownObject
            End If
            Dim oFactory As New ProjNet.CoordinateSystems.Transformations.CoordinateTransformationFactory()
            m_oToWGS84 = oFactory.CreateFromCoordinateSystems(oSystem, ProjNet.CoordinateSystems.GeographicCoordinateSystem.WGS84)
            m_oFromWGS84 = oFactory.CreateFromCoordinateSystems(ProjNet.CoordinateSystems.GeographicCoordinateSystem.WGS84, oSystem)
            m_sSettings = sSettings
            Return CoordinateTransformerErrorCode.CoordinateTransformerNoError
        End Function

        ' ProjNET uses the height in the datum shift but hands back only the horizontal point, so the
        ' height given is the height returned.
        Public Function TransformToWGS84(ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double, ByRef dLat As Double, ByRef dLng As Double, ByRef dH As Double) As CoordinateTransformerErrorCode
            If m_oToWGS84 Is Nothing Then Return CoordinateTransformerErrorCode.CoordinateTransformerInitializationError
            Dim dPoint() As Double = m_oToWGS84.MathTransform.Transform(New Double() {dX, dY, dZ})
            dLng = dPoint(0) : dLat = dPoint(1) : dH = dZ
            Return CoordinateTransformerErrorCode.CoordinateTransformerNoError
        End Function

        Public Function TransformFromWGS84(ByVal dLat As Double, ByVal dLng As Double, ByVal dH As Double, ByRef dX As Double, ByRef dY As Double, ByRef dZ As Double) As CoordinateTransformerErrorCode
            If m_oFromWGS84 Is Nothing Then Return CoordinateTransformerErrorCode.CoordinateTransformerInitializationError
            Dim dPoint() As Double = m_oFromWGS84.MathTransform.Transform(New Double() {dLng, dLat, dH})
            dX = dPoint(0) : dY = dPoint(1) : dZ = dH
            Return CoordinateTransformerErrorCode.CoordinateTransformerNoError
        End Function

        ' Stands in for the library's coordinate system dialog: a cancelled box chooses nothing.
        Public Sub ShowCoordinateSystemDialog()
            Dim sChosen As String = InputBox("Coordinate system (OGC WKT)", "Coordinate System", m_sSettings)
            If sChosen <> "" Then m_sSettings = sChosen
        End Sub

        Public Sub GetTransformerSettings(ByRef sSettings As String)
            sSettings = m_sSettings
        End Sub
    End Class
End Namespace

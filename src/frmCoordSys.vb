''' <summary>
''' Wraps a PFTCoordinateTransformer.CoordinateTransformer for converting between grid XY and WGS84
''' lat/lng. tpsLoadCoordTransformer reads settings from a .DAT file. On first use it also creates
''' the transformer, loads its pfTools.csw database, and can let the user reselect the system,
''' saving the new settings back to the file. Only a no-error load sets the loaded flag, which each
''' load clears first and returns; a missing file returns False. The conversion functions return
''' False until the flag is set, pass a fixed height of 100, and succeed only on the no-error code.
''' </summary>
Public Class frmCoordSys
    Private _oCoordTransformer As PFTCoordinateTransformer.CoordinateTransformer
    Dim _gbCoordSytemLoaded As Boolean = False

    Private Function GetFirstFile(ByVal sFolder As String, ByVal sPattern As String)
        Dim sFiles() As String = IO.Directory.GetFiles(sFolder, sPattern)
        If sFiles.Length = 0 Then Return ""
        Return sFiles(0)
    End Function
    Function FindACoordSystemDat(ByVal sFolder As String) As String
        Return GetFirstFile(sFolder, "*.DAT")
    End Function

    Function tpsLoadCoordTransformer(ByVal sFile As String, ByVal bReselectOption As Boolean) As Boolean
        Dim sSettings As String = ""
        _gbCoordSytemLoaded = False
        If Not IO.File.Exists(sFile) Then Exit Function
        sSettings = ReadCompleteBinaryFile(sFile)
        If _oCoordTransformer Is Nothing Then
            _oCoordTransformer = New PFTCoordinateTransformer.CoordinateTransformer
            ValidateCSW()
            If bReselectOption = True Then
                If MsgBox("Reselect " & sFile, MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    _oCoordTransformer.ShowCoordinateSystemDialog()
                    _oCoordTransformer.GetTransformerSettings(sSettings)
                    If sSettings.Length > 64 Then
                        WriteSingleLineFile(sFile, sSettings, False)
                    End If
                End If
            End If
        End If
        Try
            Select Case _oCoordTransformer.LoadTransformerSettings(sSettings)
                Case PFTCoordinateTransformer.CoordinateTransformerErrorCode.CoordinateTransformerErrorTransformerFailure
                    MsgBox("Tranformer Failed " & sSettings)
                Case PFTCoordinateTransformer.CoordinateTransformerErrorCode.CoordinateTransformerNoError
                    _gbCoordSytemLoaded = True
                Case PFTCoordinateTransformer.CoordinateTransformerErrorCode.CoordinateTransformerErrorUser
                    MsgBox("3")
                Case PFTCoordinateTransformer.CoordinateTransformerErrorCode.CoordinateTransformerInitializationError
                    MsgBox("4")
                Case PFTCoordinateTransformer.CoordinateTransformerErrorCode.CoordinateTransformerUnknownObject
                    MsgBox("5")
                Case PFTCoordinateTransformer.CoordinateTransformerErrorCode.CoordinateTransformerErrorInputError
                    MsgBox("6")
            End Select
        Catch
            MsgBox("Fatal error! " & sSettings)

        End Try
        Return _gbCoordSytemLoaded
    End Function

    Private Sub frmCoordSys_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


    End Sub

    Public Function tpsConvertLL2XY(ByVal dLat As Double, ByVal dLng As Double, ByRef dX As Double, ByRef dY As Double) As Boolean
        Dim dZ As Double
        Dim bRet As Boolean = False
        If Not _gbCoordSytemLoaded Then Exit Function
        If _oCoordTransformer.TransformFromWGS84(dLat, dLng, 100, dX, dY, dZ) = PFTCoordinateTransformer.CoordinateTransformerErrorCode.CoordinateTransformerNoError Then
            bRet = True
        End If
        Return bRet

    End Function
    Public Function tpsConvertXY2LL(ByVal dX As Double, ByVal dY As Double, ByRef dLat As Double, ByRef dLng As Double) As Boolean
        Dim dZ As Double
        Dim bRet As Boolean = False
        If Not _gbCoordSytemLoaded Then Exit Function
        If _oCoordTransformer.TransformToWGS84(dX, dY, 100, dLat, dLng, dZ) = PFTCoordinateTransformer.CoordinateTransformerErrorCode.CoordinateTransformerNoError Then
            bRet = True
        End If
        Return bRet
    End Function
    Sub ValidateCSW()
        If Not _oCoordTransformer Is Nothing Then
            _oCoordTransformer.LoadCoordinateSystemDatabase("pfTools.csw")
        End If

    End Sub


End Class

Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint

Public Class Q2_11
    Inherits Q2Base

    ' ★2-11
    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ211")

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Grades the active presentation's slide show settings by adding one boolean per check to a
    ''' clsResult and returning its IsRight verdict.
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        Dim objResult As New clsResult

        logger.Info("QE01")

        Try
            ' All four settings must hold: shown in a window, animation off, narration on, no
            ' looping. Any exception adds one False.
            Dim objPre As Presentation = _PowerPoint.App.ActivePresentation

            'スライドショー＞スライドショーの設定
            objResult.AddResult(objPre.SlideShowSettings.ShowType = PpSlideShowType.ppShowTypeWindow2)

            ' These properties are MsoTriState values, so they are compared with msoFalse or
            ' msoTrue rather than a plain Boolean.
            objResult.AddResult(objPre.SlideShowSettings.ShowWithAnimation = MsoTriState.msoFalse)

            objResult.AddResult(objPre.SlideShowSettings.ShowWithNarration = MsoTriState.msoTrue)

            objResult.AddResult(objPre.SlideShowSettings.LoopUntilStopped = MsoTriState.msoFalse)

        Catch ex As Exception
            logger.Warn("QE03")
            ' Checks recorded before the failing read stay in objResult, alongside this False.
            objResult.AddResult(False)
        End Try

        ' Reached on both paths, since the Catch does not return.
        logger.Info("QE02")

        Return objResult.IsRight
    End Function

End Class

' Grades slide hiding: the slide found by its title must be hidden in the slide show, and every
' other slide must not be.
Option Explicit On

Public Class Q4_02
    Inherits Q4Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ402")

    Protected Overrides Function Mark() As Boolean

        Dim result As New clsResult
        logger.Info("QE01")

        Try
            'アイテムの未選択
            Dim slideNumber As Integer =
                findSlideNumber("中国茶の産地")
            ' A negative result from findSlideNumber returns False at once, before any check and
            ' before the closing log.
            If slideNumber < 0 Then Return False

            'スライドショーーにおける対象スライドの非表示
            Dim presentation As Microsoft.Office.Interop.PowerPoint.Presentation =
                App.ActivePresentation
            For Each item As Microsoft.Office.Interop.PowerPoint.Slide In presentation.Slides

                ' Compares each slide's SlideNumber with the found number, so one check is added
                ' per slide.
                If item.SlideNumber = slideNumber Then
                    result.AddResult(item.SlideShowTransition.Hidden = Microsoft.Office.Core.MsoTriState.msoTrue)
                Else
                    result.AddResult(item.SlideShowTransition.Hidden = Microsoft.Office.Core.MsoTriState.msoFalse)
                End If
            Next

        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try
        logger.Info("QE02")
        Return result.IsRight

    End Function

End Class

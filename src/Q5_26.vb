' Requires every slide's transition duration to be exactly 2.5 seconds, adding one result per
' slide and a failure on any exception.
Imports log4net
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint

Public Class Q5_26
    Inherits Q5Base

    Dim logger As iLog = log4net.LogManager.GetLogger("LQ526")

    Protected Overrides Function Mark() As Boolean
        Dim vRet As New clsResult()
        logger.Info("QE01")
        Try
            Dim presentation As PowerPoint.Presentation = App.ActivePresentation

            '切り替え時間 がすべてのスライドで2.5秒であることを確認する
            For Each slide As PowerPoint.Slide In presentation.Slides
                ' Duration is a Single compared with =; 2.5 is exactly representable, so a stored
                ' 2.5 matches, but 2.49 fails.
                vRet.AddResult(slide.SlideShowTransition.Duration = 2.5)
            Next
        Catch ex As Exception
            logger.Warn("QE03")
            vRet.AddResult(False)
        End Try
        logger.Info("QE02")

        Return vRet.IsRight()
    End Function
End Class

' Checks that every slide in the active presentation uses the entry effect ppEffectCoverLeftUp,
' adding one result per slide and a failure on any exception.
Imports log4net
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint
Public Class Q5_23
    Inherits Q5Base
    Dim logger As iLog = log4net.LogManager.GetLogger("LQ523")

    Protected Overrides Function Mark() As Boolean
        Dim vRet As New clsResult()
        logger.Info("QE01")
        Try
            Dim presentation As PowerPoint.Presentation = App.ActivePresentation

            'すべてのスライドに切り替え効果「カバー」が適用されていることを確認する
            For Each slide As PowerPoint.Slide In presentation.Slides
                ' Only this exact direction passes; a Cover effect with another direction is a
                ' different PpEntryEffect value and fails.
                vRet.AddResult(slide.SlideShowTransition.EntryEffect = PpEntryEffect.ppEffectCoverLeftUp)
            Next
        Catch ex As Exception
            logger.Warn("QE03")
            vRet.AddResult(False)
        End Try
        logger.Info("QE02")
        Return vRet.IsRight()
    End Function
End Class

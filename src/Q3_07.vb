' Grades the animation on the shape named "正方形/長方形 4" on the slide that findSlideNumber locates
' for "売上集計表". The shape must use the flash-bulb emphasis effect with a duration of 1.5 seconds.
Imports Microsoft.Office.Interop

Public Class Q3_07
    Inherits Q3Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ307")

    '強調のアニメーションを設定する
    Protected Overrides Function Mark() As Boolean
        Dim retResult As New clsResult
        '1.『100822A』を開き、スライド『売上集計表』の『正方形/長方形 4』に設定されているアニメーション効果が、次の条件を満たしているかを確認する。
        logger.Info("QE01")

        Try
            Dim work = _PowerPoint.App.ActivePresentation
            Dim slideNo As Integer = findSlideNumber("売上集計表")
            Dim slide = work.Slides(slideNo)

            ' Every effect in the main sequence that targets this shape adds both checks. If no
            ' effect targets it, nothing is added here.
            For Each e As PowerPoint.Effect In slide.TimeLine.MainSequence
                If e.Shape.Name = "正方形/長方形 4" Then
                    ' 効果の種類
                    retResult.AddResult(e.EffectType = PowerPoint.MsoAnimEffect.msoAnimEffectFlashBulb)
                    ' 継続時間：1.5 秒
                    retResult.AddResult(e.Timing.Duration = 1.5)
                End If
            Next

        Catch ex As Exception
            logger.Warn("QE03")
            retResult.AddResult(False)
        End Try
        logger.Info("QE02")
        Return retResult.IsRight
    End Function

End Class

' Marks a PowerPoint task. It finds the slide titled 「リース作りの工程」 in the active presentation and
' passes only when that slide's main animation sequence holds exactly one effect and that effect
' is Spin. Any exception is logged and recorded as a failed check.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop

Public Class Q1_32
    Inherits Q1Base
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger("LQ132")

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        logger.Info("QE01")
        Try
            '「リース作りの工程」のスライドにアニメーション「スピン」が設定されていることを確認

            '「リース作りの工程」が何枚目か確認
            Dim num As Integer = findSlideNumber("リース作りの工程")
            ' The number from findSlideNumber indexes the 1-based Slides collection directly, so
            ' it must be the slide's position in the presentation.
            Dim sld As PowerPoint.Slide = _PowerPoint.App.ActivePresentation.Slides(num)

            'アニメーションは１つであること（クリックタイミングで出すだけなので）
            If sld.TimeLine.MainSequence.Count = 1 Then
                result.AddResult(sld.TimeLine.MainSequence.Item(1).EffectType = PowerPoint.MsoAnimEffect.msoAnimEffectSpin)
            Else
                result.AddResult(False)
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try

        logger.Info("QE02")
        Return result.IsRight
    End Function

End Class

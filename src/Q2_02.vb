' Scores the animation task on the slide titled 現状分析. Its main sequence must hold three wipe
' effects with set timing and display names, and the shapes at indexes 4 to 6 must sit within
' given left-edge bounds.
Imports Microsoft.Office.Interop

Public Class Q2_02
    Inherits Q2Base
    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ202")
    Protected Overrides Function Mark() As Boolean
        Dim ret As New clsResult
        logger.Info("QE01")
        Try
            Dim presen As PowerPoint.Presentation = _PowerPoint.App.ActivePresentation
            Dim indexNo As Integer = findSlideNumber("現状分析")
            If indexNo > 0 Then
                Dim slide As PowerPoint.Slide = presen.Slides(indexNo)
                ' The count check is recorded first. When the count is not 3, a second False is
                ' added and no effect is indexed, so items 1 to 3 are read only when they exist.
                ret.AddResult(slide.TimeLine.MainSequence.Count = 3)
                If slide.TimeLine.MainSequence.Count = 3 Then
                    ret.AddResult(slide.TimeLine.MainSequence(1).EffectType = PowerPoint.MsoAnimEffect.msoAnimEffectWipe)
                    ' The first effect starts on click with no delay. The second and third use a
                    ' delay of 1 and compare TriggerType with the raw value 3.
                    ret.AddResult(slide.TimeLine.MainSequence(1).Timing.TriggerDelayTime = 0)
                    ret.AddResult(slide.TimeLine.MainSequence(1).Timing.TriggerType = PowerPoint.MsoAnimTriggerType.msoAnimTriggerOnPageClick)
                    ret.AddResult(slide.TimeLine.MainSequence(1).DisplayName = "入会者数の伸び悩み")
                    ' Shapes are taken by position in the Shapes collection, not by name. Bounds
                    ' are 427 or less for shape 4, above 490 up to 634 for shape 5, and above 688
                    ' for shape 6.
                    ret.AddResult(slide.Shapes(4).Left <= 427)

                    ret.AddResult(slide.TimeLine.MainSequence(2).EffectType = PowerPoint.MsoAnimEffect.msoAnimEffectWipe)
                    ret.AddResult(slide.TimeLine.MainSequence(2).Timing.TriggerDelayTime = 1)
                    ret.AddResult(slide.TimeLine.MainSequence(2).Timing.TriggerType = 3)
                    ret.AddResult(slide.TimeLine.MainSequence(2).DisplayName = "退会者数の増加")
                    ret.AddResult(slide.Shapes(5).Left <= 634 AndAlso slide.Shapes(5).Left > 490)

                    ret.AddResult(slide.TimeLine.MainSequence(3).EffectType = PowerPoint.MsoAnimEffect.msoAnimEffectWipe)
                    ret.AddResult(slide.TimeLine.MainSequence(3).Timing.TriggerDelayTime = 1)
                    ret.AddResult(slide.TimeLine.MainSequence(3).Timing.TriggerType = 3)
                    ret.AddResult(slide.TimeLine.MainSequence(3).DisplayName = "会員数の著しい減少")
                    ret.AddResult(slide.Shapes(6).Left > 688)
                Else
                    ret.AddResult(False)
                End If

            Else
                ret.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            ret.AddResult(False)
        End Try
        logger.Info("QE02")
        Return ret.IsRight
    End Function
End Class

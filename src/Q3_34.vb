' Scores the animation task on the slide titled 申告方法. Two named auto shapes must exist, and the
' main sequence must animate them in order with a 0.5 second fly effect started on click.
Imports Microsoft.Office.Interop

Public Class Q3_34
    Inherits Q3Base
    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ334")
    Protected Overrides Function Mark() As Boolean
        Dim ret As New clsResult
        logger.Info("QE01")

        Try
            Dim indexNo As Integer = findSlideNumber("申告方法")
            If indexNo > 0 Then
                Dim presen As PowerPoint.Presentation = _PowerPoint.App.ActivePresentation
                Dim slide As PowerPoint.Slide = presen.Slides(indexNo)
                Dim shapeCount As Integer = 0

                ' shapeCount counts auto shapes carrying either name, so two shapes sharing one
                ' name also reach 2. Shapes of other types are skipped even when their names
                ' match.
                For Each shape As PowerPoint.Shape In slide.Shapes
                    If shape.Type = Microsoft.Office.Core.MsoShapeType.msoAutoShape Then
                        If shape.Name = "吹き出し: 下矢印 4" OrElse shape.Name = "正方形/長方形 5" Then
                            shapeCount += 1
                        End If
                    End If
                Next

                ret.AddResult(shapeCount = 2)


                ' Effect order matters: item 1 must target the callout and item 2 the rectangle,
                ' so swapping them fails both name checks. Any count other than 2 adds a single
                ' False instead.
                If slide.TimeLine.MainSequence.Count = 2 Then

                    ret.AddResult(slide.TimeLine.MainSequence.Item(1).Shape.Name = "吹き出し: 下矢印 4")
                    ret.AddResult(slide.TimeLine.MainSequence.Item(1).Timing.Duration = 0.5)
                    ret.AddResult(slide.TimeLine.MainSequence.Item(1).Timing.TriggerType = Microsoft.Office.Interop.PowerPoint.MsoAnimTriggerType.msoAnimTriggerOnPageClick)
                    ret.AddResult(slide.TimeLine.MainSequence.Item(1).EffectType = Microsoft.Office.Interop.PowerPoint.MsoAnimEffect.msoAnimEffectFly)


                    ret.AddResult(slide.TimeLine.MainSequence.Item(2).Shape.Name = "正方形/長方形 5")
                    ret.AddResult(slide.TimeLine.MainSequence.Item(2).Timing.Duration = 0.5)
                    ret.AddResult(slide.TimeLine.MainSequence.Item(2).Timing.TriggerType = Microsoft.Office.Interop.PowerPoint.MsoAnimTriggerType.msoAnimTriggerOnPageClick)
                    ret.AddResult(slide.TimeLine.MainSequence.Item(2).EffectType = Microsoft.Office.Interop.PowerPoint.MsoAnimEffect.msoAnimEffectFly)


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

' Marks the animation on the slide found by its title. The slide's main sequence must hold five
' effects, all on placeholders, each a Fly effect triggered on page click with entry effect 3335.
' Every check goes into one clsResult, whose IsRight is returned, and any exception is logged and
' recorded as False.
Imports Office = Microsoft.Office.Core
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint

Public Class Q1_08
Inherits Q1Base
  Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ108")

  Protected Overrides Function Mark() As Boolean
    Dim rt As New clsResult '結果返却用
    logger.Info("QE01")
    Try
      Dim pre As PowerPoint.Presentation = App.ActivePresentation

      Dim num As Integer = findSlideNumber("「FITS2023」の特長")
      If num > 0 Then

        Dim slide As PowerPoint.Slide = pre.Slides(num)
        Dim flagSequence As Integer = 0
        For i = 1 To slide.TimeLine.MainSequence.Count Step 1
          ' The count is recorded again on each pass, so a count other than five fails on the
          ' first effect.
          rt.AddResult(slide.TimeLine.MainSequence.Count = 5)
          If slide.TimeLine.MainSequence.Item(i).Shape.Type = Office.MsoShapeType.msoPlaceholder Then
            rt.AddResult(slide.TimeLine.MainSequence.Item(i).EffectType = PowerPoint.MsoAnimEffect.msoAnimEffectFly)
            rt.AddResult(slide.TimeLine.MainSequence.Item(i).Timing.TriggerType = PowerPoint.MsoAnimTriggerType.msoAnimTriggerOnPageClick)
            rt.AddResult(slide.TimeLine.MainSequence.Item(i).Shape.AnimationSettings.EntryEffect = 3335)
            flagSequence += 1
          End If

          ' flagSequence matches i only while every effect so far sat on a placeholder. For
          ' example, if the second effect is on a non-placeholder shape, flagSequence stays 1
          ' against i = 2 and the loop stops. With no effects at all the loop never runs, and the
          ' final check then sees 0.
          If Not rt.IsRight OrElse Not flagSequence = i Then
            Exit For
          End If
        Next
        rt.AddResult(flagSequence = 5)
      Else
        rt.AddResult(False)
      End If

    Catch ex As Exception
      logger.Warn("QE03")
      rt.AddResult(False)
    End Try
    logger.Info("QE02")
    Return rt.IsRight
  End Function
End Class

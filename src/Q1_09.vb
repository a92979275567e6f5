' Marks slide-show hiding. The two case-study slides found by title must sit at positions 9 and 10
' and be hidden, and every other slide must stay visible. All checks go into one clsResult, whose
' IsRight is returned, and any exception is logged and recorded as False.
Imports Office = Microsoft.Office.Core
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint

Public Class Q1_09
Inherits Q1Base
  Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ109")

  Protected Overrides Function Mark() As Boolean
    Dim rt As New clsResult '結果返却用
    logger.Info("QE01")
    Try
      Dim num1 As Integer = findSlideNumber("カスタマイズ事例①：語学専門派遣会社")
      Dim num2 As Integer = findSlideNumber("カスタマイズ事例②：銀行系派遣会社")
      Dim pre As PowerPoint.Presentation = App.ActivePresentation

      ' The positions are fixed. If either title resolves to any other number, one False is
      ' recorded and no slide is inspected.
      If num1 = 9 AndAlso num2 = 10 Then
        For Each slide As PowerPoint.Slide In pre.Slides
          ' Every slide is checked. The two named slides must be hidden, and all
          ' others must be visible.
          If slide.SlideNumber = num1 OrElse slide.SlideNumber = num2 Then
            rt.AddResult(slide.SlideShowTransition.Hidden = Office.MsoTriState.msoTrue)
          Else
            rt.AddResult(slide.SlideShowTransition.Hidden = Office.MsoTriState.msoFalse)
          End If
        Next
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

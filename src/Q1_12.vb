' Marks the slide-show settings, which must be manual advance and a speaker-presented show type.
' Each setting is checked into one clsResult whose IsRight is returned, and any exception is
' recorded as False.
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint

Public Class Q1_12
Inherits Q1Base
  Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ112")

  Protected Overrides Function Mark() As Boolean
    Dim rt As New clsResult '結果返却用
    logger.Info("QE01")
    Try
      Dim pre As PowerPoint.Presentation = App.ActivePresentation
      rt.AddResult(pre.SlideShowSettings.AdvanceMode = PowerPoint.PpSlideShowAdvanceMode.ppSlideShowManualAdvance)
      rt.AddResult(pre.SlideShowSettings.ShowType = PowerPoint.PpSlideShowType.ppShowTypeSpeaker)

    Catch ex As Exception
      logger.Warn("QE03")
      rt.AddResult(False)
    End Try
    logger.Info("QE02")
    Return rt.IsRight
  End Function
End Class

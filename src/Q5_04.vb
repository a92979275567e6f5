' Marks the chart on the slide found by its title. Every chart shape there must be a 100% stacked
' bar chart, with a legend placed at the bottom and included in the layout.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint

Public Class Q5_04
    Inherits Q5Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ504")

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        logger.Info("QE01")
        Try
            Dim i As Integer = findSlideNumber("通塾者内訳")
            If i > 0 Then
                Dim slide As Slide = _PowerPoint.App.ActivePresentation.Slides(i)
                ' There is no Exit For, so every chart on the slide adds its own results; a slide
                ' without charts adds none.
                For Each shape As Shape In slide.Shapes
                    If shape.HasChart = MsoTriState.msoTrue Then
                        result.AddResult(shape.Chart.ChartType = Microsoft.Office.Core.XlChartType.xlBarStacked100)
                        If shape.Chart.HasLegend Then
                            result.AddResult(shape.Chart.Legend.Position = Microsoft.Office.Core.XlLegendPosition.xlLegendPositionBottom)
                            result.AddResult(shape.Chart.Legend.IncludeInLayout)
                        Else
                            result.AddResult(False)
                        End If
                    End If
                Next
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

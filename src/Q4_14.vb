''' <summary>
''' Marks a chart on the slide titled 受講生の満足度②. It finds the slide with findSlideNumber and walks
''' the slide's shapes to the first one holding a chart. For each expected setting it adds one
''' pass/fail entry to a clsResult: 100% stacked bar type, chart style, bottom legend kept in
''' layout, no title or data table, axis positions and gridlines, and no error bars or series lines.
''' The verdict is result.IsRight. A missing slide, a slide with no chart, or any exception from the
''' PowerPoint object model adds a False entry instead.
''' </summary>
Public Class Q4_14
    Inherits MOS365.Q4Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ414")

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        logger.Info("QE01")
        Const one As Integer = 1

        Try
            ' Values of zero or below are treated as no matching slide and fail the question
            ' through the Else branch.
            Dim sindex As Integer = findSlideNumber("受講生の満足度②")
            If sindex > 0 Then
                Dim oSlide = _PowerPoint.App.ActivePresentation.Slides(sindex)
                For Each shp As Microsoft.Office.Interop.PowerPoint.Shape In oSlide.Shapes
                    If shp.HasChart = Microsoft.Office.Core.MsoTriState.msoTrue Then
                        result.AddResult(shp.Chart.ChartType = Microsoft.Office.Core.XlChartType.xlBarStacked100)
                        ' ChartStyle comes back as an Object, so CInt converts it before the
                        ' comparison with 297.
                        result.AddResult(CInt(shp.Chart.ChartStyle) = 297)
                        If shp.Chart.HasLegend Then
                            result.AddResult(shp.Chart.Legend.Position = Microsoft.Office.Core.XlLegendPosition.xlLegendPositionBottom)
                            result.AddResult(shp.Chart.Legend.IncludeInLayout)
                        Else
                            ' With no legend, this one False entry stands in for both legend
                            ' checks.
                            result.AddResult(False)
                        End If
                        result.AddResult(Not shp.Chart.HasTitle)
                        result.AddResult(Not shp.Chart.HasDataTable)

                        ' Both axes come from the primary group, so a chart that uses secondary
                        ' axes is not judged on them.
                        Dim vertical As Microsoft.Office.Interop.PowerPoint.Axis = shp.Chart.Axes(Microsoft.Office.Interop.PowerPoint.XlAxisType.xlValue, Microsoft.Office.Interop.PowerPoint.XlAxisGroup.xlPrimary)
                        Dim horizontal As Microsoft.Office.Interop.PowerPoint.Axis = shp.Chart.Axes(Microsoft.Office.Interop.PowerPoint.XlAxisType.xlCategory, Microsoft.Office.Interop.PowerPoint.XlAxisGroup.xlPrimary)
                        result.AddResult(vertical.Top = one)
                        result.AddResult(horizontal.Left = one)
                        result.AddResult(vertical.HasMajorGridlines)
                        result.AddResult(Not horizontal.HasMajorGridlines)
                        result.AddResult(Not vertical.HasMinorGridlines)
                        result.AddResult(Not horizontal.HasMinorGridlines)

                        ' データ系列のプロパティで「組み合わせオプション」の「線」→「系列線」、
                        ' 「Y 誤差範囲」のチェックがオフかどうか。
                        Dim ser As Microsoft.Office.Interop.PowerPoint.Series = shp.Chart.SeriesCollection(1)
                        Dim chartGroup As Microsoft.Office.Interop.PowerPoint.ChartGroup = shp.Chart.ChartGroups(1)
                        result.AddResult(Not ser.HasErrorBars)
                        result.AddResult(Not chartGroup.HasSeriesLines)

                        ' Only the first chart shape in the slide's shape order is marked.
                        ' Returning here also skips the QE02 log line at the end.
                        Return result.IsRight
                    End If
                Next
                ' Reached only when the loop met no shape holding a chart.
                result.AddResult(False)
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

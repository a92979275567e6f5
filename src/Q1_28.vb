' Grades a chart in the named content placeholder on the slide with the given title. It must be a
' 3-D pie chart, and only then are its style (267) and rounded width (595) checked. chartNum
' counts qualifying charts, and a final result demands exactly one. A missing slide or an
' exception records False.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop

Public Class Q1_28
    Inherits Q1Base


    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ128")

    Protected Overrides Function Mark() As Boolean
        Dim ret As New clsResult()

        logger.Info("QE01")
        Try
            Dim slideNumber As Integer
            Dim slide As PowerPoint.Slide

            slideNumber = findSlideNumber("参考資料")
            Dim chartNum As Integer = 0
            If slideNumber > 0 Then
                slide = _PowerPoint.App.ActivePresentation.Slides(slideNumber)
                For Each shape As PowerPoint.Shape In slide.Shapes
                    If shape.Type = MsoShapeType.msoPlaceholder Then
                        If shape.Name = "コンテンツ プレースホルダー 2" Then
                            ' HasChart is tested first, so shape.Chart is read only on
                            ' placeholders that hold a chart.
                            If shape.HasChart = True Then
                                ret.AddResult(shape.Chart.ChartType = XlChartType.xl3DPie)
                                ' At this point IsRight covers the chart-type result just added. A
                                ' chart that is not a 3-D pie therefore skips the style and width
                                ' checks and is not counted.
                                If ret.IsRight Then
                                    ret.AddResult(CInt(shape.Chart.ChartStyle) = 267)
                                    ' CInt rounds half to even, so widths strictly between 594.5 and
                                    ' 595.5 pass (594.5 → 594, 595.5 → 596).
                                    ret.AddResult(CInt(shape.Width) = 595)
                                    ' The first qualifying chart is counted and the loop ends, so
                                    ' chartNum can only be 0 or 1.
                                    chartNum += 1
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                Next
                ' This adds False when no placeholder of that name held a 3-D pie chart.
                ret.AddResult(chartNum = 1)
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

' Grades the chart on the slide found by its title. It requires no title, a legend, major
' gridlines on the value axis only, no minor gridlines, both primary axes and the stacked column
' type. It also requires two series whose names, values and category labels match fixed tables.
' Every placeholder named Content Placeholder 4 or holding a chart is checked, and isFind records
' that at least one was found.
Imports log4net
Imports Microsoft.Office.Interop
Public Class Q4_27
    Inherits Q4Base

    Private logger As ILog

    Public Sub New()
        MyBase.New()
        logger = LogManager.GetLogger("LQ427")
    End Sub

    '採点
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        logger.Info("QE01")

        Try


            Dim slideNo As Integer
            slideNo = findSlideNumber("会員構成")

            If 0 < slideNo Then
                Dim slide As PowerPoint.Slide
                slide = _PowerPoint.App.ActivePresentation.Slides(slideNo)

                Dim Shape As PowerPoint.Shape
                Dim isFind As Boolean
                isFind = False
                For Each Shape In slide.Shapes
                    If Shape.Type = Microsoft.Office.Core.MsoShapeType.msoPlaceholder Then
                        ' Because of OrElse, a placeholder of any name passes this test when it
                        ' holds a chart.
                        If Shape.Name = "Content Placeholder 4" OrElse Shape.HasChart = Microsoft.Office.Core.MsoTriState.msoTrue Then
                            result.AddResult(Not Shape.Chart.HasTitle)
                            '凡例
                            result.AddResult(Shape.Chart.HasLegend)

                            Dim axL1 As Microsoft.Office.Interop.PowerPoint.Axis
                            Dim axL2 As Microsoft.Office.Interop.PowerPoint.Axis

                            ' axL1 is the primary value axis and axL2 the primary category axis,
                            ' and the gridline checks below depend on that assignment.
                            axL1 = CType(Shape.Chart.Axes(Microsoft.Office.Interop.PowerPoint.XlAxisType.xlValue, Microsoft.Office.Interop.PowerPoint.XlAxisGroup.xlPrimary), Microsoft.Office.Interop.PowerPoint.Axis)
                            axL2 = CType(Shape.Chart.Axes(Microsoft.Office.Interop.PowerPoint.XlAxisType.xlCategory, Microsoft.Office.Interop.PowerPoint.XlAxisGroup.xlPrimary), Microsoft.Office.Interop.PowerPoint.Axis)

                            '横軸目盛線の表示
                            result.AddResult(axL1.HasMajorGridlines)
                            '縦軸目盛線の表示
                            result.AddResult(Not axL2.HasMajorGridlines)
                            '横軸補助目盛のオフ
                            result.AddResult(Not axL1.HasMinorGridlines)
                            '縦軸補助目盛のオフ
                            result.AddResult(Not axL2.HasMinorGridlines)

                            '第1軸の表示
                            result.AddResult(CBool(Shape.Chart.HasAxis(Microsoft.Office.Interop.PowerPoint.XlAxisType.xlCategory, Microsoft.Office.Interop.PowerPoint.XlAxisGroup.xlPrimary)))
                            '第2軸の表示
                            result.AddResult(CBool(Shape.Chart.HasAxis(Microsoft.Office.Interop.PowerPoint.XlAxisType.xlValue, Microsoft.Office.Interop.PowerPoint.XlAxisGroup.xlPrimary)))

                            'グラフの種類（積み上げ縦棒）
                            result.AddResult(Shape.Chart.ChartType = Microsoft.Office.Core.XlChartType.xlColumnStacked)

                            Dim serieses As Microsoft.Office.Interop.PowerPoint.SeriesCollection
                            ' Type.Missing requests the whole collection rather than a single
                            ' series.
                            serieses = CType(Shape.Chart.SeriesCollection(Type.Missing), Microsoft.Office.Interop.PowerPoint.SeriesCollection)

                            Dim szTitle() As String
                            Dim szRow() As String
                            ' val(series, point) holds the expected values: row 0 for the first
                            ' series name, row 1 for the second.
                            Dim val(1, 3) As Integer

                            szTitle = New String() {"緑岡キャンパス", "高田キャンパス"}
                            szRow = New String() {"1年生", "2年生", "3年生", "4年生"}
                            val = {{14, 16, 10, 8}, {11, 8, 9, 15}}

                            ' The series count must equal the two expected names.
                            result.AddResult(serieses.Count = szTitle.Length)
                            For i As Integer = 1 To serieses.Count
                                result.AddResult(serieses.Item(i).Name.ToString = szTitle(i - 1))
                                Dim seriesValues As Array
                                seriesValues = CType(serieses.Item(i).Values, Array)
                                ' The loop reads indexes 1 to Length, so it relies on the returned
                                ' array starting at 1. For example, i = 2 and j = 3 compares the
                                ' third value of the second series with val(1, 2) = 9.
                                For j As Integer = 1 To seriesValues.Length
                                    result.AddResult(CInt(seriesValues.GetValue(j)) = val(i - 1, j - 1))
                                Next

                                Dim seriesXValues As Array
                                seriesXValues = CType(serieses.Item(i).XValues, Array)
                                For j As Integer = 1 To seriesXValues.Length
                                    ' Category labels are compared as strings against the same
                                    ' four labels for every series.
                                    result.AddResult(seriesXValues.GetValue(j).ToString = szRow(j - 1))
                                Next
                            Next
                            isFind = True
                        End If
                    End If
                Next
                ' A slide with no matching placeholder adds this single False.
                result.AddResult(isFind)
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

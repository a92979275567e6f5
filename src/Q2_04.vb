' Grades a task that restyles two charts, each on its own slide found by title. On each slide,
' every chart shape named "Chart 3" is checked for stacked-bar type, chart style 298, and a legend
' placed on the right and included in the layout. The shared counter total then requires exactly
' two such charts across both slides. A COM error is logged as QE03 and recorded as one failed
' check.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop

Public Class Q2_04
	Inherits Q2Base

	'''' <summary>
	'''' コンストラクタ
	'''' </summary>
	Sub New()
		MyBase.New
	End Sub

	Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ204")

	''' <summary>
	''' 採点処理（プロジェクト問題・独自処理）
	''' </summary>
	Protected Overrides Function Mark() As Boolean
		Dim oResult As New clsResult

		logger.Info("QE01")

		Try
			Dim iTarget As Integer = 0
			Dim oPres As PowerPoint.Presentation = _PowerPoint.App.ActivePresentation
			Dim total As Integer = 0

			iTarget = Me.findSlideNumber("ヒアリング調査結果（退会理由）")
			If iTarget > 0 Then

				Dim oSlide As PowerPoint.Slide = oPres.Slides(iTarget)

				For Each oShape As PowerPoint.Shape In oSlide.Shapes
					' Only a chart with this exact shape name is graded, and other charts on the
					' slide are ignored. A second match on the same slide would push total past 2.
					If oShape.Type = MsoShapeType.msoChart AndAlso oShape.Name = "Chart 3" Then
						oResult.AddResult(oShape.Chart.ChartType = XlChartType.xlBarStacked)
						oResult.AddResult(CInt(oShape.Chart.ChartStyle) = 298)

						If oShape.Chart.HasLegend Then
							oResult.AddResult(oShape.Chart.Legend.Position = XlLegendPosition.xlLegendPositionRight)
							oResult.AddResult(oShape.Chart.Legend.IncludeInLayout)
						Else
							' Without a legend, this single failure takes the place of both legend
							' checks.
							oResult.AddResult(False)
						End If

						total += 1
					End If
				Next

			Else
				' A missing slide adds one failure, and total can then reach at most 1, so the
				' final count check fails too.
				oResult.AddResult(False)
			End If

			iTarget = Me.findSlideNumber("ヒアリング調査結果（希望サービス）")
			If iTarget > 0 Then

				Dim oSlide As PowerPoint.Slide = oPres.Slides(iTarget)

				For Each oShape As PowerPoint.Shape In oSlide.Shapes
					If oShape.Type = MsoShapeType.msoChart AndAlso oShape.Name = "Chart 3" Then
						oResult.AddResult(oShape.Chart.ChartType = XlChartType.xlBarStacked)
						oResult.AddResult(CInt(oShape.Chart.ChartStyle) = 298)

						If oShape.Chart.HasLegend Then
							oResult.AddResult(oShape.Chart.Legend.Position = XlLegendPosition.xlLegendPositionRight)
							oResult.AddResult(oShape.Chart.Legend.IncludeInLayout)
						Else
							oResult.AddResult(False)
						End If

						total += 1
					End If
				Next

			Else
				oResult.AddResult(False)
			End If

			oResult.AddResult(total = 2)

		Catch ex As Exception
			logger.Warn("QE03")
			oResult.AddResult(False)
		End Try

		logger.Info("QE02")
		Return oResult.IsRight
	End Function
End Class

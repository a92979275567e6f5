' Checks that the first SmartArt shape on slide 7 has exactly five nodes whose texts match a fixed
' list in node order, recording each result in a clsResult.
Imports log4net
Imports Microsoft.Office.Interop
Imports MSO = Microsoft.Office.Core

Public Class Q3_20
	Inherits Q3Base

	Private logger As ILog = LogManager.GetLogger("LQ320")

	Protected Overrides Function Mark() As Boolean
		Dim result As New clsResult()
		logger.Info("QE01")

		Try
			Dim slideNum As Integer = 7
			If slideNum > 0 Then
				Dim targetSlide As PowerPoint.Slide = _PowerPoint.App.ActivePresentation.Slides(slideNum)
				Dim TargetShapeNumber As Integer = 0
				For Each sh As PowerPoint.Shape In targetSlide.Shapes
					If sh.HasSmartArt = MSO.MsoTriState.msoTrue Then
						' With any node count other than 5, the texts are not read and one False
						' is recorded instead.
						If sh.SmartArt.AllNodes.Count = 5 Then
							Dim nodes As MSO.SmartArtNodes = sh.SmartArt.AllNodes
							result.AddResult(nodes(1).TextFrame2.TextRange.Text = "キャリアデザインシートの作成")
							result.AddResult(nodes(2).TextFrame2.TextRange.Text = "PDCAチェックシートの作成")
							result.AddResult(nodes(3).TextFrame2.TextRange.Text = "コミュニケーションチェックシートの作成")
							result.AddResult(nodes(4).TextFrame2.TextRange.Text = "年間行動目標の作成")
							result.AddResult(nodes(5).TextFrame2.TextRange.Text = "目標設定シートの作成")
						Else
							result.AddResult(False)
						End If
						' Exit For stops at the first SmartArt, so the count is 1 when one is
						' found and 0 otherwise; later SmartArt shapes are never checked.
						TargetShapeNumber += 1
						Exit For
					End If
				Next
				result.AddResult(TargetShapeNumber = 1)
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

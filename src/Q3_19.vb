' Checks the picture named グラフィックス 6 on the slide found by findSlideNumber for exact size and
' position, and checks that it sits in front of the rectangle 正方形/長方形 4.
Imports log4net
Imports Microsoft.Office.Interop

Public Class Q3_19
	Inherits Q3Base

	Private logger As ILog = LogManager.GetLogger("LQ319")

	Protected Overrides Function Mark() As Boolean
		Dim result As New clsResult()
		logger.Info("QE01")

		Try
			Dim slideNum As Integer = findSlideNumber("事前課題について")
			If slideNum > 0 Then
				Dim targetSlide As PowerPoint.Slide = _PowerPoint.App.ActivePresentation.Slides(slideNum)
				Dim shZorder As Single = 0
				Dim rectZorder As Single = 0
				For Each sh As PowerPoint.Shape In targetSlide.Shapes
					If sh.Name = "グラフィックス 6" Then
						Dim actualTop As Single = sh.Top
						Dim top As Single = sh.Top
						Dim actualHeight As Single = sh.Height
						Dim actualLeft As Single = sh.Left
						Dim left As Single = sh.Left
						Dim actualWidth As Single = sh.Width
						shZorder = sh.ZOrderPosition
						' These comparisons use exact Single equality. The edge checks restate the
						' same values, since 331.69473 + 170.07874 = 501.77347 and 681.966 +
						' 170.07874 = 852.04474.
						result.AddResult(sh.Width = 170.07874F)
						result.AddResult(sh.Height = 170.07874F)
						result.AddResult(sh.Top = 331.69473F)
						result.AddResult(sh.Top + sh.Height = 501.77347F)
						result.AddResult(sh.Left = 681.966F)
						result.AddResult(sh.Left + sh.Width = 852.04474F)

					ElseIf sh.Name = "正方形/長方形 4" Then
						rectZorder = sh.ZOrderPosition
					End If
				Next
				' A higher ZOrderPosition is further to the front, so the picture must be above
				' the rectangle. Two shapes never share a position, and a missing picture stays 0.
				result.AddResult(shZorder > rectZorder)
			Else
				' A slide not found by findSlideNumber records a single False.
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

' Grades a task on the slide titled 改善施策. The right-arrow auto shape named "矢印: 右 3" must be
' 113.385826 points wide and high, with a glow of radius 5 whose colour matches both the RGB value
' and the Accent1 theme colour. iHenkou counts the matching arrows and must end at exactly 1.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop

Public Class Q2_05
	Inherits Q2Base

	'''' <summary>
	'''' コンストラクタ
	'''' </summary>
	Sub New()
		MyBase.New
	End Sub

	Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ205")

	''' <summary>
	''' 採点処理（プロジェクト問題・独自処理）
	''' </summary>
	Protected Overrides Function Mark() As Boolean
		Dim oResult As New clsResult

		logger.Info("QE01")

		Try
			Dim oPres As PowerPoint.Presentation = _PowerPoint.App.ActivePresentation
			Dim iTarget As Integer = 0

			iTarget = Me.findSlideNumber("改善施策")
			If iTarget > 0 Then

				Dim oSlide As PowerPoint.Slide = oPres.Slides(iTarget)
				Dim iHenkou As Integer = 0

				For Each oShape As PowerPoint.Shape In oSlide.Shapes

					Select Case True
						' Select Case True runs the first Case whose expression is True. And
						' evaluates both operands, so Name is read even for shapes that are not
						' auto shapes.
						Case oShape.Type = MsoShapeType.msoAutoShape And oShape.Name = "矢印: 右 3"
							oResult.AddResult(oShape.Width = 113.385826F And oShape.Height = 113.385826F)
							oResult.AddResult(oShape.Glow.Radius = 5)
							oResult.AddResult(oShape.Glow.Color.RGB = 13290640)
							oResult.AddResult(oShape.Glow.Color.ObjectThemeColor = MsoThemeColorIndex.msoThemeColorAccent1)
							iHenkou += 1
					End Select

				Next

				oResult.AddResult(iHenkou = 1)
			Else
				oResult.AddResult(False)
			End If
		Catch ex As Exception
			logger.Warn("QE03")
			oResult.AddResult(False)
		End Try

		logger.Info("QE02")
		Return oResult.IsRight
	End Function
End Class

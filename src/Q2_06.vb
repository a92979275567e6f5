' Prepares, grades and cleans up a task about a 3D model. BeforeProject runs only on task runs: it
' switches to normal view, hides two command bars and copies fitness.3mf from resource set 2 into
' the study folder. AfterProject deletes that copy again under the same isTask condition. Mark
' finds the slide by its title and checks the position and width of a 3D model shape against
' bounds derived from the slide size.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports System.IO

Public Class Q2_06
	Inherits Q2Base

	'''' <summary>
	'''' コンストラクタ
	'''' </summary>
	Sub New()
		MyBase.New
	End Sub

	Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ206")

	''' <summary>
	''' 採点前の操作（プロジェクト問題毎の処理）
	''' </summary>
	Public Overrides Sub BeforeProject(isTask As Boolean)
		If isTask Then
			_PowerPoint.App.ActiveWindow.ViewType = Microsoft.Office.Interop.PowerPoint.PpViewType.ppViewNormal

			_PowerPoint.App.CommandBars("Comments").Visible = False
			_PowerPoint.App.CommandBars("Custom Animation").Visible = False

			Dim studyFolderPath As String = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
			Dim resourcesFolderPath As String = clsMosBase.GetResourcesFolderPath(2)

			Dim filePath As String = System.IO.Path.Combine(studyFolderPath, "fitness.3mf")

			clsCommon.CopyFile(System.IO.Path.Combine(resourcesFolderPath, "fitness.3mf"), filePath)

		End If
	End Sub

	''' <summary>
	''' 採点後の操作
	''' </summary>
	Public Overrides Sub AfterProject(isTask As Boolean)
		If isTask Then
			Dim studyFolderPath As String = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
			Dim fileName As String = "fitness.3mf"
			Dim filePath As String = System.IO.Path.Combine(studyFolderPath, fileName)
			If System.IO.File.Exists(filePath) Then
				clsCommon.DeleteFile(filePath, 0)
			End If
		End If
	End Sub

	''' <summary>
	''' 採点処理（プロジェクト問題・独自処理）
	''' </summary>
	Protected Overrides Function Mark() As Boolean
		Dim oResult As New clsResult

		logger.Info("QE01")

		Try
			Dim iTarget As Integer = 0

			' vbVerticalTab matches the soft line break that PowerPoint stores inside title text.
			iTarget = Me.findSlideNumber("会員数増加のための" & vbVerticalTab & "サービス強化施策")
			If iTarget > 0 Then

				Dim ActivePresentation = _PowerPoint.App.ActivePresentation
				Dim oSlide As PowerPoint.Slide = ActivePresentation.Slides(iTarget)
				Dim maxTop As Single = 0
				Dim maxBottom As Single = 0
				Dim pageWidth As Single = 0
				With ActivePresentation
					pageWidth = .PageSetup.SlideWidth
					' The model may reach below the slide: its top may sit up to 20 points past
					' the bottom edge and its bottom 30 points further. For example, a slide 540
					' points tall gives maxTop 560 and maxBottom 590.
					maxTop = .PageSetup.SlideHeight + 20
					maxBottom = maxTop + 30
				End With

				' With no shapes on the slide, no result is added at all.
				If Not oSlide.Shapes.Count = 0 Then
					Dim iModelNo As Integer = 0
					' When several 3D models exist, the loop keeps the index of the last one.
					For j As Integer = 1 To oSlide.Shapes.Count
						If oSlide.Shapes(j).Type = MsoShapeType.mso3DModel Then
							iModelNo = j
						End If
					Next j
					If iModelNo > 0 Then
						oResult.AddResult(oSlide.Shapes(iModelNo).Left >= 466)
						oResult.AddResult(oSlide.Shapes(iModelNo).Top >= -50.82677F AndAlso oSlide.Shapes(iModelNo).Top <= maxTop)
						' Edges are compared in thousandths of a point via CInt, so tiny Single
						' rounding errors do not fail an edge that is exactly flush. For example,
						' a right edge of 960.0004 becomes 960000, which equals a 960-point page
						' width.
						oResult.AddResult(CInt((oSlide.Shapes(iModelNo).Left + oSlide.Shapes(iModelNo).Width) * 1000) <= CInt(pageWidth * 1000))
						oResult.AddResult(CInt((oSlide.Shapes(iModelNo).Top + oSlide.Shapes(iModelNo).Height) * 1000) <= CInt(maxBottom * 1000))
						' Width is compared exactly, with no tolerance.
						oResult.AddResult(oSlide.Shapes(iModelNo).Width = 230.740158F)
					Else
						oResult.AddResult(False)
					End If

				End If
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

' Grades section setup in the active PowerPoint presentation: it needs four sections and seven
' slides, then checks each section name in order and each slide's section. All checks go into rr,
' whose IsRight becomes the result.
Imports System.Linq
Imports System.Runtime.CompilerServices
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint
Imports Microsoft.Office.Interop.PowerPoint.PpAlignment
Imports Microsoft.Office.Interop.PowerPoint.PpPlaceholderType
Imports Microsoft.Vbe.Interop

Public Class Q5_06
	Inherits Q5Base

	Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ506")

	Protected Overrides Function Mark() As Boolean
		Dim rr As New clsResult
		logger.Info("QE01")
		Try
			Dim PPTX As Presentation = App.ActivePresentation
			Dim lstr As New List(Of String)
			Dim i As Integer = 0

			' These counts are checked first so that lstr(0) to lstr(3) and Slides(1) to Slides(7)
			' stay in range below.
			rr.AddResult(PPTX.SectionProperties.Count = 4)
			rr.AddResult(PPTX.Slides.Count = 7)
			If rr.IsRight = False Then
				Return False
			End If

			' Section indexes start at 1, so section 1's name lands in lstr(0).
			For i = 1 To PPTX.SectionProperties.Count
				lstr.Add(PPTX.SectionProperties.Name(i))
			Next

			rr.AddResult(lstr(0) = "表紙")
			rr.AddResult(lstr(1) = "コース紹介")
			rr.AddResult(lstr(2) = "特徴")
			rr.AddResult(lstr(3) = "校舎一覧")

			' Slide 1 belongs in section 1, slides 2–3 in section 2, slides 4–6 in section 3 and
			' slide 7 in section 4.
			For i = 1 To PPTX.Slides.Count
				Select Case i
					Case 1
						rr.AddResult(PPTX.Slides(i).sectionIndex = 1)
					Case 2, 3
						rr.AddResult(PPTX.Slides(i).sectionIndex = 2)
					Case 4, 5, 6
						rr.AddResult(PPTX.Slides(i).sectionIndex = 3)
					Case 7
						rr.AddResult(PPTX.Slides(i).sectionIndex = 4)
				End Select

				If rr.IsRight = False Then
					Return False
				End If
			Next

		Catch ex As Exception
			logger.Warn("QE03")
			' Any exception counts as a failed check.
			rr.AddResult(False)
		End Try
		logger.Info("QE02")

		Mark = rr.IsRight
	End Function

End Class

' Marks the table on slide 3 of the active presentation. Each table shape must be 2 columns by 3
' rows, with its six cells holding fixed text at 18 pt, and must use a named style with only the
' header row and horizontal banding turned on. Every check is added to a clsResult, and Mark
' returns its IsRight value; any exception adds False.
Imports log4net
Imports Microsoft.Office.Interop
Imports MSO = Microsoft.Office.Core

Public Class Q3_18
	Inherits Q3Base

	Private logger As ILog = LogManager.GetLogger("LQ318")

	Protected Overrides Function Mark() As Boolean
		Dim result As New clsResult()
		logger.Info("QE01")

		Try
			Dim slideNum As Integer = 3
			If slideNum > 0 Then
				Dim targetSlide As PowerPoint.Slide = _PowerPoint.App.ActivePresentation.Slides(slideNum)
				Dim TargetShapeNumber As Integer = 0
				For Each sh As PowerPoint.Shape In targetSlide.Shapes
					' A slide without a table shape adds no results at all from this loop.
					If sh.HasTable = MSO.MsoTriState.msoTrue Then
						With sh.Table
							result.AddResult(.Columns.Count = 2)
							result.AddResult(.Rows.Count = 3)
							' The nested tests reach the increment only when all six cells match
							' their text exactly and have a font size of exactly 18. A single
							' mismatch, such as a trailing space, leaves the count at 0.
							If sh.Table.Rows(1).Cells(1).Shape.TextFrame2.TextRange.Text.Equals("日程") Then
								If sh.Table.Rows(1).Cells(1).Shape.TextFrame2.TextRange.Font.Size.Equals(18.0F) Then
									If sh.Table.Rows(1).Cells(2).Shape.TextFrame2.TextRange.Text.Equals("場所") Then
										If sh.Table.Rows(1).Cells(2).Shape.TextFrame2.TextRange.Font.Size.Equals(18.0F) Then
											If sh.Table.Rows(2).Cells(1).Shape.TextFrame2.TextRange.Text.Equals("9月21日、22日") Then
												If sh.Table.Rows(2).Cells(1).Shape.TextFrame2.TextRange.Font.Size.Equals(18.0F) Then
													If sh.Table.Rows(2).Cells(2).Shape.TextFrame2.TextRange.Text.Equals("本社大会議室") Then
														If sh.Table.Rows(2).Cells(2).Shape.TextFrame2.TextRange.Font.Size.Equals(18.0F) Then
															If sh.Table.Rows(3).Cells(1).Shape.TextFrame2.TextRange.Text.Equals("10月18日、19日") Then
																If sh.Table.Rows(3).Cells(1).Shape.TextFrame2.TextRange.Font.Size.Equals(18.0F) Then
																	If sh.Table.Rows(3).Cells(2).Shape.TextFrame2.TextRange.Text = "大阪支社第一会議室" Then
																		If sh.Table.Rows(3).Cells(2).Shape.TextFrame2.TextRange.Font.Size.Equals(18.0F) Then
																			TargetShapeNumber += 1
																		End If
																	End If
																End If
															End If
														End If
													End If
												End If
											End If
										End If
									End If
								End If
							End If
							' TargetShapeNumber is declared outside the loop, so a second fully
							' matching table raises it to 2 and this check fails.
							result.AddResult(TargetShapeNumber = 1)
						End With
						If sh.HasTable = MSO.MsoTriState.msoTrue Then
							With sh.Table
								' The style name is compared as a full string; FirstCol, LastCol
								' and LastRow must be off, and FirstRow and HorizBanding must be
								' on.
								result.AddResult(.Style.Name = "中間スタイル 1 - アクセント 6")
								result.AddResult(.FirstCol = False)
								result.AddResult(.LastCol = False)
								result.AddResult(.LastRow = False)
								result.AddResult(.HorizBanding)
								result.AddResult(.FirstRow)
							End With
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

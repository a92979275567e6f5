' Keeps a PDF named 中堅社員研修.pdf in the study folder in step with a copy in the history backup
' folder across a PowerPoint task, and marks whether a grouped shape on one slide holds six
' expected named items. BeforeProject restores the backed-up PDF into the study folder.
' AfterProject moves it back to backup unless fomExam.ExamEnd is set. AfterClose deletes both
' copies in review modes None and Project. Mark looks up the slide with findSlideNumber and
' records its checks in a clsResult.
Imports System.IO
Imports log4net
Imports Microsoft.Office.Interop
Imports MSO = Microsoft.Office.Core

Public Class Q3_17
	Inherits Q3Base

	Private logger As ILog = log4net.LogManager.GetLogger("LQ317")

	''' <summary>
	''' Resets the window to normal view and hides the two named command bars on every call; the PDF
	''' restore runs only when isTask is False.
	''' </summary>
	Public Overrides Sub BeforeProject(isTask As Boolean)
		_PowerPoint.App.ActiveWindow.ViewType = PowerPoint.PpViewType.ppViewNormal
		_PowerPoint.App.CommandBars("Comments").Visible = False
		_PowerPoint.App.CommandBars("Custom Animation").Visible = False
		If isTask = False Then
			Dim folderPath As String = System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
			Dim backupPath As String = System.IO.Path.Combine(clsMosBase.GetHistoryFolderPath, "backup")
			Dim targetFile As PowerPoint.Presentation = _PowerPoint.App.ActivePresentation
			Dim path As String = System.IO.Path.Combine(folderPath, "中堅社員研修.pdf")
			Dim backupFile As String = System.IO.Path.Combine(backupPath, "中堅社員研修.pdf")
			' Copies only when a backup exists, which AfterProject leaves after an unfinished
			' exam, so the study folder gets the PDF back for the next attempt.
			If System.IO.File.Exists(backupFile) Then
				System.IO.File.Copy(backupFile, path)
			End If
		End If
	End Sub

	Public Overrides Sub AfterProject(isTask As Boolean)
		If isTask = False Then
			_App.CloseOffice(False)
			' Every process the WMI query returns is terminated before the PDF below is copied and
			' deleted.
			For Each p In GetObject("winmgmts:root\cimv2").ExecQuery("select * from Win32_Process where Name='AcroRD32.exe' Or Name= 'Acrobat.exe'")
				p.Terminate()
			Next
			Dim configFileName As String = "settingBackup.xml"
			Dim folderPath As String = System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
			Dim backupPath As String = System.IO.Path.Combine(clsMosBase.GetHistoryFolderPath, "backup")
			Dim configFileBackup As String = IO.Path.Combine(backupPath, configFileName)
			Dim pdfFilePath As String = System.IO.Path.Combine(folderPath, "中堅社員研修.pdf")
			Dim backupFile As String = System.IO.Path.Combine(backupPath, "中堅社員研修.pdf")
			Dim f As fomExam = fomExam
			' While the exam is unfinished the PDF is moved to backup; an older backup is deleted
			' first because File.Copy without the overwrite flag throws when the target exists.
			If Not f.ExamEnd Then
				If System.IO.File.Exists(pdfFilePath) Then
					If System.IO.File.Exists(backupFile) Then
						System.IO.File.Delete(backupFile)
					End If
					System.IO.File.Copy(pdfFilePath, backupFile)
					System.IO.File.Delete(pdfFilePath)
				End If
			End If

			Dim desktopPath As String = System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, "Result")
			Dim xmlPath As String = System.IO.Path.Combine(desktopPath, "settingBackup.xml")
			' Once the exam has ended, the settingBackup.xml in the Result folder is removed.
			If f.ExamEnd AndAlso System.IO.File.Exists(xmlPath) Then
				System.IO.File.Delete(xmlPath)
			End If
		End If
	End Sub

	Public Overrides Sub AfterClose()
		' Cleanup runs only in review modes None and Project, while the base AfterClose is called
		' in every mode.
		If fomExam.ReviewMode = fomExam.ReviewModes.None OrElse fomExam.ReviewMode = fomExam.ReviewModes.Project Then
			Dim folderPath As String = System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
			_App.CloseOffice(False)
			Dim backupPath As String = System.IO.Path.Combine(clsMosBase.GetHistoryFolderPath, "backup")
			Dim path As String = System.IO.Path.Combine(folderPath, "中堅社員研修.pdf")
			Dim backupFile As String = System.IO.Path.Combine(backupPath, "中堅社員研修.pdf")
			If System.IO.File.Exists(path) Then
				clsCommon.DeleteFile(path, 0)
			End If
			If System.IO.File.Exists(backupFile) Then
				clsCommon.DeleteFile(backupFile, 0)
			End If
			clsCommon.DeleteRegValue(clsMos.OfficeSlideLibraryKey, "Item 1")
		End If
		MyBase.AfterClose()
	End Sub

	Protected Overrides Function Mark() As Boolean
		Dim result As New clsResult()
		logger.Info("QE01")

		Try

			Dim slideNum As Integer = findSlideNumber("研修目標")
			Dim somePresentation As PowerPoint.Presentation = _PowerPoint.App.ActivePresentation
			Dim targetSlide As PowerPoint.Slide
			Dim GroupFlag As Boolean = False
			Dim TargetShapeCount As Integer = 0
			' When findSlideNumber returns 0 or less, no group is examined, so both checks after
			' the loop record False.
			If slideNum > 0 Then
				targetSlide = somePresentation.Slides(slideNum)
				For Each sh As PowerPoint.Shape In targetSlide.Shapes
					If sh.Type = MSO.MsoShapeType.msoGroup Then
						' Each group on the slide adds its own item-count check, and
						' TargetShapeCount is shared across groups: one group with all six
						' expected names gives 6, but two such groups give 12 and fail.
						result.AddResult(sh.GroupItems.Count = 6)
						For i As Integer = 1 To sh.GroupItems.Count
							If sh.GroupItems(i).Name = "矢印: 五方向 2" Then
								TargetShapeCount += 1
							ElseIf sh.GroupItems(i).Name = "正方形/長方形 3" Then
								TargetShapeCount += 1
							ElseIf sh.GroupItems(i).Name = "矢印: 五方向 4" Then
								TargetShapeCount += 1
							ElseIf sh.GroupItems(i).Name = "正方形/長方形 5" Then
								TargetShapeCount += 1
							ElseIf sh.GroupItems(i).Name = "矢印: 五方向 6" Then
								TargetShapeCount += 1
							ElseIf sh.GroupItems(i).Name = "正方形/長方形 7" Then
								TargetShapeCount += 1
							End If
						Next
						GroupFlag = True
					End If
				Next
			End If
			result.AddResult(TargetShapeCount = 6)
			result.AddResult(GroupFlag)
		Catch ex As Exception
			logger.Warn("QE03")
			result.AddResult(False)
		End Try

		logger.Info("QE02")
		Return result.IsRight
	End Function

End Class

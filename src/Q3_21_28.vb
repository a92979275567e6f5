' Eight Q3Base subclasses each override Mark to grade one task on the presentation open in
' PowerPoint, reading it through Office Interop. Each Mark records a series of pass/fail flags in
' a clsResult and logs QE01 on entry. Any exception is logged as QE03 and recorded as a failure.
' Apart from a few early Return False exits, the grade is the result's IsRight. When the object
' model cannot show a setting, the presentation is written out as XML by
' clsPowerPointQuest.WritePowerPointXML and the slide part is queried with a namespace manager
' prepared by clsXml.AddNamespace; the folder is then deleted in Finally. Q3_22 and Q3_23 also
' override the project hooks to stage and remove files around their task.
Imports Microsoft.Office
Imports Microsoft.Office.Interop
Public Class Q3_28
	Inherits Q3Base

	Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ328")

	''' <summary>
	''' Grades the media shape on slide 6. The object model checks its playback settings, then the
	''' slide XML checks that it is not set to play full screen.
	''' </summary>
	Protected Overrides Function Mark() As Boolean
		Dim myResult As clsResult = New clsResult()
		Dim xmlFolder As String = ""
		Dim slideNo As Integer
		logger.Info("QE01")
		Try
			' The slide number is fixed, so the guard below always passes and its Else branch is
			' never reached.
			slideNo = 6
			If slideNo > 0 Then
				Dim slide As PowerPoint.Slide = _PowerPoint.App.ActivePresentation.Slides(slideNo)
				Dim shapeCount As Integer = 0
				Dim mediaFound As Boolean = False
				For Each item As PowerPoint.Shape In slide.Shapes
					If item.Type = Core.MsoShapeType.msoMedia Then
						' In VB True converts to -1, which equals msoTrue, so comparing a
						' tri-state property with True checks for msoTrue.
						myResult.AddResult(item.AnimationSettings.PlaySettings.PlayOnEntry = True)
						myResult.AddResult(item.AnimationSettings.AdvanceMode = PowerPoint.PpAdvanceMode.ppAdvanceOnTime)
						myResult.AddResult(item.AnimationSettings.PlaySettings.LoopUntilStopped = Core.MsoTriState.msoFalse)
						myResult.AddResult(item.AnimationSettings.PlaySettings.HideWhileNotPlaying = Core.MsoTriState.msoFalse)
						myResult.AddResult(item.AnimationSettings.PlaySettings.RewindMovie = True)
						' The count is set to 1 rather than incremented, so the check below passes
						' if there is at least one media shape, however many there are.
						shapeCount = 1
					End If
				Next
				myResult.AddResult(shapeCount = 1)
				For Each item As PowerPoint.Shape In slide.Shapes
					If item.Type = Core.MsoShapeType.msoMedia Then
						mediaFound = True
						' The XML check runs only if every flag recorded so far passed; otherwise
						' the presentation is not written out.
						If myResult.IsRight Then
							Dim sldDom As New System.Xml.XmlDocument()
							Dim nsmgr As New System.Xml.XmlNamespaceManager(sldDom.NameTable)
							clsXml.AddNamespace(nsmgr)
							xmlFolder = clsPowerPointQuest.WritePowerPointXML(_PowerPoint.App)
							If xmlFolder.Length > 0 Then
								' Reads the slide part named after slideNo. For example, 6 gives
								' ppt\slides\slide6.xml inside the written folder.
								sldDom.LoadXml(My.Computer.FileSystem.ReadAllText(IO.Path.Combine(xmlFolder, "ppt\slides\slide" & slideNo & ".xml")))
								' If this path matches nothing, node is Nothing. Reading its
								' Attributes then throws, and the Catch records a failure.
								Dim node = sldDom.SelectSingleNode("/p:sld/p:timing/p:tnLst/p:par/p:cTn/p:childTnLst/p:video", nsmgr)
								If Not node.Attributes("fullScrn") Is Nothing Then
									' 表示しない
									myResult.AddResult(False)
								Else
									myResult.AddResult(True)
								End If
							Else
								myResult.AddResult(False)
							End If
						End If
					End If
				Next
				myResult.AddResult(mediaFound)
			Else
				myResult.AddResult(False)
			End If
		Catch ex As Exception
			logger.Warn("QE03")
			myResult.AddResult(False)
		Finally
			' Finally runs on every exit. When nothing was written, xmlFolder is still the empty
			' string it started with.
			DeletePowerPointXML(xmlFolder)
		End Try
		logger.Info("QE02")
		Return myResult.IsRight
	End Function
End Class
Public Class Q3_27
	Inherits Q3Base

	Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ327")

	''' <summary>
	''' Finds the slide by its title text and grades only the first shape on it that holds a table.
	''' Exit For stops after that shape, so later tables are ignored. If the slide has no table,
	''' nothing is recorded inside the loop.
	''' </summary>
	Protected Overrides Function Mark() As Boolean
		Dim myResult As clsResult = New clsResult()
		logger.Info("QE01")
		Try
			Dim slideNumber As Integer = findSlideNumber("Flower Wedding Planの基本料金")
			If slideNumber > 0 Then
				Dim slide As PowerPoint.Slide = _PowerPoint.App.ActivePresentation.Slides(slideNumber)
				For Each item As PowerPoint.Shape In slide.Shapes
					If item.HasTable = True Then
						' The table style is matched by its exact localized display name.
						myResult.AddResult(item.Table.Style.Name = "中間スタイル 1 - アクセント 3")
						myResult.AddResult(item.Table.VertBanding = False)
						myResult.AddResult(item.Table.HorizBanding = False)
						myResult.AddResult(item.Table.FirstCol = False)
						myResult.AddResult(item.Table.LastCol = False)
						myResult.AddResult(item.Table.LastRow = False)
						myResult.AddResult(item.Table.FirstRow = True)
						Exit For
					End If
				Next
			Else
				myResult.AddResult(False)
			End If
		Catch ex As Exception
			logger.Warn("QE03")
			myResult.AddResult(False)
		End Try
		logger.Info("QE02")
		Return myResult.IsRight
	End Function

End Class
Public Class Q3_26
	Inherits Q3Base

	Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ326")

	''' <summary>
	''' Grades text-column and line-spacing settings on slide 4, reading them from the slide's
	''' shapes by collection index.
	''' </summary>
	Protected Overrides Function Mark() As Boolean
		Dim myResult As clsResult = New clsResult()
		logger.Info("QE01")
		Try
			Dim slideNo As Integer = 4
			If slideNo > 0 Then
				Dim sld As PowerPoint.Slide = _PowerPoint.App.ActivePresentation.Slides(slideNo)
				Dim shp As PowerPoint.Shape = Nothing
				Dim secondShapeFound As Boolean = False
				For index As Integer = 1 To sld.Shapes.Count Step 1
					shp = sld.Shapes(index)
					' Only the second shape in the slide's Shapes collection is graded; a
					' slide with fewer than two shapes leaves secondShapeFound False.
					If index = 2 Then
						myResult.AddResult(shp.TextFrame2.Column.Number = 2)
						' These are exact equality tests on floating-point properties, so the
						' value must match to the last bit.
						myResult.AddResult(shp.TextFrame2.Column.Spacing = 28.346457F)
						myResult.AddResult(shp.TextFrame2.TextRange.ParagraphFormat.SpaceWithin = -2147483648)
						secondShapeFound = True
					End If
				Next
				myResult.AddResult(secondShapeFound)
			Else
				myResult.AddResult(False)
			End If

		Catch ex As Exception
			logger.Warn("QE03")
			myResult.AddResult(False)
		End Try
		logger.Info("QE02")
		Return myResult.IsRight
	End Function
End Class
Public Class Q3_25
	Inherits Q3Base

	Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ325")

	''' <summary>
	''' Looks up shapes by their exact Name, so renaming the graphic makes every check below be
	''' skipped. If several shapes share the name, each adds its own three flags. If the title is
	''' not found, nothing is recorded.
	''' </summary>
	Protected Overrides Function Mark() As Boolean
		Dim myResult As clsResult = New clsResult()
		logger.Info("QE01")
		Try
			Dim pres As PowerPoint.Presentation = _PowerPoint.App.ActivePresentation
			Dim slideNum As Integer = findSlideNumber("Flower Wedding Planのご案内")
			If slideNum > 0 Then
				Dim slide As PowerPoint.Slide = pres.Slides(slideNum)
				'シェイプの数だけループ
				For index As Integer = 1 To slide.Shapes.Count Step 1
					Dim shp As PowerPoint.Shape = slide.Shapes(index)
					If shp.Name = "グラフィックス 10" Then
						' The fill and line colours are compared as single packed RGB integers.
						myResult.AddResult(shp.Fill.ForeColor.RGB = 9381778)
						myResult.AddResult(shp.Line.Weight = 2.25)
						myResult.AddResult(shp.Line.ForeColor.RGB = 8355711)
					End If
				Next
			End If
		Catch ex As Exception
			logger.Warn("QE03")
			myResult.AddResult(False)
		End Try
		logger.Info("QE02")
		Return myResult.IsRight
	End Function

End Class
Public Class Q3_24
	Inherits Q3Base

	Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ324")

	''' <summary>
	''' Passes only if the titled slide has exactly one comment with exactly this text.
	''' </summary>
	Protected Overrides Function Mark() As Boolean
		Dim myResult As clsResult = New clsResult()
		logger.Info("QE01")
		Try
			Dim num As Integer = findSlideNumber("Flower Wedding Planのコンセプト")
			If num > 0 Then
				Dim slide As PowerPoint.Slide = _PowerPoint.App.ActivePresentation.Slides(num)

				If slide.Comments.Count <> 1 Then
					' This Return leaves the method before QE02 is logged and before IsRight is
					' consulted.
					Return False
				Else
					myResult.AddResult(slide.Comments(1).Text.Equals("フラワーデザイナーの経歴を掲載すること"))
				End If
			Else
				myResult.AddResult(False)
			End If
		Catch ex As Exception
			logger.Warn("QE03")
			myResult.AddResult(False)
		End Try
		logger.Info("QE02")
		Return myResult.IsRight
	End Function

End Class
Public Class Q3_23
	Inherits Q3Base

	Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ323")

	''' <summary>
	''' Runs before the task: it switches to normal view, hides two command bars and copies the
	''' picture into the study folder. The copy overwrites any file already there.
	''' </summary>
	Public Overrides Sub BeforeProject(isTask As Boolean)
		_PowerPoint.App.ActiveWindow.ViewType = PowerPoint.PpViewType.ppViewNormal
		_PowerPoint.App.CommandBars("Comments").Visible = False
		_PowerPoint.App.CommandBars("Custom Animation").Visible = False
		Dim StudyDocumentsLib As String = IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
		Dim imageDocumentsLib As String = clsMosBase.GetResourcesFolderPath(3)
		Dim imagefile As String = IO.Path.Combine(StudyDocumentsLib, "花.jpg")
		IO.File.Copy(IO.Path.Combine(imageDocumentsLib, "花.jpg"), imagefile, True)
	End Sub

	''' <summary>
	''' Removes the copy made by BeforeProject, using the same study-folder path.
	''' </summary>
	Public Overrides Sub AfterProject(isTask As Boolean)
		Dim imagefile As String = "花.jpg"
		Dim StudyDocumentsLib As String = IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
		IO.File.Delete(IO.Path.Combine(StudyDocumentsLib, imagefile))
	End Sub

	''' <summary>
	''' Grades slide 1. First it counts placeholders whose text is black. Only if that count is
	''' exactly 2 does it inspect the background picture fill in the slide XML for its image file,
	''' transparency and JPEG extension.
	''' </summary>
	Protected Overrides Function Mark() As Boolean
		Dim myResult As clsResult = New clsResult()
		Dim xmlFolder As String = ""
		logger.Info("QE01")
		Try
			Dim slideNo As Integer = 1
			Dim fileExtension As String = ""
			Dim imageFound As Boolean = False
			Dim Slide1 As PowerPoint.Slide
			If slideNo > 0 Then
				Slide1 = _PowerPoint.App.ActivePresentation.Slides(slideNo)
				Dim sldDom As New System.Xml.XmlDocument()
				Dim nsmgr As New System.Xml.XmlNamespaceManager(sldDom.NameTable)
				' 黒文字を２個入力しているので、黒文字をカウントして判断する。
				Dim count As Integer = 0
				For Each item As PowerPoint.Shape In Slide1.Shapes
					If item.Type = Core.MsoShapeType.msoPlaceholder Then
						' RGB(0, 0, 0) is 0. The test reads the colour of the whole text range, so
						' a placeholder with mixed colours may not count.
						If item.TextFrame.TextRange.Font.Color.RGB = RGB(0, 0, 0) Then
							count = count + 1
						End If
					End If
				Next
				myResult.AddResult(count = 2)
				If count = 2 Then
					clsXml.AddNamespace(nsmgr)
					xmlFolder = clsPowerPointQuest.WritePowerPointXML(_PowerPoint.App)
					If xmlFolder.Length > 0 Then
						Dim imageRelateId As String = ""
						sldDom.LoadXml(My.Computer.FileSystem.ReadAllText(IO.Path.Combine(xmlFolder, "ppt\slides\slide" & slideNo & ".xml")))
						' Walks each picture fill of the slide background. A slide with a solid or
						' default background yields no nodes, so imageFound stays False.
						For Each item As Xml.XmlNode In sldDom.SelectNodes("p:sld/p:cSld/p:bg/p:bgPr/a:blipFill", nsmgr)
							Dim blipDom As Xml.XmlNode = item.SelectSingleNode("a:blip", nsmgr)
							' If a fill has no blip child, blipDom is Nothing and this call
							' throws. The Catch then records a failure.
							Dim alpha As Xml.XmlNode = blipDom.SelectSingleNode("a:alphaModFix", nsmgr)
							If Not IsNothing(blipDom) Then
								' Keeps the relationship id of the last blip seen. The extension
								' check further down uses it.
								imageRelateId = blipDom.Attributes("r:embed").Value
							End If
							If Not IsNothing(blipDom) And Not IsNothing(alpha) Then
								'図にテリュ場合と設定されていると合格
								Dim relDom As New System.Xml.XmlDocument
								relDom.LoadXml(My.Computer.FileSystem.ReadAllText(IO.Path.Combine(xmlFolder, "ppt\slides\_rels\slide" & slideNo & ".xml.rels")))
								' Resolves the r:embed id to a relationship Target through the
								' slide's .rels part.
								Dim imageFile As String = clsPowerPointQuest._GetXmlTargetValue(relDom, blipDom.Attributes("r:embed").Value)
								If imageFile.Length > 0 Then
									' Keeps only the text after the last slash. For example,
									' "../media/image1.jpg" becomes "image1.jpg", which is then
									' looked up under ppt\media.
									imageFile = imageFile.Substring(imageFile.LastIndexOf("/") + 1)
									Dim image As New IO.FileInfo(IO.Path.Combine(xmlFolder, "ppt\media", imageFile))
									If image.Exists Then
										' The embedded image must be this exact size in bytes,
										' which ties it to the supplied picture file.
										myResult.AddResult(image.Length = 194004)
										myResult.AddResult(alpha.Attributes("amt").Value = "40000")
										imageFound = True
									End If
								End If
							End If
						Next
						Dim imageName As String = ""
						If imageRelateId.Length > 0 Then
							Dim relDom As New System.Xml.XmlDocument
							relDom.LoadXml(My.Computer.FileSystem.ReadAllText(IO.Path.Combine(xmlFolder, "ppt\slides\_rels\slide" & slideNo & ".xml.rels")))
							imageName = clsPowerPointQuest._GetXmlTargetValue(relDom, imageRelateId)
						End If
						' If no relationship id was found, imageName stays empty, fileExtension
						' stays "" and the extension check below fails.
						If imageName.Length > 0 Then
							fileExtension = IO.Path.GetExtension(imageName)
						End If
						myResult.AddResult(imageFound)
						myResult.AddResult(fileExtension = ".jpg" Or fileExtension = ".jpeg")
					Else
						' Finally still runs on this Return, but the QE02 log line is skipped.
						Return False
					End If
				End If
			Else
				myResult.AddResult(False)
			End If
		Catch ex As Exception
			logger.Warn("QE03")
			myResult.AddResult(False)
		Finally
			DeletePowerPointXML(xmlFolder)
		End Try
		logger.Info("QE02")
		Return myResult.IsRight
	End Function
End Class
Public Class Q3_22
	Inherits Q3Base

	Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ322")

	''' <summary>
	''' Runs only for tasks. It restores a backed-up PDF from the history backup folder into the
	''' study folder. File.Copy is called without overwrite, so an existing target makes it throw.
	''' </summary>
	Public Overrides Sub BeforeProject(isTask As Boolean)
		If Not isTask Then
			Return
		End If
		_PowerPoint.App.ActiveWindow.ViewType = PowerPoint.PpViewType.ppViewNormal
		_PowerPoint.App.CommandBars("Comments").Visible = False
		_PowerPoint.App.CommandBars("Custom Animation").Visible = False
		Dim StudyDocumentsLib As String = IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
		Dim ansDocumentsLib As String = IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
		Dim pdfFile As String = IO.Path.Combine(StudyDocumentsLib, "中堅社員研修.pdf")
		Dim pdfAnsFile As String = IO.Path.Combine(ansDocumentsLib, "中堅社員研修.pdf")
		If IO.File.Exists(pdfAnsFile) Then
			IO.File.Copy(pdfAnsFile, pdfFile)
		End If
	End Sub

	Public Overrides Sub AfterProject(isTask As Boolean)
		If Not isTask Then
			Return
		End If
		' Ends running Acrobat or Reader processes through WMI so that the PDF is not held open
		' while it is moved.
		For Each p As Object In GetObject("winmgmts:root\cimv2").ExecQuery("select * from Win32_Process where Name='AcroRD32.exe' Or Name= 'Acrobat.exe'")
			p.Terminate()
		Next
		Dim StudyDocumentsLib As String = IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
		Dim ansDocumentsLib As String = IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
		' The range is inclusive. For example, QuestNo 17 and 22 enter the block and 23 does not.
		' And evaluates both sides, which is harmless here.
		If _ExamQuest.QuestNo >= 17 And _ExamQuest.QuestNo <= 22 Then
			Dim pdfFile As String = IO.Path.Combine(StudyDocumentsLib, "中堅社員研修.pdf")
			Dim pdfFileAnswer As String = IO.Path.Combine(ansDocumentsLib, "中堅社員研修.pdf")
			With fomExam
				' While the exam is still running, the PDF is moved into the backup folder: any
				' old backup is deleted, the file is copied, then the original is deleted.
				' BeforeProject can then restore it on a later visit.
				If Not .ExamEnd Then
					If IO.File.Exists(pdfFile) Then
						If IO.File.Exists(pdfFileAnswer) Then
							IO.File.Delete(pdfFileAnswer)
						End If
						IO.File.Copy(pdfFile, pdfFileAnswer)
						IO.File.Delete(pdfFile)
					End If
				End If
				Dim resultFolder As String = IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, "Result")
				Dim settingFilePath As String = IO.Path.Combine(resultFolder, "settingBackup.xml")
				' Once the exam has ended, the settings backup in the Result folder is deleted.
				If .ExamEnd Then
					If IO.File.Exists(settingFilePath) Then
						IO.File.Delete(settingFilePath)
					End If
				End If
			End With
		End If
	End Sub

	''' <summary>
	''' Cleans up after PowerPoint closes. It deletes the PDF from both the study and backup
	''' folders, removes the slide-library registry value "Item 1", then defers to the base class.
	''' </summary>
	Public Overrides Sub AfterClose()
		Dim StudyDocumentsLib As String = IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
		_App.CloseOffice(False)
		Dim ansDocumentsLib As String = IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
		Dim settingFilePath As String = IO.Path.Combine(ansDocumentsLib, "settingBackup.xml")
		_App.CloseOffice(False)
		Dim pdfFile As String = IO.Path.Combine(StudyDocumentsLib, "中堅社員研修.pdf")
		Dim pdfFileAnswer As String = IO.Path.Combine(ansDocumentsLib, "中堅社員研修.pdf")
		If IO.File.Exists(pdfFile) Then
			clsCommon.DeleteFile(pdfFile, 0)
		End If
		If IO.File.Exists(pdfFileAnswer) Then
			clsCommon.DeleteFile(pdfFileAnswer, 0)
		End If
		clsCommon.DeleteRegValue(clsMos.OfficeSlideLibraryKey, "Item 1")
		MyBase.AfterClose()
	End Sub
	''' <summary>
	''' Grades the exported PDF. It ends any reader process, then uses clsPdfData to confirm that
	''' the file exists, that it has 7 pages and that its first binary string starts with a fixed
	''' prefix.
	''' </summary>
	Protected Overrides Function Mark() As Boolean
		Dim myResult As clsResult = New clsResult()
		logger.Info("QE01")
		Try
			For Each p As Object In GetObject("winmgmts:root\cimv2").ExecQuery("select * from Win32_Process where Name='AcroRD32.exe' Or Name='Acrobat.exe'")
				p.Terminate()
			Next
			' If the file is missing, the method records one failure and never opens the PDF.
			Dim fileInfo = My.Computer.FileSystem.GetFileInfo(IO.Path.Combine(StudyCurrentFolderPath, "中堅社員研修.pdf"))
			If fileInfo.Exists Then
				logger.Info("PDFサイズ" & fileInfo.Length)
				Dim pdfdata As New clsPdfData()
				pdfdata.GetPdfData(IO.Path.Combine(StudyCurrentFolderPath, "中堅社員研修.pdf"))
				myResult.AddResult(pdfdata.IsExists)
				myResult.AddResult(pdfdata.Page = 7)
				myResult.AddResult(pdfdata.BinaryString(0).StartsWith("0110112018000380107016040037020201201590410114014018705201380110199027016605402280360206049034"))
				logger.Info("PDFバイナリ" & pdfdata.BinaryString(0))
			Else
				myResult.AddResult(False)
			End If
		Catch ex As Exception
			logger.Warn("QE03")
			myResult.AddResult(False)
		End Try
		logger.Info("QE02")
		Return myResult.IsRight
	End Function
End Class
Public Class Q3_21
	Inherits Q3Base

	Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ321")

	''' <summary>
	''' Grades the animation on slide 7. The main sequence must have 5 entrance effects, each Ascend
	''' or Descend, and the first effect must have 4 behaviors. The slide XML must then show the
	''' diagram built one shape at a time.
	''' </summary>
	Protected Overrides Function Mark() As Boolean
		Dim myResult As clsResult = New clsResult()
		Dim xmlFolder As String = ""
		logger.Info("QE01")
		Try
			Dim slideNo As Integer = 7
			If slideNo > 0 Then
				Dim sld As PowerPoint.Slide = _PowerPoint.App.ActivePresentation.Slides(slideNo)
				'設定１：組織（開始）
				If sld.TimeLine.MainSequence.Count = 5 Then
					If sld.TimeLine.MainSequence(1).Behaviors.Count = 4 Then
						myResult.AddResult(sld.TimeLine.MainSequence(1).EffectType = PowerPoint.MsoAnimEffect.msoAnimEffectAscend OrElse sld.TimeLine.MainSequence(1).EffectType = PowerPoint.MsoAnimEffect.msoAnimEffectDescend)
						' Exit = msoFalse marks the effect as an entrance rather than an exit
						' animation.
						myResult.AddResult(sld.TimeLine.MainSequence(1).Exit = Core.MsoTriState.msoFalse)
						myResult.AddResult(sld.TimeLine.MainSequence(2).EffectType = PowerPoint.MsoAnimEffect.msoAnimEffectAscend OrElse sld.TimeLine.MainSequence(2).EffectType = PowerPoint.MsoAnimEffect.msoAnimEffectDescend)
						myResult.AddResult(sld.TimeLine.MainSequence(2).Exit = Core.MsoTriState.msoFalse)
						myResult.AddResult(sld.TimeLine.MainSequence(3).EffectType = PowerPoint.MsoAnimEffect.msoAnimEffectAscend OrElse sld.TimeLine.MainSequence(3).EffectType = PowerPoint.MsoAnimEffect.msoAnimEffectDescend)
						myResult.AddResult(sld.TimeLine.MainSequence(3).Exit = Core.MsoTriState.msoFalse)
						myResult.AddResult(sld.TimeLine.MainSequence(4).EffectType = PowerPoint.MsoAnimEffect.msoAnimEffectAscend OrElse sld.TimeLine.MainSequence(4).EffectType = PowerPoint.MsoAnimEffect.msoAnimEffectDescend)
						myResult.AddResult(sld.TimeLine.MainSequence(4).Exit = Core.MsoTriState.msoFalse)
						myResult.AddResult(sld.TimeLine.MainSequence(5).EffectType = PowerPoint.MsoAnimEffect.msoAnimEffectAscend OrElse sld.TimeLine.MainSequence(5).EffectType = PowerPoint.MsoAnimEffect.msoAnimEffectDescend)
						myResult.AddResult(sld.TimeLine.MainSequence(5).Exit = Core.MsoTriState.msoFalse)
						Dim sldDom As New System.Xml.XmlDocument()
						Dim nsmgr As New System.Xml.XmlNamespaceManager(sldDom.NameTable)
						clsXml.AddNamespace(nsmgr)
						xmlFolder = clsPowerPointQuest.WritePowerPointXML(_PowerPoint.App)
						If xmlFolder.Length > 0 Then
							sldDom.LoadXml(My.Computer.FileSystem.ReadAllText(IO.Path.Combine(xmlFolder, "ppt\slides\slide" & slideNo & ".xml")))
							' The XPath looks for a diagram build under the slide's build list. If
							' nothing matches, node is Nothing, and reading Attributes throws into
							' the Catch.
							Dim node As System.Xml.XmlNode = sldDom.SelectSingleNode("/p:sld/p:timing/p:bldLst/p:bldGraphic/p:bldSub/a:bldDgm", nsmgr)
							If Not IsNothing(node.Attributes("bld")) Then
								' Either "one" or "lvlOne" passes.
								myResult.AddResult(node.Attributes("bld").Value = "one" OrElse node.Attributes("bld").Value = "lvlOne")
							Else
								myResult.AddResult(False)
							End If
						Else
							' Finally still runs on this Return, and QE02 is not logged.
							Return False
						End If
					Else
						myResult.AddResult(False)
					End If
				Else
					myResult.AddResult(False)
				End If
			Else
				myResult.AddResult(False)
			End If
		Catch ex As Exception
			logger.Warn("QE03")
			myResult.AddResult(False)
		Finally
			DeletePowerPointXML(xmlFolder)
		End Try
		logger.Info("QE02")
		Return myResult.IsRight
	End Function
End Class

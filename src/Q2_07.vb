' Grades a table-building task and also records, outside the presentation, whether a media clip
' was resampled. On non-task runs, while the exam is still running, AfterProject reads the
' resampling status of the first media shape on slide 5. Only when that status is done does it
' write it under root/Exam2_Project2 in settingBackup.xml in the history backup folder. Once
' ExamEnd is set, it deletes the settingBackup.xml in the Result folder. AfterClose closes Office
' and empties Exam2_Project2 in the backup file. Mark checks the text, font sizes and alignment of
' the 4 by 4 table on the slide titled 人気のメニュー TOP3.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports System.Xml

Public Class Q2_07
	Inherits Q2Base

	'''' <summary>
	'''' コンストラクタ
	'''' </summary>
	Sub New()
		MyBase.New
	End Sub

	Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ207")

	''' <summary>
	''' 採点後の操作（プロジェクト問題毎の処理）
	''' </summary>
	Public Overrides Sub AfterProject(isTask As Boolean)
		' This runs only when isTask is False. Slide 5 is taken by fixed position rather than by
		' title, so the presentation must have at least five slides.
		If isTask = False Then
			Dim oPres As PowerPoint.Presentation = _PowerPoint.App.ActivePresentation
			Dim oSlide As PowerPoint.Slide = oPres.Slides(5)
			Dim Status As String = ""
			For Each oShape As PowerPoint.Shape In oSlide.Shapes
				If oShape.Type = MsoShapeType.msoMedia Then
					' ToString on the enum yields its member name, and the later comparison with
					' "ppMediaTaskStatusDone" relies on that. With no media shape, Status stays
					' empty and nothing is recorded.
					Status = oShape.MediaFormat.ResamplingStatus.ToString
					Exit For
				End If
			Next
			Dim backupFileName As String = "settingBackup.xml"
			Dim datapath As String = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
			' This backup file lives under the history folder, apart from the settingBackup.xml in
			' the Result folder that is deleted further down.
			Dim oBackupFolderPath As String = System.IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
			Dim Setting2_2_6 As String = System.IO.Path.Combine(oBackupFolderPath, backupFileName)

			Dim oDoc As XmlDocument = New XmlDocument()
			Dim flg As Boolean = False
			Dim oExam2_Project2 As XmlNode = Nothing

			With My.Forms.fomExam
				' Without an existing backup, a new document is built with a Shift_JIS declaration
				' and root/Exam2_Project2. With one, the file is loaded and extended. Neither
				' branch runs once ExamEnd is set.
				If System.IO.File.Exists(Setting2_2_6) = False Then
					If .ExamEnd = False Then
						'ドキュメントオブジェクト生成 
						oDoc.AppendChild(
								oDoc.CreateProcessingInstruction(
									"xml", "version=""1.0"" encoding=""Shift_JIS"""))

						'ノード：ドキュメントの最大（ルート）ノード
						Dim oRoot As XmlNode = oDoc.CreateElement("root")
						oDoc.AppendChild(oRoot)
						'子ノード：Exam2_Project2
						oExam2_Project2 = oDoc.CreateElement("Exam2_Project2")
						oRoot.AppendChild(oExam2_Project2)

						Dim oResamplingStatus2_2_6 As XmlNode = Nothing
						Dim oText As XmlText = Nothing

						' Only a completed resampling is written. Any other status leaves flg
						' False, so the file is neither created nor rewritten.
						If Status = "ppMediaTaskStatusDone" Then
							oResamplingStatus2_2_6 = oDoc.CreateElement("ResamplingStatus2_2_6")
							oText = oDoc.CreateTextNode(Status)
							oExam2_Project2.AppendChild(oResamplingStatus2_2_6)
							oResamplingStatus2_2_6.AppendChild(oText)
							'テキストノードをもつノードを子ノードに追加 
							flg = True
						End If
					End If
				Else
					If .ExamEnd = False Then
						oDoc.LoadXml(My.Computer.FileSystem.ReadAllText(Setting2_2_6))

						Dim oRoot As XmlNode = oDoc.SelectSingleNode("root")
						oExam2_Project2 = oRoot.SelectSingleNode("Exam2_Project2")
						Dim childNodes As XmlNodeList = oRoot.ChildNodes
						Dim oResamplingStatus2_2_6 As XmlNode = Nothing
						Dim oText As XmlText = Nothing
						If Not IsNothing(oExam2_Project2) Then
							oRoot.AppendChild(oExam2_Project2)
						Else
							oDoc.AppendChild(oRoot)
							oExam2_Project2 = oDoc.CreateElement("Exam2_Project2")
							oRoot.AppendChild(oExam2_Project2)
						End If
						' Each call with a done status appends another ResamplingStatus2_2_6
						' element, so repeated runs add entries until AfterClose empties the node.
						If Status = "ppMediaTaskStatusDone" Then
							oResamplingStatus2_2_6 = oDoc.CreateElement("ResamplingStatus2_2_6")
							oText = oDoc.CreateTextNode(Status)
							oExam2_Project2.AppendChild(oResamplingStatus2_2_6)
							oResamplingStatus2_2_6.AppendChild(oText)
							'テキストノードをもつノードを子ノードに追加 
							flg = True
						End If
					End If
				End If
			End With

			If flg Then
				' The backup folder is created on demand, just before the save.
				If System.IO.Directory.Exists(oBackupFolderPath) = False Then
					System.IO.Directory.CreateDirectory(oBackupFolderPath)
				End If
				oDoc.Save(Setting2_2_6)
			End If

			Dim studyFolderPath As String = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, "Result")
			Dim XmlFile As String = "settingBackup.xml"
			Dim oSettingBackup As String = System.IO.Path.Combine(studyFolderPath, XmlFile)

			' This deletion depends only on ExamEnd, not on flg or on the backup file above.
			If My.Forms.fomExam.ExamEnd Then
				If System.IO.File.Exists(oSettingBackup) Then
					System.IO.File.Delete(oSettingBackup)
				End If
			End If

		End If
	End Sub

	''' <summary>
	''' 採点後の操作
	''' </summary>
	Public Overrides Sub AfterClose()
		' Cleanup runs only in the None and Project review modes, but every mode still reaches
		' MyBase.AfterClose.
		If My.Forms.fomExam.ReviewMode = fomExam.ReviewModes.None OrElse
					My.Forms.fomExam.ReviewMode = fomExam.ReviewModes.Project Then
			Dim studyFolderPath As String = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
			_App.CloseOffice(False)

			Dim oBackupFolderPath As String = System.IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
			Dim backupFileName As String = "settingBackup.xml"
			Dim Setting2_2_6 As String = System.IO.Path.Combine(oBackupFolderPath, backupFileName)


			Dim oDoc As XmlDocument = New XmlDocument()
			Dim oExam2_Project2 As XmlNode = Nothing

			If System.IO.File.Exists(Setting2_2_6) Then
				oDoc.LoadXml(My.Computer.FileSystem.ReadAllText(Setting2_2_6))
				Dim oRoot As XmlNode = oDoc.SelectSingleNode("root")
				oExam2_Project2 = oRoot.SelectSingleNode("Exam2_Project2")
				If Not IsNothing(oExam2_Project2) Then
					' RemoveAll drops the recorded status elements but keeps Exam2_Project2
					' itself, so a later AfterProject finds the node and appends to it again.
					oExam2_Project2.RemoveAll()
					oDoc.Save(Setting2_2_6)
				End If
			End If

		End If

		MyBase.AfterClose()
	End Sub


	''' <summary>
	''' 採点処理（プロジェクト問題・独自処理）
	''' </summary>
	Protected Overrides Function Mark() As Boolean
		Dim oResult As New clsResult

		logger.Info("QE01")

		Try
			Dim iTarget As Integer = 0

			' The title has a full-width space between its two parts, and it must match exactly.
			iTarget = Me.findSlideNumber("人気のメニュー　TOP3")
			If iTarget > 0 Then

				Dim oSlide As PowerPoint.Slide = _PowerPoint.App.ActivePresentation.Slides(iTarget)
				Dim cntTable = 0
				For Each oShape As PowerPoint.Shape In oSlide.Shapes

					' Every table on the slide is graded, and each one adds its own size, cntTable
					' and alignment checks.
					If oShape.HasTable = Microsoft.Office.Core.MsoTriState.msoTrue Then

						Dim oTable As PowerPoint.Table = oShape.Table

						'行列数が4行4列であることを確認
						oResult.AddResult(oTable.Columns.Count = 4)
						oResult.AddResult(oTable.Rows.Count = 4)

						' All header and body texts and font sizes must match in one AndAlso
						' chain, which stops at the first mismatch. Header cells are 24 point and
						' centred, and body cells are 20 point. In rows 3 and 4 the category cell
						' is widened with StrConv first, so half-width katakana still matches フード,
						' while row 2 is compared exactly as typed.
						If oShape.Table.Rows(1).Cells(1).Shape.TextFrame2.TextRange.Text = "順位" AndAlso
									oShape.Table.Rows(1).Cells(1).Shape.TextFrame2.TextRange.Font.Size = 24 AndAlso
									oShape.Table.Rows(1).Cells(1).Shape.TextFrame2.TextRange.ParagraphFormat.Alignment = MsoParagraphAlignment.msoAlignCenter AndAlso
									oShape.Table.Rows(1).Cells(2).Shape.TextFrame2.TextRange.Text = "分類" AndAlso
									oShape.Table.Rows(1).Cells(2).Shape.TextFrame2.TextRange.Font.Size = 24 AndAlso
									oShape.Table.Rows(1).Cells(2).Shape.TextFrame2.TextRange.ParagraphFormat.Alignment = MsoParagraphAlignment.msoAlignCenter AndAlso
									oShape.Table.Rows(1).Cells(3).Shape.TextFrame2.TextRange.Text = "メニュー名" AndAlso
									oShape.Table.Rows(1).Cells(3).Shape.TextFrame2.TextRange.Font.Size = 24 AndAlso
									oShape.Table.Rows(1).Cells(3).Shape.TextFrame2.TextRange.ParagraphFormat.Alignment = MsoParagraphAlignment.msoAlignCenter AndAlso
									oShape.Table.Rows(1).Cells(4).Shape.TextFrame2.TextRange.Text = "価格" AndAlso
									oShape.Table.Rows(1).Cells(4).Shape.TextFrame2.TextRange.Font.Size = 24 AndAlso
									oShape.Table.Rows(1).Cells(4).Shape.TextFrame2.TextRange.ParagraphFormat.Alignment = MsoParagraphAlignment.msoAlignCenter AndAlso
									oShape.Table.Rows(2).Cells(1).Shape.TextFrame2.TextRange.Text = "1位" AndAlso
									oShape.Table.Rows(2).Cells(1).Shape.TextFrame2.TextRange.Font.Size = 20 AndAlso
									oShape.Table.Rows(2).Cells(2).Shape.TextFrame2.TextRange.Text = "フード" AndAlso
									oShape.Table.Rows(2).Cells(2).Shape.TextFrame2.TextRange.Font.Size = 20 AndAlso
									oShape.Table.Rows(2).Cells(3).Shape.TextFrame2.TextRange.Text = "ハワイアン★ロコモコプレート" AndAlso
									oShape.Table.Rows(2).Cells(3).Shape.TextFrame2.TextRange.Font.Size = 20 AndAlso
									oShape.Table.Rows(2).Cells(4).Shape.TextFrame2.TextRange.Text = "1,780円" AndAlso
									oShape.Table.Rows(2).Cells(4).Shape.TextFrame2.TextRange.Font.Size = 20 AndAlso
									oShape.Table.Rows(3).Cells(1).Shape.TextFrame2.TextRange.Text = "2位" AndAlso
									oShape.Table.Rows(3).Cells(1).Shape.TextFrame2.TextRange.Font.Size = 20 AndAlso
									StrConv(oShape.Table.Rows(3).Cells(2).Shape.TextFrame2.TextRange.Text, VbStrConv.Wide) = "フード" AndAlso
									oShape.Table.Rows(3).Cells(2).Shape.TextFrame2.TextRange.Font.Size = 20 AndAlso
									oShape.Table.Rows(3).Cells(3).Shape.TextFrame2.TextRange.Text = "ガーリックシュリンププレート" AndAlso
									oShape.Table.Rows(3).Cells(3).Shape.TextFrame2.TextRange.Font.Size = 20 AndAlso
									oShape.Table.Rows(3).Cells(4).Shape.TextFrame2.TextRange.Text = "1,980円" AndAlso
									oShape.Table.Rows(3).Cells(4).Shape.TextFrame2.TextRange.Font.Size = 20 AndAlso
									oShape.Table.Rows(4).Cells(1).Shape.TextFrame2.TextRange.Text = "3位" AndAlso
									oShape.Table.Rows(4).Cells(1).Shape.TextFrame2.TextRange.Font.Size = 20 AndAlso
									StrConv(oShape.Table.Rows(4).Cells(2).Shape.TextFrame2.TextRange.Text, VbStrConv.Wide) = "フード" AndAlso
									oShape.Table.Rows(4).Cells(2).Shape.TextFrame2.TextRange.Font.Size = 20 AndAlso
									oShape.Table.Rows(4).Cells(3).Shape.TextFrame2.TextRange.Text = "トロピカルパンケーキ" AndAlso
									oShape.Table.Rows(4).Cells(3).Shape.TextFrame2.TextRange.Font.Size = 20 AndAlso
									oShape.Table.Rows(4).Cells(4).Shape.TextFrame2.TextRange.Text = "1,980円" AndAlso
									oShape.Table.Rows(4).Cells(4).Shape.TextFrame2.TextRange.Font.Size = 20 Then
							cntTable += 1
						End If
						' cntTable counts across all tables, so if a second table also matched,
						' its check against 1 would fail.
						oResult.AddResult(cntTable = 1)
						' Body alignment is graded apart from the content: the first three columns
						' must be left-aligned and the price column right-aligned.
						oResult.AddResult(oShape.Table.Rows(2).Cells(1).Shape.TextFrame2.TextRange.ParagraphFormat.Alignment = MsoParagraphAlignment.msoAlignLeft AndAlso
									oShape.Table.Rows(2).Cells(2).Shape.TextFrame2.TextRange.ParagraphFormat.Alignment = MsoParagraphAlignment.msoAlignLeft AndAlso
									oShape.Table.Rows(2).Cells(3).Shape.TextFrame2.TextRange.ParagraphFormat.Alignment = MsoParagraphAlignment.msoAlignLeft AndAlso
									oShape.Table.Rows(2).Cells(4).Shape.TextFrame2.TextRange.ParagraphFormat.Alignment = MsoParagraphAlignment.msoAlignRight AndAlso
									oShape.Table.Rows(3).Cells(1).Shape.TextFrame2.TextRange.ParagraphFormat.Alignment = MsoParagraphAlignment.msoAlignLeft AndAlso
									oShape.Table.Rows(3).Cells(2).Shape.TextFrame2.TextRange.ParagraphFormat.Alignment = MsoParagraphAlignment.msoAlignLeft AndAlso
									oShape.Table.Rows(3).Cells(3).Shape.TextFrame2.TextRange.ParagraphFormat.Alignment = MsoParagraphAlignment.msoAlignLeft AndAlso
									oShape.Table.Rows(3).Cells(4).Shape.TextFrame2.TextRange.ParagraphFormat.Alignment = MsoParagraphAlignment.msoAlignRight AndAlso
									oShape.Table.Rows(4).Cells(1).Shape.TextFrame2.TextRange.ParagraphFormat.Alignment = MsoParagraphAlignment.msoAlignLeft AndAlso
									oShape.Table.Rows(4).Cells(2).Shape.TextFrame2.TextRange.ParagraphFormat.Alignment = MsoParagraphAlignment.msoAlignLeft AndAlso
									oShape.Table.Rows(4).Cells(3).Shape.TextFrame2.TextRange.ParagraphFormat.Alignment = MsoParagraphAlignment.msoAlignLeft AndAlso
									oShape.Table.Rows(4).Cells(4).Shape.TextFrame2.TextRange.ParagraphFormat.Alignment = MsoParagraphAlignment.msoAlignRight)

					End If
				Next
			Else
				' A missing slide records one failure, while a slide with no table records none.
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

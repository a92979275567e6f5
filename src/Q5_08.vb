' Keeps the view mode of the active PowerPoint window across a practice session, and grades
' whether a group and a text box on one slide share the same centre. In standard mode (isTask
' False), AfterProject writes the current ViewType into the Exam5_Project2 section of
' settingBackup.xml in the history backup folder. BeforeProject reads that value back and applies
' it to the window; once ExamEnd is True it reads the desktop copy instead. AfterClose closes
' Office and empties the section. Mark finds the slide by its title text and compares the two
' shapes' centres to a thousandth of a point.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop

Public Class Q5_08
    Inherits MOS365.Q5Base

    '採点処理で使用するロガー
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger("LQ508")


    '作成処理　標準モードの時に表示モードを変更する
    Public Overrides Sub BeforeProject(isTask As Boolean)
        ' Task mode does nothing here; only standard mode restores the view.
        If isTask = True Then
        Else
            '標準モード
            Dim desktopFolderPath = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)

            'Esc時に保存しない値を保存する
            Dim bakFolder = System.IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
            Dim bakFileName = "settingBackup.xml"

            Dim oPre = _PowerPoint.App.ActivePresentation


            'あらかじめ保存されている設定内容を読み込み
            Dim bakSettingReadFilePath As String = ""
            ' Default view when there is no file or no ViewMode entry; the integer from the
            ' PpViewType enumeration is stored and restored unchanged.
            Dim set_view_type As Integer = PowerPoint.PpViewType.ppViewNormal

            With My.Forms.fomExam

                '表示モード

                'バックアップフォルダが存在しない かつ 試験中
                If .ExamEnd = False AndAlso System.IO.Directory.Exists(bakFolder) = False Then
                    ' The folder is created only during the exam, so the copy below always has a
                    ' target folder.
                    System.IO.Directory.CreateDirectory(bakFolder)
                End If

                Dim desktopfilepath As String = System.IO.Path.Combine(desktopFolderPath, bakFileName)
                Dim savefilepath As String = System.IO.Path.Combine(bakFolder, bakFileName)

                '試験中：デスクトップ上にバックアップファイル存在　ﾃﾞｽｸﾄｯﾌﾟ上のファイルを削除してxmlフォルダにファイルをコピー
                If .ExamEnd = False AndAlso System.IO.File.Exists(desktopfilepath) Then
                    ' File.Copy without overwrite throws if the target exists, so any older backup
                    ' is deleted first.
                    If System.IO.File.Exists(savefilepath) Then
                        System.IO.File.Delete(savefilepath)
                    End If
                    System.IO.File.Copy(desktopfilepath, savefilepath)
                    ' The desktop file is moved rather than copied, so during the exam only the
                    ' backup-folder file is read.
                    System.IO.File.Delete(desktopfilepath)
                End If

                ' After the exam the desktop file is read; during it the backup-folder file is
                ' read, which may just have been refreshed from the desktop above.
                If .ExamEnd = True Then
                    bakSettingReadFilePath = desktopfilepath
                Else
                    bakSettingReadFilePath = savefilepath
                End If

                Dim bakXmlDoc = New System.Xml.XmlDocument
                Dim bakSelectNode As System.Xml.XmlNode = Nothing
                If System.IO.File.Exists(bakSettingReadFilePath) = True Then
                    bakXmlDoc.LoadXml(My.Computer.FileSystem.ReadAllText(bakSettingReadFilePath))
                    ' Only the Exam5_Project2 section under root is read; any other children of
                    ' root are ignored here.
                    bakSelectNode = bakXmlDoc.SelectSingleNode("root").SelectSingleNode("Exam5_Project2")
                    If IsNothing(bakSelectNode) = False Then
                        For Each node As System.Xml.XmlNode In bakSelectNode
                            Select Case node.LocalName
                                Case "ViewMode"
                                    ' InnerText is converted implicitly to Integer; for example, a
                                    ' stored "9" becomes 9 and is assigned later as the window's
                                    ' ViewType.
                                    set_view_type = node.InnerText
                            End Select
                        Next
                    End If
                End If
            End With

            ' ppViewNormal applies when no ViewMode is saved. An empty or missing Exam5_Project2
            ' section, for example after AfterClose clears it, therefore always gives ppViewNormal.
            _PowerPoint.App.ActiveWindow.ViewType = set_view_type
        End If
    End Sub

    '作成処理　標準モードの時に履歴のbackupフォルダに保存ファイルを作成する
    Public Overrides Sub AfterProject(isTask As Boolean)
        ' Task mode skips saving; only standard mode records the view.
        If isTask = True Then
        Else
            '標準モード
            Dim desktopFolderPath = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)

            '**表示モード**
            Dim set_view_type As Integer = 0
            ' The current window view is captured first; a value of 0 is treated below as nothing
            ' to store.
            set_view_type = _PowerPoint.App.ActiveWindow.ViewType
            'Esc時に保存しない値を保存する
            Dim bakFileName = "settingBackup.xml"
            Dim bakFolder = System.IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
            Dim bakFilePath = System.IO.Path.Combine(bakFolder, bakFileName)

            Dim doc = New System.Xml.XmlDocument
            Dim bakRootNode As System.Xml.XmlNode
            Dim needSave As Boolean = False
            Dim bakSelectNode As System.Xml.XmlNode = Nothing

            With My.Forms.fomExam
                ' There are three cases. With no file during the exam, a fresh document is built.
                ' With an existing file during the exam, it is loaded and its section reset. After
                ' the exam (ExamEnd True), nothing is written and only the desktop copy is
                ' removed.
                If System.IO.File.Exists(bakFilePath) = False AndAlso .ExamEnd = False Then
                    ' An XML declaration naming Shift_JIS is added as the first node, ahead of
                    ' root.
                    doc.AppendChild(doc.CreateProcessingInstruction("xml", "version=""1.0"" encoding=""Shift_JIS"""))
                    bakRootNode = doc.CreateElement("root")
                    doc.AppendChild(bakRootNode)

                    bakSelectNode = doc.CreateElement("Exam5_Project2")
                    bakRootNode.AppendChild(bakSelectNode)

                    Dim eleViewMode As System.Xml.XmlNode = Nothing
                    Dim txtViewMode As System.Xml.XmlText = Nothing
                    ' With a zero view type the section stays empty, but the file is still saved
                    ' because needSave is set for this branch regardless.
                    If set_view_type <> 0 Then
                        eleViewMode = doc.CreateElement("ViewMode")
                        ' CreateTextNode takes a String, so the integer is converted implicitly to
                        ' its decimal text.
                        txtViewMode = doc.CreateTextNode(set_view_type)
                        bakSelectNode.AppendChild(eleViewMode)
                        eleViewMode.AppendChild(txtViewMode)
                    End If

                    needSave = True
                ElseIf .ExamEnd = False Then
                    ' The existing file is loaded so other content under root is kept and only
                    ' this question's section is rewritten.
                    doc.LoadXml(My.Computer.FileSystem.ReadAllText(bakFilePath))
                    bakRootNode = doc.SelectSingleNode("root")
                    bakSelectNode = bakRootNode.SelectSingleNode("Exam5_Project2")

                    Dim bakChildNodes As System.Xml.XmlNodeList = bakRootNode.ChildNodes
                    Dim eleViewMode As System.Xml.XmlNode = Nothing
                    Dim txtViewMode As System.Xml.XmlText = Nothing
                    If IsNothing(bakSelectNode) = False Then
                        ' RemoveAll clears the section's children and attributes but keeps the
                        ' element under root; the file is saved at once in this emptied state.
                        bakSelectNode.RemoveAll()
                        doc.Save(bakFilePath)

                        ' AppendChild on a node that is already a child of root moves it to the
                        ' end of root's children rather than adding a second copy.
                        bakRootNode.AppendChild(bakSelectNode)
                    Else
                        ' Appending the existing root to the document moves it rather than adding
                        ' a second root; a new empty section is then added under it.
                        doc.AppendChild(bakRootNode)
                        bakSelectNode = doc.CreateElement("Exam5_Project2")
                        bakRootNode.AppendChild(bakSelectNode)
                    End If

                    ' Saved here even when nothing is added, so the file can hold an empty
                    ' section; needSave becomes True in this branch only when a ViewMode is added.
                    doc.Save(bakFilePath)
                    If set_view_type <> 0 Then
                        eleViewMode = doc.CreateElement("ViewMode")
                        txtViewMode = doc.CreateTextNode(set_view_type)
                        bakSelectNode.AppendChild(eleViewMode)
                        eleViewMode.AppendChild(txtViewMode)

                        needSave = True
                    End If
                End If

                ' The folder check sits at the point of saving because the new-file branch can run
                ' before any backup folder exists.
                If needSave = True Then
                    If System.IO.Directory.Exists(bakFolder) = False Then
                        System.IO.Directory.CreateDirectory(bakFolder)
                    End If
                    doc.Save(bakFilePath)
                End If

                'デスクトップファイルの削除
                Dim bakFileName_Desk As String = "settingBackup.xml"
                ' This desktop copy is looked up under a Result folder, not under the study folder
                ' that BeforeProject moves the file from.
                Dim bakFolder_Desk As String = System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, "Result")
                Dim bakFilePath_Desk As String = System.IO.Path.Combine(bakFolder_Desk, bakFileName_Desk)

                ' The desktop copy is deleted only after the exam has ended.
                If .ExamEnd = True AndAlso System.IO.File.Exists(bakFilePath_Desk) Then
                    System.IO.File.Delete(bakFilePath_Desk)
                End If
            End With
        End If
    End Sub

    '採点処理　標準モードの時にダイアログ表示前に作成時の状況に戻す
    Public Overrides Sub AfterClose()
        ' Cleanup runs only when there is no review or when a project is being reviewed; other
        ' review modes go straight to the base class.
        If My.Forms.fomExam.ReviewMode = fomExam.ReviewModes.None OrElse My.Forms.fomExam.ReviewMode = fomExam.ReviewModes.Project Then
            Dim desktopFolderPath = System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)

            'ファイルを閉じる
            _App.CloseOffice(False)

            'Esc時に保存しない値を保存する
            Dim bakFolder = System.IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
            Dim bakFileName = "settingBackup.xml"
            Dim bakFilePath = System.IO.Path.Combine(bakFolder, bakFileName)
            Dim doc = New System.Xml.XmlDocument
            Dim bakSelectNode As System.Xml.XmlNode = Nothing
            ' Empties this question's section so the next BeforeProject falls back to the default
            ' view; if the file or the section is absent, nothing is written.
            If System.IO.File.Exists(bakFilePath) = True Then
                doc.LoadXml(My.Computer.FileSystem.ReadAllText(bakFilePath))
                bakSelectNode = doc.SelectSingleNode("root").SelectSingleNode("Exam5_Project2")
                If IsNothing(bakSelectNode) = False Then
                    bakSelectNode.RemoveAll()
                    doc.Save(bakFilePath)
                End If
            End If
        End If

        ' The base class runs in every review mode, after the cleanup above.
        MyBase.AfterClose()
    End Sub

    '採点
    Protected Overrides Function Mark() As Boolean
        ' Each check is added to rtn, and IsRight gives the verdict that is returned.
        Dim rtn As New clsResult

        logger.Info("QE01")
        Try

            ' A non-positive index is treated as not found and fails the question.
            Dim slideIndex As Integer = findSlideNumber("具体的施策③")
            Dim pPre = _PowerPoint.App.ActivePresentation
            Dim oSlide As PowerPoint.Slide

            Dim count As Integer = 0

            If slideIndex > 0 Then
                oSlide = pPre.Slides(slideIndex)

                Dim shapeCount As Integer = oSlide.Shapes.Count

                count = 0

                ' Exactly four shapes are required; any extra or deleted shape fails the question,
                ' whatever the two named shapes look like.
                If shapeCount = 4 Then
                    Dim GroupTop1 As Single = 0
                    Dim GroupLeft1 As Single = 0
                    Dim GroupWidth1 As Single = 0
                    Dim GroupHeight1 As Single = 0
                    Dim TextBoxTop As Single = 0
                    Dim TextBoxLeft As Single = 0
                    Dim TextBoxWidth As Single = 0
                    Dim TextBoxHeight As Single = 0

                    Dim centerX1 As Single = 0
                    Dim centerX2 As Single = 0
                    Dim centerY1 As Single = 0
                    Dim centerY2 As Single = 0

                    For i As Integer = 1 To oSlide.Shapes.Count
                        Dim shpShape As PowerPoint.Shape = oSlide.Shapes(i)
                        ' Shapes are matched by exact Name. A second shape with the same name also
                        ' raises count and overwrites the stored values, so count = 2 does not
                        ' prove both names were found.
                        Select Case shpShape.Name
                            Case "グループ化 6"
                                GroupTop1 = shpShape.Top
                                GroupLeft1 = shpShape.Left
                                GroupWidth1 = shpShape.Width
                                GroupHeight1 = shpShape.Height

                                count = count + 1

                            Case "テキスト ボックス 5"
                                TextBoxTop = shpShape.Top
                                TextBoxLeft = shpShape.Left
                                TextBoxWidth = shpShape.Width
                                TextBoxHeight = shpShape.Height

                                count = count + 1

                        End Select

                    Next

                    If count = 2 Then
                        ' Centre = left + width/2 and top + height/2; for example, Left 100 with
                        ' Width 200 gives centreX 200.
                        centerX1 = GroupLeft1 + (GroupWidth1 / 2)
                        centerY1 = GroupTop1 + (GroupHeight1 / 2)
                        centerX2 = TextBoxLeft + (TextBoxWidth / 2)
                        centerY2 = TextBoxTop + (TextBoxHeight / 2)

                        ' Centres are scaled by 1000 and rounded with CInt before comparing, so
                        ' they must agree to about 0.001 point. For example, 200.0 and 200.01 give
                        ' 200000 and 200010 and fail.
                        rtn.AddResult((CInt(centerX1 * 1000) = CInt(centerX2 * 1000)) AndAlso (CInt(centerY1 * 1000) = CInt(centerY2 * 1000)))
                    Else
                        rtn.AddResult(False)
                    End If

                Else
                    rtn.AddResult(False)
                End If

            Else
                rtn.AddResult(False)
            End If

        Catch ex As Exception
            ' Any exception fails the question instead of propagating, and Mark still returns
            ' normally.
            logger.Warn("QE03")
            rtn.AddResult(False)
        End Try

        logger.Info("QE02")
        Return rtn.IsRight

    End Function

End Class

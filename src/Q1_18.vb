' Grades the placement of four cuisine shapes on the "中華四大料理" slide and carries print options
' across runs through settingBackup.xml. BeforeProject records the Top of each labelled shape and
' keeps it under root/Exam1_Project4/Task1, so values stored on an earlier run override the
' slide's current positions. While the exam runs the file lives in the history backup folder, and
' after ExamEnd it lives in the study folder. Mark checks each shape against those stored Tops, a
' shared Left and the callout's bottom edge. AfterProject stores PrintOptions under Task5,
' BeforeProject reapplies them, and AfterClose empties Task5.
Imports System.Text

Public Class Q1_18
    Inherits Q1Base


    Dim logger As log4net.ILog
    ''' <summary>
    ''' These are the Tops, in points, of the four labelled shapes; BeforeProject fills them and
    ''' Mark compares against them. Zero means not found: zero is never written to the file, and
    ''' Mark's window is then 0 ± 0.001.
    ''' </summary>
    Dim beijingTop As Single = 0
    Dim cantonTop As Single = 0
    Dim shanghaiTop As Single = 0
    Dim sichuanTop As Single = 0

    Public Sub New()
        MyBase.New()

        logger = log4net.LogManager.GetLogger("LQ118")
    End Sub

    ''' <summary>
    ''' Records reference Tops and, while the exam runs, moves the study-folder settings file into
    ''' the backup folder. It then loads or creates Task1, saves the file and, when isTask is False,
    ''' reapplies print options from Task5.
    ''' </summary>
    Public Overrides Sub BeforeProject(isTask As Boolean)
        _PowerPoint.App.ActiveWindow.ViewType = Microsoft.Office.Interop.PowerPoint.PpViewType.ppViewNormal

        Dim form = fomExam

        ' The same file name is resolved in two places: the study folder under the desktop, and a
        ' backup folder under the history path. ExamEnd decides which one is used.
        Dim studyFolderPath As String = IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
        Dim backupDataFolder As String = IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
        Dim settingFileName As String = "settingBackup.xml"
        Dim studySettingFilePath As String = IO.Path.Combine(studyFolderPath, settingFileName)
        Dim backupSettingFilePath As String = IO.Path.Combine(backupDataFolder, settingFileName)
        Dim presen = _PowerPoint.App.ActivePresentation
        Dim settingFilePath = ""
        ' Reading is skipped when the text is not found (the number is not above 0), which leaves
        ' all four Tops at 0 unless Task1 supplies them. Shapes are matched by exact text, so when
        ' two shapes carry the same label, the later one in Shapes order wins.
        Dim slideNumber = findSlideNumber("中華四大料理")
        If slideNumber > 0 Then
            Dim slide = presen.Slides(slideNumber)
            For Each shape As Microsoft.Office.Interop.PowerPoint.Shape In slide.Shapes
                Select Case shape.TextFrame.TextRange.Text
                    Case "北京料理"
                        beijingTop = shape.Top
                    Case "広東料理"
                        cantonTop = shape.Top
                    Case "上海料理"
                        shanghaiTop = shape.Top
                    Case "四川料理"
                        sichuanTop = shape.Top
                    Case Else
                End Select
            Next
        End If

        ' The backup folder must exist before the copy and the later Save write into it. After
        ' ExamEnd it is not created here.
        If form.ExamEnd = False Then
            If (IO.Directory.Exists(backupDataFolder) = False) Then
                System.IO.Directory.CreateDirectory(backupDataFolder)
            End If
        End If

        ' While the exam runs, a study-folder settings file is moved into the backup folder, so
        ' the backup copy becomes the one read and written below.
        If form.ExamEnd = False Then
            If IO.File.Exists(studySettingFilePath) = True Then
                ' File.Copy without the overwrite flag throws when the target exists, so any older
                ' backup is deleted first.
                If IO.File.Exists(backupSettingFilePath) = True Then
                    IO.File.Delete(backupSettingFilePath)
                End If
                IO.File.Copy(studySettingFilePath, backupSettingFilePath)
                IO.File.Delete(studySettingFilePath)
            End If
        End If

        ' After ExamEnd the study-folder file is used; otherwise the backup file just refreshed is
        ' used.
        If form.ExamEnd = True Then
            settingFilePath = studySettingFilePath
        Else
            settingFilePath = backupSettingFilePath
        End If

        Dim xmld As Xml.XmlDocument
        xmld = New Xml.XmlDocument()
        Dim xmlnode As Xml.XmlNode
        Dim xmlnodeTask As Xml.XmlNode = Nothing
        Dim xmlnodeExam As Xml.XmlNode = Nothing


        ' With an existing file, stored Task1 values replace the Tops just read from the slide, so
        ' positions recorded on the first run stay the reference after the shapes are moved. Other
        ' nodes, such as Task5, are kept and saved back.
        If IO.File.Exists(settingFilePath) Then
            xmld.LoadXml(My.Computer.FileSystem.ReadAllText(settingFilePath))
            xmlnode = xmld.SelectSingleNode("root")
            xmlnodeExam = xmlnode.SelectSingleNode("Exam1_Project4")
            If Not (IsNothing(xmlnodeExam)) Then
                xmlnodeTask = xmlnodeExam.SelectSingleNode("Task1")
            End If
            If Not (IsNothing(xmlnodeTask)) Then
                ' Each child's text is parsed with CType under the current culture, the same
                ' culture used by the implicit Single-to-String conversion when the values were
                ' written. Unknown child names are ignored.
                For Each node As Xml.XmlNode In xmlnodeTask
                    Select Case node.LocalName
                        Case "Beijing"
                            beijingTop = CType(node.InnerText, Single)
                        Case "Canton"
                            cantonTop = CType(node.InnerText, Single)
                        Case "Shanghai"
                            shanghaiTop = CType(node.InnerText, Single)
                        Case "Sichuan"
                            sichuanTop = CType(node.InnerText, Single)
                        Case Else

                    End Select
                Next
            Else
                ' Task1 is missing, so Exam1_Project4 is added under root if needed. A new Task1
                ' is then filled from the Tops just read from the slide.
                If IsNothing(xmlnodeExam) Then
                    If IsNothing(xmlnode) Then
                        xmld.AppendChild(xmlnode)
                    End If
                    xmlnodeExam = xmld.CreateElement("Exam1_Project4")
                    xmlnode.AppendChild(xmlnodeExam)
                End If
                xmlnodeTask = xmld.CreateElement("Task1")
                xmlnodeExam.AppendChild(xmlnodeTask)

                Dim xmlnodeItem As Xml.XmlNode = Nothing
                Dim xmlText1 As Xml.XmlText = Nothing

                ' Only non-zero Tops are stored. A shape at Top 0, or one that was not found, gets
                ' no node, so a later run reads its current position from the slide again.
                If beijingTop <> 0 Then
                    xmlnodeItem = xmld.CreateElement("Beijing")
                    xmlText1 = xmld.CreateTextNode(beijingTop)
                    xmlnodeTask.AppendChild(xmlnodeItem)
                    xmlnodeItem.AppendChild(xmlText1)
                End If
                If cantonTop <> 0 Then
                    xmlnodeItem = xmld.CreateElement("Canton")
                    xmlText1 = xmld.CreateTextNode(cantonTop)
                    xmlnodeTask.AppendChild(xmlnodeItem)
                    xmlnodeItem.AppendChild(xmlText1)
                End If

                If shanghaiTop <> 0 Then
                    xmlnodeItem = xmld.CreateElement("Shanghai")
                    xmlText1 = xmld.CreateTextNode(shanghaiTop)
                    xmlnodeTask.AppendChild(xmlnodeItem)
                    xmlnodeItem.AppendChild(xmlText1)
                End If
                If sichuanTop <> 0 Then
                    xmlnodeItem = xmld.CreateElement("Sichuan")
                    xmlText1 = xmld.CreateTextNode(sichuanTop)
                    xmlnodeTask.AppendChild(xmlnodeItem)
                    xmlnodeItem.AppendChild(xmlText1)
                End If

            End If
        Else
            ' With no file yet, root, Exam1_Project4 and Task1 are built from scratch, and the
            ' same non-zero rule applies to the four Tops.
            xmld.AppendChild(xmld.CreateProcessingInstruction("xml", "version=""1.0"" encoding=""Shift_JIS"""))
            xmlnode = xmld.CreateElement("root")
            xmld.AppendChild(xmlnode)
            xmlnodeExam = xmld.CreateElement("Exam1_Project4")
            xmlnode.AppendChild(xmlnodeExam)
            xmlnodeTask = xmld.CreateElement("Task1")
            xmlnodeExam.AppendChild(xmlnodeTask)


            Dim xmlnodeItem As Xml.XmlNode = Nothing
            Dim xmlText1 As Xml.XmlText = Nothing

            If beijingTop <> 0 Then
                xmlnodeItem = xmld.CreateElement("Beijing")
                xmlText1 = xmld.CreateTextNode(beijingTop)
                xmlnodeTask.AppendChild(xmlnodeItem)
                xmlnodeItem.AppendChild(xmlText1)
            End If
            If cantonTop <> 0 Then
                xmlnodeItem = xmld.CreateElement("Canton")
                xmlText1 = xmld.CreateTextNode(cantonTop)
                xmlnodeTask.AppendChild(xmlnodeItem)
                xmlnodeItem.AppendChild(xmlText1)
            End If
            If shanghaiTop <> 0 Then
                xmlnodeItem = xmld.CreateElement("Shanghai")
                xmlText1 = xmld.CreateTextNode(shanghaiTop)
                xmlnodeTask.AppendChild(xmlnodeItem)
                xmlnodeItem.AppendChild(xmlText1)
            End If
            If sichuanTop <> 0 Then
                xmlnodeItem = xmld.CreateElement("Sichuan")
                xmlText1 = xmld.CreateTextNode(sichuanTop)
                xmlnodeTask.AppendChild(xmlnodeItem)
                xmlnodeItem.AppendChild(xmlText1)
            End If

        End If
        ' The file is saved on every path, so after this call the chosen file exists and holds
        ' Task1.
        xmld.Save(settingFilePath)

        ' Print options are restored only when isTask is False, the same condition under which
        ' AfterProject saves them.
        If isTask = False Then

            Dim xmlnodeTaskSub2 As Xml.XmlNode = Nothing
            ' These defaults equal the values AfterProject leaves out of Task5. An absent copy
            ' count or output type is left as PowerPoint has it, since 0 is no valid value.
            Dim NumberOfCopies As Integer = 0
            Dim OutputType As Integer = 0
            Dim Collate As Integer = 1

            ' The file just saved is read again to find Task5. While the exam runs, this is the
            ' backup copy that AfterProject writes Task5 into.
            If IO.File.Exists(settingFilePath) Then
                xmld.LoadXml(My.Computer.FileSystem.ReadAllText(settingFilePath))
                xmlnode = xmld.SelectSingleNode("root")
                xmlnodeExam = xmlnode.SelectSingleNode("Exam1_Project4")
                If Not (IsNothing(xmlnodeExam)) Then
                    xmlnodeTaskSub2 = xmlnodeExam.SelectSingleNode("Task5")
                End If
                If Not (IsNothing(xmlnodeTaskSub2)) Then
                    For Each node As Xml.XmlNode In xmlnodeTaskSub2
                        Select Case node.LocalName
                            Case "NumberOfCopies"
                                NumberOfCopies = CType(node.InnerText, Integer)
                            Case "OutputType"
                                OutputType = CType(node.InnerText, Integer)
                            Case "Collate"
                                Collate = CType(node.InnerText, Integer)
                            Case Else

                        End Select
                    Next
                    ' Applied only when a Task5 node exists. An emptied Task5, as left by
                    ' AfterClose, applies only the Collate default.
                    Dim printOpts = presen.PrintOptions
                    If NumberOfCopies <> 0 Then printOpts.NumberOfCopies = NumberOfCopies
                    If OutputType <> 0 Then printOpts.OutputType = CType(OutputType, Microsoft.Office.Interop.PowerPoint.PpPrintOutputType)
                    ' Collate is always applied, as an MsoTriState cast of either the stored
                    ' integer or the default 1.
                    printOpts.Collate = CType(Collate, Microsoft.Office.Core.MsoTriState)
                End If
            End If


        End If

    End Sub

    ''' <summary>
    ''' When isTask is False, reads the live PrintOptions and, only while the exam is not over,
    ''' writes them under Task5 of the backup file. For example, 2 copies, OutputType 0 and Collate
    ''' 1 produce a Task5 holding only NumberOfCopies 2.
    ''' </summary>
    Public Overrides Sub AfterProject(isTask As Boolean)
        If isTask = False Then

            Dim presen = _PowerPoint.App.ActivePresentation
            Dim NumberOfCopies As Integer = 0
            Dim OutputType As Integer = 0
            Dim Collate As Integer = 1

            NumberOfCopies = presen.PrintOptions.NumberOfCopies
            OutputType = CType(presen.PrintOptions.OutputType, Integer)
            Collate = CType(presen.PrintOptions.Collate, Integer)


            Dim settingFileName As String = "settingBackup.xml"
            Dim studyFolderPath As String = IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            Dim backupDataFolder As String = IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
            Dim backupSettingFilePath As String = IO.Path.Combine(backupDataFolder, settingFileName)

            Dim xmld As Xml.XmlDocument
            xmld = New Xml.XmlDocument()
            Dim xmlnode As Xml.XmlNode
            Dim isSave As Boolean = False
            Dim xmlnodeExam As Xml.XmlNode = Nothing
            Dim xmlnodeTaskSub As Xml.XmlNode = Nothing


            ' Without a backup file, a fresh document containing only Task5 is built. It has no
            ' Task1, which BeforeProject adds on its next run while the exam is not over.
            If IO.File.Exists(backupSettingFilePath) = False Then
                If fomExam.ExamEnd = False Then
                    '採点終了じゃないとき設定ファイルがなかったときに保存する

                    xmld.AppendChild(xmld.CreateProcessingInstruction("xml", "version=""1.0"" encoding=""Shift_JIS"""))
                    xmlnode = xmld.CreateElement("root")
                    xmld.AppendChild(xmlnode)
                    xmlnodeExam = xmld.CreateElement("Exam1_Project4")
                    xmlnode.AppendChild(xmlnodeExam)

                    xmlnodeTaskSub = xmld.CreateElement("Task5")
                    xmlnodeExam.AppendChild(xmlnodeTaskSub)

                    Dim xmlnodeItem As Xml.XmlNode = Nothing
                    Dim xmlText1 As Xml.XmlText = Nothing

                    ' Zero copies, OutputType 0 and Collate 1 are omitted. BeforeProject then
                    ' leaves copies and output type as they are and applies Collate 1.
                    If NumberOfCopies <> 0 Then
                        xmlnodeItem = xmld.CreateElement("NumberOfCopies")
                        xmlText1 = xmld.CreateTextNode(NumberOfCopies)
                        xmlnodeTaskSub.AppendChild(xmlnodeItem)
                        xmlnodeItem.AppendChild(xmlText1)
                    End If
                    If OutputType <> 0 Then
                        xmlnodeItem = xmld.CreateElement("OutputType")
                        xmlText1 = xmld.CreateTextNode(OutputType)
                        xmlnodeTaskSub.AppendChild(xmlnodeItem)
                        xmlnodeItem.AppendChild(xmlText1)
                    End If
                    If Collate <> 1 Then
                        xmlnodeItem = xmld.CreateElement("Collate")
                        xmlText1 = xmld.CreateTextNode(Collate)
                        xmlnodeTaskSub.AppendChild(xmlnodeItem)
                        xmlnodeItem.AppendChild(xmlText1)
                    End If
                    isSave = True
                End If
            Else
                ' With a backup file, Task5 is emptied if present or created if absent, then
                ' refilled from the current options. Entries from an earlier save, such as a
                ' NumberOfCopies that is now 0, therefore do not survive.
                If fomExam.ExamEnd = False Then

                    xmld.LoadXml(My.Computer.FileSystem.ReadAllText(backupSettingFilePath))
                    xmlnode = xmld.SelectSingleNode("root")
                    xmlnodeExam = xmlnode.SelectSingleNode("Exam1_Project4")
                    If Not (IsNothing(xmlnodeExam)) Then
                        xmlnodeTaskSub = xmlnodeExam.SelectSingleNode("Task5")
                    End If
                    Dim nodelst = xmlnode.ChildNodes
                    Dim xmlnodeItem As Xml.XmlNode = Nothing
                    Dim xmlText1 As Xml.XmlText = Nothing

                    If Not (IsNothing(xmlnodeTaskSub)) Then
                        ' RemoveAll clears Task5's children and attributes but keeps the element
                        ' itself in place.
                        xmlnodeTaskSub.RemoveAll()
                        xmld.Save(backupSettingFilePath)
                    Else
                        If IsNothing(xmlnodeExam) Then
                            If IsNothing(xmlnode) Then
                                xmld.AppendChild(xmlnode)
                            End If
                            xmlnodeExam = xmld.CreateElement("Exam1_Project4")
                            xmlnode.AppendChild(xmlnodeExam)
                        End If
                        xmlnodeTaskSub = xmld.CreateElement("Task5")
                        xmlnodeExam.AppendChild(xmlnodeTaskSub)
                    End If
                    xmld.Save(backupSettingFilePath)

                    If NumberOfCopies <> 0 Then
                        xmlnodeItem = xmld.CreateElement("NumberOfCopies")
                        xmlText1 = xmld.CreateTextNode(NumberOfCopies)
                        xmlnodeTaskSub.AppendChild(xmlnodeItem)
                        xmlnodeItem.AppendChild(xmlText1)
                    End If
                    If OutputType <> 0 Then
                        xmlnodeItem = xmld.CreateElement("OutputType")
                        xmlText1 = xmld.CreateTextNode(OutputType)
                        xmlnodeTaskSub.AppendChild(xmlnodeItem)
                        xmlnodeItem.AppendChild(xmlText1)
                    End If
                    If Collate <> 1 Then
                        xmlnodeItem = xmld.CreateElement("Collate")
                        xmlText1 = xmld.CreateTextNode(Collate)
                        xmlnodeTaskSub.AppendChild(xmlnodeItem)
                        xmlnodeItem.AppendChild(xmlText1)
                    End If
                    isSave = True
                End If
            End If
            ' Save throws when the directory is missing, so the backup folder is created first.
            ' Nothing is written here once ExamEnd is set.
            If isSave Then
                If (IO.Directory.Exists(backupDataFolder) = False) Then
                    System.IO.Directory.CreateDirectory(backupDataFolder)
                End If
                xmld.Save(backupSettingFilePath)
            End If
            ' After ExamEnd, any settingBackup.xml in the Result folder, a sibling of the study
            ' folder, is deleted.
            Dim studyResultFolderPath As String = IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, "Result")
            Dim resultSettingFilePath As String = IO.Path.Combine(studyResultFolderPath, "settingBackup.xml")
            If fomExam.ExamEnd = True Then
                If IO.File.Exists(resultSettingFilePath) = True Then
                    IO.File.Delete(resultSettingFilePath)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Acts only in Normal or Project review mode. Office is closed first, then Task5 in the backup
    ''' file is emptied while Task1 is kept. The base AfterClose runs in every mode.
    ''' </summary>
    Public Overrides Sub AfterClose()
        If fomExam.ReviewMode = fomExam.ReviewModes.Normal OrElse fomExam.ReviewMode = fomExam.ReviewModes.Project Then
            Dim studyFolderPath As String = IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            _App.CloseOffice(False)
            Dim backupDataFolder As String = IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
            Dim backupSettingFilePath As String = IO.Path.Combine(backupDataFolder, "settingBackup.xml")

            Dim xmld As Xml.XmlDocument
            xmld = New Xml.XmlDocument()
            Dim xmlnode As Xml.XmlNode = Nothing
            Dim xmlnodeExam As Xml.XmlNode = Nothing
            Dim xmlnodeTaskSub As Xml.XmlNode = Nothing

            If IO.File.Exists(backupSettingFilePath) = True Then
                xmld.LoadXml(My.Computer.FileSystem.ReadAllText(backupSettingFilePath))
                xmlnode = xmld.SelectSingleNode("root")
                xmlnodeExam = xmlnode.SelectSingleNode("Exam1_Project4")
                If Not (IsNothing(xmlnodeExam)) Then
                    xmlnodeTaskSub = xmlnodeExam.SelectSingleNode("Task5")
                End If
                If Not IsNothing(xmlnodeTaskSub) Then
                    xmlnodeTaskSub.RemoveAll()
                    xmld.Save(backupSettingFilePath)
                End If
            End If
        End If
        MyBase.AfterClose()
    End Sub

    ''' <summary>
    ''' Makes two passes over the slide. The first checks the Top of the oval labelled 北京料理, takes
    ''' its Left as the reference, and finds the cloud callout's bottom edge. The second checks the
    ''' other three labels against that Left and their stored Tops.
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        logger.Info("QE01")
        Try
            Dim slideNumber = findSlideNumber("中華四大料理")
            If 0 < slideNumber Then
                Dim presen = _PowerPoint.App.ActivePresentation
                Dim slide = presen.Slides(slideNumber)
                ' shapeCnt must end at exactly 4, one for the Beijing oval and one for each other
                ' label. Two shapes labelled 広東料理 would make it 5 and fail, and a missing label
                ' would make it 3.
                Dim shapeCnt As Integer = 0
                Dim beijingLeft As Single = 0F
                Dim calloutBottom As Single = 0F
                Dim slideHeight As Single = presen.PageSetup.SlideHeight

                For Each shape As Microsoft.Office.Interop.PowerPoint.Shape In slide.Shapes()
                    ' The Beijing shape counts only if it is an oval. The other three labels are
                    ' matched by text alone, in whatever shape holds them.
                    If shape.AutoShapeType = Microsoft.Office.Core.MsoAutoShapeType.msoShapeOval AndAlso shape.TextFrame.TextRange.Text = "北京料理" Then
                        beijingLeft = shape.Left
                        ' Open interval: a stored 120.5 accepts tops strictly between 120.499 and
                        ' 120.501.
                        result.AddResult(beijingTop - 0.001 < shape.Top AndAlso shape.Top < beijingTop + 0.001)
                        shapeCnt += 1
                    ElseIf shape.AutoShapeType = Microsoft.Office.Core.MsoAutoShapeType.msoShapeCloudCallout AndAlso shape.TextFrame.TextRange.Text = "地域による違いを" & vbCr & "楽しもう！" Then
                        ' The bottom edge is Top plus Height and must equal the slide height
                        ' exactly, with no tolerance. A callout at Top 400 and Height 140 on a
                        ' 540-point slide passes, while one at Top 400.5 fails.
                        calloutBottom = shape.Top + shape.Height

                    End If
                Next
                ' This pass needs beijingLeft from the first pass, and Left is compared exactly.
                ' If no Beijing oval was found, beijingLeft stays 0, so these Left checks pass
                ' only for shapes at Left 0, and shapeCnt falls short.
                For Each shape As Microsoft.Office.Interop.PowerPoint.Shape In slide.Shapes()
                    Select Case shape.TextFrame.TextRange.Text
                        Case "広東料理"
                            result.AddResult(shape.Left = beijingLeft)
                            result.AddResult(cantonTop - 0.001 < shape.Top AndAlso shape.Top < cantonTop + 0.001)
                            shapeCnt += 1
                        Case "上海料理"
                            result.AddResult(shape.Left = beijingLeft)
                            result.AddResult(shanghaiTop - 0.001 < shape.Top AndAlso shape.Top < shanghaiTop + 0.001)
                            shapeCnt += 1
                        Case "四川料理"
                            result.AddResult(shape.Left = beijingLeft)
                            result.AddResult(sichuanTop - 0.001 < shape.Top AndAlso shape.Top < sichuanTop + 0.001)
                            shapeCnt += 1
                        Case Else
                    End Select
                Next
                result.AddResult(shapeCnt = 4)
                ' calloutBottom stays 0 when no matching callout exists, so this check then fails.
                result.AddResult(calloutBottom = slideHeight)
            Else
                ' No slide carries the text, so the question fails without any shape checks.
                result.AddResult(False)
            End If
        Catch ex As Exception
            ' An exception while reading the slide adds a failure instead of propagating to the
            ' caller.
            logger.Warn("QE03")
            result.AddResult(False)
        End Try
        logger.Info("QE02")
        Return result.IsRight
    End Function

End Class

' Keeps the print options of a PowerPoint task across sessions in an XML file under
' root/Exam1_Project4/Task5, and marks them. BeforeProject moves the file from the desktop study
' folder into a backup folder under the history folder, then restores the saved options into the
' active presentation. AfterProject and Mark write the current options back into that backup,
' storing only values that differ from their defaults. AfterClose empties Task5 when question 22
' closes. While fomExam.ExamEnd is True, the backup is neither created nor updated, BeforeProject
' reads the study folder copy, and AfterProject deletes the Result folder copy.
Imports System.IO
Imports System.Xml

Public Class Q1_22
    Inherits Q1Base

    Dim logger As log4net.ILog

    ''' <summary>
    ''' データを設定するファイル名
    ''' </summary>
    Const SETTING_FILE_NAME As String = "settingBackup.xml"

    Public Sub New()
        logger = log4net.LogManager.GetLogger("LQ122")
    End Sub

    ''' <summary>
    ''' 問題前に行われる処理
    ''' </summary>
    ''' <param name="isTask">実行課題のみの場合、True</param>
    Public Overrides Sub BeforeProject(isTask As Boolean)

        ' Nothing below runs unless isTask is True. There is no exception handler here, so file or
        ' XML errors reach the caller.
        If Not isTask Then Exit Sub

        _PowerPoint.App.ActiveWindow.ViewType = Microsoft.Office.Interop.PowerPoint.PpViewType.ppViewNormal
        _PowerPoint.App.CommandBars("Comments").Visible = False
        _PowerPoint.App.CommandBars("Custom Animation").Visible = False

        ' The study folder sits on the current user's desktop, under the two folder names held by
        ' clsMos.
        Dim studyFolderPath = Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
        Dim backupFolderPath = Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
        Dim filename = SETTING_FILE_NAME
        Dim pre = _PowerPoint.App.ActivePresentation
        Dim xmlFilePath As String = ""
        Dim formExam = My.Forms.fomExam
        ' The backup folder is created only while the exam is still running, the only case that
        ' reads from it.
        If Not formExam.ExamEnd AndAlso Not Directory.Exists(backupFolderPath) Then
            Directory.CreateDirectory(backupFolderPath)
        End If

        Dim studySettingFilePath As String = Path.Combine(studyFolderPath, filename)
        Dim xmlPath_kirikae As String = Path.Combine(backupFolderPath, filename)
        ' The file is moved rather than copied, so the study folder holds no settings file while
        ' the exam runs. Any older backup is deleted first because File.Copy without overwrite
        ' throws when the target exists.
        If Not formExam.ExamEnd AndAlso File.Exists(studySettingFilePath) Then
            If File.Exists(xmlPath_kirikae) Then
                File.Delete(xmlPath_kirikae)
            End If
            File.Copy(studySettingFilePath, xmlPath_kirikae)
            File.Delete(studySettingFilePath)
        End If
        ' After the exam ends, the study copy is read directly. Otherwise the backup is read:
        ' either the file just moved or one left earlier by AfterProject or Mark.
        If formExam.ExamEnd Then
            xmlFilePath = studySettingFilePath
        Else
            xmlFilePath = xmlPath_kirikae
        End If

        Dim doc As New XmlDocument
        Dim examNode As XmlNode = Nothing
        Dim task5Node As XmlNode = Nothing
        ' The defaults 0, 0 and 1 match the values the writers leave out. A missing copy count or
        ' output type is left as PowerPoint has it, since 0 is no valid value. Example: a Task5
        ' holding only NumberOfCopies 4 gives 4 copies, the current output type and collate 1.
        Dim numberOfCopies As Integer = 0
        Dim outputType As Integer = 0
        Dim collate As Integer = 1

        If File.Exists(xmlFilePath) Then
            doc.LoadXml(My.Computer.FileSystem.ReadAllText(xmlFilePath))
            ' A file without a root element makes SelectSingleNode return Nothing, and the chained
            ' call then throws.
            examNode = doc.SelectSingleNode("root").SelectSingleNode("Exam1_Project4")
            If Not IsNothing(examNode) Then
                task5Node = examNode.SelectSingleNode("Task5")
            End If
            If Not IsNothing(task5Node) Then
                ' InnerText reaches the Integer variables through implicit conversion, so
                ' non-numeric text throws. A repeated element keeps its last value.
                For Each clnode As XmlNode In task5Node
                    Select Case clnode.LocalName
                        Case "NumberOfCopies"
                            numberOfCopies = clnode.InnerText
                        Case "OutputType"
                            outputType = clnode.InnerText
                        Case "Collate"
                            collate = clnode.InnerText
                    End Select
                Next
                ' Settings are applied only when Task5 exists. An empty Task5 applies only the
                ' Collate default.
                If numberOfCopies <> 0 Then pre.PrintOptions.NumberOfCopies = numberOfCopies
                If outputType <> 0 Then pre.PrintOptions.OutputType = outputType
                pre.PrintOptions.Collate = collate
            End If
        End If

    End Sub

    ''' <summary>
    ''' 問題後に行われる処理
    ''' </summary>
    ''' <param name="isTask">実行課題のみの場合、True</param>
    Public Overrides Sub AfterProject(isTask As Boolean)

        ' Only a task run saves settings, and only while the exam is running. Once it has ended,
        ' the Result copy is deleted instead.
        If Not isTask Then Exit Sub

        Dim pre = _PowerPoint.App.ActivePresentation
        Dim numberOfCopies As Integer = 0
        Dim outputType As Integer = 0
        Dim collate As Integer = 1
        ' The current options are captured before any file work, so both branches below write the
        ' same values.
        numberOfCopies = pre.PrintOptions.NumberOfCopies
        outputType = pre.PrintOptions.OutputType
        collate = pre.PrintOptions.Collate

        Dim studyFolderPath = Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
        Dim backupFolderPath = Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
        Dim BackupxmlPath = Path.Combine(backupFolderPath, SETTING_FILE_NAME)
        Dim doc As New XmlDocument
        Dim docRootNode As XmlNode
        Dim flgCreateXml As Boolean = False
        Dim examNode As XmlNode = Nothing
        Dim task5Node As XmlNode = Nothing
        Dim formExam = My.Forms.fomExam
        ' With no backup yet, a fresh document is built. Otherwise the existing file is loaded and
        ' only Task5 is rebuilt, leaving any other content under root in place.
        If Not File.Exists(BackupxmlPath) AndAlso Not formExam.ExamEnd Then

            doc.AppendChild(doc.CreateProcessingInstruction("xml", "version=""1.0"" encoding=""Shift_JIS"""))
            docRootNode = doc.CreateElement("root")
            doc.AppendChild(docRootNode)
            examNode = doc.CreateElement("Exam1_Project4")
            docRootNode.AppendChild(examNode)
            task5Node = doc.CreateElement("Task5")
            examNode.AppendChild(task5Node)
            Dim clNode As XmlNode = Nothing
            Dim cltextNode As XmlText = Nothing
            ' Only non-default values become elements: copies and output type when non-zero,
            ' collate when not 1. Example: 4 copies, output type 2 and collate 0 give three
            ' elements. With 0 copies, NumberOfCopies is omitted and BeforeProject leaves that
            ' option as PowerPoint has it.
            If numberOfCopies <> 0 Then
                clNode = doc.CreateElement("NumberOfCopies")
                cltextNode = doc.CreateTextNode(numberOfCopies)
                task5Node.AppendChild(clNode)
                clNode.AppendChild(cltextNode)
            End If
            If outputType <> 0 Then
                clNode = doc.CreateElement("OutputType")
                cltextNode = doc.CreateTextNode(outputType)
                task5Node.AppendChild(clNode)
                clNode.AppendChild(cltextNode)
            End If
            If collate <> 1 Then
                clNode = doc.CreateElement("Collate")
                cltextNode = doc.CreateTextNode(collate)
                task5Node.AppendChild(clNode)
                clNode.AppendChild(cltextNode)
            End If
            flgCreateXml = True
        ElseIf Not formExam.ExamEnd Then

            ' An existing backup is parsed in full. A file without root makes the next line throw,
            ' and nothing here catches it.
            doc.LoadXml(My.Computer.FileSystem.ReadAllText(BackupxmlPath))
            docRootNode = doc.SelectSingleNode("root")
            examNode = docRootNode.SelectSingleNode("Exam1_Project4")
            If Not IsNothing(examNode) Then
                task5Node = examNode.SelectSingleNode("Task5")
            End If
            Dim docRootChildNodes = docRootNode.ChildNodes
            Dim clNode As XmlNode = Nothing
            Dim cltextNode As XmlText = Nothing
            If Not IsNothing(task5Node) Then
                ' RemoveAll drops Task5's children and attributes, so no stale value can outlive
                ' this save. An option now back at its default leaves no element behind.
                task5Node.RemoveAll()
                doc.Save(BackupxmlPath)
            Else
                If IsNothing(examNode) Then
                    If IsNothing(docRootNode) Then
                        doc.AppendChild(docRootNode)
                    End If
                    ' A file lacking Exam1_Project4 gets it appended under the existing root
                    ' before Task5 is added.
                    examNode = doc.CreateElement("Exam1_Project4")
                    docRootNode.AppendChild(examNode)
                End If
                task5Node = doc.CreateElement("Task5")
                examNode.AppendChild(task5Node)
            End If
            ' This save writes Task5 still empty. The filled version is written by the final save
            ' below.
            doc.Save(BackupxmlPath)
            ' Children are appended in the fixed order copies, output type, collate. BeforeProject
            ' matches them by name, so the order does not matter to it.
            If numberOfCopies <> 0 Then
                clNode = doc.CreateElement("NumberOfCopies")
                cltextNode = doc.CreateTextNode(numberOfCopies)
                task5Node.AppendChild(clNode)
                clNode.AppendChild(cltextNode)
            End If
            If outputType <> 0 Then
                clNode = doc.CreateElement("OutputType")
                cltextNode = doc.CreateTextNode(outputType)
                task5Node.AppendChild(clNode)
                clNode.AppendChild(cltextNode)
            End If
            If collate <> 1 Then
                clNode = doc.CreateElement("Collate")
                cltextNode = doc.CreateTextNode(collate)
                task5Node.AppendChild(clNode)
                clNode.AppendChild(cltextNode)
            End If
            flgCreateXml = True
        End If
        ' Both write branches set flgCreateXml, so this final save happens only while the exam is
        ' running. The folder is recreated if it disappeared in the meantime.
        If flgCreateXml Then
            If Not Directory.Exists(backupFolderPath) Then
                Directory.CreateDirectory(backupFolderPath)
            End If
            doc.Save(BackupxmlPath)
        End If

        ' The Result folder sits beside the study folder, inside the same desktop documents
        ' folder.
        Dim resultFolderPath As String = Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, "Result")
        Dim filePath_result As String = Path.Combine(resultFolderPath, SETTING_FILE_NAME)
        ' Once the exam has ended, any settings file in Result is removed and nothing is written
        ' anywhere.
        If formExam.ExamEnd Then
            If File.Exists(filePath_result) Then
                File.Delete(filePath_result)
            End If
        End If
    End Sub
    ''' <summary>
    ''' 問題終了時処理
    ''' </summary>
    Public Overrides Sub AfterClose()
        Dim studyFolderPath = Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
        Dim backupFolderPath = Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
        Dim BackupxmlPath = Path.Combine(backupFolderPath, SETTING_FILE_NAME)
        Dim doc As New XmlDocument
        Dim examNode As XmlNode = Nothing
        Dim task5Node As XmlNode = Nothing
        Dim formExam = My.Forms.fomExam
        ' Task5 is emptied only when the closing question is number 22 during a running exam. The
        ' next BeforeProject then applies only the Collate default. Closing any other question
        ' leaves the file as it is.
        If File.Exists(BackupxmlPath) AndAlso _ExamQuest.QuestNo = 22 AndAlso Not formExam.ExamEnd Then
            ' As in the other readers, a file without a root element throws at the following
            ' SelectSingleNode chain.
            doc.LoadXml(My.Computer.FileSystem.ReadAllText(BackupxmlPath))
            Dim docRootNode = doc.SelectSingleNode("root")
            examNode = docRootNode.SelectSingleNode("Exam1_Project4")
            If Not IsNothing(examNode) Then
                task5Node = examNode.SelectSingleNode("Task5")
            End If
            Dim docRootChildNodes = docRootNode.ChildNodes
            If Not IsNothing(task5Node) Then
                task5Node.RemoveAll()
                doc.Save(BackupxmlPath)
            End If
            doc.Save(BackupxmlPath)
        End If

        ' The backup folder is ensured on every close, whatever the question or exam state, before
        ' the base class finishes closing.
        If Not Directory.Exists(backupFolderPath) Then
            Directory.CreateDirectory(backupFolderPath)
        End If

        MyBase.AfterClose()
    End Sub
    ''' <summary>
    ''' Three print checks decide the answer. The rest repeats AfterProject's save, with no isTask
    ''' guard, so the checked options are persisted whenever marking happens.
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult

        logger.Info("QE01")
        Try
            Dim pre = _PowerPoint.App.ActivePresentation
            ' Expected values are 4 copies, output type 2 and collate off (msoFalse, which is 0).
            ' With these values, the backup's Task5 receives all three elements, since each
            ' differs from its default.
            result.AddResult(pre.PrintOptions.NumberOfCopies = 4)
            result.AddResult(pre.PrintOptions.OutputType = 2)
            result.AddResult(pre.PrintOptions.Collate = Microsoft.Office.Core.MsoTriState.msoFalse)

            ' Mark changes nothing in PowerPoint, so these reads equal the values just checked.
            Dim numberOfCopies As Integer = 0
            Dim outputType As Integer = 0
            Dim collate As Integer = 1
            numberOfCopies = pre.PrintOptions.NumberOfCopies
            outputType = pre.PrintOptions.OutputType
            collate = pre.PrintOptions.Collate

            Dim studyFolderPath = Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            Dim backupFolderPath = Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
            Dim BackupxmlPath = Path.Combine(backupFolderPath, SETTING_FILE_NAME)
            Dim doc As New XmlDocument
            Dim docRootNode As XmlNode
            Dim flgCreateXml As Boolean = False
            Dim examNode As XmlNode = Nothing
            Dim task5Node As XmlNode = Nothing
            Dim formExam = My.Forms.fomExam
            ' This uses the same create-or-rebuild logic as AfterProject. It is skipped entirely
            ' once the exam has ended, leaving only the three checks.
            If Not File.Exists(BackupxmlPath) AndAlso Not formExam.ExamEnd Then

                doc.AppendChild(doc.CreateProcessingInstruction("xml", "version=""1.0"" encoding=""Shift_JIS"""))
                docRootNode = doc.CreateElement("root")
                doc.AppendChild(docRootNode)
                examNode = doc.CreateElement("Exam1_Project4")
                docRootNode.AppendChild(examNode)
                task5Node = doc.CreateElement("Task5")
                examNode.AppendChild(task5Node)
                Dim clNode As XmlNode = Nothing
                Dim cltextNode As XmlText = Nothing
                If numberOfCopies <> 0 Then
                    clNode = doc.CreateElement("NumberOfCopies")
                    cltextNode = doc.CreateTextNode(numberOfCopies)
                    task5Node.AppendChild(clNode)
                    clNode.AppendChild(cltextNode)
                End If
                If outputType <> 0 Then
                    clNode = doc.CreateElement("OutputType")
                    cltextNode = doc.CreateTextNode(outputType)
                    task5Node.AppendChild(clNode)
                    clNode.AppendChild(cltextNode)
                End If
                If collate <> 1 Then
                    clNode = doc.CreateElement("Collate")
                    cltextNode = doc.CreateTextNode(collate)
                    task5Node.AppendChild(clNode)
                    clNode.AppendChild(cltextNode)
                End If
                flgCreateXml = True
            ElseIf Not formExam.ExamEnd Then

                ' A backup without root throws here. Inside this Try, that exception adds a
                ' failing check even when all three options were right.
                doc.LoadXml(My.Computer.FileSystem.ReadAllText(BackupxmlPath))
                docRootNode = doc.SelectSingleNode("root")
                examNode = docRootNode.SelectSingleNode("Exam1_Project4")
                If Not IsNothing(examNode) Then
                    task5Node = examNode.SelectSingleNode("Task5")
                End If
                Dim docRootChildNodes = docRootNode.ChildNodes
                Dim clNode As XmlNode = Nothing
                Dim cltextNode As XmlText = Nothing
                ' Clearing Task5 before refilling drops elements for options now at their
                ' defaults. For example, collate back at 1 removes an earlier Collate element.
                If Not IsNothing(task5Node) Then
                    task5Node.RemoveAll()
                    doc.Save(BackupxmlPath)
                Else
                    If IsNothing(examNode) Then
                        If IsNothing(docRootNode) Then
                            doc.AppendChild(docRootNode)
                        End If
                        examNode = doc.CreateElement("Exam1_Project4")
                        docRootNode.AppendChild(examNode)
                    End If
                    ' A backup lacking Task5 gets a new one under the existing or newly added
                    ' Exam1_Project4.
                    task5Node = doc.CreateElement("Task5")
                    examNode.AppendChild(task5Node)
                End If
                doc.Save(BackupxmlPath)
                If numberOfCopies <> 0 Then
                    clNode = doc.CreateElement("NumberOfCopies")
                    cltextNode = doc.CreateTextNode(numberOfCopies)
                    task5Node.AppendChild(clNode)
                    clNode.AppendChild(cltextNode)
                End If
                If outputType <> 0 Then
                    clNode = doc.CreateElement("OutputType")
                    cltextNode = doc.CreateTextNode(outputType)
                    task5Node.AppendChild(clNode)
                    clNode.AppendChild(cltextNode)
                End If
                If collate <> 1 Then
                    clNode = doc.CreateElement("Collate")
                    cltextNode = doc.CreateTextNode(collate)
                    task5Node.AppendChild(clNode)
                    clNode.AppendChild(cltextNode)
                End If
                flgCreateXml = True
            End If
            ' The write sits inside the Try, so a save error is logged and recorded as a failed
            ' check, turning a correct answer into a failed mark.
            If flgCreateXml Then
                If Not Directory.Exists(backupFolderPath) Then
                    Directory.CreateDirectory(backupFolderPath)
                End If
                doc.Save(BackupxmlPath)
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try

        logger.Info("QE02")
        Return result.IsRight
    End Function
End Class

' Prepares, records and grades a print-settings task on the active presentation, keeping the
' settings in a Exam3_Project6 section of settingBackup.xml in the history backup folder.
' BeforeProject copies the task's .docx to the study folder. It moves any settingBackup.xml found
' there into the backup folder, then reapplies the stored slide range and output type.
' AfterProject and Mark read the current PrintOptions back and rewrite that section, so settings
' survive between runs. AfterClose empties the section. fomExam.ExamEnd switches several steps:
' which file is read back, and whether anything is written at all.
Imports System.Xml
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports log4net

Public Class Q3_30
    Inherits Q3Base

    Private logger As ILog = LogManager.GetLogger("LQ330")

    Public Overrides Sub BeforeProject(isTask As Boolean)
        'VBと現在の試験項目に合わせて標準表示
        Dim pp_app As PowerPoint.Application = _PowerPoint.App
        ' Forces normal view and hides the comments and custom-animation bars before the task
        ' starts.
        pp_app.ActiveWindow.ViewType = Microsoft.Office.Interop.PowerPoint.PpViewType.ppViewNormal
        pp_app.CommandBars("Comments").Visible = False
        pp_app.CommandBars("Custom Animation").Visible = False

        'Desktopフォルダのパス
        Dim strDestDeskFol As String = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
        Dim strResFolderPath As String = clsMosBase.GetResourcesFolderPath(3)
        Dim backupFolderPath As String = System.IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup") '復元用フォルダ
        Dim xmlFileName As String = "settingBackup.xml"

        Dim pptCurrentPre As PowerPoint.Presentation = pp_app.ActivePresentation
        Dim restoreFilePath As String = ""

        '習得させたい操作に向けて資料ファイルの状態を作成
        Dim sourceFilePath As String = System.IO.Path.Combine(strResFolderPath, "医療費控除の対象.docx")
        Dim destFilePath As String = System.IO.Path.Combine(strDestDeskFol, "医療費控除の対象.docx")
        ' Overwrites any earlier copy, so each start begins from the resource file.
        System.IO.File.Copy(sourceFilePath, destFilePath, True)

        'バックアップファイルチェック、コピー
        With fomExam
            ' The backup folder is only created outside exam-end mode. After the exam ends,
            ' nothing new is written here.
            If Not .ExamEnd AndAlso Not (System.IO.Directory.Exists(backupFolderPath)) Then
                System.IO.Directory.CreateDirectory(backupFolderPath)
            End If
            '復元前のファイルをコピー
            Dim originalFilePath As String = IO.Path.Combine(strDestDeskFol, xmlFileName) 'オリジナルファイルのパス
            Dim backupfilePath As String = IO.Path.Combine(backupFolderPath, xmlFileName) 'バックアップファイルのパス
            ' Moves the study folder's settingBackup.xml into the backup folder. The old backup is
            ' deleted first because File.Copy without overwrite throws when the target exists.
            If Not .ExamEnd AndAlso System.IO.File.Exists(originalFilePath) Then
                If System.IO.File.Exists(backupfilePath) Then
                    System.IO.File.Delete(backupfilePath)
                End If
                System.IO.File.Copy(originalFilePath, backupfilePath)
                System.IO.File.Delete(originalFilePath)
            End If
            ' After the exam ends, settings are read from the study folder's copy. Otherwise they
            ' come from the backup file just moved.
            If .ExamEnd Then
                restoreFilePath = originalFilePath
            Else
                restoreFilePath = backupfilePath
            End If
        End With

        Dim xmlDoc As New XmlDocument
        Dim rootNode As XmlNode = Nothing
        Dim j As Integer = 0
        ' Defaults used when the file or section is missing. j = 0 means no stored output type,
        ' and an empty pattern means no stored range.
        Dim rulesStarting As Integer = 1
        Dim rulesEnding As Integer = 1
        Dim rulesPattern As String = ""
        Dim rulesList() As String = Nothing

        If System.IO.File.Exists(restoreFilePath) Then
            xmlDoc.LoadXml(My.Computer.FileSystem.ReadAllText(restoreFilePath))
            rootNode = xmlDoc.SelectSingleNode("root").SelectSingleNode("Exam3_Project6")
            '保存された印刷設定を読む
            If Not IsNothing(rootNode) Then
                For Each node As XmlNode In rootNode.ChildNodes
                    Select Case node.LocalName
                        ' InnerText is converted implicitly to Integer here and for the output
                        ' type, so non-numeric text makes the conversion throw.
                        Case "PrintOptions3_6_1_S" :   rulesStarting = node.InnerText
                        Case "PrintOptions3_6_1_E" :   rulesEnding = node.InnerText
                        Case "PrintOptions3_6_1_P" :   rulesPattern = node.InnerText
                        ' The list holds comma-separated slide numbers, for example "2,3" gives
                        ' {"2","3"}.
                        Case "PrintOptions3_6_1_PList" : rulesList = node.InnerText.Split(",")
                        Case "PrintOutputType3_6_1" : j = node.InnerText
                    End Select
                Next
            End If
        End If
        If rulesPattern <> "" Then
            ' The "hyphen" pattern restores one range. For example, S=2 and E=3 become
            ' Ranges.Add(2, 3), printing slides 2 to 3.
            If rulesPattern = "hyphen" Then
                pptCurrentPre.PrintOptions.RangeType = PowerPoint.PpPrintRangeType.ppPrintSlideRange
                pptCurrentPre.PrintOptions.Ranges.Add(rulesStarting, rulesEnding)
            ElseIf rulesPattern = "comma" Then
                ' The "comma" pattern restores each listed number as a one-slide range. For
                ' example, "2,3" becomes Add(2, 2) then Add(3, 3).
                Dim item As Integer = 0
                pptCurrentPre.PrintOptions.RangeType = PowerPoint.PpPrintRangeType.ppPrintSlideRange
                For i = 1 To rulesList.Length
                    item = rulesList(i - 1)
                    pptCurrentPre.PrintOptions.Ranges.Add(item, item)
                Next
            End If
        End If
        ' Only a stored, nonzero output type is applied. Otherwise the presentation keeps its
        ' current output type.
        If j <> 0 Then
            pptCurrentPre.PrintOptions.OutputType = j
        End If
    End Sub

    Public Overrides Sub AfterProject(isTask As Boolean)
        'Desktopフォルダのパス
        Dim strDestDeskFol As String = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
        Dim pptCurrentPre As PowerPoint.Presentation = _PowerPoint.App.ActivePresentation
        Dim rulesStarting As String = ""
        Dim rulesEnding As String = ""
        Dim rulesPattern As String = ""
        Dim rulesStringList As String = ""
        Dim j As Integer = 0
        Dim rulesList As New List(Of String)

        Dim sourceFilePath As String = System.IO.Path.Combine(strDestDeskFol, "医療費控除の対象.docx")
        ' Removes the .docx that BeforeProject copied to the study folder.
        If System.IO.File.Exists(sourceFilePath) Then
            System.IO.File.Delete(sourceFilePath)
        End If

        j = pptCurrentPre.PrintOptions.OutputType

        ' Compares the enum's name as text. Only a slide-range print setting with at least one
        ' range is recorded. Any other range type leaves start, end, pattern and list empty.
        If pptCurrentPre.PrintOptions.RangeType.ToString = "ppPrintSlideRange" AndAlso pptCurrentPre.PrintOptions.Ranges.Count >= 1 Then
            ' One range is stored as start and end with the "hyphen" pattern. For example, range 2
            ' to 3 gives S="2", E="3".
            If pptCurrentPre.PrintOptions.Ranges.Count = 1 Then
                rulesStarting = pptCurrentPre.PrintOptions.Ranges(1).Start.ToString
                rulesEnding = pptCurrentPre.PrintOptions.Ranges(1).End.ToString
                rulesPattern = "hyphen"
            Else
                ' Several ranges keep only each range's Start, joined with commas. For example,
                ' ranges 2–2 and 3–3 give "2,3", which BeforeProject turns back into one-slide
                ' ranges.
                For i As Integer = 1 To pptCurrentPre.PrintOptions.Ranges.Count
                    rulesList.Add(pptCurrentPre.PrintOptions.Ranges(i).Start)
                Next
                rulesStringList = String.Join(",", rulesList.ToArray())
                rulesPattern = "comma"
            End If
        End If

        'バックアップファイルチェック、コピー
        Dim xmlFileName As String = "settingBackup.xml"
        Dim backupFolderPath As String = System.IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup") '復元用フォルダ
        Dim backupfilePath As String = IO.Path.Combine(backupFolderPath, xmlFileName) 'バックアップファイルのパス

        Dim xmlDoc As New XmlDocument()
        Dim needsToSave As Boolean = False 'ファイルの保存が必要かを確認する変数
        Dim rootNode As XmlNode = Nothing

        With fomExam
            ' With no backup file, outside exam-end mode, a fresh document is built with a
            ' Shift_JIS declaration and root/Exam3_Project6. Each non-empty value becomes one
            ' child element.
            If Not System.IO.File.Exists(backupfilePath) AndAlso Not .ExamEnd Then
                'バックアップファイルがないなら作る
                xmlDoc.AppendChild(xmlDoc.CreateProcessingInstruction("xml", "version=""1.0"" encoding=""Shift_JIS"""))
                Dim root As XmlNode = xmlDoc.CreateElement("root")
                xmlDoc.AppendChild(root)
                rootNode = xmlDoc.CreateElement("Exam3_Project6")
                root.AppendChild(rootNode)

                Dim setNode As XmlNode = Nothing
                Dim textNode As XmlText = Nothing

                If rulesStarting <> "" Then
                    setNode = xmlDoc.CreateElement("PrintOptions3_6_1_S")
                    textNode = xmlDoc.CreateTextNode(rulesStarting)
                    rootNode.AppendChild(setNode)
                    setNode.AppendChild(textNode)
                End If
                If rulesEnding <> "" Then
                    setNode = xmlDoc.CreateElement("PrintOptions3_6_1_E")
                    textNode = xmlDoc.CreateTextNode(rulesEnding)
                    rootNode.AppendChild(setNode)
                    setNode.AppendChild(textNode)
                End If
                If rulesPattern <> "" Then
                    setNode = xmlDoc.CreateElement("PrintOptions3_6_1_P")
                    textNode = xmlDoc.CreateTextNode(rulesPattern)
                    rootNode.AppendChild(setNode)
                    setNode.AppendChild(textNode)
                End If
                If rulesStringList <> "" Then
                    setNode = xmlDoc.CreateElement("PrintOptions3_6_1_PList")
                    textNode = xmlDoc.CreateTextNode(rulesStringList)
                    rootNode.AppendChild(setNode)
                    setNode.AppendChild(textNode)
                End If
                If j <> 0 Then
                    setNode = xmlDoc.CreateElement("PrintOutputType3_6_1")
                    ' The Integer output type is converted to text for the text node.
                    textNode = xmlDoc.CreateTextNode(j)
                    rootNode.AppendChild(setNode)
                    setNode.AppendChild(textNode)
                End If
                ' A new document is always saved, even if it holds only the empty section.
                needsToSave = True
            ElseIf Not .ExamEnd Then
                '読込と保存
                xmlDoc.LoadXml(My.Computer.FileSystem.ReadAllText(backupfilePath))

                Dim root As XmlNode = xmlDoc.SelectSingleNode("root")
                rootNode = root.SelectSingleNode("Exam3_Project6")
                Dim ListNode As XmlNodeList = root.ChildNodes
                Dim setNode As XmlNode = Nothing
                Dim textNode As XmlText = Nothing

                ' RemoveAll drops the section's old children and attributes. AppendChild then
                ' moves the existing section to the end of root rather than duplicating it.
                If Not IsNothing(rootNode) Then
                    rootNode.RemoveAll()
                    xmlDoc.Save(backupfilePath)
                    root.AppendChild(rootNode)
                Else
                    xmlDoc.AppendChild(root)
                    rootNode = xmlDoc.CreateElement("Exam3_Project6")
                    root.AppendChild(rootNode)
                End If
                ' Saving the emptied section here means stale settings are gone even when no new
                ' values follow.
                xmlDoc.Save(backupfilePath)

                If rulesStarting <> "" Then
                    setNode = xmlDoc.CreateElement("PrintOptions3_6_1_S")
                    textNode = xmlDoc.CreateTextNode(rulesStarting)
                    rootNode.AppendChild(setNode)
                    setNode.AppendChild(textNode)
                    ' Start, end and output type set the save flag. Pattern and list do not, so
                    ' they reach disk only when one of the flagged values is also written.
                    needsToSave = True
                End If
                If rulesEnding <> "" Then
                    setNode = xmlDoc.CreateElement("PrintOptions3_6_1_E")
                    textNode = xmlDoc.CreateTextNode(rulesEnding)
                    rootNode.AppendChild(setNode)
                    setNode.AppendChild(textNode)
                    needsToSave = True
                End If
                If rulesPattern <> "" Then
                    setNode = xmlDoc.CreateElement("PrintOptions3_6_1_P")
                    textNode = xmlDoc.CreateTextNode(rulesPattern)
                    rootNode.AppendChild(setNode)
                    setNode.AppendChild(textNode)
                End If
                If rulesStringList <> "" Then
                    setNode = xmlDoc.CreateElement("PrintOptions3_6_1_PList")
                    textNode = xmlDoc.CreateTextNode(rulesStringList)
                    rootNode.AppendChild(setNode)
                    setNode.AppendChild(textNode)
                End If
                If j <> 0 Then
                    setNode = xmlDoc.CreateElement("PrintOutputType3_6_1")
                    textNode = xmlDoc.CreateTextNode(j)
                    rootNode.AppendChild(setNode)
                    setNode.AppendChild(textNode)
                    needsToSave = True
                End If
            End If
        End With

        If needsToSave Then
            ' The folder may be missing when BeforeProject ran in exam-end mode, so it is created
            ' before saving.
            If Not System.IO.Directory.Exists(backupFolderPath) Then
                System.IO.Directory.CreateDirectory(backupFolderPath)
            End If
            xmlDoc.Save(backupfilePath)
        End If

        '採点後に採点時に作成したバックアップファイルを削除
        Dim resultFolder As String = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, "Result")
        Dim restoreFilePath As String = IO.Path.Combine(resultFolder, "settingBackup.xml") '復元用ファイルのパス

        With fomExam
            If .ExamEnd Then
                If System.IO.File.Exists(restoreFilePath) Then

                    System.IO.File.Delete(restoreFilePath)
                End If
            End If
        End With
    End Sub

    Public Overrides Sub AfterClose()
        Dim strStudyFol As String = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)

        ' Office is closed before the backup section is cleared.
        _App.CloseOffice(False)

        '項目を削除したキーを調査、削除
        Dim backupFolderPath As String = System.IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup") '復元用フォルダ
        Dim backupfilePath As String = IO.Path.Combine(backupFolderPath, "settingBackup.xml")
        Dim xmlDoc As New XmlDocument
        Dim rootNode As XmlNode = Nothing

        ' Without a backup file there is nothing to clear. The section is
        ' emptied rather than deleted, so later runs find it and start with no stored settings.
        If IO.File.Exists(backupfilePath) Then
            ' A file without a root element makes this lookup throw, since SelectSingleNode is
            ' called on its result.
            xmlDoc.LoadXml(My.Computer.FileSystem.ReadAllText(backupfilePath)) 'バックアップ読込
            'ルート要素を取得
            rootNode = xmlDoc.SelectSingleNode("root").SelectSingleNode("Exam3_Project6")
            'ルート要素が取得できなかった場合は終了
            If IsNothing(rootNode) Then
            Else
                rootNode.RemoveAll()
                xmlDoc.Save(backupfilePath) '保存
            End If
        End If

        ' The base cleanup runs after the backup section has been emptied.
        MyBase.AfterClose()
    End Sub

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        logger.Info("QE01")
        Try
            Dim ppPrs As PowerPoint.Presentation = _PowerPoint.App.ActivePresentation
            'チェック当て嵌め開始
            If ppPrs.PrintOptions.RangeType = PowerPoint.PpPrintRangeType.ppPrintSlideRange Then
                Select Case ppPrs.PrintOptions.Ranges.Count
                    Case 1
                        ' A single range passes when it covers slides 2 and 3, in either order,
                        ' compared as text. For example, Start=3 and End=2 still passes.
                        result.AddResult((ppPrs.PrintOptions.Ranges(1).Start.ToString = "2" AndAlso ppPrs.PrintOptions.Ranges(1).End.ToString = "3") OrElse
                                         (ppPrs.PrintOptions.Ranges(1).Start.ToString = "3" AndAlso ppPrs.PrintOptions.Ranges(1).End.ToString = "2"))
                    ' Although three ranges enter this case, the condition demands exactly two.
                    ' They must be the one-slide ranges 2 and 3, in either order, so three ranges
                    ' fail.
                    Case 2 To 3
                        result.AddResult(ppPrs.PrintOptions.Ranges.Count = 2 AndAlso
                                         ((ppPrs.PrintOptions.Ranges(1).Start.ToString = "2" AndAlso ppPrs.PrintOptions.Ranges(1).End.ToString = "2" AndAlso
                                           ppPrs.PrintOptions.Ranges(2).Start.ToString = "3" AndAlso ppPrs.PrintOptions.Ranges(2).End.ToString = "3") OrElse
                                          (ppPrs.PrintOptions.Ranges(1).Start.ToString = "3" AndAlso ppPrs.PrintOptions.Ranges(1).End.ToString = "3" AndAlso
                                           ppPrs.PrintOptions.Ranges(2).Start.ToString = "2" AndAlso ppPrs.PrintOptions.Ranges(2).End.ToString = "2")))
                    ' Zero ranges, or more than three, fail.
                    Case Else
                        result.AddResult(False)
                End Select
            Else
                result.AddResult(False)
            End If
            '02 発表者ノートのみ
            result.AddResult(ppPrs.PrintOptions.OutputType = PowerPoint.PpPrintOutputType.ppPrintOutputNotesPages)

            Dim rulesStarting As String = ""
            Dim rulesEnding As String = ""
            Dim rulesPattern As String = ""
            Dim rulesStringList As String = ""
            Dim j As Integer = 0
            Dim rulesList As New List(Of String)

            ' From here the method repeats AfterProject's capture and backup rewrite, so grading
            ' also stores the current print settings.
            j = ppPrs.PrintOptions.OutputType

            If ppPrs.PrintOptions.RangeType.ToString = "ppPrintSlideRange" AndAlso ppPrs.PrintOptions.Ranges.Count >= 1 Then
                If ppPrs.PrintOptions.Ranges.Count = 1 Then
                    rulesStarting = ppPrs.PrintOptions.Ranges(1).Start.ToString
                    rulesEnding = ppPrs.PrintOptions.Ranges(1).End.ToString
                    rulesPattern = "hyphen"
                Else
                    For i As Integer = 1 To ppPrs.PrintOptions.Ranges.Count
                        rulesList.Add(ppPrs.PrintOptions.Ranges(i).Start)
                    Next
                    rulesStringList = String.Join(",", rulesList.ToArray())
                    rulesPattern = "comma"
                End If
            End If

            'バックアップファイルチェック、コピー
            Dim xmlFileName As String = "settingBackup.xml"
            Dim strStudyFol As String = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            Dim backupFolderPath As String = System.IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup") '復元用フォルダ
            Dim backupfilePath As String = IO.Path.Combine(backupFolderPath, xmlFileName) 'バックアップファイルのパス

            Dim xmlDoc As New XmlDocument()
            Dim needsToSave As Boolean = False 'ファイルの保存が必要かを確認する変数
            Dim rootNode As XmlNode = Nothing

            With fomExam
                ' Same rules as in AfterProject. A new document is built when no backup exists,
                ' and an existing one has its section cleared and refilled. Nothing is written
                ' after the exam ends.
                If Not System.IO.File.Exists(backupfilePath) AndAlso Not .ExamEnd Then
                    'バックアップファイルがないなら作る
                    xmlDoc.AppendChild(xmlDoc.CreateProcessingInstruction("xml", "version=""1.0"" encoding=""Shift_JIS"""))
                    Dim root As XmlNode = xmlDoc.CreateElement("root")
                    xmlDoc.AppendChild(root)
                    rootNode = xmlDoc.CreateElement("Exam3_Project6")
                    root.AppendChild(rootNode)

                    Dim setNode As XmlNode = Nothing
                    Dim textNode As XmlText = Nothing

                    If rulesStarting <> "" Then
                        setNode = xmlDoc.CreateElement("PrintOptions3_6_1_S")
                        textNode = xmlDoc.CreateTextNode(rulesStarting)
                        rootNode.AppendChild(setNode)
                        setNode.AppendChild(textNode)
                    End If
                    If rulesEnding <> "" Then
                        setNode = xmlDoc.CreateElement("PrintOptions3_6_1_E")
                        textNode = xmlDoc.CreateTextNode(rulesEnding)
                        rootNode.AppendChild(setNode)
                        setNode.AppendChild(textNode)
                    End If
                    If rulesPattern <> "" Then
                        setNode = xmlDoc.CreateElement("PrintOptions3_6_1_P")
                        textNode = xmlDoc.CreateTextNode(rulesPattern)
                        rootNode.AppendChild(setNode)
                        setNode.AppendChild(textNode)
                    End If
                    If rulesStringList <> "" Then
                        setNode = xmlDoc.CreateElement("PrintOptions3_6_1_PList")
                        textNode = xmlDoc.CreateTextNode(rulesStringList)
                        rootNode.AppendChild(setNode)
                        setNode.AppendChild(textNode)
                    End If
                    If j <> 0 Then
                        setNode = xmlDoc.CreateElement("PrintOutputType3_6_1")
                        textNode = xmlDoc.CreateTextNode(j)
                        rootNode.AppendChild(setNode)
                        setNode.AppendChild(textNode)
                    End If
                    needsToSave = True
                ElseIf Not .ExamEnd Then
                    '読込と保存
                    xmlDoc.LoadXml(My.Computer.FileSystem.ReadAllText(backupfilePath))

                    Dim root As XmlNode = xmlDoc.SelectSingleNode("root")
                    rootNode = root.SelectSingleNode("Exam3_Project6")
                    Dim ListNode As XmlNodeList = root.ChildNodes
                    Dim setNode As XmlNode = Nothing
                    Dim textNode As XmlText = Nothing

                    If Not IsNothing(rootNode) Then
                        rootNode.RemoveAll()
                        xmlDoc.Save(backupfilePath)
                        root.AppendChild(rootNode)
                    Else
                        xmlDoc.AppendChild(root)
                        rootNode = xmlDoc.CreateElement("Exam3_Project6")
                        root.AppendChild(rootNode)
                    End If
                    ' The emptied section is saved before the new values are added, so stale
                    ' settings do not survive a later failure.
                    xmlDoc.Save(backupfilePath)

                    If rulesStarting <> "" Then
                        setNode = xmlDoc.CreateElement("PrintOptions3_6_1_S")
                        textNode = xmlDoc.CreateTextNode(rulesStarting)
                        rootNode.AppendChild(setNode)
                        setNode.AppendChild(textNode)
                        ' As in AfterProject, only start, end and output type set the save flag.
                        needsToSave = True
                    End If
                    If rulesEnding <> "" Then
                        setNode = xmlDoc.CreateElement("PrintOptions3_6_1_E")
                        textNode = xmlDoc.CreateTextNode(rulesEnding)
                        rootNode.AppendChild(setNode)
                        setNode.AppendChild(textNode)
                        needsToSave = True
                    End If
                    If rulesPattern <> "" Then
                        setNode = xmlDoc.CreateElement("PrintOptions3_6_1_P")
                        textNode = xmlDoc.CreateTextNode(rulesPattern)
                        rootNode.AppendChild(setNode)
                        setNode.AppendChild(textNode)
                    End If
                    If rulesStringList <> "" Then
                        setNode = xmlDoc.CreateElement("PrintOptions3_6_1_PList")
                        textNode = xmlDoc.CreateTextNode(rulesStringList)
                        rootNode.AppendChild(setNode)
                        setNode.AppendChild(textNode)
                    End If
                    If j <> 0 Then
                        setNode = xmlDoc.CreateElement("PrintOutputType3_6_1")
                        textNode = xmlDoc.CreateTextNode(j)
                        rootNode.AppendChild(setNode)
                        setNode.AppendChild(textNode)
                        needsToSave = True
                    End If
                End If
            End With

            ' Creates the folder if needed, then writes the rebuilt document.
            If needsToSave Then
                If Not System.IO.Directory.Exists(backupFolderPath) Then
                    System.IO.Directory.CreateDirectory(backupFolderPath)
                End If
                xmlDoc.Save(backupfilePath)
            End If

        Catch ex As Exception
            ' The Try also covers the backup write, so a file error there adds a failure and fails
            ' the grade even when the print checks passed.
            logger.Warn("QE03")
            result.AddResult(False)
        End Try
        logger.Info("QE02")
        Return result.IsRight
    End Function
End Class

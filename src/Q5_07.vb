' Saves and restores a PowerPoint presentation's print settings (slide ranges, section index,
' output type) through an XML file named settingBackup.xml, and marks whether those settings print
' slides 2 and 3 as full slides. AfterProject and Mark read the active presentation's print
' options and rewrite the Exam5_Project1 element of the backup copy under the history folder.
' BeforeProject first moves any study-folder copy into that backup folder, then applies the stored
' values to the presentation. AfterClose empties the element after closing Office. Most file steps
' depend on MOS365.fomExam.ExamEnd: while it is False the backup copy is moved, read and written,
' and once True the study-folder copy is read and the Result-folder copy is deleted.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports System.IO
Imports System.Xml

Public Class Q5_07
    Inherits Q5Base
    ''' <summary>
    ''' Logger used by Mark to record its start, end and any exception.
    ''' </summary>
    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ507")

    Public Overrides Sub BeforeProject(isTask As Boolean)
        ' The view is switched before the isTask test, so it changes on every call, task or not.
        _PowerPoint.App.ActiveWindow.ViewType = PpViewType.ppViewNormal
        If isTask = True Then
            ' Desktop, then the documents folder, then the study folder: the place where a
            ' settings file may be handed in before it is moved to the backup folder.
            Dim StudyFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            Dim BackupFolder As String = Path.Combine(clsMosBase.GetHistoryFolderPath, "backup")
            Dim settingFileName As String = "settingBackup.xml"
            Dim presen As Presentation = _PowerPoint.App.ActivePresentation
            Dim FullName As String = ""

            With MOS365.fomExam
                ' The backup folder is only created while the exam has not ended; once ExamEnd is
                ' True nothing is written there.
                If .ExamEnd = False AndAlso Not Directory.Exists(BackupFolder) Then
                    Directory.CreateDirectory(BackupFolder)
                End If

                Dim settingXml As String = Path.Combine(StudyFolder, settingFileName)
                Dim settingBackup As String = Path.Combine(BackupFolder, settingFileName)

                ' Moves the study-folder file into the backup folder, replacing any older backup.
                ' Deleting the source afterwards means a later call finds nothing to move and
                ' reads the backup instead.
                If .ExamEnd = False AndAlso File.Exists(settingXml) Then
                    If File.Exists(settingBackup) Then
                        File.Delete(settingBackup)
                    End If
                    File.Copy(settingXml, settingBackup)
                    File.Delete(settingXml)
                End If


                ' After the exam ends the move above is skipped, so the study-folder copy is the
                ' one still in place and is read directly.
                If .ExamEnd = True Then
                    FullName = settingXml
                Else
                    FullName = settingBackup
                End If
            End With

            Dim settingsXmlDocument As XmlDocument = New XmlDocument()
            ' 設定情報ノード。
            Dim projectSettingNode As XmlNode = Nothing

            ' Start and End default to 1, so a "hyphen" type stored without S or E elements
            ' restores the range 1-1.
            Dim Start As Integer = 1
            Dim [End] As Integer = 1
            Dim printOptionsType As String = ""
            Dim printPage As Integer = 0
            Dim printPageArray() As String
            Dim printOptionSection As String = ""
            Dim printOutputType As Integer = 0


            ' With no file, or with an empty Exam5_Project1 element, every default below stays and
            ' nothing is applied.
            If File.Exists(FullName) Then
                ' The whole file is read as text and parsed in one step; malformed XML throws
                ' here.
                settingsXmlDocument.LoadXml(My.Computer.FileSystem.ReadAllText(FullName))


                ' A document whose top element is not root makes this chained call throw, because
                ' the first SelectSingleNode returns Nothing.
                projectSettingNode = settingsXmlDocument.SelectSingleNode("root").SelectSingleNode("Exam5_Project1")

                If Not IsNothing(projectSettingNode) Then
                    ' 設定保存。
                    For Each settingNode As XmlNode In projectSettingNode
                        ' Children are matched by LocalName; unknown names are ignored, and when a
                        ' name repeats the last occurrence wins. CInt throws on non-numeric text.
                        Select Case settingNode.LocalName
                            Case "PrintOptions5_1_7_S"
                                Start = CInt(settingNode.InnerText)
                            Case "PrintOptions5_1_7_E"
                                [End] = CInt(settingNode.InnerText)
                            Case "PrintOptions5_1_7_P"
                                printOptionsType = settingNode.InnerText
                            Case "PrintOutputType5_1_7"
                                printOutputType = CInt(settingNode.InnerText)
                            Case "PrintOptions5_1_7_PList"
                                printPageArray = (settingNode.InnerText).Split(","c)
                            Case "PrintOptions5_1_7_PSec"
                                printOptionSection = settingNode.InnerText
                        End Select
                    Next
                End If
            End If

            ' A recorded range type takes precedence: the section index is applied only when no
            ' "hyphen" or "comma" type was stored.
            If printOptionsType <> "" Then
                If printOptionsType = "hyphen" Then
                    presen.PrintOptions.RangeType = PpPrintRangeType.ppPrintSlideRange
                    ' One contiguous range, for example S=2 and E=3 adds slides 2 through 3.
                    presen.PrintOptions.Ranges.Add(Start, [End])
                ElseIf printOptionsType = "comma" Then
                    presen.PrintOptions.RangeType = PpPrintRangeType.ppPrintSlideRange

                    ' Each listed page becomes its own one-slide range, for example PList "2,3"
                    ' adds 2-2 and then 3-3.
                    For i As Integer = 1 To printPageArray.Length
                        printPage = CInt(printPageArray(i - 1))
                        presen.PrintOptions.Ranges.Add(printPage, printPage)
                    Next
                End If
            ElseIf printOptionSection <> "" Then
                ' Section mode: only the section index is set, with no slide ranges added.
                presen.PrintOptions.SectionIndex = CInt(printOptionSection)
            End If

            ' 0 means no output type was stored, so the presentation keeps its current one;
            ' otherwise the stored integer is assigned as is.
            If printOutputType <> 0 Then presen.PrintOptions.OutputType = printOutputType
        End If
    End Sub

    Public Overrides Sub AfterProject(isTask As Boolean)
        If isTask = True Then
            Dim StudyFolderPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            Dim presen As Presentation = _PowerPoint.App.ActivePresentation
            Dim rangeTypeName As String = ""
            Dim s As String = ""
            Dim s2 As String = ""

            Dim printOptionsType As String = ""
            Dim printOutputType As Integer = 0
            Dim printPage As Integer = 0
            Dim printOptionsPages As New List(Of String)
            Dim printOptionsPageList As String = ""
            Dim printOptionSection As String = ""

            ' The range type is compared by its enum name; a value with no named member prints as
            ' its digits, which is what the "0" case below matches.
            rangeTypeName = presen.PrintOptions.RangeType.ToString

            ' Stored as an integer so it can be written as text and assigned back in
            ' BeforeProject.
            printOutputType = presen.PrintOptions.OutputType


            Select Case rangeTypeName
                Case "ppPrintSlideRange"
                    ' With no ranges at all, s, s2 and the page list stay empty and no range
                    ' elements are written.
                    If presen.PrintOptions.Ranges.Count >= 1 Then
                        If presen.PrintOptions.Ranges.Count = 1 Then
                            ' A single range is kept as its two ends and written as the S and E
                            ' elements with type "hyphen".
                            s = presen.PrintOptions.Ranges(1).Start.ToString
                            s2 = presen.PrintOptions.Ranges(1).End.ToString
                            printOptionsType = "hyphen"
                        Else
                            ' Only each range's Start is kept, for example ranges 2-2 and 5-5 give
                            ' "2,5", which BeforeProject turns back into one-slide ranges.
                            For i As Integer = 1 To presen.PrintOptions.Ranges.Count
                                printOptionsPages.Add(CStr(presen.PrintOptions.Ranges(i).Start))
                            Next

                            printOptionsPageList = String.Join(",", printOptionsPages.ToArray)
                            printOptionsType = "comma"
                        End If
                    End If
                Case "0"
                    ' A section index of 0 is not recorded, so BeforeProject leaves the section
                    ' unset.
                    If presen.PrintOptions.SectionIndex <> 0 Then
                        printOptionSection = presen.PrintOptions.SectionIndex.ToString
                    End If
            End Select

            Dim settingFileName As String = "settingBackup.xml"
            Dim BackupFolder As String = Path.Combine(clsMosBase.GetHistoryFolderPath, "backup")
            Dim settingHistory As String = Path.Combine(BackupFolder, settingFileName)
            Dim settingsXmlDocument As XmlDocument = New XmlDocument()
            Dim isSaved As Boolean = False

            ' 設定情報ノード。
            Dim projectSettingNode As XmlNode = Nothing

            With MOS365.fomExam
                ' A new document is built only when no backup exists and the exam is still
                ' running; when ExamEnd is True neither branch runs and isSaved stays False.
                If Not File.Exists(settingHistory) AndAlso .ExamEnd = False Then
                    ' Written first so the declaration precedes the root element in the saved
                    ' file.
                    settingsXmlDocument.AppendChild(settingsXmlDocument.CreateProcessingInstruction("xml", "version=""1.0"" encoding=""Shift_JIS"""))

                    Dim settingsRootNode As XmlNode = settingsXmlDocument.CreateElement("root")
                    settingsXmlDocument.AppendChild(settingsRootNode)

                    ' 現在開いているProjectを保存する領域。
                    projectSettingNode = settingsXmlDocument.CreateElement("Exam5_Project1")
                    settingsRootNode.AppendChild(projectSettingNode)

                    Dim settingNode As XmlNode = Nothing
                    Dim valueText As XmlText = Nothing


                    ' Each element is added only when its value is non-empty, so BeforeProject's
                    ' defaults apply to anything missing.
                    If s <> "" Then
                        settingNode = settingsXmlDocument.CreateElement("PrintOptions5_1_7_S")
                        valueText = settingsXmlDocument.CreateTextNode(s)
                        projectSettingNode.AppendChild(settingNode)
                        settingNode.AppendChild(valueText)
                    End If

                    If s2 <> "" Then
                        settingNode = settingsXmlDocument.CreateElement("PrintOptions5_1_7_E")
                        valueText = settingsXmlDocument.CreateTextNode(s2)
                        projectSettingNode.AppendChild(settingNode)
                        settingNode.AppendChild(valueText)
                    End If


                    If printOptionsType <> "" Then
                        settingNode = settingsXmlDocument.CreateElement("PrintOptions5_1_7_P")
                        valueText = settingsXmlDocument.CreateTextNode(printOptionsType)
                        projectSettingNode.AppendChild(settingNode)
                        settingNode.AppendChild(valueText)
                    End If


                    ' OutputType 0 is not written. BeforeProject then leaves the output type as it
                    ' is.
                    If printOutputType <> 0 Then
                        settingNode = settingsXmlDocument.CreateElement("PrintOutputType5_1_7")
                        valueText = settingsXmlDocument.CreateTextNode(CStr(printOutputType))
                        projectSettingNode.AppendChild(settingNode)
                        settingNode.AppendChild(valueText)
                    End If


                    If printOptionsPageList <> "" Then
                        settingNode = settingsXmlDocument.CreateElement("PrintOptions5_1_7_PList")
                        valueText = settingsXmlDocument.CreateTextNode(printOptionsPageList)
                        projectSettingNode.AppendChild(settingNode)
                        settingNode.AppendChild(valueText)
                    End If

                    If printOptionSection <> "" Then
                        settingNode = settingsXmlDocument.CreateElement("PrintOptions5_1_7_PSec")
                        valueText = settingsXmlDocument.CreateTextNode(printOptionSection)
                        projectSettingNode.AppendChild(settingNode)
                        settingNode.AppendChild(valueText)
                    End If
                    isSaved = True
                ' An existing backup is updated in place, keeping any other elements under root.
                ElseIf .ExamEnd = False Then
                    settingsXmlDocument.LoadXml(My.Computer.FileSystem.ReadAllText(settingHistory))

                    Dim settingsRootNode As XmlNode = settingsXmlDocument.SelectSingleNode("root")

                    projectSettingNode = settingsRootNode.SelectSingleNode("Exam5_Project1")

                    Dim allProjectNodes As XmlNodeList = settingsRootNode.ChildNodes

                    ' 現在開いているProjectを保存する領域。
                    Dim settingNode As XmlNode = Nothing
                    Dim valueText As XmlText = Nothing

                    If Not IsNothing(projectSettingNode) Then
                        ' 既存の設定をいったん空にしてから書き直す。
                        projectSettingNode.RemoveAll()
                        ' The emptied element is saved at once, so if a later step throws the file
                        ' holds an empty project rather than old values.
                        settingsXmlDocument.Save(settingHistory)


                        ' AppendChild on a node already in the tree moves it, so the element ends
                        ' up as the last child of root.
                        settingsRootNode.AppendChild(projectSettingNode)
                    Else
                        ' Root is already the document element; appending it again moves it rather
                        ' than adding a copy.
                        settingsXmlDocument.AppendChild(settingsRootNode)

                        projectSettingNode = settingsXmlDocument.CreateElement("Exam5_Project1")
                        settingsRootNode.AppendChild(projectSettingNode)
                    End If

                    ' This save still has an empty project element; the values added below reach
                    ' the file in the save after the branch.
                    settingsXmlDocument.Save(settingHistory)

                    If s <> "" Then
                        settingNode = settingsXmlDocument.CreateElement("PrintOptions5_1_7_S")
                        valueText = settingsXmlDocument.CreateTextNode(s)
                        projectSettingNode.AppendChild(settingNode)
                        settingNode.AppendChild(valueText)
                    End If

                    If s2 <> "" Then
                        settingNode = settingsXmlDocument.CreateElement("PrintOptions5_1_7_E")
                        valueText = settingsXmlDocument.CreateTextNode(s2)
                        projectSettingNode.AppendChild(settingNode)
                        settingNode.AppendChild(valueText)
                    End If


                    If printOptionsType <> "" Then
                        settingNode = settingsXmlDocument.CreateElement("PrintOptions5_1_7_P")
                        valueText = settingsXmlDocument.CreateTextNode(printOptionsType)
                        projectSettingNode.AppendChild(settingNode)
                        settingNode.AppendChild(valueText)
                    End If


                    If printOutputType <> 0 Then
                        settingNode = settingsXmlDocument.CreateElement("PrintOutputType5_1_7")
                        valueText = settingsXmlDocument.CreateTextNode(CStr(printOutputType))
                        projectSettingNode.AppendChild(settingNode)
                        settingNode.AppendChild(valueText)
                    End If

                    If printOptionsPageList <> "" Then
                        settingNode = settingsXmlDocument.CreateElement("PrintOptions5_1_7_PList")
                        valueText = settingsXmlDocument.CreateTextNode(printOptionsPageList)
                        projectSettingNode.AppendChild(settingNode)
                        settingNode.AppendChild(valueText)
                    End If

                    If printOptionSection <> "" Then
                        settingNode = settingsXmlDocument.CreateElement("PrintOptions5_1_7_PSec")
                        valueText = settingsXmlDocument.CreateTextNode(printOptionSection)
                        projectSettingNode.AppendChild(settingNode)
                        settingNode.AppendChild(valueText)
                    End If
                    isSaved = True

                End If

                ' The folder is created here too, because the new-file branch can run without
                ' BeforeProject having made it.
                If isSaved Then
                    If Not Directory.Exists(BackupFolder) Then
                        Directory.CreateDirectory(BackupFolder)
                    End If

                    settingsXmlDocument.Save(settingHistory)
                End If

                ' The Result folder sits beside the study folder under the same documents folder.
                Dim resultFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, "Result")
                Dim resultXml As String = Path.Combine(resultFolder, "settingBackup.xml")

                ' Only after the exam ends is the Result copy removed; while it is running the
                ' file is left alone.
                If .ExamEnd = True AndAlso File.Exists(resultXml) Then
                    File.Delete(resultXml)
                End If
            End With
        End If
    End Sub

    Public Overrides Sub AfterClose()
        Dim StudyFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
        ' Office is closed first, before the backup file is rewritten.
        _App.CloseOffice(False)

        Dim BackupFolder As String = Path.Combine(clsMosBase.GetHistoryFolderPath, "backup")
        Dim settingFileName As String = "settingBackup.xml"
        Dim settingXml As String = Path.Combine(BackupFolder, settingFileName)
        Dim settingsXmlDocument As XmlDocument = New XmlDocument()
        Dim projectSettingNode As XmlNode = Nothing

        ' Without a backup file there is nothing to clear. A file without a root element makes the
        ' line after the read throw.
        If IO.File.Exists(settingXml) Then
            settingsXmlDocument.LoadXml(My.Computer.FileSystem.ReadAllText(settingXml))

            projectSettingNode = settingsXmlDocument.SelectSingleNode("root").SelectSingleNode("Exam5_Project1")

            ' The element is emptied but kept, so a later BeforeProject finds no values and falls back
            ' to its defaults: no range, section or output type applied.
            If Not IsNothing(projectSettingNode) Then
                ' Projectを削除した場合は、プロジェクト設定を削除する。
                projectSettingNode.RemoveAll()
                settingsXmlDocument.Save(settingXml)
            End If
        End If
        ' The base routine runs last, after the backup has been cleared.
        MyBase.AfterClose()
    End Sub

    ''' <summary>
    ''' Adds two results. The first checks whether slides 2 and 3 are the print range, as one range,
    ''' two one-slide ranges, or section 2 with RangeType 0. The second checks whether OutputType is
    ''' ppPrintOutputSlides.
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        ' Collects the results; Mark adds one for the range check, one for the output type, and
        ' one more False if anything throws.
        Dim res As New clsResult

        logger.Info("QE01")

        ' An exception anywhere below, even in the backup-writing part after both results were
        ' added, adds a False result instead of escaping.
        Try
            Dim presen As Presentation = _PowerPoint.App.ActivePresentation

            If presen.PrintOptions.RangeType = PpPrintRangeType.ppPrintSlideRange Then
                Select Case presen.PrintOptions.Ranges.Count
                    Case 1
                        ' AndAlso binds tighter than OrElse, so this reads as (2 and 3) or (3 and
                        ' 2). A range 2-3 passes and 2-2 fails.
                        If presen.PrintOptions.Ranges(1).Start.ToString = "2" AndAlso presen.PrintOptions.Ranges(1).End.ToString = "3" OrElse
                            presen.PrintOptions.Ranges(1).Start.ToString = "3" AndAlso presen.PrintOptions.Ranges(1).End.ToString = "2" Then
                            res.AddResult(True)
                        Else
                            res.AddResult(False)
                        End If
                    Case 2, 3
                        ' Exactly two ranges are required, 2-2 then 3-3 or 3-3 then 2-2.
                        If presen.PrintOptions.Ranges.Count = 2 AndAlso (
                           presen.PrintOptions.Ranges(1).Start.ToString = "2" AndAlso presen.PrintOptions.Ranges(1).End.ToString = "2" AndAlso
                           presen.PrintOptions.Ranges(2).Start.ToString = "3" AndAlso presen.PrintOptions.Ranges(2).End.ToString = "3" OrElse
                           presen.PrintOptions.Ranges(1).Start.ToString = "3" AndAlso presen.PrintOptions.Ranges(1).End.ToString = "3" AndAlso
                           presen.PrintOptions.Ranges(2).Start.ToString = "2" AndAlso presen.PrintOptions.Ranges(2).End.ToString = "2") Then
                            res.AddResult(True)
                        Else
                            res.AddResult(False)
                        End If
                    Case Else
                        res.AddResult(False)
                End Select
            ElseIf presen.PrintOptions.SectionIndex = 2 AndAlso presen.PrintOptions.RangeType = 0 Then
                res.AddResult(True)
            Else
                res.AddResult(False)
            End If
            ' This is a second, separate result. ppPrintOutputSlides prints each slide as a full
            ' page.
            res.AddResult(presen.PrintOptions.OutputType = PpPrintOutputType.ppPrintOutputSlides)

            ' From here Mark records the same settings as AfterProject into the same file, so the
            ' backup reflects the state at marking time.
            Dim sRangeType As String = ""
            Dim s1 As String = ""
            Dim s2 As String = ""

            Dim s3 As String = ""
            Dim outputType As Integer = 0
            Dim sPList As String = ""
            Dim sPAll As New List(Of String)
            Dim sPSec As String = ""

            ' Same capture as in AfterProject: one range gives s1, s2 and "hyphen", several give a
            ' comma list of starts and "comma", and the unnamed "0" type gives the section index.
            sRangeType = presen.PrintOptions.RangeType.ToString

            outputType = presen.PrintOptions.OutputType


            If sRangeType = "ppPrintSlideRange" Then
                If presen.PrintOptions.Ranges.Count >= 1 Then
                    If presen.PrintOptions.Ranges.Count = 1 Then
                        s1 = presen.PrintOptions.Ranges(1).Start.ToString
                        s2 = presen.PrintOptions.Ranges(1).End.ToString
                        s3 = "hyphen"
                    Else
                        For i As Integer = 1 To presen.PrintOptions.Ranges.Count
                            sPAll.Add(CStr(presen.PrintOptions.Ranges(i).Start))
                        Next

                        sPList = String.Join(",", sPAll.ToArray)
                        s3 = "comma"
                    End If
                End If
            ElseIf sRangeType = "0" Then
                If presen.PrintOptions.SectionIndex <> 0 Then
                    sPSec = presen.PrintOptions.SectionIndex.ToString
                End If
            End If

            Dim sName As String = "settingBackup.xml"
            Dim sFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            Dim sBackupFolder As String = Path.Combine(clsMosBase.GetHistoryFolderPath, "backup")
            Dim sHPath As String = Path.Combine(sBackupFolder, sName)
            Dim xmlDoc As XmlDocument = New XmlDocument()
            Dim bSave As Boolean = False

            ' 設定情報ノード。
            Dim NodeProject As XmlNode = Nothing

            With MOS365.fomExam
                ' Same rule as AfterProject: a new file only while the exam is running and no
                ' backup exists, otherwise the existing file is updated.
                If Not File.Exists(sHPath) AndAlso .ExamEnd = False Then
                    xmlDoc.AppendChild(xmlDoc.CreateProcessingInstruction("xml", "version=""1.0"" encoding=""Shift_JIS"""))

                    Dim NodeRoot As XmlNode = xmlDoc.CreateElement("root")
                    xmlDoc.AppendChild(NodeRoot)

                    ' 現在開いているProjectを保存する領域。
                    NodeProject = xmlDoc.CreateElement("Exam5_Project1")
                    NodeRoot.AppendChild(NodeProject)

                    Dim childNode As XmlNode = Nothing
                    Dim valueText As XmlText = Nothing

                    If s1 <> "" Then
                        childNode = xmlDoc.CreateElement("PrintOptions5_1_7_S")
                        valueText = xmlDoc.CreateTextNode(s1)
                        NodeProject.AppendChild(childNode)
                        childNode.AppendChild(valueText)
                    End If

                    If s2 <> "" Then
                        childNode = xmlDoc.CreateElement("PrintOptions5_1_7_E")
                        valueText = xmlDoc.CreateTextNode(s2)
                        NodeProject.AppendChild(childNode)
                        childNode.AppendChild(valueText)
                    End If

                    If s3 <> "" Then
                        childNode = xmlDoc.CreateElement("PrintOptions5_1_7_P")
                        valueText = xmlDoc.CreateTextNode(s3)
                        NodeProject.AppendChild(childNode)
                        childNode.AppendChild(valueText)
                    End If

                    If outputType <> 0 Then
                        childNode = xmlDoc.CreateElement("PrintOutputType5_1_7")
                        valueText = xmlDoc.CreateTextNode(CStr(outputType))
                        NodeProject.AppendChild(childNode)
                        childNode.AppendChild(valueText)
                    End If

                    If sPList <> "" Then
                        childNode = xmlDoc.CreateElement("PrintOptions5_1_7_PList")
                        valueText = xmlDoc.CreateTextNode(sPList)
                        NodeProject.AppendChild(childNode)
                        childNode.AppendChild(valueText)
                    End If

                    If sPSec <> "" Then
                        childNode = xmlDoc.CreateElement("PrintOptions5_1_7_PSec")
                        valueText = xmlDoc.CreateTextNode(sPSec)
                        NodeProject.AppendChild(childNode)
                        childNode.AppendChild(valueText)
                    End If
                    bSave = True

                ElseIf .ExamEnd = False Then
                    xmlDoc.LoadXml(My.Computer.FileSystem.ReadAllText(sHPath))

                    Dim NodeRoot As XmlNode = xmlDoc.SelectSingleNode("root")

                    NodeProject = NodeRoot.SelectSingleNode("Exam5_Project1")

                    Dim allProjectNodes As XmlNodeList = NodeRoot.ChildNodes

                    ' 現在開いているProjectを保存する領域。
                    Dim childNode As XmlNode = Nothing
                    Dim valueText As XmlText = Nothing

                    If Not IsNothing(NodeProject) Then
                        ' 既存の設定をいったん空にしてから書き直す。
                        NodeProject.RemoveAll()
                        ' The emptied project element is written out before the new values are
                        ' added, as in AfterProject.
                        xmlDoc.Save(sHPath)

                        ' Moves the existing element to the end of root instead of duplicating it.
                        NodeRoot.AppendChild(NodeProject)
                    Else
                        xmlDoc.AppendChild(NodeRoot)

                        NodeProject = xmlDoc.CreateElement("Exam5_Project1")
                        NodeRoot.AppendChild(NodeProject)
                    End If
                    ' The values appended below reach the file only with the save after this
                    ' branch.
                    xmlDoc.Save(sHPath)

                    If s1 <> "" Then
                        childNode = xmlDoc.CreateElement("PrintOptions5_1_7_S")
                        valueText = xmlDoc.CreateTextNode(s1)
                        NodeProject.AppendChild(childNode)
                        childNode.AppendChild(valueText)
                    End If

                    If s2 <> "" Then
                        childNode = xmlDoc.CreateElement("PrintOptions5_1_7_E")
                        valueText = xmlDoc.CreateTextNode(s2)
                        NodeProject.AppendChild(childNode)
                        childNode.AppendChild(valueText)
                    End If

                    If s3 <> "" Then
                        childNode = xmlDoc.CreateElement("PrintOptions5_1_7_P")
                        valueText = xmlDoc.CreateTextNode(s3)
                        NodeProject.AppendChild(childNode)
                        childNode.AppendChild(valueText)
                    End If

                    If outputType <> 0 Then
                        childNode = xmlDoc.CreateElement("PrintOutputType5_1_7")
                        valueText = xmlDoc.CreateTextNode(CStr(outputType))
                        NodeProject.AppendChild(childNode)
                        childNode.AppendChild(valueText)
                    End If

                    If sPList <> "" Then
                        childNode = xmlDoc.CreateElement("PrintOptions5_1_7_PList")
                        valueText = xmlDoc.CreateTextNode(sPList)
                        NodeProject.AppendChild(childNode)
                        childNode.AppendChild(valueText)
                    End If

                    If sPSec <> "" Then
                        childNode = xmlDoc.CreateElement("PrintOptions5_1_7_PSec")
                        valueText = xmlDoc.CreateTextNode(sPSec)
                        NodeProject.AppendChild(childNode)
                        childNode.AppendChild(valueText)
                    End If
                    bSave = True
                End If

                If bSave Then
                    ' Created here as well, since marking can run before BeforeProject has made
                    ' the folder.
                    If Not Directory.Exists(sBackupFolder) Then
                        Directory.CreateDirectory(sBackupFolder)
                    End If

                    xmlDoc.Save(sHPath)
                End If

            End With

        Catch ex As Exception
            ' Logged at warning level; the exception object itself is not written.
            logger.Warn("QE03")

            ' Marks the question wrong when the options could not be read or the file could not be
            ' written.
            res.AddResult(False)
        End Try

        logger.Info("QE02")

        ' The outcome is taken from the collected results, including any False added by the catch.
        Return res.IsRight
    End Function

End Class

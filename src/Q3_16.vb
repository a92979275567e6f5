' Carries the PowerPoint print settings of the active presentation (copies, range type, slide
' ranges, section index and output type) from one task session to the next through an XML file
' named settingBackup.xml, and grades those settings. AfterProject and Mark read PrintOptions and
' write the values as child elements of root/Exam3_Project3 in the history backup folder,
' rebuilding that element on each write. BeforeProject later reads the file back and reapplies the
' values. While the exam has not ended, BeforeProject first moves a copy found in the study folder
' into the backup folder and restores from the backup; once ExamEnd is True it reads the
' study-folder copy instead, and AfterProject and Mark write nothing. AfterClose empties the saved
' element in three review modes for QuestNo 12 to 16, so a following BeforeProject finds nothing
' to restore.
Imports System.Collections.Generic
Imports System.IO
Imports System.Xml
Imports log4net
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint
Imports System.Runtime.InteropServices

Public Class Q3_16
    Inherits Q3Base
    ''' <summary>
    ''' Logger used only by Mark, for its entry, exit and exception entries.
    ''' </summary>
    Private logger As ILog = LogManager.GetLogger("LQ316")

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Runs only for a task and restores print settings saved earlier. The study-folder file is
    ''' moved into the backup folder before the source path is chosen, so while the exam runs the
    ''' restore always reads the backup copy.
    ''' </summary>
    Public Overrides Sub BeforeProject(isTask As Boolean)
        'タスク前に実施する事があればここに記載する
        If isTask Then
            Dim ppt = _PowerPoint
            ' Puts the active window into normal view before any PrintOptions value is changed.
            ppt.App.ActiveWindow.ViewType = PpViewType.ppViewNormal
            ' Study folder on the desktop; once the exam has ended the settings file is read from
            ' here rather than from the backup folder.
            Dim displayFolderPath As String = System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            ' Same backup folder that AfterProject and Mark write to, so what they saved is what
            ' this method restores.
            Dim settingpath As String = System.IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
            Dim settingFileName As String = "settingBackup.xml"

            Dim presentation As Presentation = ppt.App.ActivePresentation
            Dim restoreFilePath As String = ""

            Dim frmExam As fomExam = fomExam

            ' The backup folder is created only while the exam runs.
            If frmExam.ExamEnd = False Then
                If Directory.Exists(settingpath) = False Then
                    Directory.CreateDirectory(settingpath)
                End If
            End If

            Dim displaySettingPath As String = System.IO.Path.Combine(displayFolderPath, settingFileName)
            Dim backupSettingPath As String = System.IO.Path.Combine(settingpath, settingFileName)
            If frmExam.ExamEnd = False Then
                If System.IO.File.Exists(displaySettingPath) Then
                    ' File.Copy without an overwrite flag throws when the target exists, so an
                    ' older backup is deleted first; deleting the source afterwards turns the copy
                    ' into a move, leaving the backup folder with the only copy.
                    If System.IO.File.Exists(backupSettingPath) Then
                        System.IO.File.Delete(backupSettingPath)
                    End If
                    System.IO.File.Copy(displaySettingPath, backupSettingPath)
                    System.IO.File.Delete(displaySettingPath)
                End If
            End If

            ' Chooses the file to restore from: the study-folder copy once ExamEnd is True,
            ' otherwise the backup copy refreshed above.
            If frmExam.ExamEnd = True Then
                restoreFilePath = displaySettingPath
            Else
                restoreFilePath = backupSettingPath
            End If

            Dim xmlSettingDoc As New System.Xml.XmlDocument
            Dim readSettingRoot As XmlNode = Nothing
            Dim readSettingRootPPMode As XmlNode = Nothing
            ' These defaults mean leave unchanged: an empty range tag and an empty section skip
            ' the range step, and 0 copies or 0 output type skip those settings, so a missing file
            ' or an emptied element applies nothing.
            Dim p1_3_printKind As String = ""
            Dim p1_3_numberOfCopy As Integer = 0
            ' Start and end default to 1 and are used only when a hyphen range was saved.
            Dim p1_3_startIndex As Integer = 1
            Dim p1_3_endIndex As Integer = 1
            Dim p1_3_customRange As String = ""
            Dim p1_3_printSingleSlide() As String = Nothing
            Dim p1_3_printSlideNumber As Integer = 0
            Dim p1_3_printSectionSlide As String = ""
            Dim p1_3_printOutputType As Integer = 0

            ' Each child of Exam3_Project3 is matched by local name to one variable and unknown
            ' names are ignored; a numeric element whose text is not a whole number makes CType
            ' throw.
            If File.Exists(restoreFilePath) = True Then
                xmlSettingDoc.LoadXml(My.Computer.FileSystem.ReadAllText(restoreFilePath))
                readSettingRoot = xmlSettingDoc.SelectSingleNode("root")
                readSettingRootPPMode = readSettingRoot.SelectSingleNode("Exam3_Project3")
                If Not IsNothing(readSettingRootPPMode) Then
                    For Each readSettingRootPPAttr As XmlNode In readSettingRootPPMode
                        Select Case readSettingRootPPAttr.LocalName
                            Case "PrintCopy3_3_5"
                                p1_3_numberOfCopy = CType(readSettingRootPPAttr.InnerText, Integer)
                            Case "PrintOptions3_3_5"
                                p1_3_printKind = readSettingRootPPAttr.InnerText
                            Case "PrintOptions3_3_5_S"
                                p1_3_startIndex = CType(readSettingRootPPAttr.InnerText, Integer)
                            Case "PrintOptions3_3_5_E"
                                p1_3_endIndex = CType(readSettingRootPPAttr.InnerText, Integer)
                            Case "PrintOptions3_3_5_P"
                                p1_3_customRange = readSettingRootPPAttr.InnerText
                            Case "PrintOptions3_3_5_PList"
                                ' The list is split on commas, so "2,5,7" yields the strings "2",
                                ' "5" and "7".
                                p1_3_printSingleSlide = readSettingRootPPAttr.InnerText.Split(","c)
                            Case "PrintOptions3_3_5_PSec"
                                p1_3_printSectionSlide = readSettingRootPPAttr.InnerText
                            Case "PrintOutputType3_3_5"
                                p1_3_printOutputType = CType(readSettingRootPPAttr.InnerText, Integer)
                        End Select
                    Next
                End If
            End If
            ' Slide ranges are reapplied only when a PrintOptions3_3_5_P entry exists; otherwise a
            ' saved section index (PSec) is applied. Only "hyphen" and "comma" are handled, so a
            ' "slideselect" entry changes nothing.
            If Not p1_3_customRange = "" Then
                ' Ranges are reapplied only when the saved range type text was ppPrintSlideRange.
                If p1_3_printKind = "ppPrintSlideRange" Then
                    If p1_3_customRange = "hyphen" Then
                        presentation.PrintOptions.RangeType = PpPrintRangeType.ppPrintSlideRange
                        ' A saved single range is restored as one range; for example S = 3 and E =
                        ' 6 gives Ranges.Add(3, 6).
                        presentation.PrintOptions.Ranges.Add(p1_3_startIndex, p1_3_endIndex)
                    ElseIf p1_3_customRange = "comma" Then
                        presentation.PrintOptions.RangeType = PpPrintRangeType.ppPrintSlideRange
                        ' Each listed slide becomes a one-slide range: "2,5" gives Add(2, 2) and
                        ' then Add(5, 5), matching the way the capture code kept only the start of
                        ' each range.
                        For i As Integer = 1 To p1_3_printSingleSlide.Length
                            p1_3_printSlideNumber = CInt(p1_3_printSingleSlide(i - 1))
                            presentation.PrintOptions.Ranges.Add(p1_3_printSlideNumber, p1_3_printSlideNumber)
                        Next
                    End If
                End If
            ElseIf Not p1_3_printSectionSlide = "" Then

                ' The saved section index text is turned back into an integer.
                presentation.PrintOptions.sectionIndex = CInt(p1_3_printSectionSlide)
            End If

            ' The output type was stored as the integer value of the enum, so it is cast back to
            ' PpPrintOutputType here.
            If Not p1_3_printOutputType = 0 Then
                presentation.PrintOptions.OutputType = CType(p1_3_printOutputType, PpPrintOutputType)
            End If

            ' Copies are restored only when a nonzero count was saved.
            If Not p1_3_numberOfCopy = 0 Then
                presentation.PrintOptions.NumberOfCopies = p1_3_numberOfCopy
            End If
        End If
    End Sub
    ''' <summary>
    ''' Calls the base first. Then, for a task, it captures the current print settings and, while
    ''' the exam runs, rewrites the backup file with them; after the exam has ended it deletes the
    ''' settings file in the Result folder.
    ''' </summary>
    Public Overrides Sub AfterProject(isTask As Boolean)
        'タスク後に実施する事があればここに記載する
        MyBase.AfterProject(isTask)
        If isTask Then
            Dim ppApp As Microsoft.Office.Interop.PowerPoint._Application = _PowerPoint.App
            Dim activePresentation As Microsoft.Office.Interop.PowerPoint.Presentation = ppApp.ActivePresentation
            Dim p1_3_numberOfCopy As Integer = 0
            Dim p1_3_printKind As String = ""
            Dim p1_3_startIndex As String = ""
            Dim p1_3_endIndex As String = ""
            Dim p1_3_customRange As String = ""
            Dim p1_3_printSingleSlide As String = ""
            ' Shared buffer for the comma list of range starts and for the list of selected slide
            ' numbers; only one of the two branches below fills it.
            Dim p1_3_printSingleSlideList As New List(Of String)
            Dim p1_3_printSectionSlide As String = ""
            Dim p1_3_printOutputType As Integer = 0

            ' 設定を取得する
            ' 【出力形式】
            p1_3_printOutputType = activePresentation.PrintOptions.OutputType
            ' 【部数】
            p1_3_printKind = activePresentation.PrintOptions.RangeType.ToString()
            ' For a selection the copy count stays 0, so no PrintCopy3_3_5 element is written and
            ' BeforeProject leaves the copy count as it is.
            If Not (p1_3_printKind = "ppPrintSelection") Then
                p1_3_numberOfCopy = activePresentation.PrintOptions.NumberOfCopies
            End If
            ' 【印刷範囲】
            'スライド範囲指定の場合
            If p1_3_printKind = "ppPrintSlideRange" Then
                ' With no ranges, only the range type is recorded. With several ranges only each
                ' Start is kept: ranges 2-2 and 5-5 are stored as "2,5", and a range 3-6 among
                ' others would be stored as just 3.
                If activePresentation.PrintOptions.Ranges.Count >= 1 Then
                    ' 範囲の指定が1つしか設定されないまたはネストの場合
                    If activePresentation.PrintOptions.Ranges.Count = 1 Then
                        ' ハイフンで区切る方式の場合、2つまでの指定を取得できる
                        p1_3_startIndex = activePresentation.PrintOptions.Ranges(1).Start.ToString()
                        p1_3_endIndex = activePresentation.PrintOptions.Ranges(1).End.ToString()
                        p1_3_customRange = "hyphen"
                    Else
                        ' カスタム出力を取得する
                        For iRange As Integer = 1 To activePresentation.PrintOptions.Ranges.Count
                            p1_3_printSingleSlideList.Add(activePresentation.PrintOptions.Ranges(iRange).Start)
                        Next
                        ' Slide numbers are joined with commas, so starts 2, 5 and 7 give "2,5,7",
                        ' the form BeforeProject splits again.
                        p1_3_printSingleSlide = String.Join(",", p1_3_printSingleSlideList.ToArray())
                        p1_3_customRange = "comma"
                    End If
                End If
            ElseIf p1_3_printKind = "ppPrintSelection" Then
                ' For a selection, the numbers of the selected slides are recorded in selection
                ' order and tagged "slideselect".
                For i As Integer = 1 To ppApp.ActiveWindow.Selection.SlideRange.Count
                    p1_3_printSingleSlideList.Add(ppApp.ActiveWindow.Selection.SlideRange(i).SlideNumber)
                Next
                p1_3_printSingleSlide = String.Join(",", p1_3_printSingleSlideList.ToArray())
                p1_3_customRange = "slideselect"
            ElseIf p1_3_printKind = "0" Then
                If (Not activePresentation.PrintOptions.sectionIndex = 0) Then
                    p1_3_printSectionSlide = activePresentation.PrintOptions.sectionIndex.ToString()
                End If
            End If
            Dim settingFileName As String = "settingBackup.xml"
            Dim settingDisplayFolderPath As String = System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            Dim settingpath As String = System.IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
            ' Same backup path that BeforeProject restores from.
            Dim settingXmlPath As String = System.IO.Path.Combine(settingpath, settingFileName)

            Dim settingDoc As New XmlDocument
            Dim readSettingRoot As XmlNode = Nothing
            Dim readSettingRootPPMode As XmlNode = Nothing
            Dim settingDocRewrite As Boolean = False

            Dim frmExam As fomExam = fomExam

            ' No backup file yet and the exam still running: a new document is built with a
            ' Shift_JIS declaration, root and Exam3_Project3, plus one element per value that is
            ' nonempty or nonzero. It is always saved below, even when no value element was added.
            If File.Exists(settingXmlPath) = False AndAlso frmExam.ExamEnd = False Then
                settingDoc.AppendChild(settingDoc.CreateProcessingInstruction("xml", "version=""1.0"" encoding=""Shift_JIS"""))
                readSettingRoot = settingDoc.CreateElement("root")
                settingDoc.AppendChild(readSettingRoot)
                Dim element As XmlNode = Nothing
                Dim settingText As XmlText = Nothing

                readSettingRootPPMode = settingDoc.CreateElement("Exam3_Project3")
                readSettingRoot.AppendChild(readSettingRootPPMode)

                If Not p1_3_numberOfCopy = 0 Then
                    element = settingDoc.CreateElement("PrintCopy3_3_5")
                    ' The Integer is converted to its text, so 3 becomes "3".
                    settingText = settingDoc.CreateTextNode(p1_3_numberOfCopy)
                    readSettingRootPPMode.AppendChild(element)
                    element.AppendChild(settingText)
                End If
                ' The range type is saved as the enum member name, such as "ppPrintSlideRange",
                ' which BeforeProject compares as a string.
                If Not p1_3_printKind = "" Then
                    element = settingDoc.CreateElement("PrintOptions3_3_5")
                    settingText = settingDoc.CreateTextNode(p1_3_printKind)
                    readSettingRootPPMode.AppendChild(element)
                    element.AppendChild(settingText)
                End If
                If Not p1_3_startIndex = "" Then
                    element = settingDoc.CreateElement("PrintOptions3_3_5_S")
                    settingText = settingDoc.CreateTextNode(p1_3_startIndex)
                    readSettingRootPPMode.AppendChild(element)
                    element.AppendChild(settingText)
                End If
                If Not p1_3_endIndex = "" Then
                    element = settingDoc.CreateElement("PrintOptions3_3_5_E")
                    settingText = settingDoc.CreateTextNode(p1_3_endIndex)
                    readSettingRootPPMode.AppendChild(element)
                    element.AppendChild(settingText)
                End If
                If Not p1_3_customRange = "" Then
                    element = settingDoc.CreateElement("PrintOptions3_3_5_P")
                    settingText = settingDoc.CreateTextNode(p1_3_customRange)
                    readSettingRootPPMode.AppendChild(element)
                    element.AppendChild(settingText)
                End If
                If Not p1_3_printSingleSlide = "" Then
                    element = settingDoc.CreateElement("PrintOptions3_3_5_PList")
                    settingText = settingDoc.CreateTextNode(p1_3_printSingleSlide)
                    readSettingRootPPMode.AppendChild(element)
                    element.AppendChild(settingText)
                End If
                If Not p1_3_printSectionSlide = "" Then
                    element = settingDoc.CreateElement("PrintOptions3_3_5_PSec")
                    settingText = settingDoc.CreateTextNode(p1_3_printSectionSlide)
                    readSettingRootPPMode.AppendChild(element)
                    element.AppendChild(settingText)
                End If
                If Not p1_3_printOutputType = 0 Then
                    element = settingDoc.CreateElement("PrintOutputType3_3_5")
                    ' The output type is saved as the integer text of the enum value.
                    settingText = settingDoc.CreateTextNode(p1_3_printOutputType)
                    readSettingRootPPMode.AppendChild(element)
                    element.AppendChild(settingText)
                End If
                settingDocRewrite = True

            ElseIf frmExam.ExamEnd = False Then
                settingDoc.LoadXml(My.Computer.FileSystem.ReadAllText(settingXmlPath))
                readSettingRoot = settingDoc.SelectSingleNode("root")
                readSettingRootPPMode = readSettingRoot.SelectSingleNode("Exam3_Project3")
                Dim nodes As XmlNodeList = readSettingRoot.ChildNodes
                Dim element As XmlNode = Nothing
                Dim settingText As XmlText = Nothing
                If Not IsNothing(readSettingRootPPMode) Then
                    ' RemoveAll drops all children and attributes. Saving right away, and again
                    ' below, persists the emptied element even when none of the checks that follow
                    ' adds a value, so values from an earlier session are not restored later.
                    readSettingRootPPMode.RemoveAll()
                    settingDoc.Save(settingXmlPath)
                    ' AppendChild on a node already under root moves it to the end of root instead
                    ' of adding a second copy.
                    readSettingRoot.AppendChild(readSettingRootPPMode)
                Else
                    ' The file has a root but no Exam3_Project3, so a fresh element is created
                    ' under root.
                    settingDoc.AppendChild(readSettingRoot)
                    readSettingRootPPMode = settingDoc.CreateElement("Exam3_Project3")
                    readSettingRoot.AppendChild(readSettingRootPPMode)
                End If

                settingDoc.Save(settingXmlPath)

                If Not p1_3_numberOfCopy = 0 Then
                    element = settingDoc.CreateElement("PrintCopy3_3_5")
                    settingText = settingDoc.CreateTextNode(p1_3_numberOfCopy)
                    readSettingRootPPMode.AppendChild(element)
                    element.AppendChild(settingText)
                    settingDocRewrite = True
                End If
                If Not p1_3_printKind = "" Then
                    element = settingDoc.CreateElement("PrintOptions3_3_5")
                    settingText = settingDoc.CreateTextNode(p1_3_printKind)
                    readSettingRootPPMode.AppendChild(element)
                    element.AppendChild(settingText)
                    settingDocRewrite = True
                End If
                If Not p1_3_startIndex = "" Then
                    element = settingDoc.CreateElement("PrintOptions3_3_5_S")
                    settingText = settingDoc.CreateTextNode(p1_3_startIndex)
                    readSettingRootPPMode.AppendChild(element)
                    element.AppendChild(settingText)
                    settingDocRewrite = True
                End If
                If Not p1_3_endIndex = "" Then
                    element = settingDoc.CreateElement("PrintOptions3_3_5_E")
                    settingText = settingDoc.CreateTextNode(p1_3_endIndex)
                    readSettingRootPPMode.AppendChild(element)
                    element.AppendChild(settingText)
                    settingDocRewrite = True
                End If
                If Not p1_3_customRange = "" Then
                    element = settingDoc.CreateElement("PrintOptions3_3_5_P")
                    settingText = settingDoc.CreateTextNode(p1_3_customRange)
                    readSettingRootPPMode.AppendChild(element)
                    element.AppendChild(settingText)
                    settingDocRewrite = True
                End If
                If Not p1_3_printSingleSlide = "" Then
                    element = settingDoc.CreateElement("PrintOptions3_3_5_PList")
                    settingText = settingDoc.CreateTextNode(p1_3_printSingleSlide)
                    readSettingRootPPMode.AppendChild(element)
                    element.AppendChild(settingText)
                    settingDocRewrite = True
                End If
                If Not p1_3_printSectionSlide = "" Then
                    element = settingDoc.CreateElement("PrintOptions3_3_5_PSec")
                    settingText = settingDoc.CreateTextNode(p1_3_printSectionSlide)
                    readSettingRootPPMode.AppendChild(element)
                    element.AppendChild(settingText)
                    settingDocRewrite = True
                End If
                If Not p1_3_printOutputType = 0 Then
                    element = settingDoc.CreateElement("PrintOutputType3_3_5")
                    settingText = settingDoc.CreateTextNode(p1_3_printOutputType)
                    readSettingRootPPMode.AppendChild(element)
                    element.AppendChild(settingText)
                    settingDocRewrite = True
                End If
            End If

            ' Set for every new document, and for an existing file only when at least one value
            ' element was added; the folder is created if it is missing before the final save.
            If settingDocRewrite Then
                If Directory.Exists(settingpath) = False Then
                    Directory.CreateDirectory(settingpath)
                End If
                settingDoc.Save(settingXmlPath)
            End If

            ' Result folder beside the study folder on the desktop; its settings file is removed
            ' once the exam has ended.
            Dim displaySettingpath As String = System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, "Result")
            Dim ResultSettingXmlPath As String = System.IO.Path.Combine(displaySettingpath, "settingBackup.xml")

            If frmExam.ExamEnd AndAlso System.IO.File.Exists(ResultSettingXmlPath) Then
                System.IO.File.Delete(ResultSettingXmlPath)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Closes Office through _App first and then, in the Pertask, Miss and Mark review modes,
    ''' empties the saved element for questions 12 to 16 before the base class finishes closing.
    ''' </summary>
    Public Overrides Sub AfterClose()
        '保存と終了後に実施する事があればここに記載する
        Dim displayDocFilePath As String = System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
        _App.CloseOffice(False)
        Dim settingFolderPath As String = System.IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
        Dim settingFileName As String = "settingBackup.xml"
        Dim settingPath As String = System.IO.Path.Combine(settingFolderPath, settingFileName)
        Dim settingDoc As XmlDocument = New XmlDocument()
        Dim readSettingRoot As XmlNode = Nothing
        Dim readSettingRootPPMode As XmlNode = Nothing
        If fomExam.ReviewMode = fomExam.ReviewModes.Pertask OrElse fomExam.ReviewMode = fomExam.ReviewModes.Miss OrElse fomExam.ReviewMode = fomExam.ReviewModes.Mark Then
            ' And and AndAlso share precedence and are evaluated left to right, so this reads as
            ' QuestNo from 12 to 16, AndAlso the file exists; QuestNo 16 passes and 17 does not.
            If _ExamQuest.QuestNo >= 12 And _ExamQuest.QuestNo < 17 AndAlso
            System.IO.File.Exists(settingPath) Then
                settingDoc.LoadXml(My.Computer.FileSystem.ReadAllText(settingPath))
                readSettingRoot = settingDoc.SelectSingleNode("root")
                readSettingRootPPMode = readSettingRoot.SelectSingleNode("Exam3_Project3")
                If Not IsNothing(readSettingRootPPMode) Then
                    ' Emptying rather than deleting keeps the file and its root, so AfterProject's
                    ' next write takes the existing-file branch and BeforeProject finds no values
                    ' to apply.
                    readSettingRootPPMode.RemoveAll()
                    settingDoc.Save(settingPath)
                End If
            End If
        End If
        MyBase.AfterClose()
    End Sub


#Region "【オーバーライド】Mark"
    ''' <summary>
    ''' Grades the copy count and print range, then saves the current print settings to the backup
    ''' file the same way AfterProject does. Each check goes into result and the return value is
    ''' result.IsRight. Any exception, including one thrown while writing the file, is logged and
    ''' adds a False check.
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        Dim result As clsResult = New clsResult()

        logger.Info("QE01")
        Try
            Dim ppApp As Microsoft.Office.Interop.PowerPoint._Application = _PowerPoint.App
            Dim activePresentation As Microsoft.Office.Interop.PowerPoint.Presentation = ppApp.ActivePresentation
            Dim p1_3_all_flag As Boolean = False
            ' The copy count must be exactly 3; this check is recorded whatever the range type.
            result.AddResult(activePresentation.PrintOptions.NumberOfCopies = 3)

            If activePresentation.PrintOptions.RangeType = PpPrintRangeType.ppPrintSlideRange Then
                ' Number of slide ranges currently set; it picks which of the accepted forms is
                ' tested.
                Dim rangeCount As Integer = activePresentation.PrintOptions.Ranges.Count
                ' Only 1 or 11 ranges can pass. With any other count, p1_3_all_flag stays False and
                ' the False result is added below.
                If rangeCount >= 1 And rangeCount <= 11 Then
                    '連続印刷範囲の指定が1つの場合
                    If rangeCount = 1 Then
                        '全ページの場合
                        If activePresentation.PrintOptions.Ranges(1).Start.ToString = "1" Then
                            ' A range starting at 1 sets the flag even when its end is not 11, so
                            ' a range such as 1-5 fails through this check rather than through the
                            ' flag.
                            result.AddResult(activePresentation.PrintOptions.Ranges(1).End.ToString = "11")
                            p1_3_all_flag = True
                            '11-1 と逆順に指定した場合
                        ElseIf activePresentation.PrintOptions.Ranges(1).End.ToString = "1" Then
                            ' A reversed range 11-1 is accepted the same way; a single range that
                            ' neither starts nor ends at 1, such as 3-11, leaves the flag False.
                            result.AddResult(activePresentation.PrintOptions.Ranges(1).Start.ToString = "11")
                            p1_3_all_flag = True
                        End If
                    ElseIf rangeCount = 11 Then
                        ' Eleven ranges count only when the presentation has exactly 11 slides;
                        ' otherwise the flag stays False and the check below fails.
                        If rangeCount = activePresentation.Slides.Count Then
                            p1_3_all_flag = True
                            Dim j As Integer = 0
                            ' Slide numbers not yet matched; a matched number is overwritten with
                            ' 0 so it cannot match a second range.
                            Dim Index() As Integer = {1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11}
                            For x As Integer = 1 To rangeCount
                                For count As Integer = 1 To Index.Length
                                    ' Each range is matched by its start to an unused number and
                                    ' must also end at that number, so it must cover one slide; a
                                    ' range 3-5 adds a False check.
                                    If activePresentation.PrintOptions.Ranges(x).Start = Index(count - 1) Then
                                        result.AddResult(activePresentation.PrintOptions.Ranges(x).End = Index(count - 1))
                                        Index.SetValue(0, count - 1)
                                        j = j + 1
                                        Exit For
                                    End If
                                Next
                            Next
                            ' j counts ranges whose start found an unused number. With ranges 1,
                            ' 1, 2 and so on up to 10, the second 1 finds no unused entry, so j
                            ' ends at 10 and this check fails.
                            result.AddResult(j = rangeCount)
                        End If
                    End If
                End If
                ' This records False when neither single-range form matched, when the 11-range
                ' case did not apply, or when the range count is outside 1 to 11.
                result.AddResult(p1_3_all_flag)
            Else
                ' Outside a slide range only ppPrintAll passes, so a selection or a section
                ' records False.
                result.AddResult(activePresentation.PrintOptions.RangeType = PpPrintRangeType.ppPrintAll)
            End If
            ' From here the print settings are captured and written as in AfterProject, except
            ' that the copy count is read for every range type, including a selection.
            Dim numberOfCopy As Integer = 0
            Dim printKind As String = ""
            Dim startIndex As String = ""
            Dim endIndex As String = ""
            Dim customRange As String = ""
            Dim printSingleSlide As String = ""
            Dim printSingleSlideList As New List(Of String)
            Dim printSectionSlide As String = ""
            Dim printOutputType As Integer = 0

            ' 設定を取得する
            ' 【出力形式】
            printOutputType = activePresentation.PrintOptions.OutputType

            ' 【部数】
            numberOfCopy = activePresentation.PrintOptions.NumberOfCopies

            ' 【印刷範囲】
            printKind = activePresentation.PrintOptions.RangeType.ToString()

            'スライド範囲指定の場合
            If printKind = "ppPrintSlideRange" Then
                ' Same mapping as in AfterProject: one range is stored as start and end with the
                ' tag "hyphen", and several ranges as a comma list of starts with the tag "comma".
                If activePresentation.PrintOptions.Ranges.Count >= 1 Then
                    ' 範囲の指定が1つしか設定されないまたはネストの場合
                    If activePresentation.PrintOptions.Ranges.Count = 1 Then
                        ' ハイフンで区切る方式の場合、2つまでの指定を取得できる
                        startIndex = activePresentation.PrintOptions.Ranges(1).Start.ToString()
                        endIndex = activePresentation.PrintOptions.Ranges(1).End.ToString()
                        customRange = "hyphen"
                    Else
                        ' カスタム出力を取得する
                        For iRange As Integer = 1 To activePresentation.PrintOptions.Ranges.Count
                            printSingleSlideList.Add(activePresentation.PrintOptions.Ranges(iRange).Start)
                        Next
                        printSingleSlide = String.Join(",", printSingleSlideList.ToArray())
                        customRange = "comma"
                    End If
                End If
            ElseIf printKind = "ppPrintSelection" Then
                For i As Integer = 1 To ppApp.ActiveWindow.Selection.SlideRange.Count
                    printSingleSlideList.Add(ppApp.ActiveWindow.Selection.SlideRange(i).SlideNumber)
                Next
                printSingleSlide = String.Join(",", printSingleSlideList.ToArray())
                customRange = "slideselect"
            ElseIf printKind = "0" Then
                ' A section index is recorded only when it is nonzero.
                If Not activePresentation.PrintOptions.sectionIndex = 0 Then
                    printSectionSlide = activePresentation.PrintOptions.sectionIndex.ToString()
                End If
            End If

            Dim settingFileName As String = "settingBackup.xml"
            Dim settingDisplayFolderPath As String = System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            Dim settingpath As String = System.IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
            Dim settingXmlPath As String = System.IO.Path.Combine(settingpath, settingFileName)

            Dim settingDoc As New XmlDocument
            Dim readSettingRoot As XmlNode = Nothing
            Dim readSettingRootPPMode As XmlNode = Nothing
            Dim settingDocRewrite As Boolean = False

            Dim frmExam As fomExam = fomExam

            ' Same two branches as in AfterProject: build a new document when no backup exists, or
            ' empty and refill the existing Exam3_Project3. Nothing is written once the exam has
            ' ended.
            If File.Exists(settingXmlPath) = False AndAlso frmExam.ExamEnd = False Then
                settingDoc.AppendChild(settingDoc.CreateProcessingInstruction("xml", "version=""1.0"" encoding=""Shift_JIS"""))
                readSettingRoot = settingDoc.CreateElement("root")
                settingDoc.AppendChild(readSettingRoot)
                Dim element As XmlNode = Nothing
                Dim settingText As XmlText = Nothing

                readSettingRootPPMode = settingDoc.CreateElement("Exam3_Project3")
                readSettingRoot.AppendChild(readSettingRootPPMode)

                If Not numberOfCopy = 0 Then
                    element = settingDoc.CreateElement("PrintCopy3_3_5")
                    settingText = settingDoc.CreateTextNode(numberOfCopy)
                    readSettingRootPPMode.AppendChild(element)
                    element.AppendChild(settingText)
                End If
                If Not printKind = "" Then
                    element = settingDoc.CreateElement("PrintOptions3_3_5")
                    settingText = settingDoc.CreateTextNode(printKind)
                    readSettingRootPPMode.AppendChild(element)
                    element.AppendChild(settingText)
                End If
                If Not startIndex = "" Then
                    element = settingDoc.CreateElement("PrintOptions3_3_5_S")
                    settingText = settingDoc.CreateTextNode(startIndex)
                    readSettingRootPPMode.AppendChild(element)
                    element.AppendChild(settingText)
                End If
                If Not endIndex = "" Then
                    element = settingDoc.CreateElement("PrintOptions3_3_5_E")
                    settingText = settingDoc.CreateTextNode(endIndex)
                    readSettingRootPPMode.AppendChild(element)
                    element.AppendChild(settingText)
                End If
                If Not customRange = "" Then
                    element = settingDoc.CreateElement("PrintOptions3_3_5_P")
                    settingText = settingDoc.CreateTextNode(customRange)
                    readSettingRootPPMode.AppendChild(element)
                    element.AppendChild(settingText)
                End If
                If Not printSingleSlide = "" Then
                    element = settingDoc.CreateElement("PrintOptions3_3_5_PList")
                    settingText = settingDoc.CreateTextNode(printSingleSlide)
                    readSettingRootPPMode.AppendChild(element)
                    element.AppendChild(settingText)
                End If
                If Not printSectionSlide = "" Then
                    element = settingDoc.CreateElement("PrintOptions3_3_5_PSec")
                    settingText = settingDoc.CreateTextNode(printSectionSlide)
                    readSettingRootPPMode.AppendChild(element)
                    element.AppendChild(settingText)
                End If
                If Not printOutputType = 0 Then
                    element = settingDoc.CreateElement("PrintOutputType3_3_5")
                    settingText = settingDoc.CreateTextNode(printOutputType)
                    readSettingRootPPMode.AppendChild(element)
                    element.AppendChild(settingText)
                End If
                settingDocRewrite = True

            ElseIf frmExam.ExamEnd = False Then
                settingDoc.LoadXml(My.Computer.FileSystem.ReadAllText(settingXmlPath))
                readSettingRoot = settingDoc.SelectSingleNode("root")
                readSettingRootPPMode = readSettingRoot.SelectSingleNode("Exam3_Project3")
                Dim nodes As XmlNodeList = readSettingRoot.ChildNodes
                Dim element As XmlNode = Nothing
                Dim settingText As XmlText = Nothing
                ' Emptying and saving first means the file never keeps values from an earlier run,
                ' even when no current value is added afterwards.
                If Not IsNothing(readSettingRootPPMode) Then
                    readSettingRootPPMode.RemoveAll()
                    settingDoc.Save(settingXmlPath)
                    readSettingRoot.AppendChild(readSettingRootPPMode)
                Else
                    settingDoc.AppendChild(readSettingRoot)
                    readSettingRootPPMode = settingDoc.CreateElement("Exam3_Project3")
                    readSettingRoot.AppendChild(readSettingRootPPMode)
                End If

                settingDoc.Save(settingXmlPath)

                If Not numberOfCopy = 0 Then
                    element = settingDoc.CreateElement("PrintCopy3_3_5")
                    settingText = settingDoc.CreateTextNode(numberOfCopy)
                    readSettingRootPPMode.AppendChild(element)
                    element.AppendChild(settingText)
                    settingDocRewrite = True
                End If
                If Not printKind = "" Then
                    element = settingDoc.CreateElement("PrintOptions3_3_5")
                    settingText = settingDoc.CreateTextNode(printKind)
                    readSettingRootPPMode.AppendChild(element)
                    element.AppendChild(settingText)
                    settingDocRewrite = True
                End If
                If Not startIndex = "" Then
                    element = settingDoc.CreateElement("PrintOptions3_3_5_S")
                    settingText = settingDoc.CreateTextNode(startIndex)
                    readSettingRootPPMode.AppendChild(element)
                    element.AppendChild(settingText)
                    settingDocRewrite = True
                End If
                If Not endIndex = "" Then
                    element = settingDoc.CreateElement("PrintOptions3_3_5_E")
                    settingText = settingDoc.CreateTextNode(endIndex)
                    readSettingRootPPMode.AppendChild(element)
                    element.AppendChild(settingText)
                    settingDocRewrite = True
                End If
                If Not customRange = "" Then
                    element = settingDoc.CreateElement("PrintOptions3_3_5_P")
                    settingText = settingDoc.CreateTextNode(customRange)
                    readSettingRootPPMode.AppendChild(element)
                    element.AppendChild(settingText)
                    settingDocRewrite = True
                End If
                If Not printSingleSlide = "" Then
                    element = settingDoc.CreateElement("PrintOptions3_3_5_PList")
                    settingText = settingDoc.CreateTextNode(printSingleSlide)
                    readSettingRootPPMode.AppendChild(element)
                    element.AppendChild(settingText)
                    settingDocRewrite = True
                End If
                If Not printSectionSlide = "" Then
                    element = settingDoc.CreateElement("PrintOptions3_3_5_PSec")
                    settingText = settingDoc.CreateTextNode(printSectionSlide)
                    readSettingRootPPMode.AppendChild(element)
                    element.AppendChild(settingText)
                    settingDocRewrite = True
                End If
                If Not printOutputType = 0 Then
                    element = settingDoc.CreateElement("PrintOutputType3_3_5")
                    settingText = settingDoc.CreateTextNode(printOutputType)
                    readSettingRootPPMode.AppendChild(element)
                    element.AppendChild(settingText)
                    settingDocRewrite = True
                End If
            End If

            ' The folder is created if missing before the final save, as in AfterProject.
            If settingDocRewrite Then
                If Directory.Exists(settingpath) = False Then
                    Directory.CreateDirectory(settingpath)
                End If
                settingDoc.Save(settingXmlPath)
            End If
        Catch ex As Exception
            ' A failure at any point, in grading or while reading or writing the settings file,
            ' adds a False check alongside any checks already recorded.
            logger.Warn("QE03") '例外発生
            result.AddResult(False)
        End Try
        logger.Info("QE02")
        Return result.IsRight
    End Function
#End Region

End Class

' Marks a three-column layout on one slide and carries the presentation's print settings across
' sessions in settingBackup.xml. AfterProject reads the print range, section and output type and
' writes them under root/Exam5_Project1 in the backup folder of the history path. The next
' BeforeProject reads them back and reapplies them. It reads the backup file while the exam runs,
' or the study-folder copy once the exam has ended. AfterClose closes Office and empties that
' node, so the calls are expected in the order AfterProject, BeforeProject, AfterClose.
Imports System.Windows.Forms
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop

Public Class Q5_01
    Inherits Q5Base
    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ501")

    ''' <summary>
    ''' Restores the print settings that AfterProject saved for this task. This does not call
    ''' MyBase.BeforeProject, so the wait and the guide and command-bar steps of Q5Base are not run
    ''' for this question. When isTask is True only the view is switched to normal.
    ''' </summary>
    Public Overrides Sub BeforeProject(isTask As Boolean)
        _PowerPoint.App.ActiveWindow.ViewType = PowerPoint.PpViewType.ppViewNormal

        If Not isTask Then
            Dim strFolderPath As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            Dim strBackupFolder As String = IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
            Dim strFileName As String = "settingBackup.xml"
            Dim myPres As PowerPoint.Presentation = _PowerPoint.App.ActivePresentation
            Dim strLoadPath As String = ""
            Dim frmExam As fomExam = My.Forms.fomExam

            ' The backup folder is created only while the exam is running; after the exam ends,
            ' nothing is written here.
            If Not frmExam.ExamEnd AndAlso Not IO.Directory.Exists(strBackupFolder) Then
                IO.Directory.CreateDirectory(strBackupFolder)
            End If

            Dim strSettingPath As String = IO.Path.Combine(strFolderPath, strFileName)
            Dim strBackupPath As String = IO.Path.Combine(strBackupFolder, strFileName)

            ' While the exam runs, a settings file found in the study folder replaces the backup
            ' and is then removed from the study folder, so the load below reads the backup. The
            ' old backup is deleted first because File.Copy without overwrite throws when the
            ' target exists.
            If Not frmExam.ExamEnd AndAlso IO.File.Exists(strSettingPath) Then
                If IO.File.Exists(strBackupPath) Then
                    IO.File.Delete(strBackupPath)
                End If
                IO.File.Copy(strSettingPath, strBackupPath)
                IO.File.Delete(strSettingPath)
            End If

            ' Once the exam has ended, the study-folder file is read; if it is absent, the
            ' defaults apply.
            If frmExam.ExamEnd Then
                strLoadPath = strSettingPath
            Else
                strLoadPath = strBackupPath
            End If

            Dim xDoc As New Xml.XmlDocument
            Dim projectNode As Xml.XmlNode = Nothing
            Dim intStart As Integer = 1
            Dim intEnd As Integer = 1
            Dim strPattern As String = ""
            Dim pageList As String() = Nothing
            Dim intPage As Integer = 0
            Dim strSection As String = ""
            Dim intOutputType As Integer = 0

            ' A missing file or a missing Exam5_Project1 node keeps the defaults: range 1-1, no
            ' pattern, no section and no output type. Each numeric element must hold integer text
            ' for CInt.
            If IO.File.Exists(strLoadPath) Then
                xDoc.LoadXml(My.Computer.FileSystem.ReadAllText(strLoadPath))
                ' The file must have a root element, or the second SelectSingleNode is called on
                ' Nothing and throws.
                projectNode = xDoc.SelectSingleNode("root").SelectSingleNode("Exam5_Project1")
                If Not IsNothing(projectNode) Then
                    ' When an element name appears twice, the later value overwrites the earlier
                    ' one.
                    For Each node As Xml.XmlNode In projectNode
                        Select Case node.LocalName
                            Case "PrintOptions5_1_7_S"
                                intStart = CInt(node.InnerText)
                            Case "PrintOptions5_1_7_E"
                                intEnd = CInt(node.InnerText)
                            Case "PrintOptions5_1_7_P"
                                strPattern = node.InnerText
                            Case "PrintOutputType5_1_7"
                                intOutputType = CInt(node.InnerText)
                            Case "PrintOptions5_1_7_PList"
                                pageList = node.InnerText.Split(","c)
                            Case "PrintOptions5_1_7_PSec"
                                strSection = node.InnerText
                        End Select
                    Next
                End If
            End If

            ' A saved pattern takes precedence over a section. Example: with "hyphen" and S=2,
            ' E=4, one range of slides 2 to 4 is added. With "comma" and PList "1,3,5", the ranges
            ' 1-1, 3-3 and 5-5 are added; this case needs a PList element.
            If strPattern <> "" Then
                If strPattern = "hyphen" Then
                    myPres.PrintOptions.RangeType = PowerPoint.PpPrintRangeType.ppPrintSlideRange
                    myPres.PrintOptions.Ranges.Add(intStart, intEnd)
                ElseIf strPattern = "comma" Then
                    myPres.PrintOptions.RangeType = PowerPoint.PpPrintRangeType.ppPrintSlideRange
                    For n As Integer = 1 To pageList.Length
                        intPage = CInt(pageList(n - 1))
                        myPres.PrintOptions.Ranges.Add(intPage, intPage)
                    Next
                End If
            ElseIf strSection <> "" Then
                ' The section index is applied only when no pattern was saved.
                myPres.PrintOptions.sectionIndex = CInt(strSection)
            End If

            ' Left as it is when nothing was saved, since 0 is no valid output type.
            If intOutputType <> 0 Then myPres.PrintOptions.OutputType = intOutputType
        End If
    End Sub

    ''' <summary>
    ''' Skipped when isTask is True. Otherwise it captures the current print options and saves them
    ''' to the backup file while the exam runs. Once the exam has ended it writes nothing and only
    ''' removes the Result copy.
    ''' </summary>
    Public Overrides Sub AfterProject(isTask As Boolean)
        If Not isTask Then
            Dim strFolderPath As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            Dim myPres As PowerPoint.Presentation = _PowerPoint.App.ActivePresentation
            Dim strRangeType As String = ""
            Dim strStart As String = ""
            Dim strEnd As String = ""
            Dim strPattern As String = ""
            Dim intOutputType As Integer = 0
            Dim strPageList As String = ""
            Dim pageList As New List(Of String)
            Dim strSection As String = ""

            strRangeType = myPres.PrintOptions.RangeType.ToString()
            intOutputType = myPres.PrintOptions.OutputType

            ' A single range is stored as start and end with pattern "hyphen". Several ranges keep
            ' only each range's Start and are joined with commas. For example, ranges 1-1 and 3-3
            ' give "1,3", but a range 2-4 among others comes back as slide 2 alone.
            If strRangeType = "ppPrintSlideRange" Then
                If myPres.PrintOptions.Ranges.Count >= 1 Then
                    If myPres.PrintOptions.Ranges.Count = 1 Then
                        strStart = myPres.PrintOptions.Ranges(1).Start.ToString()
                        strEnd = myPres.PrintOptions.Ranges(1).End.ToString()
                        strPattern = "hyphen"
                    Else
                        For n As Integer = 1 To myPres.PrintOptions.Ranges.Count
                            pageList.Add(CStr(myPres.PrintOptions.Ranges(n).Start))
                        Next
                        strPageList = String.Join(",", pageList.ToArray())
                        strPattern = "comma"
                    End If
                End If
            ElseIf strRangeType = "0" AndAlso myPres.PrintOptions.sectionIndex <> 0 Then
                strSection = myPres.PrintOptions.sectionIndex.ToString()
            End If

            Dim strFileName As String = "settingBackup.xml"
            Dim strBackupFolder As String = IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
            Dim strBackupPath As String = IO.Path.Combine(strBackupFolder, strFileName)
            Dim xDoc As New Xml.XmlDocument
            Dim rootNode As Xml.XmlNode
            Dim isSave As Boolean = False
            Dim projectNode As Xml.XmlNode = Nothing
            Dim frmExam As fomExam = My.Forms.fomExam
            Dim strResultFolder As String
            Dim strResultPath As String

            ' With no backup file yet, a new document is built with a Shift_JIS declaration, a
            ' root element and an Exam5_Project1 node. A child element is added only for each
            ' non-empty or non-zero value, so missing values fall back to BeforeProject's
            ' defaults.
            If Not IO.File.Exists(strBackupPath) AndAlso Not frmExam.ExamEnd Then
                xDoc.AppendChild(xDoc.CreateProcessingInstruction("xml", "version=""1.0"" encoding=""Shift_JIS"""))
                rootNode = xDoc.CreateElement("root")
                xDoc.AppendChild(rootNode)
                projectNode = xDoc.CreateElement("Exam5_Project1")
                rootNode.AppendChild(projectNode)

                Dim elem As Xml.XmlNode = Nothing
                Dim txt As Xml.XmlText = Nothing

                If strStart <> "" Then
                    elem = xDoc.CreateElement("PrintOptions5_1_7_S")
                    txt = xDoc.CreateTextNode(strStart)
                    projectNode.AppendChild(elem)
                    elem.AppendChild(txt)
                End If
                If strEnd <> "" Then
                    elem = xDoc.CreateElement("PrintOptions5_1_7_E")
                    txt = xDoc.CreateTextNode(strEnd)
                    projectNode.AppendChild(elem)
                    elem.AppendChild(txt)
                End If
                If strPattern <> "" Then
                    elem = xDoc.CreateElement("PrintOptions5_1_7_P")
                    txt = xDoc.CreateTextNode(strPattern)
                    projectNode.AppendChild(elem)
                    elem.AppendChild(txt)
                End If
                If intOutputType <> 0 Then
                    elem = xDoc.CreateElement("PrintOutputType5_1_7")
                    txt = xDoc.CreateTextNode(CStr(intOutputType))
                    projectNode.AppendChild(elem)
                    elem.AppendChild(txt)
                End If
                If strPageList <> "" Then
                    elem = xDoc.CreateElement("PrintOptions5_1_7_PList")
                    txt = xDoc.CreateTextNode(strPageList)
                    projectNode.AppendChild(elem)
                    elem.AppendChild(txt)
                End If
                If strSection <> "" Then
                    elem = xDoc.CreateElement("PrintOptions5_1_7_PSec")
                    txt = xDoc.CreateTextNode(strSection)
                    projectNode.AppendChild(elem)
                    elem.AppendChild(txt)
                End If

                isSave = True

            ElseIf Not frmExam.ExamEnd Then
                xDoc.LoadXml(My.Computer.FileSystem.ReadAllText(strBackupPath))
                rootNode = xDoc.SelectSingleNode("root")
                projectNode = rootNode.SelectSingleNode("Exam5_Project1")
                Dim childNodes As Xml.XmlNodeList = rootNode.ChildNodes

                Dim elem As Xml.XmlNode = Nothing
                Dim txt As Xml.XmlText = Nothing

                If Not IsNothing(projectNode) Then
                    projectNode.RemoveAll()
                    xDoc.Save(strBackupPath)
                    rootNode.AppendChild(projectNode)
                Else
                    xDoc.AppendChild(rootNode)
                    projectNode = xDoc.CreateElement("Exam5_Project1")
                    rootNode.AppendChild(projectNode)
                End If
                xDoc.Save(strBackupPath)

                If strStart <> "" Then
                    elem = xDoc.CreateElement("PrintOptions5_1_7_S")
                    txt = xDoc.CreateTextNode(strStart)
                    projectNode.AppendChild(elem)
                    elem.AppendChild(txt)
                End If
                If strEnd <> "" Then
                    elem = xDoc.CreateElement("PrintOptions5_1_7_E")
                    txt = xDoc.CreateTextNode(strEnd)
                    projectNode.AppendChild(elem)
                    elem.AppendChild(txt)
                End If
                If strPattern <> "" Then
                    elem = xDoc.CreateElement("PrintOptions5_1_7_P")
                    txt = xDoc.CreateTextNode(strPattern)
                    projectNode.AppendChild(elem)
                    elem.AppendChild(txt)
                End If
                If intOutputType <> 0 Then
                    elem = xDoc.CreateElement("PrintOutputType5_1_7")
                    txt = xDoc.CreateTextNode(CStr(intOutputType))
                    projectNode.AppendChild(elem)
                    elem.AppendChild(txt)
                End If
                If strPageList <> "" Then
                    elem = xDoc.CreateElement("PrintOptions5_1_7_PList")
                    txt = xDoc.CreateTextNode(strPageList)
                    projectNode.AppendChild(elem)
                    elem.AppendChild(txt)
                End If
                If strSection <> "" Then
                    elem = xDoc.CreateElement("PrintOptions5_1_7_PSec")
                    txt = xDoc.CreateTextNode(strSection)
                    projectNode.AppendChild(elem)
                    elem.AppendChild(txt)
                End If

                isSave = True
            End If

            ' The folder may not exist yet on this path, so it is created before the save.
            If isSave Then
                If Not IO.Directory.Exists(strBackupFolder) Then
                    IO.Directory.CreateDirectory(strBackupFolder)
                End If
                xDoc.Save(strBackupPath)
            End If

            ' After the exam has ended, the settingBackup.xml in the Result folder under the study
            ' documents folder is deleted.
            strResultFolder = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, "Result")
            strResultPath = IO.Path.Combine(strResultFolder, "settingBackup.xml")
            If frmExam.ExamEnd AndAlso IO.File.Exists(strResultPath) Then
                IO.File.Delete(strResultPath)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs only for review mode None or Project. It empties the saved print settings, so the next
    ''' BeforeProject finds no values and applies none. A missing backup file leaves nothing to
    ''' clear.
    ''' </summary>
    Public Overrides Sub AfterClose()
        If My.Forms.fomExam.ReviewMode = fomExam.ReviewModes.None OrElse My.Forms.fomExam.ReviewMode = fomExam.ReviewModes.Project Then
            Dim strFolderPath As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            ' Office is closed before the backup file is edited. MyBase.AfterClose at the end runs
            ' for every review mode and calls CloseOffice again through Q5Base.
            _App.CloseOffice(False)

            Dim strBackupFolder As String = IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
            Dim strFileName As String = "settingBackup.xml"
            Dim strBackupPath As String = IO.Path.Combine(strBackupFolder, strFileName)
            Dim xDoc As New Xml.XmlDocument
            Dim projectNode As Xml.XmlNode = Nothing

            If IO.File.Exists(strBackupPath) Then
                xDoc.LoadXml(My.Computer.FileSystem.ReadAllText(strBackupPath))
                ' Uses the same root/Exam5_Project1 path that BeforeProject and AfterProject use.
                projectNode = xDoc.SelectSingleNode("root").SelectSingleNode("Exam5_Project1")
                If Not IsNothing(projectNode) Then
                    projectNode.RemoveAll()
                    xDoc.Save(strBackupPath)
                End If
            End If
        End If
        MyBase.AfterClose()
    End Sub

    ''' <summary>
    ''' Looks for the slide titled "コース内容"; findSlideNumber returning 0 or less fails the check. On
    ''' that slide, the content placeholder must have 3 columns and spacing 22.677166. flg records
    ''' whether any placeholder matched by name, so a missing placeholder also fails. Any exception
    ''' is logged as QE03 and counted as a failure.
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        Dim retResult As New clsResult
        Dim slideNo As Integer
        Dim mySld As PowerPoint.Slide

        logger.Info("QE01")

        Try
            slideNo = findSlideNumber("コース内容")
            If slideNo > 0 Then
                mySld = _PowerPoint.App.ActivePresentation.Slides(slideNo)
                Dim obj As PowerPoint.Shape = Nothing
                Dim flg As Boolean = False
                For n As Integer = 1 To mySld.Shapes.Count
                    obj = mySld.Shapes(n)
                    ' Both the Japanese and the English placeholder names are accepted, and each
                    ' matching shape adds its own two results.
                    If obj.Name = "コンテンツ プレースホルダー 2" Or obj.Name = "Content Placeholder 2" Then
                        retResult.AddResult(obj.TextFrame2.Column.Number = 3)
                        retResult.AddResult(obj.TextFrame2.Column.Spacing = 22.677166F)
                        flg = True
                    End If
                Next
                retResult.AddResult(flg)

            Else
                retResult.AddResult(False)
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            retResult.AddResult(False)
        End Try

        logger.Info("QE02")

        Return retResult.IsRight

    End Function

End Class

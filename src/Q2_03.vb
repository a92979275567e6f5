' Sets up, saves, restores and grades a PowerPoint print-settings task that covers the active
' presentation's slide range, print output type and print color type. BeforeProject reads saved
' values from settingBackup.xml and applies them to PrintOptions. AfterProject and Mark read
' PrintOptions back and write them to the same file under root/Exam2_Project1, and AfterClose
' empties that node. While fomExam.ExamEnd is False the file lives in the history folder's backup
' subfolder, and BeforeProject first moves any copy found in the desktop study folder into it.
' Mark also scores the range against slides 3 and 4, black-and-white color and slide output.
Imports System.IO
Imports System.Xml
Imports log4net
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint

Public Class Q2_03 : Inherits Q2Base
    ''' <summary>
    ''' Used only by Mark, which logs QE01 on entry, QE02 on exit and QE03 when grading throws.
    ''' </summary>
    Private logger As ILog = LogManager.GetLogger("LQ203")

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Does nothing unless isTask is True. It applies the print settings stored in
    ''' settingBackup.xml to the active presentation using the element names that AfterProject and
    ''' Mark write. A missing file or missing project node leaves PrintOptions as they are.
    ''' </summary>
    Public Overrides Sub BeforeProject(isTask As Boolean)
        If (isTask) Then

            ' Normal view is set first. The color branch below switches to print preview only when
            ' a color type was stored.
            App.ActiveWindow.ViewType = Microsoft.Office.Interop.PowerPoint.PpViewType.ppViewNormal

            ' The command bars are looked up by name through the _CommandBars indexer, and these
            ' two are hidden.
            DirectCast(App.CommandBars, Microsoft.Office.Core._CommandBars)("Comments").Visible = False
            DirectCast(App.CommandBars, Microsoft.Office.Core._CommandBars)("Custom Animation").Visible = False

            Dim wfolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory),
                                                 clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            ' The backup subfolder of the history folder holds the working copy of the settings
            ' file while the exam is running.
            Dim backUpFolder As String = Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
            Dim strXmlName As String = "settingBackup.xml"

            Dim myPresen = App.ActivePresentation

            Dim xmlPath As String = ""

            Dim fomExam As MOS365.fomExam = My.Forms.fomExam
            ' The backup folder is created only during the exam. After the exam has ended, the
            ' file is read from the study folder instead.
            If (fomExam.ExamEnd = False) Then
                If (Not System.IO.Directory.Exists(backUpFolder)) Then
                    System.IO.Directory.CreateDirectory(backUpFolder)
                End If
            End If

            Dim xmlPathWGlobal As String = Path.Combine(wfolder, strXmlName)

            Dim xmlPathBackup As String = Path.Combine(backUpFolder, strXmlName)

            ' Moves the study-folder copy into the backup folder. The old backup is deleted first
            ' because File.Copy without the overwrite flag throws when the target exists.
            ' Afterwards the study folder no longer holds the file while the exam runs.
            If (fomExam.ExamEnd = False) Then
                If (File.Exists(xmlPathWGlobal) = True) Then
                    If (File.Exists(xmlPathBackup) = True) Then
                        File.Delete(xmlPathBackup)
                    End If
                    File.Copy(xmlPathWGlobal, xmlPathBackup)
                    File.Delete(xmlPathWGlobal)
                End If
            End If

            ' After the exam the desktop study-folder copy is read. During it the backup copy is
            ' read, and that copy may have just been refreshed from the study folder above.
            If (fomExam.ExamEnd = True) Then
                xmlPath = xmlPathWGlobal
            Else
                xmlPath = xmlPathBackup
            End If

            ' These defaults mean "nothing stored". sOption "" skips the range, and an outputMode
            ' or colorType of 0 skips those settings. startPage and endPage matter only for the
            ' "hyphen" form.
            Dim xmlDoc As New XmlDocument
            Dim projectNode As XmlNode = Nothing
            Dim startPage As Integer = 1
            Dim endPage As Integer = 1

            Dim sOption As String = ""

            Dim colorType As Integer = 0
            Dim xmlNodeOutputColor As XmlNode = Nothing
            Dim xmlTextOutputColor As XmlText = Nothing
            Dim slideNoStr As String = ""

            Dim outputMode As Integer = 0
            Dim outputRangeList As String() = Nothing
            Dim outputRangeNo As Integer = 0

            ' If the file is absent, every value keeps its default and nothing below changes
            ' PrintOptions.
            If (File.Exists(xmlPath)) Then
                xmlDoc.LoadXml(My.Computer.FileSystem.ReadAllText(xmlPath))
                projectNode = xmlDoc.SelectSingleNode("root").SelectSingleNode("Exam2_Project1")
                If (Not IsNothing(projectNode)) Then

                    ' Each child element is matched by its local name to one setting. Unknown
                    ' names are ignored, and when a name repeats, the last occurrence wins.
                    For Each xmlNode1 As XmlNode In projectNode


                        Select Case xmlNode1.LocalName
                            Case "PrintOptions2_1_3_S"
                                ' Values are parsed with CInt. AfterProject and Mark write them as
                                ' decimal text, for example "3".
                                startPage = CInt(xmlNode1.InnerText)
                            Case "PrintOptions2_1_3_E"
                                endPage = CInt(xmlNode1.InnerText)
                            Case "PrintOptions2_1_3_P"
                                sOption = xmlNode1.InnerText
                            Case "PrintOutputType2_1_3"
                                outputMode = CInt(xmlNode1.InnerText)
                            Case "PrintOptions2_1_3_PList"
                                ' The comma list holds single slide numbers, for example "3,4"
                                ' becomes {"3", "4"}. It is used only when the option element says
                                ' "comma".
                                outputRangeList = xmlNode1.InnerText.Split(","c)
                            Case "PrintColorType2_1_3"
                                ' colorType stays 0 when no PrintColorType2_1_3 node was read, and
                                ' then the color setting is not touched.
                                colorType = CInt(xmlNode1.InnerText)
                        End Select

                    Next

                End If
            End If

            ' sOption selects the range form. "hyphen" adds one start-to-end range, and "comma"
            ' adds one single-slide range per listed number. Any other value leaves RangeType
            ' untouched.
            If (sOption <> "") Then

                If (sOption = "hyphen") Then
                    myPresen.PrintOptions.RangeType = PpPrintRangeType.ppPrintSlideRange
                    ' For example, S=3 and E=4 produce Ranges.Add(3, 4), a single range covering
                    ' slides 3 to 4.
                    myPresen.PrintOptions.Ranges.Add(startPage, endPage)

                ElseIf (sOption = "comma") Then
                    myPresen.PrintOptions.RangeType = PpPrintRangeType.ppPrintSlideRange
                    ' The loop is 1-based over a 0-based array. For example, the list {"3", "4"}
                    ' gives Ranges.Add(3, 3) followed by Ranges.Add(4, 4).
                    For i As Integer = 1 To outputRangeList.Length
                        outputRangeNo = CInt(outputRangeList(i - 1))
                        myPresen.PrintOptions.Ranges.Add(outputRangeNo, outputRangeNo)
                    Next
                End If

            End If


            ' Left as it is when no output type was read, since 0 is no valid value.
            If outputMode <> 0 Then myPresen.PrintOptions.OutputType = outputMode

            ' The stored PrintColorType is the integer value of the enum, and here it is assigned
            ' back as that integer.
            If (colorType <> 0) Then

                ' The window switches to print preview before the color type is set. PowerPoint,
                ' its first window and then the exam form are brought forward in that order before
                ' SendEsc is called.
                App.ActiveWindow.ViewType = Microsoft.Office.Interop.PowerPoint.PpViewType.ppViewPrintPreview

                myPresen.PrintOptions.PrintColorType = colorType

                _PowerPoint.SetForeground()
                App.Windows(1).Activate()

                My.Forms.fomExam.Activate()
                SendEsc()

            End If


        End If


    End Sub

    ''' <summary>
    ''' Does nothing unless isTask is True. It takes a snapshot of the current PrintOptions and
    ''' stores it in the backup settingBackup.xml with the element names BeforeProject reads.
    ''' Nothing is written once fomExam.ExamEnd is True.
    ''' </summary>
    Public Overrides Sub AfterProject(isTask As Boolean)
        If (isTask) Then


            Dim myPresen = App.ActivePresentation

            Dim sStartPage As String = ""
            Dim sEndPage As String = ""
            Dim sOption As String = ""
            Dim sColorMode As String = ""

            Dim colorType As Integer = 0
            Dim slideNoStr As String = ""
            Dim outputMode As Integer = 0
            Dim outputRangeStr As String = ""
            Dim outputRangeLists As New List(Of String)
            Dim outputRangeNo As Integer = 0

            ' Both enums are kept as their integer values. A value of 0 is treated as "not set"
            ' and is not written.
            colorType = myPresen.PrintOptions.PrintColorType
            outputMode = myPresen.PrintOptions.OutputType

            ' RangeType is compared by its enum name. Any other range type leaves sOption and the
            ' page strings empty, so no range elements are written.
            Select Case myPresen.PrintOptions.RangeType.ToString
                Case "ppPrintSlideRange"
                    If (myPresen.PrintOptions.Ranges.Count >= 1) Then
                        ' With exactly one range, its start and end are stored with the option
                        ' "hyphen". For example, a range of 3 to 4 gives S=3, E=4, P=hyphen.
                        If (myPresen.PrintOptions.Ranges.Count = 1) Then
                            sStartPage = myPresen.PrintOptions.Ranges.Item(1).Start.ToString
                            sEndPage = myPresen.PrintOptions.Ranges.Item(1).End.ToString
                            sOption = "hyphen"

                        Else
                            ' With several ranges only each range's Start is recorded. Ranges 3-3
                            ' and 4-4 give "3,4". A range such as 5-7 in the list would be stored
                            ' as 5, and BeforeProject would restore it as 5-5.
                            For i As Integer = 1 To myPresen.PrintOptions.Ranges.Count
                                outputRangeLists.Add(myPresen.PrintOptions.Ranges.Item(i).Start)
                            Next
                            outputRangeStr = String.Join(",", outputRangeLists.ToArray)
                            sOption = "comma"
                        End If
                    End If
            End Select

            Dim xmlName As String = "settingBackup.xml"
            Dim wfolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory),
                                                         clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            Dim backUpFolder As String = Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
            Dim backXmlPath As String = Path.Combine(backUpFolder, xmlName)
            Dim xmlDoc As New XmlDocument
            Dim isUpdate As Boolean = False

            Dim rootNode As XmlNode = Nothing
            Dim projectNode As XmlNode = Nothing

            Dim startMenu As MOS365.fomStartMenu = My.Forms.fomStartMenu
            Dim fomExam As MOS365.fomExam = My.Forms.fomExam

            ' When no backup file exists yet, the document is built from scratch. isUpdate is set
            ' to True even if no value element was added, so an empty project node is still saved.
            If Not File.Exists(backXmlPath) AndAlso fomExam.ExamEnd = False Then

                xmlDoc.AppendChild(xmlDoc.CreateProcessingInstruction("xml", "version=""1.0"" encoding=""Shift_JIS"""))
                rootNode = xmlDoc.CreateElement("root")
                xmlDoc.AppendChild(rootNode)
                projectNode = xmlDoc.CreateElement("Exam2_Project1")
                rootNode.AppendChild(projectNode)

                Dim xmlNode As XmlNode = Nothing
                Dim xmlText As XmlText = Nothing

                ' Only values that were read are written. The reader matches elements by name, so
                ' their order in the file does not matter.
                If (sStartPage <> "") Then
                    xmlNode = xmlDoc.CreateElement("PrintOptions2_1_3_S")
                    xmlText = xmlDoc.CreateTextNode(sStartPage)
                    projectNode.AppendChild(xmlNode)
                    xmlNode.AppendChild(xmlText)
                End If

                If (sEndPage <> "") Then
                    xmlNode = xmlDoc.CreateElement("PrintOptions2_1_3_E")
                    xmlText = xmlDoc.CreateTextNode(sEndPage)
                    projectNode.AppendChild(xmlNode)
                    xmlNode.AppendChild(xmlText)
                End If

                If (sOption <> "") Then
                    xmlNode = xmlDoc.CreateElement("PrintOptions2_1_3_P")
                    xmlText = xmlDoc.CreateTextNode(sOption)
                    projectNode.AppendChild(xmlNode)
                    xmlNode.AppendChild(xmlText)
                End If

                If (outputMode <> 0) Then
                    xmlNode = xmlDoc.CreateElement("PrintOutputType2_1_3")
                    ' The integer outputMode becomes its decimal text, which CInt in BeforeProject
                    ' parses back.
                    xmlText = xmlDoc.CreateTextNode(outputMode)
                    projectNode.AppendChild(xmlNode)
                    xmlNode.AppendChild(xmlText)
                End If

                If (outputRangeStr <> "") Then
                    xmlNode = xmlDoc.CreateElement("PrintOptions2_1_3_PList")
                    xmlText = xmlDoc.CreateTextNode(outputRangeStr)
                    projectNode.AppendChild(xmlNode)
                    xmlNode.AppendChild(xmlText)
                End If

                If (colorType <> 0) Then
                    xmlNode = xmlDoc.CreateElement("PrintColorType2_1_3")
                    xmlText = xmlDoc.CreateTextNode(colorType)
                    projectNode.AppendChild(xmlNode)
                    xmlNode.AppendChild(xmlText)
                End If

                isUpdate = True

            ElseIf fomExam.ExamEnd = False Then

                ' When the backup file exists, its project node is emptied and rebuilt. RemoveAll
                ' drops every child and attribute, and the emptied node is saved at once. As a
                ' result, the file holds no settings if none are written below.
                xmlDoc.LoadXml(My.Computer.FileSystem.ReadAllText(backXmlPath))
                rootNode = xmlDoc.SelectSingleNode("root")
                projectNode = rootNode.SelectSingleNode("Exam2_Project1")
                Dim nodeElem = rootNode.ChildNodes

                Dim xmlNode As XmlNode = Nothing
                Dim xmlText As XmlText = Nothing
                If Not IsNothing(projectNode) Then
                    projectNode.RemoveAll()
                    xmlDoc.Save(backXmlPath)
                    ' Appending the node that is already in root moves it to the last position
                    ' among root's children.
                    rootNode.AppendChild(projectNode)
                Else
                    xmlDoc.AppendChild(rootNode)
                    projectNode = xmlDoc.CreateElement("Exam2_Project1")
                    rootNode.AppendChild(projectNode)
                End If

                xmlDoc.Save(backXmlPath)

                ' Here isUpdate becomes True only when at least one value is written. Otherwise
                ' the file keeps the empty node that was saved just above.
                If (sStartPage <> "") Then
                    xmlNode = xmlDoc.CreateElement("PrintOptions2_1_3_S")
                    xmlText = xmlDoc.CreateTextNode(sStartPage)
                    projectNode.AppendChild(xmlNode)
                    xmlNode.AppendChild(xmlText)
                    isUpdate = True
                End If

                If (sEndPage <> "") Then
                    xmlNode = xmlDoc.CreateElement("PrintOptions2_1_3_E")
                    xmlText = xmlDoc.CreateTextNode(sEndPage)
                    projectNode.AppendChild(xmlNode)
                    xmlNode.AppendChild(xmlText)
                    isUpdate = True
                End If

                If (sOption <> "") Then
                    xmlNode = xmlDoc.CreateElement("PrintOptions2_1_3_P")
                    xmlText = xmlDoc.CreateTextNode(sOption)
                    projectNode.AppendChild(xmlNode)
                    xmlNode.AppendChild(xmlText)
                    isUpdate = True
                End If

                If (outputMode <> 0) Then
                    xmlNode = xmlDoc.CreateElement("PrintOutputType2_1_3")
                    xmlText = xmlDoc.CreateTextNode(outputMode)
                    projectNode.AppendChild(xmlNode)
                    xmlNode.AppendChild(xmlText)
                    isUpdate = True
                End If

                If (outputRangeStr <> "") Then
                    xmlNode = xmlDoc.CreateElement("PrintOptions2_1_3_PList")
                    xmlText = xmlDoc.CreateTextNode(outputRangeStr)
                    projectNode.AppendChild(xmlNode)
                    xmlNode.AppendChild(xmlText)
                    isUpdate = True
                End If

                If (colorType <> 0) Then
                    xmlNode = xmlDoc.CreateElement("PrintColorType2_1_3")
                    xmlText = xmlDoc.CreateTextNode(colorType)
                    projectNode.AppendChild(xmlNode)
                    xmlNode.AppendChild(xmlText)
                    isUpdate = True
                End If

            End If

            ' The folder is created if it is missing so that Save does not fail on a fresh history
            ' folder.
            If (isUpdate = True) Then
                If Not Directory.Exists(backUpFolder) Then Directory.CreateDirectory(backUpFolder)
                xmlDoc.Save(backXmlPath)
            End If
        End If


    End Sub

    ''' <summary>
    ''' Closes Office first, then empties Exam2_Project1 in the backup settings file, so a later
    ''' BeforeProject during the exam finds no values to apply. This runs whatever ExamEnd says, and
    ''' the base AfterClose is called last.
    ''' </summary>
    Public Overrides Sub AfterClose()

        Dim wfolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory),
                                         clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
        _App.CloseOffice(False)
        Dim wfolderBackup = Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
        Dim filePath As String = Path.Combine(wfolderBackup, "settingBackup.xml")

        Dim xmlDoc As New Xml.XmlDocument
        Dim projectNode As XmlNode = Nothing
        ' A missing file or a missing project node leaves everything as it is. Otherwise the
        ' node's children are removed and the file is saved.
        If IO.File.Exists(filePath) Then
            xmlDoc.LoadXml(My.Computer.FileSystem.ReadAllText(filePath))

            projectNode = xmlDoc.SelectSingleNode("root").SelectSingleNode("Exam2_Project1")

            If Not IsNothing(projectNode) Then

                projectNode.RemoveAll()
                xmlDoc.Save(filePath)
            End If
        End If

        MyBase.AfterClose()
    End Sub

    ''' <summary>
    ''' 採点処理。正解の場合にはTrueを返す。
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        ' Every check adds one result to ret, and the method returns ret.IsRight for all of them
        ' together.
        Dim ret As New clsResult

        logger.Info("QE01")
        Try

            Dim myPresen = App.ActivePresentation
            ' The range passes only as slide ranges that select exactly slides 3 and 4. Any other
            ' range type adds a single False.
            If (myPresen.PrintOptions.RangeType = PpPrintRangeType.ppPrintSlideRange) Then
                Dim rangeCount As Integer = myPresen.PrintOptions.Ranges.Count
                ' One or two ranges are accepted. Zero ranges or three or more add False.
                If (rangeCount >= 1 AndAlso rangeCount <= 2) Then
                    If (rangeCount = 1) Then
                        ' A single range must be 3 to 4, or 4 to 3 as the code also accepts. For
                        ' example, Start 3 and End 4 add True.
                        If (myPresen.PrintOptions.Ranges.Item(1).Start.ToString = "3") Then
                            ret.AddResult(myPresen.PrintOptions.Ranges.Item(1).End.ToString() = "4")
                        Else
                            If (myPresen.PrintOptions.Ranges.Item(1).Start.ToString = "4") Then
                                ret.AddResult(myPresen.PrintOptions.Ranges.Item(1).End.ToString() = "3")
                            Else
                                ret.AddResult(False)
                            End If
                        End If
                    Else
                        ' Two ranges must be the single slides 3 and 4 in either order. For
                        ' example, "3,4" gives 3-3 and 4-4, which add three True results. Ranges
                        ' 3-3 and 4-5 would add False for the last end check.
                        If (myPresen.PrintOptions.Ranges.Item(1).Start.ToString = "3") Then
                            ret.AddResult(myPresen.PrintOptions.Ranges.Item(1).End.ToString() = "3")
                            ret.AddResult(myPresen.PrintOptions.Ranges.Item(2).Start.ToString() = "4")
                            ret.AddResult(myPresen.PrintOptions.Ranges.Item(2).End.ToString() = "4")
                        Else
                            If (myPresen.PrintOptions.Ranges.Item(1).Start.ToString = "4") Then
                                ret.AddResult(myPresen.PrintOptions.Ranges.Item(1).End.ToString() = "4")
                                ret.AddResult(myPresen.PrintOptions.Ranges.Item(2).Start.ToString() = "3")
                                ret.AddResult(myPresen.PrintOptions.Ranges.Item(2).End.ToString() = "3")
                            Else
                                ret.AddResult(False)
                            End If
                        End If
                    End If
                Else
                    ret.AddResult(False)
                End If
            Else
                ret.AddResult(False)
            End If
            ' Color and output type are checked whatever the range result was, so a wrong range
            ' and a right color still leave a False in ret.
            ret.AddResult(myPresen.PrintOptions.PrintColorType = PpPrintColorType.ppPrintBlackAndWhite)
            ret.AddResult(myPresen.PrintOptions.OutputType = PpPrintOutputType.ppPrintOutputSlides)

            ' The rest of the method repeats AfterProject's snapshot, so grading also stores the
            ' current print settings for a later BeforeProject, under the same ExamEnd rule.
            Dim sStartPage As String = ""
            Dim sEndPage As String = ""
            Dim sOption As String = ""
            Dim sColorMode As String = ""

            Dim colorType As Integer = 0
            Dim slideNoStr As String = ""
            Dim outputMode As Integer = 0
            Dim outputRangeStr As String = ""
            Dim outputRangeLists As New List(Of String)
            Dim outputRangeNo As Integer = 0

            colorType = myPresen.PrintOptions.PrintColorType
            outputMode = myPresen.PrintOptions.OutputType

            ' The range is read as in AfterProject. One range is stored as S/E with "hyphen", and
            ' several ranges are stored as a comma list of their start slides with "comma".
            Select Case myPresen.PrintOptions.RangeType.ToString
                Case "ppPrintSlideRange"
                    If (myPresen.PrintOptions.Ranges.Count >= 1) Then
                        If (myPresen.PrintOptions.Ranges.Count = 1) Then
                            sStartPage = myPresen.PrintOptions.Ranges.Item(1).Start.ToString
                            sEndPage = myPresen.PrintOptions.Ranges.Item(1).End.ToString
                            sOption = "hyphen"

                        Else
                            For i As Integer = 1 To myPresen.PrintOptions.Ranges.Count
                                outputRangeLists.Add(myPresen.PrintOptions.Ranges.Item(i).Start)
                            Next
                            outputRangeStr = String.Join(",", outputRangeLists.ToArray)
                            sOption = "comma"
                        End If
                    End If
            End Select



            Dim xmlName As String = "settingBackup.xml"
            Dim wfolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory),
                                                    clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            Dim backUpFolder As String = Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")

            Dim backXmlPath As String = Path.Combine(backUpFolder, xmlName)
            Dim xmlDoc As New XmlDocument
            Dim isUpdate As Boolean = False


            Dim rootNode As XmlNode = Nothing
            Dim projectNode As XmlNode = Nothing

            Dim startMenu As MOS365.fomStartMenu = My.Forms.fomStartMenu
            Dim fomExam As MOS365.fomExam = My.Forms.fomExam

            ' When no backup file exists, a new document is built, and it is saved even when it
            ' holds no values.
            If Not File.Exists(backXmlPath) AndAlso fomExam.ExamEnd = False Then

                xmlDoc.AppendChild(xmlDoc.CreateProcessingInstruction("xml", "version=""1.0"" encoding=""Shift_JIS"""))
                rootNode = xmlDoc.CreateElement("root")
                xmlDoc.AppendChild(rootNode)
                projectNode = xmlDoc.CreateElement("Exam2_Project1")
                rootNode.AppendChild(projectNode)

                Dim xmlNode As XmlNode = Nothing
                Dim xmlText As XmlText = Nothing

                If (sStartPage <> "") Then
                    xmlNode = xmlDoc.CreateElement("PrintOptions2_1_3_S")
                    xmlText = xmlDoc.CreateTextNode(sStartPage)
                    projectNode.AppendChild(xmlNode)
                    xmlNode.AppendChild(xmlText)
                End If

                If (sEndPage <> "") Then
                    xmlNode = xmlDoc.CreateElement("PrintOptions2_1_3_E")
                    xmlText = xmlDoc.CreateTextNode(sEndPage)
                    projectNode.AppendChild(xmlNode)
                    xmlNode.AppendChild(xmlText)
                End If

                If (sOption <> "") Then
                    xmlNode = xmlDoc.CreateElement("PrintOptions2_1_3_P")
                    xmlText = xmlDoc.CreateTextNode(sOption)
                    projectNode.AppendChild(xmlNode)
                    xmlNode.AppendChild(xmlText)
                End If

                If (outputMode <> 0) Then
                    xmlNode = xmlDoc.CreateElement("PrintOutputType2_1_3")
                    xmlText = xmlDoc.CreateTextNode(outputMode)
                    projectNode.AppendChild(xmlNode)
                    xmlNode.AppendChild(xmlText)
                End If

                If (outputRangeStr <> "") Then
                    xmlNode = xmlDoc.CreateElement("PrintOptions2_1_3_PList")
                    xmlText = xmlDoc.CreateTextNode(outputRangeStr)
                    projectNode.AppendChild(xmlNode)
                    xmlNode.AppendChild(xmlText)
                End If

                If (colorType <> 0) Then
                    xmlNode = xmlDoc.CreateElement("PrintColorType2_1_3")
                    xmlText = xmlDoc.CreateTextNode(colorType)
                    projectNode.AppendChild(xmlNode)
                    xmlNode.AppendChild(xmlText)
                End If

                isUpdate = True

            ElseIf fomExam.ExamEnd = False Then

                ' When the backup file exists, its project node is emptied, saved and refilled. It
                ' is saved again below only if at least one value was written.
                xmlDoc.LoadXml(My.Computer.FileSystem.ReadAllText(backXmlPath))
                rootNode = xmlDoc.SelectSingleNode("root")
                projectNode = rootNode.SelectSingleNode("Exam2_Project1")
                Dim nodeElem = rootNode.ChildNodes

                Dim xmlNode As XmlNode = Nothing
                Dim xmlText As XmlText = Nothing
                If Not IsNothing(projectNode) Then
                    projectNode.RemoveAll()
                    xmlDoc.Save(backXmlPath)
                    rootNode.AppendChild(projectNode)
                Else
                    xmlDoc.AppendChild(rootNode)
                    projectNode = xmlDoc.CreateElement("Exam2_Project1")
                    rootNode.AppendChild(projectNode)
                End If

                xmlDoc.Save(backXmlPath)

                If (sStartPage <> "") Then
                    xmlNode = xmlDoc.CreateElement("PrintOptions2_1_3_S")
                    xmlText = xmlDoc.CreateTextNode(sStartPage)
                    projectNode.AppendChild(xmlNode)
                    xmlNode.AppendChild(xmlText)
                    isUpdate = True
                End If

                If (sEndPage <> "") Then
                    xmlNode = xmlDoc.CreateElement("PrintOptions2_1_3_E")
                    xmlText = xmlDoc.CreateTextNode(sEndPage)
                    projectNode.AppendChild(xmlNode)
                    xmlNode.AppendChild(xmlText)
                    isUpdate = True
                End If

                If (sOption <> "") Then
                    xmlNode = xmlDoc.CreateElement("PrintOptions2_1_3_P")
                    xmlText = xmlDoc.CreateTextNode(sOption)
                    projectNode.AppendChild(xmlNode)
                    xmlNode.AppendChild(xmlText)
                    isUpdate = True
                End If

                If (outputMode <> 0) Then
                    xmlNode = xmlDoc.CreateElement("PrintOutputType2_1_3")
                    xmlText = xmlDoc.CreateTextNode(outputMode)
                    projectNode.AppendChild(xmlNode)
                    xmlNode.AppendChild(xmlText)
                    isUpdate = True
                End If

                If (outputRangeStr <> "") Then
                    xmlNode = xmlDoc.CreateElement("PrintOptions2_1_3_PList")
                    xmlText = xmlDoc.CreateTextNode(outputRangeStr)
                    projectNode.AppendChild(xmlNode)
                    xmlNode.AppendChild(xmlText)
                    isUpdate = True
                End If

                If (colorType <> 0) Then
                    xmlNode = xmlDoc.CreateElement("PrintColorType2_1_3")
                    xmlText = xmlDoc.CreateTextNode(colorType)
                    projectNode.AppendChild(xmlNode)
                    xmlNode.AppendChild(xmlText)
                    isUpdate = True
                End If

            End If

            ' The backup folder is created if it is missing, and the rebuilt document is then
            ' saved.
            If (isUpdate = True) Then
                If Not Directory.Exists(backUpFolder) Then Directory.CreateDirectory(backUpFolder)
                xmlDoc.Save(backXmlPath)
            End If

        Catch ex As Exception
            ' Any exception from reading, grading or saving adds a False result. Results added
            ' before the exception stay in ret.
            logger.Warn("QE03")
            ret.AddResult(False)
        End Try

        logger.Info("QE02")
        ' The returned value reflects every result that was added, including the False added by
        ' the exception handler.
        Return ret.IsRight
    End Function

End Class

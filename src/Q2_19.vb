' Carries four print settings (output type, collate, copies, notes orientation) between task
' sessions through settingBackup.xml, under an Exam2_Project3 section, and marks them.
' BeforeProject moves the file from the study folder to the history backup folder during the exam,
' then applies the stored values. AfterProject and Mark write the current values back, and
' AfterClose empties the section in review modes for question 19. A setting equal to its sentinel,
' 0 or 1 for collate, is neither written nor applied.
Imports System.IO
Imports System.Xml
Imports Microsoft.Office.Interop.PowerPoint
Imports Microsoft.Office.Interop
Imports MOS365.clsMos
Imports MOS365.clsMosBase
Imports System.Drawing.Bitmap
Imports Microsoft.Office.Core

Public Class Q2_19
    Inherits Q2Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ219")

    ''' <summary>
    ''' The view reset and the hiding of the two command bars run on every call; the restore below
    ''' runs only when isTask is True.
    ''' </summary>
    Public Overrides Sub BeforeProject(isTask As Boolean)

        _PowerPoint.App.ActiveWindow.ViewType = PpViewType.ppViewNormal
        _PowerPoint.App.CommandBars("Comments").Visible = False
        _PowerPoint.App.CommandBars("Custom Animation").Visible = False


        If isTask Then
            Dim cp = Path.Combine(
                System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory),
                _StudyDocumentsFolderName, _StudyFolderName)
            ' AfterProject, AfterClose and Mark all build this same backup folder and
            ' settingBackup.xml path.
            Dim backupFolderPath = Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
            Dim xmlName As String = "settingBackup.xml"

            Dim presentation = _PowerPoint.App.ActivePresentation
            Dim settingFilePath As String
            settingFilePath = ""
            ' ExamEnd is read three times here. While it is False the backup folder is created,
            ' filled and read; once it is True only the study-folder file is read.
            Dim exam = My.Forms.fomExam
            If Not exam.ExamEnd Then
                If Not Directory.Exists(backupFolderPath) Then
                    Directory.CreateDirectory(backupFolderPath)
                End If
            End If

            Dim fnF = Path.Combine(cp, xmlName)
            Dim fnF2 = Path.Combine(backupFolderPath, xmlName)

            If Not exam.ExamEnd Then
                ' The Then branch is empty: with no file in the study folder nothing moves, and
                ' any existing backup copy is kept.
                If Not File.Exists(System.IO.Path.Combine(cp, xmlName)) Then
                Else
                    ' File.Copy without overwrite throws when the target exists, so the older
                    ' backup copy is deleted first.
                    If File.Exists(System.IO.Path.Combine(backupFolderPath, xmlName)) Then
                        File.Delete(System.IO.Path.Combine(backupFolderPath, xmlName))
                    End If
                    File.Copy(System.IO.Path.Combine(cp, xmlName), System.IO.Path.Combine(backupFolderPath, xmlName))
                    ' Deleting the source makes this a move, so a later BeforeProject in the same
                    ' exam finds no study-folder file and reads the backup copy, which
                    ' AfterProject and Mark rewrite.
                    File.Delete(System.IO.Path.Combine(cp, xmlName))
                End If
            End If

            ' Example: during the exam this is <history>\backup\settingBackup.xml; after ExamEnd
            ' it is the file in the desktop study folder.
            If exam.ExamEnd Then
                settingFilePath = fnF '回答のあるファイルたち
            Else
                settingFilePath = fnF2 'バックアップ側から確認する。
            End If

            Dim _XmlDocument1 As New XmlDocument

            Dim xmlSecL1 As XmlNode = Nothing
            Dim printOutputType As Integer
            Dim printNotesOrientation As Integer
            ' The starting values are the sentinels. A setting missing from the file keeps its
            ' sentinel and is not applied.
            Dim printCollate As Integer = 1
            Dim printCopies As Integer = 0

            printOutputType = 0
            printNotesOrientation = 0
            printCollate = 1
            printCopies = 0

            ' With no file, all four stay at their sentinels and the presentation keeps its own
            ' print settings.
            If IO.File.Exists(settingFilePath) Then
                _XmlDocument1.LoadXml(My.Computer.FileSystem.ReadAllText(settingFilePath))


                xmlSecL1 = _XmlDocument1.SelectSingleNode("root").SelectSingleNode("Exam2_Project3")

                If Not IsNothing(xmlSecL1) Then
                    ' Iterating an XmlNode enumerates its children, and elements with other names
                    ' are ignored. CInt throws on non-numeric text, and this Sub has no Catch.
                    For Each n3 As XmlNode In xmlSecL1
                        Dim k As String = n3.LocalName
                        Select Case k
                            Case "PrintOutputType2_3_7"
                                printOutputType = CInt(n3.InnerText)
                            Case "PrintCollate2_3_7"
                                printCollate = CInt(n3.InnerText)
                            Case "PrintNumber2_3_7"
                                printCopies = CInt(n3.InnerText)
                            Case "PrintNotesOrientation2_3_7"
                                printNotesOrientation = CInt(n3.InnerText)
                        End Select
                    Next
                End If

            End If


            If printOutputType <> 0 Then
                presentation.PrintOptions.OutputType = printOutputType
            End If

            ' Collate's sentinel is 1, so a stored 0 (msoFalse) or -1 (msoTrue) is applied.
            If printCollate <> 1 Then
                presentation.PrintOptions.Collate = printCollate
            End If

            ' Example: a stored PrintNumber2_3_7 of "2" gives printCopies 2, which differs from 0,
            ' so NumberOfCopies becomes 2.
            If printCopies <> 0 Then
                presentation.PrintOptions.NumberOfCopies = printCopies
            End If


            If printNotesOrientation <> 0 Then
                presentation.PageSetup.NotesOrientation = printNotesOrientation
            End If

        End If


    End Sub

    ''' <summary>
    ''' Saves a snapshot of the four current print settings to the backup file, only for a task and
    ''' only while the exam has not ended.
    ''' </summary>
    Public Overrides Sub AfterProject(isTask As Boolean)
        If isTask Then

            Dim presentation = _PowerPoint.App.ActivePresentation
            Dim printOutputType As Integer
            printOutputType = 0
            Dim printCollate As Integer
            printCollate = 1
            Dim printCopies As Integer
            printCopies = 0
            Dim printNotesOrientation As Integer
            printNotesOrientation = 0
            ' The sentinel assignments above are overwritten here; they matter only in the
            ' comparisons that choose which elements are written.
            printOutputType = presentation.PrintOptions.OutputType
            printNotesOrientation = presentation.PageSetup.NotesOrientation
            printCollate = presentation.PrintOptions.Collate
            printCopies = presentation.PrintOptions.NumberOfCopies
            Dim xmlName As String = "settingBackup.xml"
            Dim backupFolderPath = Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
            Dim xmlpath As String
            xmlpath = Path.Combine(backupFolderPath, xmlName)

            Dim _XmlDocument1 As New XmlDocument

            Dim xmlRootNode As XmlNode
            Dim Entry As Boolean
            Entry = False
            Dim xmlSecL1 As XmlNode
            xmlSecL1 = Nothing

            Dim startMenu = My.Forms.fomStartMenu
            'backUp確認後かつExam中
            Dim exam = My.Forms.fomExam
            ' The first branch runs when no backup file exists yet during the exam, and builds a
            ' new document. Otherwise the existing file is loaded and its section rebuilt. After
            ' ExamEnd, neither branch writes anything.
            If (Not File.Exists(xmlpath) AndAlso Not exam.ExamEnd()) Then
                _XmlDocument1.AppendChild(_XmlDocument1.CreateProcessingInstruction("xml", "version=""1.0"" encoding=""Shift_JIS"""))
                xmlRootNode = _XmlDocument1.CreateElement("root")
                _XmlDocument1.AppendChild(xmlRootNode)

                Dim xmlNode1 As XmlNode = Nothing
                Dim xmltext As XmlText = Nothing

                xmlSecL1 = _XmlDocument1.CreateElement("Exam2_Project3")
                xmlRootNode.AppendChild(xmlSecL1)

                If printOutputType <> 0 Then

                    xmlNode1 = _XmlDocument1.CreateElement("PrintOutputType2_3_7")
                    ' CreateTextNode takes a String, so the Integer is converted implicitly: two
                    ' copies is stored as "2", which BeforeProject reads back with CInt.
                    xmltext = _XmlDocument1.CreateTextNode(printOutputType)
                    xmlSecL1.AppendChild(xmlNode1)
                    xmlNode1.AppendChild(xmltext)
                End If

                If printCollate <> 1 Then

                    xmlNode1 = _XmlDocument1.CreateElement("PrintCollate2_3_7")
                    xmltext = _XmlDocument1.CreateTextNode(printCollate)
                    xmlSecL1.AppendChild(xmlNode1)
                    xmlNode1.AppendChild(xmltext)
                End If
                If printCopies <> 0 Then

                    xmlNode1 = _XmlDocument1.CreateElement("PrintNumber2_3_7")
                    xmltext = _XmlDocument1.CreateTextNode(printCopies)
                    xmlSecL1.AppendChild(xmlNode1)
                    xmlNode1.AppendChild(xmltext)
                End If

                If printNotesOrientation <> 0 Then

                    xmlNode1 = _XmlDocument1.CreateElement("PrintNotesOrientation2_3_7")
                    xmltext = _XmlDocument1.CreateTextNode(printNotesOrientation)
                    xmlSecL1.AppendChild(xmlNode1)
                    xmlNode1.AppendChild(xmltext)
                End If
                ' Entry is True even when every value is at its sentinel, so the file is created
                ' with an empty section. That file's existence sends later calls to the load
                ' branch.
                Entry = True
            Else
                If Not exam.ExamEnd Then
                    ' The existing file is loaded so that other content under root survives the
                    ' saves below.
                    _XmlDocument1.LoadXml(My.Computer.FileSystem.ReadAllText(xmlpath))
                    xmlRootNode = _XmlDocument1.SelectSingleNode("root")
                    xmlSecL1 = xmlRootNode.SelectSingleNode("Exam2_Project3")
                    Dim _NodeList1 As XmlNodeList
                    _NodeList1 = xmlRootNode.ChildNodes
                    Dim xmlNode1 As XmlNode = Nothing
                    Dim xmltext As XmlText = Nothing
                    If Not IsNothing(xmlSecL1) Then
                        ' Clearing and saving first means a stored value is dropped when the user
                        ' puts the setting back to its default. Entry stays False then, and the
                        ' two saves in this branch are the only ones.
                        xmlSecL1.RemoveAll()
                        _XmlDocument1.Save(xmlpath)
                        ' AppendChild on a node already under root moves it to the end of root's
                        ' children, so the cleared section becomes root's last child.
                        xmlRootNode.AppendChild(xmlSecL1)
                    Else
                        _XmlDocument1.AppendChild(xmlRootNode)
                        xmlSecL1 = _XmlDocument1.CreateElement("Exam2_Project3")
                        xmlRootNode.AppendChild(xmlSecL1)
                    End If
                    _XmlDocument1.Save(xmlpath)
                    If printOutputType <> 0 Then

                        xmlNode1 = _XmlDocument1.CreateElement("PrintOutputType2_3_7")
                        xmltext = _XmlDocument1.CreateTextNode(printOutputType)
                        xmlSecL1.AppendChild(xmlNode1)
                        xmlNode1.AppendChild(xmltext)
                        Entry = True
                    End If

                    If printCollate <> 1 Then

                        xmlNode1 = _XmlDocument1.CreateElement("PrintCollate2_3_7")
                        xmltext = _XmlDocument1.CreateTextNode(printCollate)
                        xmlSecL1.AppendChild(xmlNode1)
                        xmlNode1.AppendChild(xmltext)
                        Entry = True
                    End If
                    If printCopies <> 0 Then

                        xmlNode1 = _XmlDocument1.CreateElement("PrintNumber2_3_7")
                        xmltext = _XmlDocument1.CreateTextNode(printCopies)
                        xmlSecL1.AppendChild(xmlNode1)
                        xmlNode1.AppendChild(xmltext)
                        Entry = True
                    End If

                    If printNotesOrientation <> 0 Then

                        xmlNode1 = _XmlDocument1.CreateElement("PrintNotesOrientation2_3_7")
                        xmltext = _XmlDocument1.CreateTextNode(printNotesOrientation)
                        xmlSecL1.AppendChild(xmlNode1)
                        xmlNode1.AppendChild(xmltext)
                        Entry = True

                    End If
                End If
            End If


            If Entry Then

                ' The first branch can get here before any backup folder exists, and
                ' XmlDocument.Save throws on a missing directory.
                If Not Directory.Exists(backupFolderPath) Then
                    Directory.CreateDirectory(backupFolderPath)
                End If

                _XmlDocument1.Save(xmlpath)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Closes Office, then, in the per-task, missed and marked review modes, empties the stored
    ''' section for question 19 so that a later BeforeProject reading this file applies nothing.
    ''' </summary>
    Public Overrides Sub AfterClose()

        Dim cp = Path.Combine(
          System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory),
          _StudyDocumentsFolderName, _StudyFolderName)

        ' The cleanup below reads no presentation state, so it can run after Office is closed.
        _App.CloseOffice(False)
        Dim backupFolderPath = Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
        Dim xmlName As String = "settingBackup.xml"
        Dim xmlpath As String
        xmlpath = Path.Combine(backupFolderPath, xmlName)

        Dim _XmlDocument1 As New XmlDocument
        Dim xmlRootNode As XmlNode
        Dim xmlSecL1 As XmlNode
        xmlSecL1 = Nothing

        '復習モード
        If My.Forms.fomExam.ReviewMode = fomExam.ReviewModes.Pertask _
               OrElse My.Forms.fomExam.ReviewMode = fomExam.ReviewModes.Miss _
               OrElse My.Forms.fomExam.ReviewMode = fomExam.ReviewModes.Mark Then
            '対象問題がない問題
            If (_ExamQuest.QuestNo = 19 _
                AndAlso File.Exists(xmlpath)) Then
                _XmlDocument1.LoadXml(My.Computer.FileSystem.ReadAllText(xmlpath))
                xmlRootNode = _XmlDocument1.SelectSingleNode("root")
                xmlSecL1 = xmlRootNode.SelectSingleNode("Exam2_Project3")
                If Not IsNothing(xmlSecL1) Then
                    ' RemoveAll keeps the Exam2_Project3 element but drops its children, so the
                    ' file remains and AfterProject later takes its load branch.
                    xmlSecL1.RemoveAll()
                    _XmlDocument1.Save(xmlpath)
                End If
            End If
        End If

        ' The base AfterClose runs last, after the backup file has been cleared.
        MyBase.AfterClose()
    End Sub

    ''' <summary>
    ''' Adds four checks for the required print settings, then saves those settings to the backup
    ''' file under the same rules as AfterProject.
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult()

        logger.Info("QE01")

        Try

            Dim presentation = _PowerPoint.App.ActivePresentation

            ' Each setting is a separate check, so one wrong setting fails its own check while the
            ' others still pass.
            result.AddResult(presentation.PageSetup.NotesOrientation = MsoOrientation.msoOrientationVertical)
            result.AddResult(presentation.PrintOptions.NumberOfCopies = 2)
            result.AddResult(presentation.PrintOptions.OutputType = PpPrintOutputType.ppPrintOutputNotesPages)
            result.AddResult(presentation.PrintOptions.Collate = MsoTriState.msoTrue)

            Dim printOutputType As Integer
            printOutputType = 0
            Dim printCollate As Integer
            printCollate = 1
            Dim printCopies As Integer
            printCopies = 0
            Dim printNotesOrientation As Integer
            printNotesOrientation = 0
            ' The settings just checked are read again so they can be saved. On success this part
            ' adds no check, but an exception from the file work adds a failing one even if all
            ' four checks passed.
            printOutputType = presentation.PrintOptions.OutputType
            printCollate = presentation.PrintOptions.Collate
            printCopies = presentation.PrintOptions.NumberOfCopies
            printNotesOrientation = presentation.PageSetup.NotesOrientation
            Dim xmlName As String = "settingBackup.xml"
            Dim backupFolderPath = Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
            Dim xmlpath As String
            xmlpath = Path.Combine(backupFolderPath, xmlName)

            Dim _XmlDocument1 As New XmlDocument

            Dim xmlRootNode As XmlNode
            Dim Entry As Boolean
            Entry = False
            Dim xmlSecL1 As XmlNode
            xmlSecL1 = Nothing

            Dim startMenu = My.Forms.fomStartMenu
            'backUp確認後かつExam中
            Dim exam = My.Forms.fomExam
            ' Same two branches as in AfterProject: create the file when none exists during the
            ' exam, otherwise clear and rebuild the section. Nothing is written after ExamEnd.
            If (Not File.Exists(xmlpath) AndAlso Not exam.ExamEnd()) Then
                _XmlDocument1.AppendChild(_XmlDocument1.CreateProcessingInstruction("xml", "version=""1.0"" encoding=""Shift_JIS"""))
                xmlRootNode = _XmlDocument1.CreateElement("root")
                _XmlDocument1.AppendChild(xmlRootNode)

                Dim xmlNode1 As XmlNode = Nothing
                Dim xmltext As XmlText = Nothing

                xmlSecL1 = _XmlDocument1.CreateElement("Exam2_Project3")
                xmlRootNode.AppendChild(xmlSecL1)

                If printOutputType <> 0 Then

                    xmlNode1 = _XmlDocument1.CreateElement("PrintOutputType2_3_7")
                    xmltext = _XmlDocument1.CreateTextNode(printOutputType)
                    xmlSecL1.AppendChild(xmlNode1)
                    xmlNode1.AppendChild(xmltext)
                End If

                If printCollate <> 1 Then

                    xmlNode1 = _XmlDocument1.CreateElement("PrintCollate2_3_7")
                    xmltext = _XmlDocument1.CreateTextNode(printCollate)
                    xmlSecL1.AppendChild(xmlNode1)
                    xmlNode1.AppendChild(xmltext)
                End If
                If printCopies <> 0 Then

                    xmlNode1 = _XmlDocument1.CreateElement("PrintNumber2_3_7")
                    xmltext = _XmlDocument1.CreateTextNode(printCopies)
                    xmlSecL1.AppendChild(xmlNode1)
                    xmlNode1.AppendChild(xmltext)
                End If

                If printNotesOrientation <> 0 Then

                    xmlNode1 = _XmlDocument1.CreateElement("PrintNotesOrientation2_3_7")
                    xmltext = _XmlDocument1.CreateTextNode(printNotesOrientation)
                    xmlSecL1.AppendChild(xmlNode1)
                    xmlNode1.AppendChild(xmltext)
                End If
                ' As in AfterProject, a newly created file is saved even when it holds no values.
                Entry = True
            Else
                If Not exam.ExamEnd Then
                    _XmlDocument1.LoadXml(My.Computer.FileSystem.ReadAllText(xmlpath))
                    xmlRootNode = _XmlDocument1.SelectSingleNode("root")
                    xmlSecL1 = xmlRootNode.SelectSingleNode("Exam2_Project3")
                    Dim _NodeList1 As XmlNodeList
                    _NodeList1 = xmlRootNode.ChildNodes
                    Dim xmlNode1 As XmlNode = Nothing
                    Dim xmltext As XmlText = Nothing
                    If Not IsNothing(xmlSecL1) Then
                        xmlSecL1.RemoveAll()
                        _XmlDocument1.Save(xmlpath)
                        xmlRootNode.AppendChild(xmlSecL1)
                    Else
                        _XmlDocument1.AppendChild(xmlRootNode)
                        xmlSecL1 = _XmlDocument1.CreateElement("Exam2_Project3")
                        xmlRootNode.AppendChild(xmlSecL1)
                    End If
                    _XmlDocument1.Save(xmlpath)
                    If printOutputType <> 0 Then

                        xmlNode1 = _XmlDocument1.CreateElement("PrintOutputType2_3_7")
                        xmltext = _XmlDocument1.CreateTextNode(printOutputType)
                        xmlSecL1.AppendChild(xmlNode1)
                        xmlNode1.AppendChild(xmltext)
                        Entry = True
                    End If

                    ' Example: collate on is msoTrue, -1, which differs from the sentinel 1, so it
                    ' is stored as "-1" and later applied by BeforeProject.
                    If printCollate <> 1 Then

                        xmlNode1 = _XmlDocument1.CreateElement("PrintCollate2_3_7")
                        xmltext = _XmlDocument1.CreateTextNode(printCollate)
                        xmlSecL1.AppendChild(xmlNode1)
                        xmlNode1.AppendChild(xmltext)
                        Entry = True
                    End If
                    If printCopies <> 0 Then

                        xmlNode1 = _XmlDocument1.CreateElement("PrintNumber2_3_7")
                        xmltext = _XmlDocument1.CreateTextNode(printCopies)
                        xmlSecL1.AppendChild(xmlNode1)
                        xmlNode1.AppendChild(xmltext)
                        Entry = True
                    End If

                    If printNotesOrientation <> 0 Then

                        xmlNode1 = _XmlDocument1.CreateElement("PrintNotesOrientation2_3_7")
                        xmltext = _XmlDocument1.CreateTextNode(printNotesOrientation)
                        xmlSecL1.AppendChild(xmlNode1)
                        xmlNode1.AppendChild(xmltext)
                        Entry = True

                    End If
                End If
            End If


            If Entry Then

                If Not Directory.Exists(backupFolderPath) Then
                    Directory.CreateDirectory(backupFolderPath)
                End If

                ' This save sits inside Try, so a write failure is logged and becomes a failing
                ' check instead of escaping Mark.
                _XmlDocument1.Save(xmlpath)
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try

        logger.Info("QE02")

        Return result.IsRight
    End Function
End Class

' Grades one PowerPoint task and carries the presentation's print settings across sessions through
' a settingBackup.xml file. BeforeProject moves any copy left in the study folder into the history
' backup folder. It then reads the Exam2_Project3 group and applies the stored output type,
' collate, copy count and notes orientation to the active presentation. It reads the study folder
' copy once the exam has ended and the backup otherwise. AfterProject writes the current values
' back into the same group, AfterClose empties that group after Office closes, and Mark checks a
' picture's decorative flag in the exported slide XML. A value is stored only when it differs from
' its default (0, or 1 for collate), so an absent element leaves the presentation's own setting in
' place.
Imports System.Xml
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint

Public Class Q2_13
    Inherits Q2Base
    ''' <summary>
    ''' Mark logs QE01 on entry and QE02 on exit under this logger, and QE03 when it falls into its
    ''' Catch.
    ''' </summary>
    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ213")

    ''' <summary>
    ''' The view and command bar changes run on every call, while the settings restore runs only
    ''' when isTask is False.
    ''' </summary>
    Public Overrides Sub BeforeProject(isTask As Boolean)
        _PowerPoint.App.ActiveWindow.ViewType = PowerPoint.PpViewType.ppViewNormal '付箋の取得できる条件が通常である為
        ' Both command bars are looked up by their English names before any file work starts.
        _PowerPoint.App.CommandBars.Item("Comments").Visible = False
        _PowerPoint.App.CommandBars.Item("Custom Animation").Visible = False
        If Not isTask Then
            Dim tgtFolder As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName) '①このプロジェクタの置き場
            Dim bakFolder As String = IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup") '②バックアップ置き場
            Dim settingBakName As String = "settingBackup.xml" '操作を行っても保存しない設定周りを「settingBackup.xml」に保存する事にする。
            Dim activePresentation As Presentation = _PowerPoint.App.ActivePresentation
            Dim loadFile As String = ""
            With fomExam
                ' While the exam is running, the backup folder is created first so the copy below
                ' has a destination. After the exam ends, this method creates, moves and deletes
                ' nothing.
                If .ExamEnd = False AndAlso IO.Directory.Exists(bakFolder) = False Then
                    IO.Directory.CreateDirectory(bakFolder)
                End If
                Dim settingTgtPath As String = IO.Path.Combine(tgtFolder, settingBakName)
                Dim settingBakPath As String = IO.Path.Combine(bakFolder, settingBakName)
                ' A settings file left in the study folder is moved into the backup folder,
                ' replacing an older backup, because File.Copy without overwrite throws when the
                ' target exists. Deleting the source means the study folder holds no copy while
                ' the exam runs.
                If .ExamEnd = False AndAlso IO.File.Exists(settingTgtPath) Then
                    If IO.File.Exists(settingBakPath) Then
                        IO.File.Delete(settingBakPath)
                    End If
                    IO.File.Copy(settingTgtPath, settingBakPath)
                    IO.File.Delete(settingTgtPath)
                End If
                ' After the exam ends the move above is skipped, so the study folder copy is read;
                ' during the exam the backup refreshed just above is read instead.
                If .ExamEnd Then
                    loadFile = settingTgtPath
                Else
                    loadFile = settingBakPath
                End If
                Dim settingXml As XmlDocument = New XmlDocument
                Dim settingXRoot As XmlNode = Nothing
                ' These defaults mean nothing is stored: 0 for output type, copies and notes
                ' orientation, and 1 for collate. They are the same values AfterProject leaves out
                ' of the file.
                Dim seniID As Integer = 0
                Dim notesOrientationID As Integer = 0
                Dim collateID As Integer = 1
                Dim buikiID As Integer = 0

                ' A missing file, or a root without an Exam2_Project3 group, keeps all four
                ' defaults, so no print option changes. A file without a root element makes the
                ' chained SelectSingleNode call throw, and nothing in this method catches it.
                If IO.File.Exists(loadFile) = True Then
                    settingXml.LoadXml(My.Computer.FileSystem.ReadAllText(loadFile))
                    settingXRoot = settingXml.SelectSingleNode("root").SelectSingleNode("Exam2_Project3") 'このプロジェクターのルートに相当する所
                    If IsNothing(settingXRoot) = False Then
                        ' Children are matched by local name, so unknown elements are ignored and
                        ' a repeated element overwrites the earlier value. Text that does not
                        ' convert to Integer throws.
                        For Each item As XmlNode In settingXRoot
                            Dim name As String = item.LocalName
                            If name = "PrintOutputType2_3_7" Then seniID = CInt(item.InnerText)
                            If name = "PrintCollate2_3_7" Then collateID = CInt(item.InnerText)
                            If name = "PrintNumber2_3_7" Then buikiID = item.InnerText
                            If name = "PrintNotesOrientation2_3_7" Then notesOrientationID = item.InnerText
                        Next
                    End If
                End If

                ' Only non-default values reach the presentation. For example, a stored
                ' PrintNumber2_3_7 of 3 sets NumberOfCopies to 3, while an absent one leaves the
                ' current copy count as it is.
                If seniID <> 0 Then
                    activePresentation.PrintOptions.OutputType = seniID
                End If
                If collateID <> 1 Then
                    activePresentation.PrintOptions.Collate = collateID
                End If
                If buikiID <> 0 Then
                    activePresentation.PrintOptions.NumberOfCopies = buikiID
                End If
                If notesOrientationID <> 0 Then
                    activePresentation.PageSetup.NotesOrientation = notesOrientationID
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Records the presentation's current non-default print settings in the backup file's
    ''' Exam2_Project3 group for BeforeProject to restore. It does nothing on a task call.
    ''' </summary>
    Public Overrides Sub AfterProject(isTask As Boolean)
        If Not isTask Then
            Dim activePresentation As Presentation = _PowerPoint.App.ActivePresentation
            Dim seniID As Integer = 0
            Dim collateID As Integer = 1
            Dim buikiID As Integer = 0
            Dim notesOrientationID As Integer = 0
            ' These reads overwrite the initial values, which then serve only as the baselines for
            ' the comparisons below.
            seniID = activePresentation.PrintOptions.OutputType
            notesOrientationID = activePresentation.PageSetup.NotesOrientation
            collateID = activePresentation.PrintOptions.Collate
            buikiID = activePresentation.PrintOptions.NumberOfCopies

            Dim settingBakName As String = "settingBackup.xml" '操作を行っても保存しない設定周りを「settingBackup.xml」に保存する事にする。
            Dim bakFolder As String = IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup") '②バックアップ置き場
            Dim settingBakPath As String = IO.Path.Combine(bakFolder, settingBakName)
            Dim settingXml As XmlDocument = New XmlDocument
            Dim settingXRoot As XmlNode
            Dim bChanged As Boolean = False
            Dim tgroup As XmlNode = Nothing

            With fomStartMenu
                With fomExam
                    ' With no backup file yet, a fresh document is built with a Shift_JIS
                    ' declaration and a root/Exam2_Project3 group. bChanged is set whether or not
                    ' any value was added, so an empty group is still written.
                    If IO.File.Exists(settingBakPath) = False AndAlso .ExamEnd = False Then

                        settingXml.AppendChild(settingXml.CreateProcessingInstruction("xml", "version=""1.0"" encoding=""Shift_JIS"""))
                        settingXRoot = settingXml.CreateElement("root")
                        settingXml.AppendChild(settingXRoot)
                        tgroup = settingXml.CreateElement("Exam2_Project3")
                        settingXRoot.AppendChild(tgroup)

                        Dim tElement As XmlNode = Nothing
                        Dim tText As XmlText = Nothing
                        ' Example: output type 0, collate 1, copies 2 and orientation 0 give a
                        ' group holding one PrintNumber2_3_7 element with the text 2.
                        If seniID <> 0 Then
                            tElement = settingXml.CreateElement("PrintOutputType2_3_7")
                            tText = settingXml.CreateTextNode(seniID)
                            tgroup.AppendChild(tElement)
                            tElement.AppendChild(tText)
                        End If
                        If collateID <> 1 Then
                            tElement = settingXml.CreateElement("PrintCollate2_3_7")
                            tText = settingXml.CreateTextNode(collateID)
                            tgroup.AppendChild(tElement)
                            tElement.AppendChild(tText)
                        End If
                        If buikiID <> 0 Then
                            tElement = settingXml.CreateElement("PrintNumber2_3_7")
                            tText = settingXml.CreateTextNode(buikiID)
                            tgroup.AppendChild(tElement)
                            tElement.AppendChild(tText)
                        End If
                        If notesOrientationID <> 0 Then
                            tElement = settingXml.CreateElement("PrintNotesOrientation2_3_7")
                            tText = settingXml.CreateTextNode(notesOrientationID)
                            tgroup.AppendChild(tElement)
                            tElement.AppendChild(tText)
                        End If
                        bChanged = True
                    ' When the backup file exists the group is rebuilt instead of merged, so a
                    ' value returned to its default drops out of the file.
                    ElseIf .ExamEnd = False Then
                        settingXml.LoadXml(My.Computer.FileSystem.ReadAllText(settingBakPath))
                        settingXRoot = settingXml.SelectSingleNode("root")
                        tgroup = settingXRoot.SelectSingleNode("Exam2_Project3")
                        Dim clist As XmlNodeList = settingXRoot.ChildNodes

                        Dim tElement As XmlNode = Nothing
                        Dim tText As XmlText = Nothing
                        If IsNothing(tgroup) = False Then
                            tgroup.RemoveAll()
                            ' Saving here and again after this If leaves the emptied group on disk even when no
                            ' value differs and bChanged stays False.
                            settingXml.Save(settingBakPath)
                            ' AppendChild on a node that is already under root moves it to the end
                            ' of root and does not add a second copy.
                            settingXRoot.AppendChild(tgroup)
                        Else
                            settingXml.AppendChild(settingXRoot)
                            ' Without an existing group, a new empty one is created under root.
                            tgroup = settingXml.CreateElement("Exam2_Project3")
                            settingXRoot.AppendChild(tgroup)
                        End If
                        settingXml.Save(settingBakPath)

                        ' In this branch bChanged turns True only when a value differs from its
                        ' default, so an empty group is not saved again by the block below.
                        If seniID <> 0 Then
                            tElement = settingXml.CreateElement("PrintOutputType2_3_7")
                            tText = settingXml.CreateTextNode(seniID)
                            tgroup.AppendChild(tElement)
                            tElement.AppendChild(tText)
                            bChanged = True
                        End If
                        If collateID <> 1 Then
                            tElement = settingXml.CreateElement("PrintCollate2_3_7")
                            tText = settingXml.CreateTextNode(collateID)
                            tgroup.AppendChild(tElement)
                            tElement.AppendChild(tText)
                            bChanged = True
                        End If
                        If buikiID <> 0 Then
                            tElement = settingXml.CreateElement("PrintNumber2_3_7")
                            tText = settingXml.CreateTextNode(buikiID)
                            tgroup.AppendChild(tElement)
                            tElement.AppendChild(tText)
                            bChanged = True
                        End If
                        If notesOrientationID <> 0 Then
                            tElement = settingXml.CreateElement("PrintNotesOrientation2_3_7")
                            tText = settingXml.CreateTextNode(notesOrientationID)
                            tgroup.AppendChild(tElement)
                            tElement.AppendChild(tText)
                            bChanged = True
                        End If
                    End If

                    ' The folder check serves the fresh-document branch, whose target folder is
                    ' not checked anywhere else in this method.
                    If bChanged Then
                        If IO.Directory.Exists(bakFolder) = False Then
                            IO.Directory.CreateDirectory(bakFolder)
                        End If
                        settingXml.Save(settingBakPath)
                    End If


                    ' Once the exam has ended, any settingBackup.xml in the Result folder under
                    ' the study documents folder is deleted, while the backup file stays as it is.
                    Dim resultFolder As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, "Result")
                    Dim settingfile As String = "settingBackup.xml"
                    Dim settingResultPath As String = IO.Path.Combine(resultFolder, settingfile)
                    If .ExamEnd Then
                        If IO.File.Exists(settingResultPath) Then
                            IO.File.Delete(settingResultPath)
                        End If
                    End If
                End With
            End With
        End If
    End Sub

    Public Overrides Sub AfterClose()
        ' Cleanup runs only in review mode None or Project.
        If fomExam.ReviewMode = fomExam.ReviewModes.None OrElse fomExam.ReviewMode = fomExam.ReviewModes.Project Then


            Dim tgtFolder As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName) '①このプロジェクタの置き場
            ' Office is closed before the backup file is edited.
            _App.CloseOffice(False)
            Dim bakFolder As String = IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup") '②バックアップ置き場
            Dim settingBakName As String = "settingBackup.xml" '操作を行っても保存しない設定周りを「settingBackup.xml」に保存する事にする。
            Dim settingBakPath As String = IO.Path.Combine(bakFolder, settingBakName)
            Dim settingXml As XmlDocument = New XmlDocument
            Dim settingXRoot As XmlNode = Nothing
            If IO.File.Exists(settingBakPath) Then
                settingXml.LoadXml(My.Computer.FileSystem.ReadAllText(settingBakPath))
                settingXRoot = settingXml.SelectSingleNode("root").SelectSingleNode("Exam2_Project3") 'このプロジェクターのルートに相当する所
                If Not IsNothing(settingXRoot) Then
                    ' Removing the group's children leaves an empty Exam2_Project3, so the next
                    ' BeforeProject finds no values and changes no print option.
                    settingXRoot.RemoveAll()
                    settingXml.Save(settingBakPath)
                End If
            End If
        End If
        ' The base cleanup runs in every review mode, whether or not the backup was cleared.
        MyBase.AfterClose()
    End Sub


    ''' <summary>
    ''' Grades the task by finding a picture named Picture 8 on the slide returned for アレンジコース. It
    ''' then reads that picture's decorative flag from the exported slide XML.
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Dim xmlfile As String = ""
        logger.Info("QE01")
        Try

            ' A slide number of 0 or less means no slide matched, and the Else branch records a
            ' False result.
            Dim slideNO As Integer = findSlideNumber("アレンジコース")
            Dim activePresentation As Presentation = _PowerPoint.App.ActivePresentation
            Dim isPicture8Found As Boolean = False
            If slideNO > 0 Then
                Dim slide = activePresentation.Slides(slideNO)
                For Each shape As PowerPoint.Shape In slide.Shapes
                    ' Interop sees the English name, while the XML check below matches the
                    ' Japanese prefix.
                    If shape.Type = Microsoft.Office.Core.MsoShapeType.msoPicture AndAlso shape.Name = "Picture 8" Then
                        isPicture8Found = True
                    End If
                Next
            End If
            ' The decorative flag is read from the shape's extension list in the exported package,
            ' not through Interop.
            If isPicture8Found Then

                Dim xmlDom As New XmlDocument
                Dim nt As XmlNameTable = xmlDom.NameTable
                Dim ns As XmlNamespaceManager = New XmlNamespaceManager(nt)
                clsXml.AddNamespace(ns)

                Dim nodes As XmlNodeList
                ' WritePowerPointXML returns the folder of the exported package, and an empty path
                ' ends grading with False. For slide 3, the file read is that folder plus
                ' ppt\slides\slide3.xml.
                xmlfile = clsPowerPointQuest.WritePowerPointXML(_PowerPoint.App)
                If xmlfile.Length <= 0 Then
                    Return False
                End If
                xmlDom.LoadXml(My.Computer.FileSystem.ReadAllText(IO.Path.Combine(xmlfile, "ppt\slides\slide" & slideNO & ".xml")))

                ' This selects the non-visual properties of every shape on the slide, not only
                ' pictures. The name filter below narrows it down.
                nodes = xmlDom.SelectNodes("//p:cNvPr", ns)

                For Each node As XmlNode In nodes
                    Dim ste As XmlNode = node.SelectSingleNode("./a:extLst", ns)
                    ' A matching shape without an a:extLst leaves ste as Nothing, and For Each
                    ' over Nothing throws, which the Catch grades as False. Each adec:decorative
                    ' extension found adds a result that is right when its val is 1.
                    If clsOfficeQuest.BeginWith(node.Attributes("name").Value, "図 8") Then
                        For Each cnode As XmlNode In ste
                            If cnode.FirstChild.Name = "adec:decorative" Then
                                result.AddResult(CInt(cnode.FirstChild.Attributes("val").Value) = 1)
                            End If
                        Next
                    End If
                Next

            Else
                result.AddResult(False)
            End If
        Catch ex As Exception
            ' Any exception is logged as QE03 and recorded as a failed result, including a cNvPr
            ' without a name attribute or a val that is not numeric.
            logger.Warn("QE03")
            result.AddResult(False)
        Finally
            '一時ファイルを削除
            clsPowerPointQuest.DeletePowerPointXML(xmlfile)
        End Try
        logger.Info("QE02")
        Return result.IsRight
    End Function

End Class

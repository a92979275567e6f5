''' <summary>
''' Prepares PowerPoint for a print-settings task, carries the presentation's output type, handout
''' order and color type across sessions through settingBackup.xml, and marks those three settings.
''' BeforeProject and AfterProject act only when isTask is True. The first moves a study-folder copy
''' of the file into the history backup folder and applies its non-zero values; the second writes
''' the current values under root/Exam5_Project6. Mark does the same write after grading, and
''' AfterClose closes Office and empties the element. Q5_30 uses the same file and element name, so
''' values saved by one class are read by the other.
''' </summary>
Public Class Q5_31
    Inherits Q5Base
    ''' <summary>
    ''' Named logger; Mark logs QE01 on entry, QE02 on exit and QE03 when anything inside its Try
    ''' throws.
    ''' </summary>
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger("LQ531")
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Applies stored print options to the active presentation before the task starts. Acts only
    ''' when isTask is True; it reads the backup file while the exam runs and the study-folder file
    ''' once ExamEnd is True.
    ''' </summary>
    Public Overloads Overrides Sub BeforeProject(isTask As Boolean)
        If isTask = True Then
            _PowerPoint.App.ActiveWindow.ViewType = Microsoft.Office.Interop.PowerPoint.PpViewType.ppViewNormal
            _PowerPoint.App.CommandBars("Comments").Visible = False
            _PowerPoint.App.CommandBars("Custom Animation").Visible = False

            ' Study folder on the desktop, where a settingBackup.xml may wait to be moved into the
            ' history backup folder.
            Dim docFolder As String = System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            Dim backupFolderPath As String = System.IO.Path.Combine(clsMosBase.GetHistoryFolderPath, "backup")
            Dim fileName As String = "settingBackup.xml"
            Dim pptPres As Microsoft.Office.Interop.PowerPoint.Presentation
            pptPres = _PowerPoint.App.ActivePresentation
            Dim loadFilePath As String = ""

            With fomExam
                ' The folder is needed only while the exam runs, because only then is the backup
                ' path moved into and read below.
                If .ExamEnd = False AndAlso System.IO.Directory.Exists(backupFolderPath) = False Then
                    System.IO.Directory.CreateDirectory(backupFolderPath)
                End If

                Dim studyProjectFilePath As String = System.IO.Path.Combine(docFolder, fileName)
                Dim backupProjectFilePath As String = System.IO.Path.Combine(backupFolderPath, fileName)

                ' Deletes any old backup first, because File.Copy without overwrite throws when
                ' the target exists. The source is then deleted, so the study copy is used once
                ' and later runs read the backup.
                If .ExamEnd = False AndAlso System.IO.File.Exists(studyProjectFilePath) Then
                    If System.IO.File.Exists(backupProjectFilePath) Then
                        System.IO.File.Delete(backupProjectFilePath)
                    End If
                    System.IO.File.Copy(studyProjectFilePath, backupProjectFilePath)
                    System.IO.File.Delete(studyProjectFilePath)
                End If

                ' Example: with ExamEnd True, the study-folder file is read, and the block above
                ' has not moved it.
                If .ExamEnd = True Then
                    loadFilePath = studyProjectFilePath
                Else
                    loadFilePath = backupProjectFilePath
                End If

                Dim doc As New System.Xml.XmlDocument()
                Dim nd As System.Xml.XmlNode = Nothing
                ' Zero means not stored: writers add an element only for a non-zero value, and
                ' only non-zero values are applied below.
                Dim outputType As Integer = 0
                Dim handoutOrder As Integer = 0
                Dim colorType As Integer = 0

                If System.IO.File.Exists(loadFilePath) Then
                    '第1の部屋 要素'root'を取得
                    doc.LoadXml(My.Computer.FileSystem.ReadAllText(loadFilePath))
                    ' The root element must exist, since the lookup is chained on it; without
                    ' Exam5_Project6 all three values stay zero.
                    nd = doc.SelectSingleNode("root").SelectSingleNode("Exam5_Project6")
                    If IsNothing(nd) = False Then
                        ' Unrecognised children are skipped and a repeated name keeps its last
                        ' value. CInt throws on non-numeric text, and nothing here catches it.
                        For Each ndval As System.Xml.XmlNode In nd
                            Select Case ndval.LocalName
                                Case "PrintOutputType5_6_2"
                                    outputType = CInt(ndval.InnerText)
                                Case "PrintHandoutOrder5_6_2"
                                    handoutOrder = CInt(ndval.InnerText)
                                Case "PrintColorType5_6_2"
                                    colorType = CInt(ndval.InnerText)
                            End Select
                        Next ndval
                    End If
                End If

                If outputType <> 0 Then pptPres.PrintOptions.OutputType = outputType
                If handoutOrder <> 0 Then pptPres.PrintOptions.HandoutOrder = handoutOrder
                ' The color type is applied in print preview. PowerPoint is then brought forward
                ' and its first window activated, and focus returns to the exam form before
                ' SendEsc is called.
                If colorType <> 0 Then
                    _PowerPoint.App.ActiveWindow.ViewType = Microsoft.Office.Interop.PowerPoint.PpViewType.ppViewPrintPreview
                    pptPres.PrintOptions.PrintColorType = colorType
                    _PowerPoint.SetForeground()
                    _PowerPoint.App.Windows(1).Activate()
                    fomExam.Activate()
                    Me.SendEsc()
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Writes the current print options into the backup file so the next BeforeProject can restore
    ''' them. Acts only when isTask is True.
    ''' </summary>
    Public Overrides Sub AfterProject(isTask As Boolean)
        If isTask = True Then
            Dim pptPres = _PowerPoint.App.ActivePresentation
            Dim forOutputType As Integer = 0
            Dim forHandoutOrder As Integer = 0
            Dim forColorType As Integer = 0

            With pptPres
                forOutputType = .PrintOptions.OutputType
                forHandoutOrder = .PrintOptions.HandoutOrder
                forColorType = .PrintOptions.PrintColorType
            End With

            Dim fileName As String = "settingBackup.xml"
            Dim docFolder As String = System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            Dim backupFolderPath As String = System.IO.Path.Combine(clsMosBase.GetHistoryFolderPath, "backup")
            Dim backupFilePath As String = System.IO.Path.Combine(backupFolderPath, fileName)
            Dim doc As New System.Xml.XmlDocument()
            Dim nd As System.Xml.XmlNode
            Dim needSave As Boolean = False
            Dim xNode As System.Xml.XmlNode = Nothing
            Dim exam As fomExam = fomExam
            ' When the exam has ended, neither branch runs, needSave stays False and the backup
            ' file is not touched.
            If System.IO.File.Exists(backupFilePath) = False AndAlso exam.ExamEnd = False Then
                ' New file: a Shift_JIS declaration, a root element and an Exam5_Project6 element,
                ' with one child per non-zero value.
                doc.AppendChild(doc.CreateProcessingInstruction("xml", "version=""1.0"" encoding=""Shift_JIS"""))
                nd = doc.CreateElement("root")
                doc.AppendChild(nd)
                xNode = doc.CreateElement("Exam5_Project6")
                nd.AppendChild(xNode)
                Dim ndElmnt As System.Xml.XmlNode = Nothing
                Dim ndText As System.Xml.XmlText = Nothing
                If forOutputType <> 0 Then
                    ndElmnt = doc.CreateElement("PrintOutputType5_6_2")
                    ' The Integer is written as its decimal text, e.g. 2 becomes "2", for
                    ' BeforeProject to read back with CInt.
                    ndText = doc.CreateTextNode(forOutputType)
                    xNode.AppendChild(ndElmnt)
                    ndElmnt.AppendChild(ndText)
                End If
                If forHandoutOrder <> 0 Then
                    ndElmnt = doc.CreateElement("PrintHandoutOrder5_6_2")
                    ndText = doc.CreateTextNode(forHandoutOrder)
                    xNode.AppendChild(ndElmnt)
                    ndElmnt.AppendChild(ndText)
                End If
                If forColorType <> 0 Then
                    ndElmnt = doc.CreateElement("PrintColorType5_6_2")
                    ndText = doc.CreateTextNode(forColorType)
                    xNode.AppendChild(ndElmnt)
                    ndElmnt.AppendChild(ndText)
                End If
                needSave = True
            ElseIf exam.ExamEnd = False Then
                ' The existing file needs a root element; nd is used without a null check.
                doc.LoadXml(My.Computer.FileSystem.ReadAllText(backupFilePath))
                nd = doc.SelectSingleNode("root")
                xNode = nd.SelectSingleNode("Exam5_Project6")
                Dim xnList As System.Xml.XmlNodeList = nd.ChildNodes
                Dim ndElmnt As System.Xml.XmlNode = Nothing
                Dim ndText As System.Xml.XmlText = Nothing
                If IsNothing(xNode) = False Then
                    ' RemoveAll clears children and attributes, so zero values from this session
                    ' remove entries saved earlier. Re-appending the element moves it to the end
                    ' of root's children.
                    xNode.RemoveAll()
                    doc.Save(backupFilePath)
                    nd.AppendChild(xNode)
                Else
                    ' Without an element, root keeps its place and a fresh Exam5_Project6 is
                    ' created under it.
                    doc.AppendChild(nd)
                    xNode = doc.CreateElement("Exam5_Project6")
                    nd.AppendChild(xNode)
                End If
                doc.Save(backupFilePath)
                ' needSave is set only when a non-zero value is added. If all three are zero, the
                ' file keeps the emptied element saved above.
                If forOutputType <> 0 Then
                    ndElmnt = doc.CreateElement("PrintOutputType5_6_2")
                    ndText = doc.CreateTextNode(forOutputType)
                    xNode.AppendChild(ndElmnt)
                    ndElmnt.AppendChild(ndText)
                    needSave = True
                End If
                If forHandoutOrder <> 0 Then
                    ndElmnt = doc.CreateElement("PrintHandoutOrder5_6_2")
                    ndText = doc.CreateTextNode(forHandoutOrder)
                    xNode.AppendChild(ndElmnt)
                    ndElmnt.AppendChild(ndText)
                    needSave = True
                End If
                If forColorType <> 0 Then
                    ndElmnt = doc.CreateElement("PrintColorType5_6_2")
                    ndText = doc.CreateTextNode(forColorType)
                    xNode.AppendChild(ndElmnt)
                    ndElmnt.AppendChild(ndText)
                    needSave = True
                End If
            End If

            ' Save needs the folder to exist, so it is created here if absent.
            If needSave = True Then
                If System.IO.Directory.Exists(backupFolderPath) = False Then
                    System.IO.Directory.CreateDirectory(backupFolderPath)
                End If
                doc.Save(backupFilePath)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Closes Office and then empties Exam5_Project6 in the backup file, so later sessions restore
    ''' nothing. Unlike Q5_30, this runs in every review mode; the base AfterClose runs last.
    ''' </summary>
    Public Overrides Sub AfterClose()
        Dim docFolder As String = System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
        _App.CloseOffice(False)
        Dim backupFolderPath As String = System.IO.Path.Combine(clsMosBase.GetHistoryFolderPath, "backup")
        Dim fileName As String = "settingBackup.xml"
        Dim backupFilePath As String = System.IO.Path.Combine(backupFolderPath, fileName)
        Dim doc As New System.Xml.XmlDocument()
        Dim xNode As System.Xml.XmlNode = Nothing
        ' A missing file or element leaves nothing to clear; the root element must exist for the
        ' chained lookup.
        If IO.File.Exists(backupFilePath) Then
            doc.LoadXml(My.Computer.FileSystem.ReadAllText(backupFilePath))
            xNode = doc.SelectSingleNode("root").SelectSingleNode("Exam5_Project6")
            If IsNothing(xNode) = False Then
                xNode.RemoveAll()
                doc.Save(backupFilePath)
            End If
        End If

        MyBase.AfterClose()
    End Sub

#Region "Mark"
    ''' <summary>
    ''' Grades the three print options, then saves them to the backup file the same way AfterProject
    ''' does. The save runs on every mark while the exam is running, whatever isTask is.
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        Dim result = New clsResult()
        logger.Info("QE01")
        Try
#Region "問題1"
            Dim pptPres As Microsoft.Office.Interop.PowerPoint.Presentation
            pptPres = _PowerPoint.App.ActivePresentation
            ' OutputType must be 8 and PrintColorType 3, compared as raw numbers, and HandoutOrder
            ' must be ppPrintHandoutHorizontalFirst. All three must hold.
            result.AddResult(pptPres.PrintOptions.OutputType = 8)
            result.AddResult(pptPres.PrintOptions.HandoutOrder = Microsoft.Office.Interop.PowerPoint.PpPrintHandoutOrder.ppPrintHandoutHorizontalFirst)
            result.AddResult(pptPres.PrintOptions.PrintColorType = 3)

            ' The values are read again after grading, for the save below.
            Dim forOutputType As Integer = 0
            Dim forHandoutOrder As Integer = 0
            Dim forColorType As Integer = 0
            With pptPres
                forOutputType = .PrintOptions.OutputType
                forHandoutOrder = .PrintOptions.HandoutOrder
                forColorType = .PrintOptions.PrintColorType
            End With

            Dim fileName = "settingBackup.xml"
            Dim docFolder As String = System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            Dim backupFolderPath As String = System.IO.Path.Combine(clsMosBase.GetHistoryFolderPath, "backup")
            Dim backupFilePath As String = System.IO.Path.Combine(backupFolderPath, fileName)
            Dim doc As New System.Xml.XmlDocument()
            Dim nd As System.Xml.XmlNode
            Dim needSave As Boolean = False
            Dim xNode As System.Xml.XmlNode = Nothing
            Dim stMenu As fomStartMenu = fomStartMenu
            Dim exam As fomExam = fomExam
            ' Same new-file layout as AfterProject: a Shift_JIS declaration, root, and
            ' Exam5_Project6 holding one child per non-zero value.
            If System.IO.File.Exists(backupFilePath) = False AndAlso exam.ExamEnd = False Then
                doc.AppendChild(doc.CreateProcessingInstruction("xml", "version=""1.0"" encoding=""Shift_JIS"""))
                nd = doc.CreateElement("root")
                doc.AppendChild(nd)
                xNode = doc.CreateElement("Exam5_Project6")
                nd.AppendChild(xNode)
                Dim ndElmnt As System.Xml.XmlNode = Nothing
                Dim ndText As System.Xml.XmlText = Nothing
                If forOutputType <> 0 Then
                    ndElmnt = doc.CreateElement("PrintOutputType5_6_2")
                    ndText = doc.CreateTextNode(forOutputType)
                    xNode.AppendChild(ndElmnt)
                    ndElmnt.AppendChild(ndText)
                End If
                If forHandoutOrder <> 0 Then
                    ndElmnt = doc.CreateElement("PrintHandoutOrder5_6_2")
                    ndText = doc.CreateTextNode(forHandoutOrder)
                    xNode.AppendChild(ndElmnt)
                    ndElmnt.AppendChild(ndText)
                End If
                If forColorType <> 0 Then
                    ndElmnt = doc.CreateElement("PrintColorType5_6_2")
                    ndText = doc.CreateTextNode(forColorType)
                    xNode.AppendChild(ndElmnt)
                    ndElmnt.AppendChild(ndText)
                End If
                needSave = True
            ElseIf exam.ExamEnd = False Then
                ' Existing file: the element is emptied, saved and moved to the end of root, or
                ' created if absent, before the current values are added.
                doc.LoadXml(My.Computer.FileSystem.ReadAllText(backupFilePath))
                nd = doc.SelectSingleNode("root")
                xNode = nd.SelectSingleNode("Exam5_Project6")
                Dim xnList As System.Xml.XmlNodeList = nd.ChildNodes
                Dim ndElmnt As System.Xml.XmlNode = Nothing
                Dim ndText As System.Xml.XmlText = Nothing
                If IsNothing(xNode) = False Then
                    ' RemoveAll drops earlier children, so only this session's non-zero values
                    ' remain after the save.
                    xNode.RemoveAll()
                    doc.Save(backupFilePath)
                    nd.AppendChild(xNode)
                Else
                    doc.AppendChild(nd)
                    xNode = doc.CreateElement("Exam5_Project6")
                    nd.AppendChild(xNode)
                End If
                doc.Save(backupFilePath)
                If forOutputType <> 0 Then
                    ndElmnt = doc.CreateElement("PrintOutputType5_6_2")
                    ndText = doc.CreateTextNode(forOutputType)
                    xNode.AppendChild(ndElmnt)
                    ndElmnt.AppendChild(ndText)
                End If
                If forHandoutOrder <> 0 Then
                    ndElmnt = doc.CreateElement("PrintHandoutOrder5_6_2")
                    ndText = doc.CreateTextNode(forHandoutOrder)
                    xNode.AppendChild(ndElmnt)
                    ndElmnt.AppendChild(ndText)
                End If
                If forColorType <> 0 Then
                    ndElmnt = doc.CreateElement("PrintColorType5_6_2")
                    ndText = doc.CreateTextNode(forColorType)
                    xNode.AppendChild(ndElmnt)
                    ndElmnt.AppendChild(ndText)
                End If
                ' Set in both branches; with ExamEnd True neither branch runs and the file is left
                ' as it is.
                needSave = True
            End If

            ' Example: values 8, 2 and 3 produce three children; values 0, 0 and 0 still save an
            ' empty Exam5_Project6 element.
            If needSave = True Then
                If System.IO.Directory.Exists(backupFolderPath) = False Then
                    System.IO.Directory.CreateDirectory(backupFolderPath)
                End If
                doc.Save(backupFilePath)
            End If
#End Region
        Catch ex As Exception
            ' Errors while saving are caught here too, so a backup file that cannot be read or
            ' written adds a failed check.
            logger.Warn("QE03")
            result.AddResult(False)
        End Try

        logger.Info("QE02")
        Return result.IsRight
    End Function
#End Region
End Class

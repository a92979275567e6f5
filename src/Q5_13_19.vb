' Marks five PowerPoint exam tasks and, for one of them, keeps the document window's view type
' across sessions. Q5_13 stores the view type in settingBackup.xml in the history folder's backup
' subfolder, under root/Exam5_Project2/ViewMode. AfterProject and Mark write that value,
' BeforeProject moves any desktop copy into the history folder and then reads and applies it, and
' AfterClose empties the node once Office is closed. The other classes override Mark: each reads
' the active presentation through _PowerPoint, adds every check to a clsResult, returns its
' IsRight, and records a caught exception as a failed check. Q5_19 inspects the slide master XML
' written to disk and deletes that folder afterwards.
Imports Ionic.Zip
Imports log4net
Imports System.IO
Imports System.Xml
Imports Microsoft.Office.Interop

Public Class Q5_13 : Inherits Q5Base
    ''' <summary>
    ''' Each class logs under its own logger name: QE01 at the start of Mark, QE02 at its normal
    ''' end, and QE03 for a caught exception.
    ''' </summary>
    Private logger As ILog = LogManager.GetLogger("LQ513")
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Restores the view type saved in an earlier session before the task starts; with isTask False
    ''' nothing happens. When there is no backup file or no ViewMode node, the window is set to
    ''' normal view.
    ''' </summary>
    Public Overrides Sub BeforeProject(isTask As Boolean)
        If isTask Then
            Dim desktopPath = Path.Combine(
            Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            ' While the exam runs, the history copy is the working copy. The desktop study folder
            ' copy is read only once the exam has ended.
            Dim historyPath = Path.Combine(clsMosBase.GetHistoryFolderPath, "backup")
            Dim bkName = "settingBackup.xml"

            Dim prs = _PowerPoint.App.ActivePresentation


            Dim backupPath = ""
            Dim viewMode As Integer = Microsoft.Office.Interop.PowerPoint.PpViewType.ppViewNormal
            With MOS365.fomExam
                ' The folder is created only while the exam is running, because only then is a
                ' file copied into it.
                If Not .ExamEnd AndAlso Not IO.Directory.Exists(historyPath) Then
                    IO.Directory.CreateDirectory(historyPath)
                End If

                Dim desktopBackupPath = Path.Combine(desktopPath, bkName)
                Dim historyBackupPath = Path.Combine(historyPath, bkName)
                ' A desktop copy replaces the history copy and is then deleted from the desktop,
                ' so only one copy is left to read. File.Copy without an overwrite flag fails if
                ' the target exists, which is why the history file is deleted first.
                If Not .ExamEnd AndAlso IO.File.Exists(desktopBackupPath) Then
                    If IO.File.Exists(historyBackupPath) Then
                        File.Delete(historyBackupPath)
                    End If
                    File.Copy(desktopBackupPath, historyBackupPath)
                    File.Delete(desktopBackupPath)
                End If

                ' Example: with ExamEnd True, the desktop path is read and nothing is moved. With
                ' ExamEnd False, the history path is read after the move above.
                If .ExamEnd Then
                    backupPath = desktopBackupPath
                Else
                    backupPath = historyBackupPath
                End If


                Dim bkXML As New XmlDocument
                Dim projectNd As XmlNode = Nothing
                ' If the chosen file is missing, viewMode keeps its normal-view default.
                If IO.File.Exists(backupPath) Then
                    bkXML.LoadXml(My.Computer.FileSystem.ReadAllText(backupPath))

                    projectNd = bkXML.SelectSingleNode("root").SelectSingleNode("Exam5_Project2")

                    If Not IsNothing(projectNd) Then
                        ' Only direct children of Exam5_Project2 named ViewMode are read. If there
                        ' are several, the last one read wins.
                        For Each ChildProjNode As XmlNode In projectNd
                            If ChildProjNode.LocalName = "ViewMode" Then
                                viewMode = CInt(ChildProjNode.InnerText)
                            End If
                        Next
                    End If
                End If

            End With
            ' ViewType receives the integer of a PpViewType value, for example the normal-view
            ' default when nothing was stored.
            _PowerPoint.App.ActiveWindow.ViewType = viewMode
        End If
    End Sub

    ''' <summary>
    ''' Records the window's view type at the end of the task in the history backup, so that
    ''' BeforeProject can restore it next time. Once the exam has ended, no backup is written and
    ''' only the Result folder copy is removed.
    ''' </summary>
    Public Overrides Sub AfterProject(isTask As Boolean)
        If isTask Then
            Dim desktopPath = Path.Combine(
            Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            '操作
            Dim viewMode As Integer = 0
            viewMode = _PowerPoint.App.ActiveWindow.ViewType

            Dim bKName = "settingBackup.xml"
            Dim historyPath = Path.Combine(clsMosBase.GetHistoryFolderPath, "backup")
            Dim backupPath = Path.Combine(historyPath, bKName)
            Dim bkXML As New XmlDocument
            Dim projectNd As XmlNode = Nothing
            Dim needsave As Boolean = False

            With MOS365.fomExam
                ' There are three cases. With no file and the exam running, a new document is
                ' built. With a file and the exam running, it is reloaded and rewritten. Once the
                ' exam has ended, neither happens.
                If Not IO.File.Exists(backupPath) AndAlso Not .ExamEnd Then
                    bkXML.AppendChild(bkXML.CreateProcessingInstruction("xml", "version=""1.0"" encoding=""Shift_JIS"""))
                    '  スタートノードの作成
                    Dim rootNode As XmlNode = bkXML.CreateElement("root")
                    bkXML.AppendChild(rootNode)

                    projectNd = bkXML.CreateElement("Exam5_Project2")
                    rootNode.AppendChild(projectNd)

                    Dim viewModeNd As XmlNode = Nothing
                    Dim viewModeTxtNd As XmlText = Nothing
                    ' A view type of 0 is never written, so BeforeProject falls back to normal
                    ' view for it.
                    If Not viewMode = 0 Then
                        viewModeNd = bkXML.CreateElement("ViewMode")
                        viewModeTxtNd = bkXML.CreateTextNode(CStr(viewMode))
                        projectNd.AppendChild(viewModeNd)
                        viewModeNd.AppendChild(viewModeTxtNd)
                    End If

                    ' The new document is saved even without a ViewMode child, which creates the
                    ' file with an empty project node.
                    needsave = True
                ElseIf Not .ExamEnd Then
                    ' Content outside Exam5_Project2 is kept; only that node's children are
                    ' replaced.
                    bkXML.LoadXml(My.Computer.FileSystem.ReadAllText(backupPath))

                    Dim rootNode As XmlNode = bkXML.SelectSingleNode("root")
                    projectNd = rootNode.SelectSingleNode("Exam5_Project2")

                    Dim projectCommandList As XmlNodeList = rootNode.ChildNodes
                    If Not IsNothing(projectNd) Then
                        ' RemoveAll clears the node's children and attributes, and the cleared
                        ' state is saved before a new value is added. Appending a node that is
                        ' already under root moves it to root's last position.
                        projectNd.RemoveAll()
                        bkXML.Save(backupPath)
                        rootNode.AppendChild(projectNd)
                    Else
                        bkXML.AppendChild(rootNode)
                        projectNd = bkXML.CreateElement("Exam5_Project2")
                        rootNode.AppendChild(projectNd)
                    End If

                    ' This save stores the emptied node even when the view type is 0 and needsave
                    ' stays False.
                    bkXML.Save(backupPath)

                    Dim viewModeNd As XmlNode = Nothing
                    Dim viewModeTxtNd As XmlText = Nothing
                    ' In this branch needsave is set only when a value was written, because the
                    ' emptied node has already been saved.
                    If Not viewMode = 0 Then
                        viewModeNd = bkXML.CreateElement("ViewMode")
                        viewModeTxtNd = bkXML.CreateTextNode(CStr(viewMode))
                        projectNd.AppendChild(viewModeNd)
                        viewModeNd.AppendChild(viewModeTxtNd)

                        needsave = True
                    End If

                End If
                If needsave Then
                    ' Creating the folder here lets the save succeed when BeforeProject has not
                    ' run first.
                    If Not IO.Directory.Exists(historyPath) Then
                        IO.Directory.CreateDirectory(historyPath)
                    End If
                    bkXML.Save(backupPath)
                End If
            End With

            '保存先のバックアップXMLファイルを削除する
            Dim desktopPathRst = Path.Combine(
            Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, "Result")
            ' Once the exam has ended, the backup copy in the Result folder is deleted. This is a
            ' different folder from the study folder that BeforeProject reads.
            Dim desktopFileRst = Path.Combine(desktopPathRst, "settingBackup.xml")
            With MOS365.fomExam
                If .ExamEnd AndAlso IO.File.Exists(desktopFileRst) Then
                    File.Delete(desktopFileRst)
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Runs after the task closes. Office is closed first, then this task's stored view type is
    ''' cleared so the next attempt starts from normal view, and the base class's close handling
    ''' runs last.
    ''' </summary>
    Public Overrides Sub AfterClose()
        Dim desktopPath = Path.Combine(
        Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)

        _App.CloseOffice(False)

        Dim historyPath = Path.Combine(clsMosBase.GetHistoryFolderPath, "backup")
        Dim bkName = "settingBackup.xml"
        Dim backupPath = Path.Combine(historyPath, bkName)
        Dim bkXML As New XmlDocument
        Dim projectNd As XmlNode = Nothing

        ' Without a history backup file there is nothing to clear.
        If IO.File.Exists(backupPath) Then
            bkXML.LoadXml(My.Computer.FileSystem.ReadAllText(backupPath))
            projectNd = bkXML.SelectSingleNode("root").SelectSingleNode("Exam5_Project2")

            If Not IsNothing(projectNd) Then
                ' Only the node's contents are removed; the root and project elements remain, so
                ' AfterProject later takes its reload branch.
                projectNd.RemoveAll()
                bkXML.Save(backupPath)
            End If
        End If
        MyBase.AfterClose()
    End Sub

    ''' <summary>
    ''' Checks the section and slide structure. The three basic checks come first, then the current
    ''' view type is saved exactly as AfterProject does. Only after that does the method return
    ''' False if a basic check failed, so the view type is stored even on a failed attempt.
    ''' </summary>
    Protected Overrides Function Mark() As Boolean

        Dim result As New clsResult()
        logger.Info("QE01")


        Try

            Dim prs As Microsoft.Office.Interop.PowerPoint.Presentation = _PowerPoint.App.ActivePresentation

            ' Expected titles in slide order; the first title contains a manual line break.
            Dim slideTitles() As String = {"ECO2023" & vbVerticalTab & "オフィスにおける環境活動", "環境方針", "行動目標", "具体的施策①", "具体的施策②", "具体的施策③", "環境活動WGメンバー"}
            Dim sectionNameList = New List(Of String)
            Dim viewMode As Integer = 0
            'セクションが４つ作成されている
            result.AddResult(prs.SectionProperties.Count = 4)
            'スライドが７つ作成されている
            result.AddResult(prs.Slides.Count = 7)
            'スライド一覧表示になっている
            result.AddResult(_PowerPoint.App.ActiveWindow.ViewType = Microsoft.Office.Interop.PowerPoint.PpViewType.ppViewSlideSorter)
            viewMode = _PowerPoint.App.ActiveWindow.ViewType

            Dim bKName = "settingBackup.xml"
            Dim historyPath = Path.Combine(clsMosBase.GetHistoryFolderPath, "backup")
            Dim backupPath = Path.Combine(historyPath, bKName)
            Dim bkXML As New XmlDocument
            Dim projectNd As XmlNode = Nothing
            Dim needsave As Boolean = False

            ' Same three-way save as AfterProject, so Mark also leaves the current view type in
            ' the history backup.
            With MOS365.fomExam
                If Not IO.File.Exists(backupPath) AndAlso Not .ExamEnd Then
                    bkXML.AppendChild(bkXML.CreateProcessingInstruction("xml", "version=""1.0"" encoding=""Shift_JIS"""))
                    '  スタートノードの作成
                    Dim rootNode As XmlNode = bkXML.CreateElement("root")
                    bkXML.AppendChild(rootNode)

                    projectNd = bkXML.CreateElement("Exam5_Project2")
                    rootNode.AppendChild(projectNd)

                    Dim viewModeNd As XmlNode = Nothing
                    Dim viewModeTxtNd As XmlText = Nothing
                    If Not viewMode = 0 Then
                        viewModeNd = bkXML.CreateElement("ViewMode")
                        viewModeTxtNd = bkXML.CreateTextNode(CStr(viewMode))
                        projectNd.AppendChild(viewModeNd)
                        viewModeNd.AppendChild(viewModeTxtNd)
                    End If

                    needsave = True
                ElseIf Not .ExamEnd Then
                    bkXML.LoadXml(My.Computer.FileSystem.ReadAllText(backupPath))

                    Dim rootNode As XmlNode = bkXML.SelectSingleNode("root")
                    projectNd = rootNode.SelectSingleNode("Exam5_Project2")

                    Dim projectCommandList As XmlNodeList = rootNode.ChildNodes
                    If Not IsNothing(projectNd) Then
                        projectNd.RemoveAll()
                        bkXML.Save(backupPath)
                        rootNode.AppendChild(projectNd)
                    Else
                        bkXML.AppendChild(rootNode)
                        projectNd = bkXML.CreateElement("Exam5_Project2")
                        rootNode.AppendChild(projectNd)
                    End If

                    bkXML.Save(backupPath)

                    Dim viewModeNd As XmlNode = Nothing
                    Dim viewModeTxtNd As XmlText = Nothing
                    If Not viewMode = 0 Then
                        viewModeNd = bkXML.CreateElement("ViewMode")
                        viewModeTxtNd = bkXML.CreateTextNode(CStr(viewMode))
                        projectNd.AppendChild(viewModeNd)
                        viewModeNd.AppendChild(viewModeTxtNd)

                        needsave = True
                    End If

                End If
                If needsave Then
                    If Not IO.Directory.Exists(historyPath) Then
                        IO.Directory.CreateDirectory(historyPath)
                    End If
                    bkXML.Save(backupPath)
                End If
            End With


            If Not result.IsRight Then Return False

            ' SectionProperties is 1-based and sectionNameList is 0-based, so section 1 lands at
            ' index 0.
            For i = 1 To prs.SectionProperties.Count

                sectionNameList.Add(prs.SectionProperties.Name(i))
            Next
            ' Indexes 0 to 3 exist because the earlier check already required exactly four
            ' sections.
            result.AddResult(sectionNameList(0) = "タイトル")
            result.AddResult(sectionNameList(1) = "環境活動")
            result.AddResult(sectionNameList(2) = "具体的施策")
            result.AddResult(sectionNameList(3) = "WGメンバー")


            'セクションが１つ目の部分にスライドが１枚入っている
            For i = 1 To prs.Slides.Count
                ' vbVerticalTab in slideTitles is the character PowerPoint reports for a
                ' manual line break in a title. Slide i is matched with entry i - 1.
                result.AddResult(prs.Slides(i).Shapes.Title.TextFrame.TextRange.Text = slideTitles(i - 1))

                ' Slide 1 belongs in section 1, slides 2 and 3 in section 2, slides 4 to 6 in
                ' section 3 and slide 7 in section 4. For example, slide 5 must report
                ' sectionIndex 3. The loop runs seven times because the slide-count check has
                ' already passed.
                Select Case i
                    Case 1
                        result.AddResult(prs.Slides(i).sectionIndex = 1)
                    Case 2, 3
                        result.AddResult(prs.Slides(i).sectionIndex = 2)
                    Case 4, 5, 6
                        result.AddResult(prs.Slides(i).sectionIndex = 3)
                    Case 7
                        result.AddResult(prs.Slides(i).sectionIndex = 4)
                End Select

                ' Checking after each slide stops the loop at the first slide whose title or
                ' section is wrong.
                If Not result.IsRight Then Return False
            Next

        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try

        logger.Info("QE02")
        Return result.IsRight
    End Function

End Class

Public Class Q5_14 : Inherits Q5Base
    Private logger As ILog = LogManager.GetLogger("LQ514")
    Public Sub New()
    End Sub
    Protected Overrides Function Mark() As Boolean

        Dim result As New clsResult()
        logger.Info("QE01")


        Try

            Dim slideNo = findSlideNumber("森の家　ご案内")
            Dim sld = _PowerPoint.App.ActivePresentation.Slides(slideNo)
            ' hasPhoto is added as a check after the loop, so the task fails when no shape named
            ' Picture 3 exists.
            Dim hasPhoto As Boolean = False
            ' A slide number above zero is treated as found; otherwise a single failed check is
            ' added.
            If slideNo > 0 Then
                For shNo = 1 To sld.Shapes.Count
                    Dim shp As Microsoft.Office.Interop.PowerPoint.Shape = sld.Shapes(shNo)
                    Dim hslideWidth As Single = 0
                    ' Five allowed areas in points, one per index, given as top, bottom, left and
                    ' right bounds; they reach at most 960 across and 540 down.
                    Dim top() As Single = {343.534973, 0, 399.235046, 0, 0}
                    Dim bottom() As Single = {540, 540, 540, 540, 289}
                    Dim left() As Single = {0, 0, 0, 598, 0}
                    Dim right() As Single = {409.425, 197, 960, 960, 960}
                    Dim areano As Integer = -1

                    If shp.Name = "Picture 3" Then
                        hasPhoto = True
                        result.AddResult(shp.Top >= 0 AndAlso shp.Left >= 0)
                        ' The first test that matches picks the area, in order 0 to 4, and the
                        ' four checks below hold the picture to that area's bounds. Example: Left
                        ' 100, Width 80, Top 50, Height 100 fails area 0 because its top is above
                        ' 343.5. It matches area 1 because its right edge is 180, which is at most
                        ' 197. The bound checks then pass, since 150 ≤ 540 and 180 ≤ 197.
                        If shp.Top >= 343.534973 AndAlso
                        shp.Left + shp.Width <= 409.425 Then
                            areano = 0
                        ElseIf shp.Left + shp.Width <= 197 Then
                            areano = 1
                        ElseIf shp.Top >= 399.235046 AndAlso
                        shp.Top + shp.Height <= 540 Then
                            areano = 2
                        ElseIf shp.Left >= 598 Then
                            areano = 3
                        ElseIf shp.Top + shp.Height <= 289 AndAlso
                        shp.Left + shp.Width <= 960 Then
                            areano = 4
                        End If
                        ' If no test matched, areano stays -1, the array lookup throws, and the
                        ' Catch records a failure.
                        result.AddResult(shp.Top >= top(areano))
                        result.AddResult(shp.Top + shp.Height <= bottom(areano))
                        result.AddResult(shp.Left >= left(areano))
                        result.AddResult(shp.Left + shp.Width <= right(areano))

                        Dim leftTrimming As Single = 0

                        ' A negative horizontal picture offset within the crop is taken to mean
                        ' that the left side was trimmed.
                        leftTrimming = shp.PictureFormat.Crop.PictureOffsetX
                        hslideWidth = shp.PictureFormat.Crop.ShapeWidth

                        result.AddResult(leftTrimming < 0)
                        result.AddResult(shp.AutoShapeType = Microsoft.Office.Core.MsoAutoShapeType.msoShapeRoundedRectangle)
                        '反射
                        result.AddResult(shp.Reflection.Size = 28 AndAlso shp.Reflection.Blur = 1 AndAlso shp.Reflection.Transparency = 0.62F)

                        '不透明度
                        result.AddResult(shp.Fill.PictureEffects(1).Type = Microsoft.Office.Core.MsoPictureEffectType.msoEffectPastelsSmooth)
                        ' Only the first picture effect is checked, and its first two parameters
                        ' must be named Transparency and Scaling, in that order.
                        result.AddResult(shp.Fill.PictureEffects(1).EffectParameters(1).Name = "Transparency")
                        result.AddResult(shp.Fill.PictureEffects(1).EffectParameters(2).Name = "Scaling")


                    End If

                Next '図のあるshapeを検索

            Else
                result.AddResult(False)
            End If '該当スライドにありか

            '該当の図がスライド内にない
            result.AddResult(hasPhoto)

        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try

        logger.Info("QE02")
        Return result.IsRight
    End Function
End Class
Public Class Q5_15 : Inherits Q5Base
    Private logger As ILog = LogManager.GetLogger("LQ515")
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Judges the first SmartArt shape on the slide titled 利用概要. It must have four nodes and use
    ''' the named layout, and it must hold two level-1 items, each followed by one level-2 item with
    ''' a fixed text.
    ''' </summary>
    Protected Overrides Function Mark() As Boolean

        Dim result As New clsResult()
        logger.Info("QE01")
        Try
            Dim pres As Microsoft.Office.Interop.PowerPoint.Presentation = _PowerPoint.App.ActivePresentation
            Dim slideMaster As PowerPoint.Master = pres.SlideMaster


            Dim sldNo = findSlideNumber("利用概要")
            Dim sld = pres.Slides(sldNo)

            ' Shapes are visited in collection order, and the loop ends at the first SmartArt
            ' shape, so a second SmartArt graphic is never examined.
            For Each s1 In sld.Shapes
                Dim shape As PowerPoint.Shape = s1

                If shape.HasSmartArt = Microsoft.Office.Core.MsoTriState.msoTrue Then
                    If shape.SmartArt.AllNodes.Count = 4 Then

                        Dim SmartArtNodes As Microsoft.Office.Core.SmartArtNodes
                        ' The checks below read AllNodes positions 1 to 4 and expect a parent, its
                        ' child, the next parent and that parent's child.
                        SmartArtNodes = shape.SmartArt.AllNodes

                        'レイアウトは、「横方向箇条書きリスト」を選択していること。
                        result.AddResult(shape.SmartArt.Layout.Name = "横方向箇条書きリスト")

                        'レベル１は、利用できる人、利用申込の2項目があること。
                        result.AddResult(SmartArtNodes(1).TextFrame2.TextRange.Text = "利用できる人")
                        result.AddResult(SmartArtNodes(1).Level = 1)
                        'レベル２は利用できる人の下に、「県内在住・在勤・在学の方」
                        result.AddResult(SmartArtNodes(2).TextFrame2.TextRange.Text = "県内在住・在勤・在学の方")
                        result.AddResult(SmartArtNodes(2).Level = 2)

                        result.AddResult(SmartArtNodes(3).TextFrame2.TextRange.Text = "利用申込")
                        result.AddResult(SmartArtNodes(3).Level = 1)

                        'レベル２は利用申込の下に、「利用月の6か月前から」
                        result.AddResult(SmartArtNodes(4).TextFrame2.TextRange.Text = "利用月の6か月前から")
                        result.AddResult(SmartArtNodes(4).Level = 2)
                    Else
                        ' A node count other than four fails the task without further checks.
                        result.AddResult(False)
                    End If '４つノードあり
                    Exit For
                End If 'smartArts
            Next 'shapes

        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try

        logger.Info("QE02")
        Return result.IsRight
    End Function
End Class
Public Class Q5_16 : Inherits Q5Base
    Private logger As ILog = LogManager.GetLogger("LQ516")
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Requires the slide titled 交通のご案内 to have exactly one main-sequence animation. It must be set
    ''' on a graphic shape, as an exit effect of type Fly with direction right.
    ''' </summary>
    Protected Overrides Function Mark() As Boolean

        Dim result As New clsResult()
        logger.Info("QE01")

        Try

            Dim sldNo = findSlideNumber("交通のご案内")
            If sldNo > 0 Then
                Dim sld = _PowerPoint.App.ActivePresentation.Slides(sldNo)

                'タイムラインに１項目あり
                result.AddResult(sld.TimeLine.MainSequence.Count = 1)
                '効果はフライアウト
                If sld.TimeLine.MainSequence(1).Shape.Type = Microsoft.Office.Core.MsoShapeType.msoGraphic Then
                    ' Exit True is what separates a fly-out from a fly-in, which shares the same
                    ' effect type. Only the first effect is inspected; when the count check
                    ' passes, it is the only effect.
                    result.AddResult(sld.TimeLine.MainSequence(1).Exit = Microsoft.Office.Core.MsoTriState.msoTrue)
                    result.AddResult(sld.TimeLine.MainSequence(1).EffectType = Microsoft.Office.Interop.PowerPoint.MsoAnimEffect.msoAnimEffectFly)
                    result.AddResult(sld.TimeLine.MainSequence(1).EffectParameters.Direction = Microsoft.Office.Interop.PowerPoint.MsoAnimDirection.msoAnimDirectionRight)
                Else
                    ' The animation must be on the icon.
                    result.AddResult(False)
                End If
            Else
                result.AddResult(False)
            End If '該当スライドにありか

        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try

        logger.Info("QE02")
        Return result.IsRight
    End Function
End Class
Public Class Q5_17 : Inherits Q5Base
    Private logger As ILog = LogManager.GetLogger("LQ517")
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Requires exactly one custom show, named デモンストレーション用, that lists in this order the four
    ''' slides located by their titles.
    ''' </summary>
    Protected Overrides Function Mark() As Boolean

        Dim result As New clsResult()
        logger.Info("QE01")

        Try
            Dim pres = _PowerPoint.App.ActivePresentation
            Dim slideShowSetting As Microsoft.Office.Interop.PowerPoint.SlideShowSettings = _PowerPoint.App.ActivePresentation.SlideShowSettings
            Dim checkShow As Boolean = False
            Dim slideNo1 = findSlideNumber("森の家　ご案内")
            ' vbVerticalTab stands for the manual line break inside these titles.
            Dim slideNo2 = findSlideNumber("施設で" & vbVerticalTab & "行われること")
            Dim slideNo3 = findSlideNumber("4月～9月の" & vbVerticalTab & "イベント")
            Dim slideNo4 = findSlideNumber("交通のご案内")
            ' With zero or several custom shows, no check is added here, and checkShow stays
            ' False, which fails the task below.
            If slideShowSetting.NamedSlideShows.Count = 1 Then
                Dim namedShow = slideShowSetting.NamedSlideShows.Item(1)
                If namedShow.Count = 4 Then
                    'カスタム・ショーが設定されている
                    result.AddResult(namedShow.Name = "デモンストレーション用")
                    ' Slide IDs are compared rather than slide numbers, so the show must list
                    ' these exact slides. The array is read at positions 1 to 4 in show order.
                    Dim ids As Array = namedShow.SlideIDs
                    result.AddResult(CInt(ids.GetValue(1)) = pres.Slides(slideNo1).SlideID)
                    result.AddResult(CInt(ids.GetValue(2)) = pres.Slides(slideNo2).SlideID)
                    result.AddResult(CInt(ids.GetValue(3)) = pres.Slides(slideNo3).SlideID)
                    result.AddResult(CInt(ids.GetValue(4)) = pres.Slides(slideNo4).SlideID)
                    checkShow = True
                Else
                    result.AddResult(False)
                End If
            End If

            '該当スライドにありか
            result.AddResult(checkShow)

        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try

        logger.Info("QE02")
        Return result.IsRight
    End Function
End Class
Public Class Q5_18 : Inherits Q5Base
    Private logger As ILog = LogManager.GetLogger("LQ518")
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Checks slide 6 by position. The deck must have seven slides, and the title must match with
    ''' or without a line break. The first table on the slide must have ten rows, with three heading
    ''' texts in row 1 and every other cell empty.
    ''' </summary>
    Protected Overrides Function Mark() As Boolean

        Dim result As New clsResult()
        logger.Info("QE01")
        Try

            Dim pres = _PowerPoint.App.ActivePresentation
            Dim slide As Microsoft.Office.Interop.PowerPoint.Slide = pres.Slides(6)
            Dim hasTable As Boolean = False

            result.AddResult(pres.Slides.Count = 7)

            '  図形の見出しのTextRange オブジェクトを定義します。
            Dim trng6 As Microsoft.Office.Interop.PowerPoint.TextRange
            Dim tble As Microsoft.Office.Interop.PowerPoint.Table = Nothing

            ' 図形の見出しのTextRange オブジェクトを設定します。
            trng6 = slide.Shapes.Title.TextFrame.TextRange
            result.AddResult(IsInnerInputStr(trng6.Text, "10月～3月のイベント") OrElse IsInnerInputStr(trng6.Text, "10月～3月の" & vbVerticalTab & "イベント"))


            ' Table checks run only when the slide count and title checks have passed.
            If result.IsRight Then
                ' Only the first shape holding a table is used.
                For shNo = 1 To slide.Shapes.Count
                    If slide.Shapes(shNo).HasTable Then
                        tble = slide.Shapes(shNo).Table
                        Exit For
                    End If
                Next
                If Not IsNothing(tble) Then
                    ' A row count other than 10 returns False at once, which skips the final log
                    ' line.
                    If tble.Rows.Count = 10 Then
                        For i = 1 To 10
                            If i = 1 Then
                                'すでに見出しのセルが記述されているか
                                result.AddResult(tble.Cell(i, 1).Shape.TextFrame2.TextRange.Text = "日にち")
                                ' Both the full-width and half-width katakana spellings of the
                                ' heading are accepted.
                                result.AddResult(tble.Cell(i, 2).Shape.TextFrame2.TextRange.Text = "イベント名" OrElse
                                                         tble.Cell(i, 2).Shape.TextFrame2.TextRange.Text = "ｲﾍﾞﾝﾄ名")
                                result.AddResult(tble.Cell(i, 3).Shape.TextFrame2.TextRange.Text = "定員")
                            Else
                                '空欄が記述されているか
                                For j = 1 To tble.Columns.Count
                                    ' Every cell in rows 2 to 10 is checked, whatever the column
                                    ' count.
                                    result.AddResult(tble.Cell(i, j).Shape.TextFrame2.TextRange.Text = "")
                                Next
                            End If
                        Next
                    Else
                        Return False
                    End If
                    ' hasTable is set only after a ten-row table was checked. If no table is found
                    ' it stays False and fails the check below.
                    hasTable = True
                End If 'tbleIsNothing()
            End If

            result.AddResult(hasTable)


        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try

        logger.Info("QE02")
        Return result.IsRight
    End Function
End Class

Public Class Q5_19 : Inherits Q5Base
    Private logger As ILog = LogManager.GetLogger("LQ519")
    ''' <summary>
    ''' Puts the window into normal view at the start, whatever the value of isTask.
    ''' </summary>
    Public Overrides Sub BeforeProject(isTask As Boolean)
        _PowerPoint.App.ActiveWindow.ViewType = PowerPoint.PpViewType.ppViewNormal
    End Sub
    ''' <summary>
    ''' Judges the slide master's background and color mapping from the saved file XML instead of
    ''' the object model. The presentation is written out as package parts, slideMaster1.xml is
    ''' parsed with the shared namespaces, and the background reference and clrMap attributes are
    ''' compared.
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        '名前空間関連
        Dim result As New clsResult()
        Dim pptmXmlDir As String = ""

        logger.Info("QE01")
        Try

            Dim prs = _PowerPoint.App.ActivePresentation
            Dim sldNo = findSlideNumber("図書館からのお知らせ")
            Dim pptXMl As New XmlDocument
            Dim nsmgr As XmlNamespaceManager = New XmlNamespaceManager(pptXMl.NameTable)

            Call clsXml.AddNamespace(nsmgr)

            ' WritePowerPointXML returns the folder that holds the written parts. The Finally
            ' block removes it whether the checks pass or throw.
            pptmXmlDir = clsPowerPointQuest.WritePowerPointXML(_PowerPoint.App)
            pptXMl.LoadXml(My.Computer.FileSystem.ReadAllText(Path.Combine(pptmXmlDir, "ppt\slideMasters\slideMaster1.xml")))
            Dim bgNodes As XmlNodeList = pptXMl.SelectNodes("//p:sldMaster/p:cSld/p:bg", nsmgr)
            Dim clrmapNodes As XmlNodeList = pptXMl.SelectNodes("//p:sldMaster/p:clrMap", nsmgr)

            ' The background's first child must carry idx 1003, which in OOXML picks the theme's
            ' third background fill style, and that element's first child must name scheme color
            ' bg2.
            result.AddResult(bgNodes(0).ChildNodes(0).Attributes("idx").Value = "1003")
            result.AddResult(bgNodes(0).ChildNodes(0).ChildNodes(0).Attributes("val").Value = "bg2")

            '要素名：clrMap
            result.AddResult(clrmapNodes(0).Attributes("bg1").Value = "dk1")
            ' With bg1 mapped to dk1 and tx1 to lt1, the master uses the theme's dark colors for
            ' the background and its light colors for text. bg2 and tx2 follow the same swap.
            result.AddResult(clrmapNodes(0).Attributes("tx1").Value = "lt1")
            result.AddResult(clrmapNodes(0).Attributes("bg2").Value = "dk2")
            result.AddResult(clrmapNodes(0).Attributes("tx2").Value = "lt2")

        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        Finally
            Call DeletePowerPointXML(pptmXmlDir)
        End Try

        logger.Info("QE02")
        Return result.IsRight
    End Function
End Class

' Keeps the presentation's guide settings in settingBackup.xml and restores them, then grades the
' guide and shape layout. BeforeProject moves any settingBackup.xml from the study folder into the
' history backup folder while the exam is running. It then reads the Exam4_Project1 section from
' the copy that applies and sets guide visibility and the first two guide positions. Without saved
' values it hides the guides and uses 270 and 480. AfterProject and Mark write the current values
' back and AfterProject then resets the guides. AfterClose empties the section, so the next
' BeforeProject falls back to the defaults.
Option Explicit On

Imports System.Xml

Public Class Q4_01
    Inherits Q4Base

    ''' <summary>
    ''' Named logger used by Mark, which logs QE01 on entry, QE03 when an exception is caught and
    ''' QE02 before returning.
    ''' </summary>
    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ401")

    ''' <summary>
    ''' The ExamEnd flag on fomExam selects the mode. While it is False, the study-folder copy of
    ''' the settings is moved into the backup folder and read from there. Once it is True, the
    ''' study-folder copy is read in place and nothing is moved.
    ''' </summary>
    Public Overrides Sub BeforeProject(isTask As Boolean)

        '------------------------
        'sldファイルスタート
        'normalビューに変更
        App.ActiveWindow.ViewType = Microsoft.Office.Interop.PowerPoint.PpViewType.ppViewNormal

        'ガイド復元ファイル作成
        Dim sourceFolder As String = System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory),
            clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)

        ' The same backup folder and settingBackup.xml file are read or written by AfterProject,
        ' AfterClose and Mark.
        Dim HistoryFolder As String = System.IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
        Dim ExamFileName As String = "settingBackup.xml"
        Dim presentation As Microsoft.Office.Interop.PowerPoint.Presentation =
            App.ActivePresentation
        Dim AdjustFile As String = ""

        '------------------------
        With MOS365.fomExam
            '********************
            '２バックアップが無ければコピー先にファイルがあればコピー


            If .ExamEnd = False Then
                ' The folder is created only while the exam runs, which is also the only case in
                ' which the copy below writes into it.
                If Not System.IO.Directory.Exists(HistoryFolder) Then
                    System.IO.Directory.CreateDirectory(HistoryFolder)
                End If
            End If

            Dim filePath As String = System.IO.Path.Combine(sourceFolder, ExamFileName)
            Dim HistoryPath As String = System.IO.Path.Combine(HistoryFolder, ExamFileName)

            ' Moves the study-folder file into the backup. An older backup is deleted first
            ' because File.Copy without overwrite throws when the target exists. The source is
            ' deleted afterwards, so later runs find only the backup copy.
            If .ExamEnd = False AndAlso System.IO.File.Exists(filePath) Then
                If IO.File.Exists(HistoryPath) Then
                    IO.File.Delete(HistoryPath)
                End If
                System.IO.File.Copy(filePath, HistoryPath)

                IO.File.Delete(filePath)
            End If
            '２採点時 か バックアップがあればバックアップのファイルを設定
            If .ExamEnd = True Then
                ' After the exam ends the backup folder is not consulted. The settings come from
                ' the study-folder file, which the move above leaves alone in this mode.
                AdjustFile = filePath
            Else
                AdjustFile = HistoryPath
            End If

            Dim Xdoc As New Xml.XmlDocument
            Dim nodeRoot As Xml.XmlNode = Nothing
            Dim DisplayGuides As String = ""
            Dim horizontal As String = ""
            Dim vertical As String = ""


            ' When the chosen file does not exist, all three strings stay empty and every setting
            ' below falls back to its default.
            If System.IO.File.Exists(AdjustFile) Then

                'ファイルが存在する時はその内容から復元する
                Xdoc.LoadXml(My.Computer.FileSystem.ReadAllText(AdjustFile))

                ' Requires a root element. Without one, the first SelectSingleNode returns
                ' Nothing, the chained call throws, and nothing in this method catches it.
                nodeRoot = Xdoc.SelectSingleNode("root").SelectSingleNode("Exam4_Project1")
                If Not IsNothing(nodeRoot) Then
                    ' Child names are matched exactly and unknown elements are ignored. A repeated
                    ' element leaves its last value, and an empty section, as AfterClose leaves
                    ' it, yields no values at all.
                    For Each child As System.Xml.XmlNode In nodeRoot
                        'ガイド表示
                        Select Case child.LocalName
                            Case Is = "DisplayGuides"
                                DisplayGuides = child.InnerText

                            'ガイド横線位置
                            Case Is = "horizontal"
                                horizontal = child.InnerText
                            'ガイド縦線位置
                            Case Is = "vertical"
                                vertical = child.InnerText
                        End Select
                    Next
                End If
            End If

            ' With no saved value the guides end hidden. When they are currently shown, the
            ' property is set to msoFalse and the GuidesShowHide command is also run.
            If DisplayGuides = "" Then
                With App
                    If .DisplayGuides = Microsoft.Office.Core.MsoTriState.msoTrue Then
                        .DisplayGuides = Microsoft.Office.Core.MsoTriState.msoFalse
                        .CommandBars.ExecuteMso("GuidesShowHide")

                    End If
                End With
            Else
                ' AfterProject stores the tri-state through CreateTextNode, which writes its
                ' numeric value. For example msoTrue is saved as "-1", CBool gives True, and the
                ' assignment turns that back into msoTrue.
                App.DisplayGuides = CBool(DisplayGuides)
            End If

            If vertical = "" Then
                ' Guides(1) pairs with the "vertical" element and Guides(2) with "horizontal",
                ' matching the order AfterProject writes. Both indexes need the presentation to
                ' hold at least two guides.
                App.ActivePresentation.Guides(1).Position = 270
            Else
                ' The saved string converts implicitly to the numeric Position, so non-numeric
                ' text raises an exception here.
                App.ActivePresentation.Guides(1).Position = vertical
            End If
            If horizontal = "" Then
                App.ActivePresentation.Guides(2).Position = 480
            Else
                App.ActivePresentation.Guides(2).Position = horizontal
            End If

            '------------------------
            '３初期ファイル配置
            If isTask = False Then
                ' Only when isTask is False, the video is copied into the study folder,
                ' overwriting an earlier copy. AfterProject deletes it again.
                Dim ResourcesFolder = clsMosBase.GetResourcesFolderPath(4)
                Dim destination As String = IO.Path.Combine(sourceFolder, "tea.mp4")
                System.IO.File.Copy(
                        System.IO.Path.Combine(ResourcesFolder, "tea.mp4"),
                        destination, True)
            End If
        End With
        '--------------------
        'すでにresultフォルダにファイルがあれば上書き可能かもしれない
        'チェックをかけないとならない
        'インストールと異なりresultにファイルが存在する場合前のファイルが残っている可能性あり
        Dim resultFolder As String = System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory),
clsMos._StudyDocumentsFolderName, "Result")
        Dim resultFileName As String = "settingBackup.xml"
        Dim filePath2 As String = System.IO.Path.Combine(resultFolder, resultFileName)
        ' Once the exam has ended, a settingBackup.xml left in the Result folder from an earlier
        ' run is removed.
        If MOS365.fomExam.ExamEnd = True AndAlso System.IO.File.Exists(filePath2) = True Then
            System.IO.File.Delete(filePath2)
        End If
    End Sub
    ''' <summary>
    ''' Removes the copied video and, while the exam is still running, saves the current guide state
    ''' into the backup. It then resets the guides to the positions and hidden state that
    ''' BeforeProject uses as defaults.
    ''' </summary>
    Public Overrides Sub AfterProject(isTask As Boolean)

        ' File.Delete does nothing when the file is absent, so this also succeeds after a task run
        ' that copied nothing. The folder itself must exist.
        System.IO.File.Delete(System.IO.Path.Combine(System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName), "tea.mp4"))

        '---------------------------------
        Dim presentation As Microsoft.Office.Interop.PowerPoint.Presentation =
            App.ActivePresentation


        Dim ExamFileName As String = "settingBackup.xml"
        Dim HistoryFolder As String = System.IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")

        Dim filePath As String = System.IO.Path.Combine(HistoryFolder, ExamFileName)
        'fileが存在しなければ作成   あれば  
        '１問目終了時に作る、２問目終了時に上書き
        'あった場合
        Dim rdoc As XmlDocument = New XmlDocument()
        Dim objRoot As XmlNode
        Dim objnodeRoot As XmlNode = Nothing
        ' First save, when there is no backup and the exam is still running. A fresh document is
        ' built with a Shift_JIS declaration, a root element and one Exam4_Project1 section. When
        ' ExamEnd is True, neither branch writes anything.
        If System.IO.File.Exists(filePath) = False AndAlso fomExam.ExamEnd = False Then

            rdoc.AppendChild(rdoc.CreateProcessingInstruction("xml", "version=""1.0"" encoding=""Shift_JIS"""))

            objRoot = rdoc.CreateElement("root")
            rdoc.AppendChild(objRoot)
            objnodeRoot = rdoc.CreateElement("Exam4_Project1")
            objRoot.AppendChild(objnodeRoot)

            Dim objNode As XmlNode = Nothing
            Dim objText As XmlText = Nothing
            ' The loop index fixes the content. Index 0 writes guide visibility, 1 writes the
            ' first guide's position under "vertical", and 2 writes the second guide's position
            ' under "horizontal".
            Dim ExamItem As String() = {"DisplayGuides", "vertical", "horizontal"}

            For i As Integer = 0 To 2
                objNode = rdoc.CreateElement(ExamItem(i))

                Select Case i
                    Case Is = 0
                        ' The tri-state becomes its numeric text, for example msoFalse becomes
                        ' "0", which BeforeProject turns back into a value with CBool.
                        objText = rdoc.CreateTextNode(App.DisplayGuides)
                    Case Is = 1
                        objText = rdoc.CreateTextNode(
                            App.ActivePresentation.Guides(1).Position)
                    Case Is = 2
                        objText = rdoc.CreateTextNode(
                            App.ActivePresentation.Guides(2).Position)
                End Select

                objnodeRoot.AppendChild(objNode)
                objNode.AppendChild(objText)
            Next

            ' Save throws when the target folder is missing, so the folder is created first.
            If Not System.IO.Directory.Exists(HistoryFolder) Then
                System.IO.Directory.CreateDirectory(HistoryFolder)
            End If

            rdoc.Save(filePath)

        Else
            '２問目
            If MOS365.fomExam.ExamEnd = False Then
                'すでに存在する場合は一旦開く
                rdoc.LoadXml(My.Computer.FileSystem.ReadAllText(filePath))
                ' Later save: the existing file is loaded and only its Exam4_Project1 section is
                ' rewritten. Any other sections under root are kept.
                objRoot = rdoc.SelectSingleNode("root")
                objnodeRoot = objRoot.SelectSingleNode("Exam4_Project1")
                '項目が存在しなければ追加
                Dim Xchild As XmlNodeList = objRoot.ChildNodes
                Dim objNode As XmlNode = Nothing
                Dim objText As XmlText = Nothing
                Dim ExamItem As String() = {"DisplayGuides", "vertical", "horizontal"}
                'elemntが存在しない場合さくせい
                '存在する場合データを更新する
                If IsNothing(objnodeRoot) = False Then
                    'すべての項目をいったん削除
                    objnodeRoot.RemoveAll()
                    ' RemoveAll clears the section's children and attributes, and the file is
                    ' saved once in that emptied state before the new values go in.
                    rdoc.Save(filePath)
                    ' Appending a node that is already a child of root moves it to the last
                    ' position instead of duplicating it.
                    objRoot.AppendChild(objnodeRoot)
                Else
                    rdoc.AppendChild(objRoot)
                    objnodeRoot = rdoc.CreateElement("Exam4_Project1")
                    objRoot.AppendChild(objnodeRoot)
                End If
                ' Writes the same three elements in the same order as the first save, so
                ' BeforeProject reads either file the same way.
                For i As Integer = 0 To 2

                    objNode = rdoc.CreateElement(ExamItem(i))

                    Select Case i
                        Case Is = 0
                            objText = rdoc.CreateTextNode(App.DisplayGuides)
                        Case Is = 1
                            objText = rdoc.CreateTextNode(
                                App.ActivePresentation.Guides(1).Position)
                        Case Is = 2
                            objText = rdoc.CreateTextNode(
                                App.ActivePresentation.Guides(2).Position)
                    End Select
                    objnodeRoot.AppendChild(objNode)
                    objNode.AppendChild(objText)
                Next

                If Not System.IO.Directory.Exists(HistoryFolder) Then
                    System.IO.Directory.CreateDirectory(HistoryFolder)
                End If

                rdoc.Save(filePath)

            End If

        End If

        ' Each index is guarded by Count, so a presentation with fewer guides does not throw here.
        ' The positions are the same 270 and 480 that BeforeProject uses as fallbacks.
        If App.ActivePresentation.Guides.Count > 0 Then
            App.ActivePresentation.Guides(1).Position = 270
            If App.ActivePresentation.Guides.Count > 1 Then
                App.ActivePresentation.Guides(2).Position = 480
            End If
        End If

        ' The guides end hidden, using the same property-plus-command step as BeforeProject.
        With App
            If .DisplayGuides = Microsoft.Office.Core.MsoTriState.msoTrue Then
                .DisplayGuides = Microsoft.Office.Core.MsoTriState.msoFalse
                .CommandBars.ExecuteMso("GuidesShowHide")
            End If
        End With


    End Sub
    ''' <summary>
    ''' Empties the saved section but keeps the file and any other sections under root. The next
    ''' BeforeProject therefore finds no values and restores the defaults. The base AfterClose runs
    ''' last.
    ''' </summary>
    Public Overrides Sub AfterClose()
        'バックアップの Exam4_Project1 を空にする

        'データ保存場所
        Dim sourceFolder _
            As String = System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory),
            clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
        Dim HistoryFolder As String = System.IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")

        Dim ExamFileName As String = "settingBackup.xml"
        Dim HistoryPath As String = System.IO.Path.Combine(HistoryFolder, ExamFileName)
        Dim Xdoc As New Xml.XmlDocument
        Dim nodeRoot As Xml.XmlNode = Nothing

        If System.IO.File.Exists(HistoryPath) Then
            'ファイルが存在する時はその内容を消去する
            Xdoc.LoadXml(My.Computer.FileSystem.ReadAllText(HistoryPath))
            nodeRoot = Xdoc.SelectSingleNode("root").SelectSingleNode("Exam4_Project1")
            If Not IsNothing(nodeRoot) Then
                nodeRoot.RemoveAll()
                Xdoc.Save(HistoryPath)
            End If
        End If
        MyBase.AfterClose()
    End Sub

    ''' <summary>
    ''' Checks that guides are hidden, that exactly two guides match (a horizontal one at 469 or a
    ''' vertical one at 849), and that the third shape's bottom and right edges lie near them. It
    ''' also saves the guide state, as AfterProject does.
    ''' </summary>
    Protected Overrides Function Mark() As Boolean

        ' Each check adds one entry. An exception anywhere adds False in the Catch, and the save
        ' at the end is then skipped.
        Dim result As New clsResult
        logger.Info("QE01")
        Try

            Dim presentation As Microsoft.Office.Interop.PowerPoint.Presentation =
                App.ActivePresentation
            ' The slide is found by its title. The shape checked is the third entry in that
            ' slide's Shapes collection by index, whatever its type.
            Dim slideNumber As Integer = findSlideNumber("中国茶の種類と入れ方")
            Dim TableShape As Microsoft.Office.Interop.PowerPoint.Shape =
                presentation.Slides(slideNumber).Shapes(3)

            'DisplayGuidesがfalse
            Dim matchedGuideCount As Integer = 0
            result.AddResult(App.DisplayGuides = Microsoft.Office.Core.MsoTriState.msoFalse)
            ' Every guide is inspected. Only an exact 469 on a horizontal guide or an exact 849 on
            ' a vertical one counts, so a guide at 469.5 adds nothing.
            For i = 1 To presentation.Guides.Count
                Select Case presentation.Guides(i).Orientation
                    Case Is = Microsoft.Office.Interop.PowerPoint.PpGuideOrientation.ppHorizontalGuide
                        If presentation.Guides(i).Position = 469 Then
                            matchedGuideCount += 1
                        End If
                    Case Is = Microsoft.Office.Interop.PowerPoint.PpGuideOrientation.ppVerticalGuide
                        If presentation.Guides(i).Position = 849 Then
                            matchedGuideCount += 1
                        End If
                    Case Else
                        Continue For
                End Select
            Next
            ' For example, one horizontal guide at 469 and one vertical guide at 849 give 2 and
            ' pass. A third matching guide gives 3 and fails.
            result.AddResult(matchedGuideCount = 2)

            '図１について
            'バウンディングボックスが両方のガイド線（位置）に一致す
            Dim shapeBottom As Double = TableShape.Top + TableShape.Height
            Dim shapeRight As Double = TableShape.Left + TableShape.Width
            ' These are open ranges around the guide positions. A shape with Top 300 and Height
            ' 170 has a bottom of 470, inside 453.5 to 482. With Left 700 and Width 150 its right
            ' edge is 850, inside 836.1 to 864.6.
            result.AddResult(453.5 < shapeBottom AndAlso shapeBottom < 482.0)
            result.AddResult(836.1 < shapeRight AndAlso shapeRight < 864.6)

            Dim ExamFileName As String = "settingBackup.xml"
            Dim HistoryFolder As String = System.IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")

            Dim filePath As String = System.IO.Path.Combine(HistoryFolder, ExamFileName)
            'fileが存在しなければ作成   あれば  
            '１問目終了時に作る、２問目終了時に上書き
            'あった場合
            Dim rdoc As XmlDocument = New XmlDocument()
            Dim objRoot As XmlNode
            Dim objnodeRoot As XmlNode = Nothing
            With MOS365.fomExam
                ' Same save as AfterProject. It runs after the checks, so the graded guide state
                ' reaches the backup while the exam is still running.
                If System.IO.File.Exists(filePath) = False AndAlso .ExamEnd = False Then

                    rdoc.AppendChild(rdoc.CreateProcessingInstruction("xml", "version=""1.0"" encoding=""Shift_JIS"""))

                    objRoot = rdoc.CreateElement("root")
                    rdoc.AppendChild(objRoot)
                    objnodeRoot = rdoc.CreateElement("Exam4_Project1")
                    objRoot.AppendChild(objnodeRoot)

                    Dim objNode As XmlNode = Nothing
                    Dim objText As XmlText = Nothing
                    Dim ExamItem As String() = {"DisplayGuides", "vertical", "horizontal"}

                    For i As Integer = 0 To 2
                        objNode = rdoc.CreateElement(ExamItem(i))

                        Select Case i
                            Case Is = 0
                                objText = rdoc.CreateTextNode(App.DisplayGuides)
                            Case Is = 1
                                objText = rdoc.CreateTextNode(
                                    App.ActivePresentation.Guides(1).Position)
                            Case Is = 2
                                objText = rdoc.CreateTextNode(
                                    App.ActivePresentation.Guides(2).Position)
                        End Select

                        objnodeRoot.AppendChild(objNode)
                        objNode.AppendChild(objText)
                    Next

                    If Not System.IO.Directory.Exists(HistoryFolder) Then
                        System.IO.Directory.CreateDirectory(HistoryFolder)
                    End If

                    rdoc.Save(filePath)

                Else
                    '２問目
                    If .ExamEnd = False Then
                        'すでに存在する場合は一旦開く
                        rdoc.LoadXml(My.Computer.FileSystem.ReadAllText(filePath))
                        objRoot = rdoc.SelectSingleNode("root")
                        objnodeRoot = objRoot.SelectSingleNode("Exam4_Project1")
                        '項目が存在しなければ追加
                        Dim Xchild As XmlNodeList = objRoot.ChildNodes
                        Dim objNode As XmlNode = Nothing
                        Dim objText As XmlText = Nothing
                        Dim ExamItem As String() = {"DisplayGuides", "vertical", "horizontal"}
                        'elemntが存在しない場合さくせい
                        '存在する場合データを更新する
                        If IsNothing(objnodeRoot) = False Then
                            'すべての項目をいったん削除
                            objnodeRoot.RemoveAll()
                            rdoc.Save(filePath)
                            objRoot.AppendChild(objnodeRoot)
                        Else
                            rdoc.AppendChild(objRoot)
                            objnodeRoot = rdoc.CreateElement("Exam4_Project1")
                            objRoot.AppendChild(objnodeRoot)
                        End If
                        For i As Integer = 0 To 2

                            objNode = rdoc.CreateElement(ExamItem(i))

                            Select Case i
                                Case Is = 0
                                    objText = rdoc.CreateTextNode(App.DisplayGuides)
                                Case Is = 1
                                    objText = rdoc.CreateTextNode(
                                        App.ActivePresentation.Guides(1).Position)
                                Case Is = 2
                                    objText = rdoc.CreateTextNode(
                                        App.ActivePresentation.Guides(2).Position)
                            End Select
                            objnodeRoot.AppendChild(objNode)
                            objNode.AppendChild(objText)
                        Next

                        If Not System.IO.Directory.Exists(HistoryFolder) Then
                            System.IO.Directory.CreateDirectory(HistoryFolder)
                        End If

                        rdoc.Save(filePath)

                    End If

                End If
            End With
        Catch ex As Exception
            ' Any failure adds False, including an out-of-range slide or shape index.
            logger.Info("QE03")
            result.AddResult(False)
        End Try

        logger.Info("QE02")
        Return result.IsRight

    End Function
End Class

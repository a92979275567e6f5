' Prepares, saves and grades one project task whose print settings must carry over between
' sessions. BeforeProject restores the print range, section, output type and copy count from a
' settingBackup.xml file and stages a book.glb resource; AfterProject reads the same settings back
' from PowerPoint, writes them under root/Exam3_Project3 in the history backup folder and removes
' book.glb; AfterClose closes Office and empties that node. The calls must run in that order for a
' saved setting to reach the next session. Mark separately checks the grouped class boxes on one
' slide.
Imports Microsoft.Office.Interop

Public Class Q3_12
    Inherits Q3Base

#Region "Field"

    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ312")

#End Region

#Region "コンストラクタ"

#End Region

#Region "Function"

    ''' <summary>
    ''' Runs only for the non-task pass (isTask False): reset the window, move any backup left in
    ''' the study folder into the history backup folder, read the print settings from the file
    ''' chosen by ExamEnd, apply them, then stage book.glb.
    ''' </summary>
    Public Overrides Sub BeforeProject(isTask As Boolean)
        If (isTask = False) Then
            '表示切り替え
            _PowerPoint.App.ActiveWindow.ViewType = Microsoft.Office.Interop.PowerPoint.PpViewType.ppViewNormal

            'コメントを消す
            _PowerPoint.App.CommandBars.Item("Comments").Visible = False

            'アニメーションを消す
            _PowerPoint.App.CommandBars.Item("Custom Animation").Visible = False

            ' The study folder on the desktop holds the working files and book.glb; the history
            ' backup folder is where AfterProject writes the settings.
            Dim originfolder As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            Dim backupfolder As String = IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
            Dim backupName As String = "settingBackup.xml"

            '現在のドキュメントを取得
            Dim document As PowerPoint.Presentation = _PowerPoint.App.ActivePresentation

            'バックアップファイルパスを生成
            Dim historypath As String = ""


            '作成するフォルダが存在しない場合作成する
            If fomExam.ExamEnd = False AndAlso Not System.IO.Directory.Exists(backupfolder) Then
                System.IO.Directory.CreateDirectory(backupfolder)
            End If


            'バックアップパスは履歴フォルダ
            Dim Quest3_3_5path As String = IO.Path.Combine(originfolder, backupName)
            Dim historyQuest3_3_5path As String = IO.Path.Combine(backupfolder, backupName)

            ' While the exam is running, a settingBackup.xml found in the study folder is moved
            ' into the backup folder, replacing any older copy; the delete before Copy is needed
            ' because File.Copy without overwrite throws when the target exists.
            If fomExam.ExamEnd = False AndAlso IO.File.Exists(Quest3_3_5path) Then
                If (IO.File.Exists(historyQuest3_3_5path)) Then
                    IO.File.Delete(historyQuest3_3_5path)
                End If
                IO.File.Copy(Quest3_3_5path, historyQuest3_3_5path)
                IO.File.Delete(Quest3_3_5path)
            End If


            '探すファイルパスを切り替え
            If fomExam.ExamEnd = True Then
                ' After the exam has ended the move above is skipped, so the file, if any, is read
                ' where it lies in the study folder.
                historypath = Quest3_3_5path
            Else
                historypath = historyQuest3_3_5path
            End If


            Dim xmlDoc As New System.Xml.XmlDocument()
            Dim rootnode As Xml.XmlNode = Nothing

            ' These defaults mean nothing is applied: empty strings and zero values are skipped by
            ' the apply steps below, while start and end default to slide 1.
            Dim RangeTypeName As String = ""
            Dim PrintRangeS As Integer = 1
            Dim PrintRangeE As Integer = 1
            Dim PrintCopy As Integer = 0

            Dim PrintRangeType As String = ""
            Dim PrintRangeNum As Integer = 0
            ' Stays unassigned unless the file carries a PList element.
            Dim PrintRangeList As String()
            Dim PrintRangeSec As String = ""
            Dim PrintOutputType As Integer = 0


            ' A missing file leaves every default in place, so a first run applies no print
            ' settings.
            If IO.File.Exists(historypath) Then
                xmlDoc.LoadXml(My.Computer.FileSystem.ReadAllText(historypath))

                ' If there is no root element the chained call fails with an exception, and
                ' nothing in this method catches it.
                rootnode = xmlDoc.SelectSingleNode("root").SelectSingleNode("Exam3_Project3")

                If Not IsNothing(rootnode) Then
                    Dim node As Xml.XmlNode
                    ' Each child is matched by element name; numeric fields are converted from
                    ' their text by implicit conversion, so a non-numeric value raises an
                    ' exception, and a repeated element overwrites the earlier value.
                    For Each node In rootnode
                        Select Case node.LocalName
                            Case "PrintCopy3_3_5"
                                PrintCopy = node.InnerText
                            Case "PrintOptions3_3_5"
                                RangeTypeName = node.InnerText
                            Case "PrintOptions3_3_5_S"
                                PrintRangeS = node.InnerText
                            Case "PrintOptions3_3_5_E"
                                PrintRangeE = node.InnerText
                            Case "PrintOptions3_3_5_P"
                                PrintRangeType = node.InnerText
                            Case "PrintOptions3_3_5_PList"
                                ' One slide number per entry, for example "1,3,5".
                                PrintRangeList = node.InnerText.Split(","c)
                            Case "PrintOptions3_3_5_PSec"
                                PrintRangeSec = node.InnerText
                            Case "PrintOutputType3_3_5"
                                PrintOutputType = node.InnerText
                        End Select
                    Next

                End If

            End If

            ' A range marker takes precedence over a section index: when PrintRangeType is set, a
            ' saved section is not applied.
            If PrintRangeType <> "" Then
                If RangeTypeName = "ppPrintSlideRange" Then
                    ' The hyphen form restores one contiguous range, for example S=2 and E=4 adds
                    ' slides 2 through 4.
                    If PrintRangeType = "hyphen" Then
                        document.PrintOptions.RangeType = Microsoft.Office.Interop.PowerPoint.PpPrintRangeType.ppPrintSlideRange
                        document.PrintOptions.Ranges.Add(PrintRangeS, PrintRangeE)
                    ElseIf PrintRangeType = "comma" Then
                        document.PrintOptions.RangeType = Microsoft.Office.Interop.PowerPoint.PpPrintRangeType.ppPrintSlideRange
                        ' The comma form adds each listed slide as its own one-slide range, so
                        ' "1,3,5" becomes ranges 1-1, 3-3 and 5-5.
                        For num = 1 To PrintRangeList.Length
                            PrintRangeNum = PrintRangeList(num - 1)
                            document.PrintOptions.Ranges.Add(PrintRangeNum, PrintRangeNum)
                        Next
                    End If
                End If

            ElseIf PrintRangeSec <> "" Then
                ' Reached only when no range marker was saved; the text is converted to the
                ' section index on assignment.
                document.PrintOptions.sectionIndex = PrintRangeSec
            End If
            ' A zero output type or copy count means none was saved, so the presentation's current
            ' value is kept.
            If PrintOutputType <> 0 Then
                document.PrintOptions.OutputType() = PrintOutputType
            End If

            If PrintCopy <> 0 Then
                document.PrintOptions.NumberOfCopies = PrintCopy
            End If


            ' book.glb is copied from the resources folder into the study folder; AfterProject
            ' deletes it again.
            Dim SrcPath As String = IO.Path.Combine(clsMosBase.GetResourcesFolderPath(3), "book.glb")
            Dim DestPath As String = IO.Path.Combine(originfolder, "book.glb")

            clsCommon.CopyFile(SrcPath, DestPath)

            '!!!!!! dynamicオブジェクト基準ではsleep必須!!!!!!
            Threading.Thread.Sleep(1000)

        End If


    End Sub

    ''' <summary>
    ''' Captures the current print settings for the non-task pass and saves them so BeforeProject
    ''' can restore them next time, then deletes the Result-folder backup after the exam and removes
    ''' the staged book.glb.
    ''' </summary>
    Public Overrides Sub AfterProject(isTask As Boolean)
        If (isTask = False) Then

            '採点実行中ドキュメント取得
            Dim document As PowerPoint.Presentation = _PowerPoint.App.ActivePresentation
            Dim PrintCopy As Integer = 0

            Dim RangeTypeName As String = ""
            Dim PrintRangeS As String = ""
            Dim PrintRangeE As String = ""
            Dim PrintRangeType As String = ""
            Dim PrintRangeNums As New List(Of String)
            Dim PrintRangeList As String = ""
            Dim PrintRangeSec As String = ""
            Dim PrintOutputType As Integer = 0


            'バックアップ用
            PrintOutputType = document.PrintOptions.OutputType

            '印刷範囲タイプ取得
            RangeTypeName = document.PrintOptions.RangeType.ToString

            ' No copy count is saved for a selection range, so BeforeProject then leaves the copy
            ' count as it is.
            If Not RangeTypeName = "ppPrintSelection" Then

                ' 部数
                PrintCopy = document.PrintOptions.NumberOfCopies

            End If

            'スライド範囲指定の場合
            If RangeTypeName = "ppPrintSlideRange" Then
                ' Slide ranges are saved in one of two forms, chosen by the number of ranges.
                If document.PrintOptions.Ranges.Count >= 1 Then

                    'ハイフン区切りの場合(一つしか入ってない)
                    If document.PrintOptions.Ranges.Count = 1 Then
                        PrintRangeS = document.PrintOptions.Ranges.Item(1).Start.ToString
                        PrintRangeE = document.PrintOptions.Ranges.Item(1).End.ToString
                        PrintRangeType = "hyphen"

                    Else
                        ' With several ranges only each range's start is kept, so ranges 1-1, 3-3
                        ' and 5-5 save "1,3,5" with the marker comma, and BeforeProject restores
                        ' each entry as a one-slide range.
                        For i As Integer = 1 To document.PrintOptions.Ranges.Count
                            PrintRangeNums.Add(document.PrintOptions.Ranges.Item(i).Start)
                        Next
                        PrintRangeList = String.Join(",", PrintRangeNums.ToArray)
                        PrintRangeType = "comma"
                    End If
                End If


                'セクション分けの場合
            ElseIf RangeTypeName = "0" Then
                If document.PrintOptions.sectionIndex <> 0 Then
                    PrintRangeSec = document.PrintOptions.sectionIndex.ToString
                End If
            End If


            'バックアップファイルパスを生成
            Dim Quest3_3_1backup As String = "settingBackup.xml"
            ' These paths must match the ones BeforeProject and AfterClose build, since all three
            ' methods share this one file.
            Dim originfolder As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            Dim backupfolder As String = IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
            Dim pathQuest3_3_1backup As String = IO.Path.Combine(backupfolder, Quest3_3_1backup)

            '以下にxmlノードを書き込む
            Dim xmlDoc As New System.Xml.XmlDocument()
            Dim isSave As Boolean = False
            Dim rootnode As Xml.XmlNode = Nothing
            ' Three cases: with no backup file during the exam a new document is built and always
            ' saved, even with no settings; an existing file during the exam is rewritten in
            ' place; after the exam nothing is written here.
            If System.IO.File.Exists(pathQuest3_3_1backup) = False AndAlso fomExam.ExamEnd = False Then

                '宣言を追加
                xmlDoc.AppendChild(xmlDoc.CreateProcessingInstruction("xml", "version=""1.0"" encoding=""Shift_JIS"""))

                'rootノードを作成して追加
                rootnode = xmlDoc.CreateElement("root")
                xmlDoc.AppendChild(rootnode)

                'ノードを作成して追加
                Dim node As Xml.XmlNode = xmlDoc.CreateElement("Exam3_Project3")
                rootnode.AppendChild(node)

                '子ノードを作成して追加
                Dim elem As Xml.XmlNode = Nothing
                Dim txt As Xml.XmlText = Nothing

                'XML作成
                If PrintCopy <> 0 Then
                    elem = xmlDoc.CreateElement("PrintCopy3_3_5")
                    txt = xmlDoc.CreateTextNode(PrintCopy)
                    node.AppendChild(elem)
                    elem.AppendChild(txt)

                End If
                If RangeTypeName <> "" Then
                    elem = xmlDoc.CreateElement("PrintOptions3_3_5")
                    txt = xmlDoc.CreateTextNode(RangeTypeName)
                    node.AppendChild(elem)
                    elem.AppendChild(txt)
                End If
                If PrintRangeS <> "" Then
                    elem = xmlDoc.CreateElement("PrintOptions3_3_5_S")
                    txt = xmlDoc.CreateTextNode(PrintRangeS)
                    node.AppendChild(elem)
                    elem.AppendChild(txt)
                End If
                If PrintRangeE <> "" Then
                    elem = xmlDoc.CreateElement("PrintOptions3_3_5_E")
                    txt = xmlDoc.CreateTextNode(PrintRangeE)
                    node.AppendChild(elem)
                    elem.AppendChild(txt)
                End If
                If PrintRangeType <> "" Then
                    elem = xmlDoc.CreateElement("PrintOptions3_3_5_P")
                    txt = xmlDoc.CreateTextNode(PrintRangeType)
                    node.AppendChild(elem)
                    elem.AppendChild(txt)
                End If
                If PrintRangeList <> "" Then
                    elem = xmlDoc.CreateElement("PrintOptions3_3_5_PList")
                    txt = xmlDoc.CreateTextNode(PrintRangeList)
                    node.AppendChild(elem)
                    elem.AppendChild(txt)
                End If
                If PrintRangeSec <> "" Then
                    elem = xmlDoc.CreateElement("PrintOptions3_3_5_PSec")
                    txt = xmlDoc.CreateTextNode(PrintRangeSec)
                    node.AppendChild(elem)
                    elem.AppendChild(txt)
                End If
                If PrintOutputType <> 0 Then
                    elem = xmlDoc.CreateElement("PrintOutputType3_3_5")
                    txt = xmlDoc.CreateTextNode(PrintOutputType)
                    node.AppendChild(elem)
                    elem.AppendChild(txt)
                End If
                isSave = True

            ElseIf Not fomExam.ExamEnd Then
                ' The existing file is reused, so other children under root are kept and only the
                ' contents of Exam3_Project3 are replaced.
                xmlDoc.LoadXml(My.Computer.FileSystem.ReadAllText(pathQuest3_3_1backup))

                Dim backuproot As Xml.XmlNode = xmlDoc.SelectSingleNode("root")
                Dim backupnode As Xml.XmlNode = backuproot.SelectSingleNode("Exam3_Project3")
                Dim backupnodes As Xml.XmlNodeList = backuproot.ChildNodes

                '子ノードを作成して追加
                Dim elem As Xml.XmlNode = Nothing
                Dim txt As Xml.XmlText = Nothing

                ' Emptying the node and saving at once clears stale settings from disk even if no
                ' new value is added below.
                If Not IsNothing(backupnode) Then
                    backupnode.RemoveAll()
                    xmlDoc.Save(pathQuest3_3_1backup)
                    ' Appending a node that is already under root moves it to root's last
                    ' position.
                    backuproot.AppendChild(backupnode)
                Else
                    xmlDoc.AppendChild(backuproot)

                    '子ノードを作成して追加
                    backupnode = xmlDoc.CreateElement("Exam3_Project3")
                    backuproot.AppendChild(backupnode)
                End If
                xmlDoc.Save(pathQuest3_3_1backup)

                'xmlに書き込み
                If PrintCopy <> 0 Then
                    elem = xmlDoc.CreateElement("PrintCopy3_3_5")
                    txt = xmlDoc.CreateTextNode(PrintCopy)
                    backupnode.AppendChild(elem)
                    elem.AppendChild(txt)
                    isSave = True
                End If
                If RangeTypeName <> "" Then
                    elem = xmlDoc.CreateElement("PrintOptions3_3_5")
                    txt = xmlDoc.CreateTextNode(RangeTypeName)
                    backupnode.AppendChild(elem)
                    elem.AppendChild(txt)
                    isSave = True
                End If
                If PrintRangeS <> "" Then
                    elem = xmlDoc.CreateElement("PrintOptions3_3_5_S")
                    txt = xmlDoc.CreateTextNode(PrintRangeS)
                    backupnode.AppendChild(elem)
                    elem.AppendChild(txt)
                    isSave = True
                End If
                If PrintRangeE <> "" Then
                    elem = xmlDoc.CreateElement("PrintOptions3_3_5_E")
                    txt = xmlDoc.CreateTextNode(PrintRangeE)
                    backupnode.AppendChild(elem)
                    elem.AppendChild(txt)
                    isSave = True
                End If
                If PrintRangeType <> "" Then
                    elem = xmlDoc.CreateElement("PrintOptions3_3_5_P")
                    txt = xmlDoc.CreateTextNode(PrintRangeType)
                    backupnode.AppendChild(elem)
                    elem.AppendChild(txt)
                    isSave = True
                End If
                If PrintRangeList <> "" Then
                    elem = xmlDoc.CreateElement("PrintOptions3_3_5_PList")
                    txt = xmlDoc.CreateTextNode(PrintRangeList)
                    backupnode.AppendChild(elem)
                    elem.AppendChild(txt)
                    isSave = True
                End If
                If PrintRangeSec <> "" Then
                    elem = xmlDoc.CreateElement("PrintOptions3_3_5_PSec")
                    txt = xmlDoc.CreateTextNode(PrintRangeSec)
                    backupnode.AppendChild(elem)
                    elem.AppendChild(txt)
                    isSave = True
                End If
                If PrintOutputType <> 0 Then
                    elem = xmlDoc.CreateElement("PrintOutputType3_3_5")
                    txt = xmlDoc.CreateTextNode(PrintOutputType)
                    backupnode.AppendChild(elem)
                    elem.AppendChild(txt)
                    isSave = True
                End If

            End If

            ' The folder is created here on demand, since BeforeProject creates it only while the
            ' exam is running.
            If isSave Then
                If Not System.IO.Directory.Exists(backupfolder) Then
                    System.IO.Directory.CreateDirectory(backupfolder)
                End If

                xmlDoc.Save(pathQuest3_3_1backup)
            End If

            'backupの消去
            Dim resultFolder As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, "Result")
            Dim pathQuest3_3_5backup As String = IO.Path.Combine(resultFolder, "settingBackup.xml")

            ' After the exam, a settingBackup.xml in the Result folder under the study documents
            ' is deleted.
            If fomExam.ExamEnd AndAlso IO.File.Exists(pathQuest3_3_5backup) Then
                IO.File.Delete(pathQuest3_3_5backup)
            End If

            'book.glbを消去
            Dim pathQuest3_3_5glb As String = IO.Path.Combine(originfolder, "book.glb")

            ' The book.glb staged by BeforeProject is removed whenever it exists, during or after
            ' the exam.
            If IO.File.Exists(pathQuest3_3_5glb) Then
                clsCommon.DeleteFile(pathQuest3_3_5glb, 0)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Clears the saved print settings once the working files are closed, so the next BeforeProject
    ''' finds an empty Exam3_Project3 node and applies nothing; the base close logic runs in every
    ''' review mode.
    ''' </summary>
    Public Overrides Sub AfterClose()
        '解答ファイル開いていたらすべて閉じる
        If fomExam.ReviewMode = fomExam.ReviewModes.None OrElse fomExam.ReviewMode = fomExam.ReviewModes.Project Then

            Dim originfolder As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)


            _App.CloseOffice(False)
            Dim backupfolder As String = IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
            Dim pathQuest3_3_5backup As String = IO.Path.Combine(backupfolder, "settingBackup.xml")

            Dim xmlDoc As New System.Xml.XmlDocument()
            Dim rootnode As Xml.XmlNode = Nothing

            If System.IO.File.Exists(pathQuest3_3_5backup) AndAlso System.IO.File.Exists(pathQuest3_3_5backup) Then
                xmlDoc.LoadXml(My.Computer.FileSystem.ReadAllText(pathQuest3_3_5backup))

                rootnode = xmlDoc.SelectSingleNode("root").SelectSingleNode("Exam3_Project3")

                ' Only the children of Exam3_Project3 are removed; the element itself and root
                ' stay, so AfterProject later finds the node and refills it.
                If Not IsNothing(rootnode) Then
                    rootnode.RemoveAll()
                    xmlDoc.Save(pathQuest3_3_5backup)
                End If

            End If

        End If

        MyBase.AfterClose()
    End Sub

    '----------------------------------------------------------------------
    ' [機能] スライドオブジェクトなどの得点を採点する関数
    ' [引数] なし
    ' [戻値] True:正解 False:不正解
    ' [備考]
    '----------------------------------------------------------------------
    Protected Overrides Function Mark() As Boolean
        ' Requires a total of exactly 4 from the groups on the slide: one point for each of three
        ' labelled items found at its expected Left, and one for each group whose text is centred
        ' and whose height falls in a narrow window. One correct group gives 3 + 1 = 4, while a
        ' second matching group pushes the total past 4 and fails.
        Dim ret As New clsResult

        logger.Info("QE01")
        Try
            Dim slideNumber As Integer = Me.findSlideNumber("クラスの開設案")

            If slideNumber > 0 Then
                Dim slide As PowerPoint.Slide = _PowerPoint.App.ActivePresentation.Slides(slideNumber)
                Dim cnt As Integer = 0

                For Each shp As PowerPoint.Shape In slide.Shapes
                    ' グループ化された図形を確認
                    If shp.Type = Microsoft.Office.Core.MsoShapeType.msoGroup Then
                        For i As Integer = 1 To shp.GroupItems.Count
                            ' Each Left is compared within a 0.001-point window around its
                            ' expected position, so the items must sit at those exact spots; the
                            ' texts include the paragraph break vbCr and, for the third label, a
                            ' vertical-tab line break.
                            If shp.GroupItems(i).TextFrame.TextRange.Text = "3歳" & vbCr & "クラス" AndAlso 144.647 < shp.GroupItems(i).Left AndAlso shp.GroupItems(i).Left < 144.648 Then
                                cnt += 1
                            End If
                            If shp.GroupItems(i).TextFrame.TextRange.Text = "4-5歳" & vbCr & "クラス" AndAlso 380.787 < shp.GroupItems(i).Left AndAlso shp.GroupItems(i).Left < 380.788 Then
                                cnt += 1
                            End If
                            If shp.GroupItems(i).TextFrame.TextRange.Text = "小学校" & vbVerticalTab & "1-2年" & vbCr & "クラス" AndAlso 616.927 < shp.GroupItems(i).Left AndAlso shp.GroupItems(i).Left < 616.928 Then
                                cnt += 1
                            End If
                        Next
                        ' Alignment and height are checked on the group as a whole, once per
                        ' group, not on its items.
                        If shp.TextFrame2.TextRange.ParagraphFormat.Alignment = Microsoft.Office.Core.MsoParagraphAlignment.msoAlignCenter AndAlso 198.42 < shp.Height AndAlso shp.Height < 198.43 Then
                            cnt += 1
                        End If
                    End If
                Next

                ret.AddResult(cnt = 4)
            Else
                ' A missing slide is recorded as a failure.
                ret.AddResult(False)
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            ret.AddResult(False)
        End Try
        logger.Info("QE02")

        '結果を返す
        Return ret.IsRight

    End Function
#End Region
End Class

' Sets up and scores one PowerPoint exam task, and carries the presentation's print settings
' across sessions through settingBackup.xml. BeforeProject runs only when isTask is False. It
' resets the window, copies fitness.3mf into the study folder, then reads the Exam2_Project1 node
' of the XML and reapplies slide range, output type and colour type to the active presentation.
' AfterProject reads those print options back, writes them into the backup file under the history
' folder, and removes the copied 3mf. AfterClose empties that node after Office closes, and Mark
' checks one text box on a titled slide.
Imports Microsoft.Office.Interop
Imports System.IO
Imports System.Xml
Imports Microsoft.Office.Interop.PowerPoint
Imports Ionic.Zip
Imports Microsoft.Office.Core

Public Class Q2_01
    Inherits Q2Base
    ''' <summary>
    ''' Each Mark run logs QE01 on entry and QE02 on exit, and logs QE03 when a check throws.
    ''' </summary>
    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ201")

    ''' <summary>
    ''' Only the non-task path does anything; when isTask is True the presentation is left
    ''' untouched.
    ''' </summary>
    Public Overrides Sub BeforeProject(isTask As Boolean)
        If Not isTask Then
            _PowerPoint.App.ActiveWindow.ViewType = PpViewType.ppViewNormal

            'コメント非表示
            _PowerPoint.App.CommandBars.Item("Comments").Visible = False

            'カスタムアニメーションを閉じる
            _PowerPoint.App.CommandBars.Item("Custom Animation").Visible = False

            ' pptFolderName is the study folder on the desktop, and the 3mf copied here is the
            ' same file AfterProject deletes again.
            Dim pptFolderName = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            Dim resourcesFolderName = clsMosBase.GetResourcesFolderPath(2)
            Dim fileName As String = Path.Combine(pptFolderName, "fitness.3mf")
            clsCommon.CopyFile(Path.Combine(resourcesFolderName, "fitness.3mf"), fileName)

            ' furikaeriFolderName is the same path that AfterProject writes and AfterClose clears,
            ' so all three methods share one settingBackup.xml.
            Dim furikaeriFolderName = Path.Combine(clsMosBase.GetHistoryFolderPath, "backup")
            Dim furikaeriFileName As String = "settingBackup.xml"

            Dim activePresen As PowerPoint.Presentation = _PowerPoint.App.ActivePresentation

            Dim settingFilePath As String = ""
            With MOS365.fomExam
                ' Outside exam end the backup folder is created first, so the copy below has a
                ' target.
                If Not .ExamEnd AndAlso Not Directory.Exists(furikaeriFolderName) Then
                    Directory.CreateDirectory(furikaeriFolderName)
                End If
                Dim srcFilePath As String = Path.Combine(pptFolderName, furikaeriFileName)
                Dim dstFilePath As String = Path.Combine(furikaeriFolderName, furikaeriFileName)
                ' A settings file left in the study folder is moved into the backup folder,
                ' replacing any older backup, so the study folder no longer holds it afterwards.
                If Not .ExamEnd AndAlso System.IO.File.Exists(srcFilePath) Then
                    If System.IO.File.Exists(dstFilePath) Then System.IO.File.Delete(dstFilePath)
                    System.IO.File.Copy(srcFilePath, dstFilePath)    '振り返り機能用バックアップファイル作成
                    System.IO.File.Delete(srcFilePath)               '設定ファイル削除
                End If
                ' Which file is read depends on ExamEnd: the study folder copy at exam end,
                ' otherwise the backup copy. If the chosen file is missing, every default stays.
                If .ExamEnd Then
                    settingFilePath = srcFilePath '試験モード終了中なら設定は作業フォルダ内ファイル
                Else
                    settingFilePath = dstFilePath '採点モード開始中は作業フォルダにファイルが既にあるとは限らない
                End If
            End With


            Dim xml As XmlDocument = New XmlDocument()
            Dim xn As XmlNode = Nothing
            ' These defaults stay when the file, the node or a child is missing: no slide range,
            ' colour type 0 (no preview switch) and output type 0 (left as it is).
            Dim colorType As Integer = 0
            Dim startPage As Integer = 1
            Dim endPage As Integer = 1
            Dim printOptions2_1_3_P As String = ""
            Dim printPageList As String() = Nothing
            Dim printOutputType2_1_3 As Integer = 0

            ' Each child of Exam2_Project1 is matched by name, so the order in which AfterProject
            ' wrote the children does not matter. Unknown children are ignored, and a later
            ' duplicate overwrites an earlier one. Numeric children go through CType or CInt,
            ' which throw on text that is not a number.
            If File.Exists(settingFilePath) Then
                xml.LoadXml(My.Computer.FileSystem.ReadAllText(settingFilePath))
                xn = xml.SelectSingleNode("root").SelectSingleNode("Exam2_Project1")
                If Not IsNothing(xn) Then
                    For Each readNode As XmlNode In xn
                        Dim name As String = readNode.LocalName
                        If name = "PrintOptions2_1_3_S" Then '開始スライド
                            startPage = CType(readNode.InnerText, Integer)
                        End If
                        If name = "PrintOptions2_1_3_E" Then '終了スライド
                            endPage = CType(readNode.InnerText, Integer)
                        End If
                        If name = "PrintOptions2_1_3_P" Then '複数スライド印刷有無
                            printOptions2_1_3_P = readNode.InnerText
                        End If
                        If name = "PrintOutputType2_1_3" Then '印刷内容
                            printOutputType2_1_3 = CInt(readNode.InnerText)
                        End If
                        If name = "PrintOptions2_1_3_PList" Then '複数スライド印刷スライド番号一覧
                            ' The list keeps the numbers as strings; each is converted only when
                            ' its range is added.
                            printPageList = readNode.InnerText.Split(","c)
                        End If
                        If name = "PrintColorType2_1_3" Then  '色設定
                            colorType = CInt(readNode.InnerText)
                        End If
                    Next
                End If
            End If
            ' An empty mode leaves the range type untouched, and any mode text other than hyphen
            ' or comma is ignored. For example, hyphen with S=3 and E=5 adds one range 3 to 5.
            ' Comma with PList 2,4,7 adds three one-slide ranges: 2-2, 4-4 and 7-7.
            If printOptions2_1_3_P <> "" Then
                If printOptions2_1_3_P = "hyphen" Then
                    activePresen.PrintOptions.RangeType = PpPrintRangeType.ppPrintSlideRange  '複数スライド印刷有無
                    activePresen.PrintOptions.Ranges.Add(startPage, endPage) '開始スライド終了スライド
                ElseIf printOptions2_1_3_P = "comma" Then
                    Dim pageNumber As Integer
                    activePresen.PrintOptions.RangeType = PpPrintRangeType.ppPrintSlideRange  '複数スライド印刷有無
                    For j As Integer = 1 To printPageList.Length
                        pageNumber = CInt(printPageList(j - 1))
                        activePresen.PrintOptions.Ranges.Add(pageNumber, pageNumber) '複数スライド印刷スライド番号一覧
                    Next
                End If
            End If
            ' Left as it is when no output type was read, since 0 is no valid value.
            If printOutputType2_1_3 <> 0 Then activePresen.PrintOptions.OutputType = CType(printOutputType2_1_3, PpPrintOutputType) '印刷内容
            ' The view switches to print preview before the colour type is set. PowerPoint is then
            ' brought forward, its first window and the exam form are activated in turn, and
            ' SendEsc is called last.
            If colorType <> 0 Then '色設定が保存されていた場合、印刷プレビュー画面に
                _PowerPoint.App.ActiveWindow.ViewType = PpViewType.ppViewPrintPreview
                activePresen.PrintOptions.PrintColorType = CType(colorType, PpPrintColorType) '色設定PpPrintColorType
                _PowerPoint.SetForeground()
                _PowerPoint.App.Windows(1).Activate()
                fomExam.Activate()
                SendEsc()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Mirrors BeforeProject: only the non-task path runs. It first removes the 3mf copy, then
    ''' saves the current print options.
    ''' </summary>
    Public Overrides Sub AfterProject(isTask As Boolean)
        If Not isTask Then
            '3mfファイルを削除
            Dim pptFolderName As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            Dim fileName As String = "fitness.3mf"
            Dim filePath As String = Path.Combine(pptFolderName, fileName)
            If File.Exists(filePath) Then
                clsCommon.DeleteFile(filePath, 0)
            End If
            '紙面設定を復帰
            Dim activePresen As PowerPoint.Presentation = _PowerPoint.App.ActivePresentation
            'defaultSetting
            Dim startPage As String = ""
            Dim endPage As String = ""
            Dim printOptions2_1_3_P As String = ""
            Dim printOptions2_1_3_PList As String = ""
            Dim printOutputType2_1_3 As Integer = 0
            Dim printPageList As New List(Of String)
            Dim colorSetup As Integer = 0

            ' All three values are read before any branching. Colour type and output type are kept
            ' as their integer values, while the range type is compared through its enum name
            ' string.
            colorSetup = CInt(activePresen.PrintOptions.PrintColorType)
            Dim rangeType As String = activePresen.PrintOptions.RangeType.ToString()
            printOutputType2_1_3 = CInt(activePresen.PrintOptions.OutputType)

            ' Only a slide-range type with at least one range is recorded; otherwise the mode
            ' stays empty and BeforeProject later leaves the range type alone. One range is stored
            ' as hyphen with its Start and End. Two or more are stored as comma with each range's
            ' Start joined, so ranges 2-2 and 5-5 give PList 2,5, and an End that differs from its
            ' Start is not kept.
            If rangeType = "ppPrintSlideRange" Then
                If activePresen.PrintOptions.Ranges.Count >= 1 Then
                    If activePresen.PrintOptions.Ranges.Count = 1 Then  '複数スライド印刷無しの場合
                        startPage = CType(activePresen.PrintOptions.Ranges.Item(1).Start, String)
                        endPage = CType(activePresen.PrintOptions.Ranges.Item(1).End, String)
                        printOptions2_1_3_P = "hyphen"
                    Else
                        For j As Integer = 1 To activePresen.PrintOptions.Ranges.Count
                            printPageList.Add(CType(activePresen.PrintOptions.Ranges.Item(j).Start, String))
                        Next
                        printOptions2_1_3_PList = String.Join(",", printPageList.ToArray)
                        printOptions2_1_3_P = "comma"
                    End If
                End If
            End If
            Dim furikaeriFileName As String = "settingBackup.xml"
            Dim furikaeriFolderName = Path.Combine(clsMosBase.GetHistoryFolderPath, "backup")
            Dim furikaeriFilePath As String = Path.Combine(furikaeriFolderName, furikaeriFileName)
            Dim xml As XmlDocument = New XmlDocument()
            Dim xn As XmlNode = Nothing
            Dim updateSetting As Boolean = False
            With MOS365.fomExam
                ' No backup exists yet and it is not exam end, so a new Shift_JIS document with
                ' root and Exam2_Project1 is built holding only the values that were set.
                ' updateSetting is set even when no child was added, so the file is written
                ' anyway.
                If Not System.IO.File.Exists(furikaeriFilePath) AndAlso Not .ExamEnd Then
                    xml.AppendChild(xml.CreateProcessingInstruction("xml", "version=""1.0"" encoding=""Shift_JIS"""))
                    Dim xmlRoot As XmlNode = xml.CreateElement("root")
                    xml.AppendChild(xmlRoot)
                    xn = xml.CreateElement("Exam2_Project1")
                    xmlRoot.AppendChild(xn)
                    Dim xe As XmlNode = Nothing
                    Dim xtext As XmlText = Nothing
                    If startPage <> "" Then   '開始ページがある場合のみ設定＝通常はfalse
                        xe = xml.CreateElement("PrintOptions2_1_3_S")
                        xtext = xml.CreateTextNode(startPage)
                        xn.AppendChild(xe)
                        xe.AppendChild(xtext)
                    End If
                    If endPage <> "" Then   '終了ページがある場合のみ設定＝通常はfalse
                        xe = xml.CreateElement("PrintOptions2_1_3_E")
                        xtext = xml.CreateTextNode(endPage)
                        xn.AppendChild(xe)
                        xe.AppendChild(xtext)
                    End If
                    If printOptions2_1_3_P <> "" Then   '指定対象ページ
                        xe = xml.CreateElement("PrintOptions2_1_3_P")
                        xtext = xml.CreateTextNode(printOptions2_1_3_P)
                        xn.AppendChild(xe)
                        xe.AppendChild(xtext)
                    End If
                    ' A zero output type or colour type is never written, which matches the
                    ' zero-means-unset test in BeforeProject.
                    If printOutputType2_1_3 <> 0 Then
                        xe = xml.CreateElement("PrintOutputType2_1_3")
                        xtext = xml.CreateTextNode(CStr(printOutputType2_1_3))
                        xn.AppendChild(xe)
                        xe.AppendChild(xtext)
                    End If
                    If printOptions2_1_3_PList <> "" Then   '複数スライド印刷スライド番号一覧
                        xe = xml.CreateElement("PrintOptions2_1_3_PList")
                        xtext = xml.CreateTextNode(printOptions2_1_3_PList)
                        xn.AppendChild(xe)
                        xe.AppendChild(xtext)
                    End If
                    If colorSetup <> 0 Then
                        xe = xml.CreateElement("PrintColorType2_1_3")
                        xtext = xml.CreateTextNode(CStr(colorSetup))
                        xn.AppendChild(xe)
                        xe.AppendChild(xtext)
                    End If
                    updateSetting = True
                ElseIf Not .ExamEnd Then
                    xml.LoadXml(My.Computer.FileSystem.ReadAllText(furikaeriFilePath))
                    Dim xnRoot As XmlNode = xml.SelectSingleNode("root")
                    xn = xnRoot.SelectSingleNode("Exam2_Project1")
                    Dim readNodelist As XmlNodeList = xnRoot.ChildNodes
                    Dim xe As XmlNode = Nothing
                    Dim xtext As XmlText = Nothing
                    If Not IsNothing(xn) Then
                        xn.RemoveAll()
                        xml.Save(furikaeriFilePath)
                        ' Appending a node that is already a child of root moves it to the end of
                        ' root rather than duplicating it.
                        xnRoot.AppendChild(xn)
                    Else
                        xml.AppendChild(xnRoot)
                        xn = xml.CreateElement("Exam2_Project1")
                        xnRoot.AppendChild(xn)
                    End If
                    xml.Save(furikaeriFilePath)
                    ' In this branch updateSetting is set only when a child is added. The child
                    ' order differs from the new-file branch, which the name-based reader in
                    ' BeforeProject tolerates.
                    If startPage <> "" Then  '開始ページがある場合のみ設定＝通常はfalse
                        xe = xml.CreateElement("PrintOptions2_1_3_S")
                        xtext = xml.CreateTextNode(startPage)
                        xn.AppendChild(xe)
                        xe.AppendChild(xtext)
                        updateSetting = True
                    End If
                    If endPage <> "" Then  '終了ページがある場合のみ設定＝通常はfalse
                        xe = xml.CreateElement("PrintOptions2_1_3_E")
                        xtext = xml.CreateTextNode(endPage)
                        xn.AppendChild(xe)
                        xe.AppendChild(xtext)
                        updateSetting = True
                    End If
                    If printOptions2_1_3_P <> "" Then   '指定対象ページ
                        xe = xml.CreateElement("PrintOptions2_1_3_P")
                        xtext = xml.CreateTextNode(printOptions2_1_3_P)
                        xn.AppendChild(xe)
                        xe.AppendChild(xtext)
                        updateSetting = True
                    End If
                    If printOptions2_1_3_PList <> "" Then   '複数スライド印刷スライド番号一覧
                        xe = xml.CreateElement("PrintOptions2_1_3_PList")
                        xtext = xml.CreateTextNode(printOptions2_1_3_PList)
                        xn.AppendChild(xe)
                        xe.AppendChild(xtext)
                        updateSetting = True
                    End If
                    If printOutputType2_1_3 <> 0 Then
                        xe = xml.CreateElement("PrintOutputType2_1_3")
                        xtext = xml.CreateTextNode(CStr(printOutputType2_1_3))
                        xn.AppendChild(xe)
                        xe.AppendChild(xtext)
                        updateSetting = True
                    End If
                    If colorSetup <> 0 Then
                        xe = xml.CreateElement("PrintColorType2_1_3")
                        xtext = xml.CreateTextNode(CStr(colorSetup))
                        xn.AppendChild(xe)
                        xe.AppendChild(xtext)
                        updateSetting = True
                    End If
                End If
            End With
            ' At exam end neither branch above runs, so nothing is saved to the backup folder.
            If updateSetting Then
                If Not Directory.Exists(furikaeriFolderName) Then
                    Directory.CreateDirectory(furikaeriFolderName)
                End If
                xml.Save(furikaeriFilePath)
            End If

            ' 配置完了 / 待機中の場合は設定ファイルは削除する
            Dim resultFilePath As String = Path.Combine(
                Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, "Result"),
                furikaeriFileName
            )
            ' At exam end the copy in the Result folder under the study documents folder is
            ' deleted; outside exam end it is left alone.
            With MOS365.fomExam
                If .ExamEnd AndAlso System.IO.File.Exists(resultFilePath) Then
                    System.IO.File.Delete(resultFilePath)    '採点用ファイル削除
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' For review modes None and Project, Office is closed first, then the Exam2_Project1 node in
    ''' the backup file is emptied and saved, so BeforeProject next reads only defaults. Other modes
    ''' go straight to the base call.
    ''' </summary>
    Public Overrides Sub AfterClose()
        Select Case MOS365.fomExam.ReviewMode
            Case MOS365.fomExam.ReviewModes.None,
                MOS365.fomExam.ReviewModes.Project
                Dim pptFolderName As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
                ' The saved file keeps its root and an empty Exam2_Project1 node rather than being
                ' deleted.
                _App.CloseOffice(False)
                Dim furikaeriFolderName = Path.Combine(clsMosBase.GetHistoryFolderPath, "backup")
                Dim furikaeriFileName As String = "settingBackup.xml"
                Dim furikaeriFilePath As String = Path.Combine(furikaeriFolderName, furikaeriFileName)
                Dim xml As XmlDocument = New XmlDocument()
                Dim xn As XmlNode = Nothing
                If System.IO.File.Exists(furikaeriFilePath) Then
                    xml.LoadXml(My.Computer.FileSystem.ReadAllText(furikaeriFilePath))
                    xn = xml.SelectSingleNode("root").SelectSingleNode("Exam2_Project1")
                    If Not IsNothing(xn) Then
                        xn.RemoveAll()
                        xml.Save(furikaeriFilePath)
                    End If
                End If


        End Select
        MyBase.AfterClose()
    End Sub

    ''' <summary>
    ''' The title searched for includes a vbVerticalTab between its two parts, so only that exact
    ''' break matches. A slide number of 0 or less counts as not found and records False.
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        Dim ret As New clsResult
        logger.Info("QE01")
        Try
            Dim indexNo As Integer = findSlideNumber("会員数増加のための" & vbVerticalTab & "サービス強化施策")
            Dim presen As PowerPoint.Presentation = _PowerPoint.App.ActivePresentation
            If indexNo > 0 Then
                Dim slide As PowerPoint.Slide = presen.Slides(indexNo)
                ' Only the first text box named テキスト ボックス 3 is checked, against the exact text
                ' 営業企画室. If no text box has that name, nothing is added for the slide.
                For Each shape As PowerPoint.Shape In slide.Shapes
                    If shape.Type = Microsoft.Office.Core.MsoShapeType.msoTextBox Then
                        If shape.Name = "テキスト ボックス 3" Then
                            ret.AddResult(shape.TextFrame.TextRange.Text = "営業企画室")
                            Exit For
                        End If
                    End If
                Next
            Else
                ret.AddResult(False)
            End If
        Catch ex As Exception
            ' Any exception from the lookup or the COM calls is logged and recorded as False
            ' instead of propagating.
            logger.Warn("QE03")
            ret.AddResult(False)
        End Try
        logger.Info("QE02")
        Return ret.IsRight
    End Function
End Class

' Marks a video-optimization task and keeps one media state across the session in
' settingBackup.xml under the history backup folder. After the task, AfterProject reads the
' resampling status of the first media shape on slide 5. When that status is done, it stores the
' status under root/Exam2_Project2. Mark checks each media shape's compression type, frame rate,
' sample size and resampling status, accepting the stored status when the live one is not done.
' AfterClose closes Office and then empties Exam2_Project2, so a stored status counts only until
' that close.
Imports System.IO
Imports Microsoft.Office.Interop.PowerPoint
Imports System.Xml

Public Class Q2_12
    Inherits Q2Base

    ' ★2-12
    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ212")

    Public Sub New()

    End Sub

    Public Overrides Sub AfterProject(isTask As Boolean)
        ' Nothing is recorded unless isTask is true.
        If (isTask) Then

            '作業後ファイル復元用のバックアップファイル出力
            Dim objPre As Presentation = _PowerPoint.App.ActivePresentation

            ' Slides(5) needs at least five slides; with fewer, the COM call raises an error, and
            ' this method does not catch it.
            Dim objSlide As Slide = objPre.Slides(5)
            Dim strResamplingStatus2_2_6 As String = ""

            For Each objShape As Shape In objSlide.Shapes
                If objShape.Type = Microsoft.Office.Core.MsoShapeType.msoMedia Then
                    ' ToString on the enum yields the member name, such as
                    ' "ppMediaTaskStatusDone", which is the string compared here and in Mark.
                    strResamplingStatus2_2_6 = objShape.MediaFormat.ResamplingStatus.ToString()
                    Exit For
                End If
            Next

            Dim backupFileName As String = "settingBackup.xml"
            Dim strStudyFolderPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), _StudyDocumentsFolderName, _StudyFolderName)
            Dim backupPath = Path.Combine(clsMosBase.GetHistoryFolderPath, "backup")
            Dim settingXmlPath = Path.Combine(backupPath, backupFileName)

            Dim objDom As XmlDocument = New XmlDocument()
            Dim blnWriteFlag As Boolean = False
            Dim objXmlRoot As XmlNode = Nothing
            Dim objXmlChild As XmlNode = Nothing
            Dim objExamForm As fomExam = Nothing

            objExamForm = fomExam
            ' Once ExamEnd is true, both branches are skipped and the file is left untouched.
            If IO.File.Exists(settingXmlPath) = False And objExamForm.ExamEnd = False Then
                'xmlファイルがない場合

                'xmlファイル作成
                objDom.AppendChild(objDom.CreateProcessingInstruction("xml", "version=""1.0"" encoding=""Shift_JIS"""))

                'rootノードを作成
                objXmlRoot = objDom.CreateElement("root")
                objDom.AppendChild(objXmlRoot)

                objXmlChild = objDom.CreateElement("Exam2_Project2")
                objXmlRoot.AppendChild(objXmlChild)

                Dim objResamplingStatus2_2_6 As XmlNode = Nothing
                Dim objResamplingStatus2_2_6_value As XmlText = Nothing

                ' Only a done status is written. Any other status, or no media shape at all,
                ' leaves blnWriteFlag false, so no file is created.
                If strResamplingStatus2_2_6 = "ppMediaTaskStatusDone" Then
                    objResamplingStatus2_2_6 = objDom.CreateElement("ResamplingStatus2_2_6")
                    objResamplingStatus2_2_6_value = objDom.CreateTextNode(strResamplingStatus2_2_6)
                    objXmlChild.AppendChild(objResamplingStatus2_2_6)
                    objResamplingStatus2_2_6.AppendChild(objResamplingStatus2_2_6_value)
                    blnWriteFlag = True
                End If

            ElseIf (objExamForm.ExamEnd = False) Then
                objDom.LoadXml(My.Computer.FileSystem.ReadAllText(settingXmlPath))

                'rootノードを取得
                objXmlRoot = objDom.SelectSingleNode("root")
                objXmlChild = objXmlRoot.SelectSingleNode("Exam2_Project2")
                Dim objelarray As XmlNodeList = objXmlRoot.ChildNodes

                Dim objResamplingStatus2_2_6 As XmlNode = Nothing
                Dim objResamplingStatus2_2_6_value As XmlText = Nothing


                ' Appending an element that is already in the tree moves it to the end of root's
                ' children and keeps its existing child nodes.
                If Not IsNothing(objXmlChild) Then
                    objXmlRoot.AppendChild(objXmlChild)

                Else
                    objDom.AppendChild(objXmlRoot)
                    objXmlChild = objDom.CreateElement("Exam2_Project2")
                    objXmlRoot.AppendChild(objXmlChild)

                End If

                ' A new ResamplingStatus2_2_6 element is appended on every call, so repeated runs
                ' can leave several of them; Mark's loop keeps the last one it reads.
                If strResamplingStatus2_2_6 = "ppMediaTaskStatusDone" Then
                    objResamplingStatus2_2_6 = objDom.CreateElement("ResamplingStatus2_2_6")
                    objResamplingStatus2_2_6_value = objDom.CreateTextNode(strResamplingStatus2_2_6)
                    objXmlChild.AppendChild(objResamplingStatus2_2_6)
                    objResamplingStatus2_2_6.AppendChild(objResamplingStatus2_2_6_value)
                    blnWriteFlag = True
                End If
            End If

            If (blnWriteFlag) Then

                ' The folder is created first because XmlDocument.Save cannot write into a missing
                ' directory.
                If Not Directory.Exists(backupPath) Then
                    Directory.CreateDirectory(backupPath)
                End If

                objDom.Save(settingXmlPath)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Office is closed before the backup is cleared. The backup is read only when the file exists.
    ''' </summary>
    Public Overrides Sub AfterClose()
        Dim strStudyFolderPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), _StudyDocumentsFolderName, _StudyFolderName)

        _App.CloseOffice(False)

        '作業後ファイル復元用のバックアップファイル削除
        Dim backupPath = Path.Combine(clsMosBase.GetHistoryFolderPath, "backup")
        Dim backupFileName As String = "settingBackup.xml"
        Dim settingXmlPath = Path.Combine(backupPath, backupFileName)

        Dim objDom As XmlDocument = New XmlDocument()
        Dim objXmlRoot As XmlNode = Nothing

        If IO.File.Exists(settingXmlPath) Then
            objDom.LoadXml(My.Computer.FileSystem.ReadAllText(settingXmlPath))

            'rootノードを取得
            objXmlRoot = objDom.SelectSingleNode("root")

            Dim objXmlChild As XmlNode = objXmlRoot.SelectSingleNode("Exam2_Project2")
            If Not IsNothing(objXmlChild) Then
                ' RemoveAll clears the element's children and attributes but keeps the element, so
                ' a later AfterProject finds it and appends into it.
                objXmlChild.RemoveAll()

                objDom.Save(settingXmlPath)
            End If
        End If

        ' Base cleanup runs only after the backup has been cleared.
        MyBase.AfterClose()
    End Sub

    Protected Overrides Function Mark() As Boolean
        Dim objResult As New clsResult

        logger.Info("QE01")

        Try
            Dim strStudyFolderPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), _StudyDocumentsFolderName, _StudyFolderName)
            Dim backupPath = Path.Combine(clsMosBase.GetHistoryFolderPath, "backup")
            Dim backupFileName As String = "settingBackup.xml"

            Dim objPre As Presentation = _PowerPoint.App.ActivePresentation
            Dim objppShape As Shape

            Dim xmlPath As String = ""

            Dim blnmovieflg As Boolean = False
            Dim strResamplingStatus2_2_6_val As String = ""

            ' After the exam has ended, the file is read from the study folder on the desktop;
            ' AfterProject in this class writes only to the history backup path.
            If fomExam.ExamEnd Then
                xmlPath = Path.Combine(strStudyFolderPath, backupFileName)
            Else
                xmlPath = Path.Combine(backupPath, backupFileName)
            End If

            Dim objDom As XmlDocument = New XmlDocument()
            Dim objXmlRoot As XmlNode = Nothing
            If (File.Exists(xmlPath)) Then
                objDom.LoadXml(My.Computer.FileSystem.ReadAllText(xmlPath))

                objXmlRoot = objDom.SelectSingleNode("root")
                ' If the file has no root element, objXmlRoot is Nothing, and the resulting
                ' exception is caught below as a failed check.
                Dim objXmlChild As XmlNode = objXmlRoot.SelectSingleNode("Exam2_Project2")

                If Not IsNothing(objXmlChild) Then
                    For Each xnode As XmlNode In objXmlChild
                        If xnode.LocalName = "ResamplingStatus2_2_6" Then
                            strResamplingStatus2_2_6_val = xnode.InnerText
                        End If
                    Next

                End If

            End If


            ' Every media shape on every slide is checked, not only the one on slide 5, and each
            ' one adds five checks.
            For Each objS As Slide In objPre.Slides

                For Each objppShape In objS.Shapes

                    ''※動画が入っているshape
                    If objppShape.Type = Microsoft.Office.Core.MsoShapeType.msoMedia Then

                        ''動画の形式
                        objResult.AddResult(objppShape.MediaFormat.VideoCompressionType = "{34363248-0000-0010-8000-00AA00389B71}")

                        ''フレームレート　24または30
                        objResult.AddResult(objppShape.MediaFormat.VideoFrameRate = 24 OrElse objppShape.MediaFormat.VideoFrameRate = 30)

                        ''最適化
                        objResult.AddResult(objppShape.MediaFormat.ResamplingStatus = PpMediaTaskStatus.ppMediaTaskStatusDone OrElse strResamplingStatus2_2_6_val = "ppMediaTaskStatusDone")

                        ''サイズ変更　横853
                        objResult.AddResult(objppShape.MediaFormat.SampleWidth = 853)
                        ''サイズ変更　高さ480
                        objResult.AddResult(objppShape.MediaFormat.SampleHeight = 480)

                        blnmovieflg = True

                    End If

                Next
            Next

            ' With no media shape anywhere, this False is the only check added, so the task fails.
            objResult.AddResult(blnmovieflg)


        Catch ex As Exception
            logger.Warn("QE03")
            ' Any exception, including a COM error on a media property, adds a failed check.
            objResult.AddResult(False)
        End Try

        logger.Info("QE02")

        Return objResult.IsRight
    End Function

End Class

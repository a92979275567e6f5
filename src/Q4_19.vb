' Handles a question whose study folder holds イベント案内.pdf, and marks slide master layouts. Between
' sessions the PDF is kept in a backup folder under the history path. BeforeProject copies it back
' into the desktop study folder. AfterProject ends Reader and Acrobat, closes Office and moves the
' PDF into the backup. AfterClose deletes both copies and a slide library registry value before
' the base clean-up. Mark finds the layout used by the slide with the two-line title, then checks
' every layout's background colour and whether it shows master shapes.
Imports System.Xml
Imports System.IO

Public Class Q4_19
    Inherits MOS365.Q4Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ419")

    ''' <summary>
    ''' PowerPoint起動前処理
    ''' </summary>
    ''' <param name="isTask">タスク用　true:タスク　false:クローズ</param>
    Public Overrides Sub BeforeProject(ByVal isTask As Boolean)

        ' The PDF is restored only on the close path (isTask False), and only when a backup copy
        ' exists.
        If Not isTask Then
            ' 表示されるＰＤＦファイルをコピー
            Dim studyPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory),
                                              clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            Dim backupPath As String = Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
            Dim app As Microsoft.Office.Interop.PowerPoint.Application = _PowerPoint.App
            Dim activeDocument As Microsoft.Office.Interop.PowerPoint.Presentation = app.ActivePresentation

            Dim pdfFile As String = Path.Combine(studyPath, "イベント案内.pdf")
            Dim pdfFileBack As String = Path.Combine(backupPath, "イベント案内.pdf")
            If File.Exists(pdfFileBack) Then
                System.IO.File.Copy(pdfFileBack, pdfFile)
            End If
        End If
    End Sub

    ''' <summary>
    ''' PowerPoint終了後の処理
    ''' </summary>
    ''' <param name="isTask">タスク用　true:タスク　false:クローズ</param>
    Public Overrides Sub AfterProject(ByVal isTask As Boolean)

        If Not isTask Then
            ' バックアップ設定ファイルの作成
            Dim fom As fomExam = My.Forms.fomExam
            Dim app As Microsoft.Office.Interop.PowerPoint.Application = _PowerPoint.App
            Dim activeDocument As Microsoft.Office.Interop.PowerPoint.Presentation = app.ActivePresentation
            Dim settingFileName As String = "settingBackup.xml"
            Dim studyPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory),
                                              clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            Dim backupPath As String = Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
            Dim backupSettingFileName As String = Path.Combine(backupPath, settingFileName)

            ' The backup folder is created only while fom.ExamEnd is False, the same condition
            ' under which the PDF is moved into it below.
            If Not fom.ExamEnd Then
                If Not Directory.Exists(backupPath) Then
                    Directory.CreateDirectory(backupPath)
                End If
            End If

            ' The WMI Win32_Process query runs through late binding. Each Reader or Acrobat
            ' process it returns is terminated before Office is closed and the PDF is moved.
            For Each p In GetObject("winmgmts:root\cimv2").ExecQuery("select * from Win32_Process where Name='AcroRD32.exe' Or Name='Acrobat.exe'")
                p.Terminate()
            Next
            _App.CloseOffice(False)

            Dim pdfFile As String = Path.Combine(studyPath, "イベント案内.pdf")
            Dim pdfFileBack As String = Path.Combine(backupPath, "イベント案内.pdf")
            ' The old backup is deleted first because File.Copy does not overwrite. The study copy
            ' is then removed, so the PDF stays only in the backup until BeforeProject restores
            ' it.
            If Not fom.ExamEnd Then
                If File.Exists(pdfFile) Then
                    If File.Exists(pdfFileBack) Then
                        System.IO.File.Delete(pdfFileBack)
                    End If
                    System.IO.File.Copy(pdfFile, pdfFileBack)
                    System.IO.File.Delete(pdfFile)
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' 模擬試験クローズ後の処理
    ''' </summary>
    Public Overrides Sub AfterClose()
        Dim studyPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory),
            clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
        ' Office is closed before the files are deleted, and both copies are removed whether or
        ' not the exam ended.
        _App.CloseOffice(False)
        Dim backupPath As String = Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")

        Dim pdfFile As String = Path.Combine(studyPath, "イベント案内.pdf")
        Dim pdfFileBack As String = Path.Combine(backupPath, "イベント案内.pdf")
        If File.Exists(pdfFile) Then
            System.IO.File.Delete(pdfFile)
        End If
        If File.Exists(pdfFileBack) Then
            System.IO.File.Delete(pdfFileBack)
        End If
        ' After the files go, the Item 1 value under clsMos.OfficeSlideLibraryKey is removed, and
        ' then the base class runs its own AfterClose.
        clsCommon.DeleteRegValue(clsMos.OfficeSlideLibraryKey, "Item 1")
        MyBase.AfterClose()
    End Sub

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        logger.Info("QE01")
        Try
            Dim oPresentation As Microsoft.Office.Interop.PowerPoint.Presentation
            oPresentation = _PowerPoint.App.ActivePresentation
            ' vbVerticalTab is the character PowerPoint stores for a line break inside title text,
            ' so the title is matched as two lines.
            Dim sindex As Integer = findSlideNumber("2024年度" & vbVerticalTab & "イベントのご案内")
            ' If no slide has that number, layoutindex stays 0. Layouts are numbered from 1, so
            ' every layout must then show master shapes.
            Dim layoutindex As Integer = 0
            For Each oSlide As Microsoft.Office.Interop.PowerPoint.Slide In oPresentation.Slides
                If oSlide.SlideNumber = sindex Then
                    layoutindex = oSlide.CustomLayout.Index
                    Exit For
                End If
            Next

            For Each layout As Microsoft.Office.Interop.PowerPoint.CustomLayout In oPresentation.SlideMaster.CustomLayouts
                ' Every layout, including the one used by the found slide, must have background
                ' fore colour 15066079.
                result.AddResult(oPresentation.SlideMaster.CustomLayouts(layout.Index).Background.Fill.ForeColor.RGB = 15066079)
                ' Only the layout used by the found slide must hide master shapes; all others must
                ' show them.
                If layout.Index = layoutindex Then

                    result.AddResult(oPresentation.SlideMaster.CustomLayouts(layout.Index).DisplayMasterShapes = Microsoft.Office.Core.MsoTriState.msoFalse)
                Else
                    result.AddResult(oPresentation.SlideMaster.CustomLayouts(layout.Index).DisplayMasterShapes = Microsoft.Office.Core.MsoTriState.msoTrue)
                End If
            Next

        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try
        logger.Info("QE02")
        Return result.IsRight
    End Function
End Class

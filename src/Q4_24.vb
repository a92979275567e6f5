' Sets up, cleans up and grades a PDF export task. Before the task, a PDF kept in the history
' backup folder from an earlier attempt is copied back into the study folder. After the task, PDF
' viewer processes are ended, Office is closed, and the new PDF is moved into backup unless the
' exam has ended. AfterClose removes both copies. Mark checks that the PDF exists, has 5 pages,
' and that its first binary string starts with a fixed prefix.
Imports log4net
Public Class Q4_24
    Inherits Q4Base

    Private logger As ILog

    Public Sub New()
        MyBase.New()
        logger = log4net.LogManager.GetLogger("LQ424")
    End Sub

    Public Overrides Sub BeforeProject(isTask As Boolean)
        If isTask Then
            ' Runs only for the task itself; it switches to normal view and hides the named panes
            ' before the user starts.
            _PowerPoint.App.ActiveWindow.ViewType = Microsoft.Office.Interop.PowerPoint.PpViewType.ppViewNormal
            _PowerPoint.App.CommandBars("Comments").Visible = False
            _PowerPoint.App.CommandBars("Custom Animation").Visible = False

            Dim desktopPath As String
            Dim backupFolder As String
            Dim fileMyPdf As String
            Dim fileBackup As String

            desktopPath = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)

            backupFolder = IO.Path.Combine(clsMosBase.GetHistoryFolderPath, "backup")

            fileMyPdf = IO.Path.Combine(desktopPath, "イベント案内.pdf")
            fileBackup = IO.Path.Combine(backupFolder, "イベント案内.pdf")
            ' Restoring is skipped when no earlier PDF was backed up.
            If IO.File.Exists(fileBackup) Then
                '前回作成していたファイルをコピー
                System.IO.File.Copy(fileBackup, fileMyPdf)
            End If
        End If
    End Sub


    Public Overrides Sub AfterProject(isTask As Boolean)
        If isTask Then
            ' Uses WMI to end every process with either viewer name before the PDF is copied and
            ' deleted below.
            For Each ps As Object In GetObject("winmgmts:root\cimv2").ExecQuery("select * from Win32_Process where Name='AcroRD32.exe' Or Name='Acrobat.exe'")
                ps.Terminate()
            Next

            Dim desktopPath As String
            Dim backupFolder As String


            desktopPath = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)

            backupFolder = IO.Path.Combine(clsMosBase.GetHistoryFolderPath, "backup")

            ' Office is closed before the file is moved.
            _App.CloseOffice(False)

            Dim fileMyPdf As String
            Dim fileBackup As String

            fileMyPdf = IO.Path.Combine(desktopPath, "イベント案内.pdf")
            fileBackup = IO.Path.Combine(backupFolder, "イベント案内.pdf")

            '作成されたファイルを退避

            If Not My.Forms.fomExam.ExamEnd AndAlso
                IO.File.Exists(fileMyPdf) Then
                ' File.Copy without overwrite throws when the target exists, so the old backup is
                ' deleted first. The PDF is then moved by a copy followed by a delete.
                If IO.File.Exists(fileBackup) Then
                    IO.File.Delete(fileBackup)
                End If
                System.IO.File.Copy(fileMyPdf, fileBackup)
                System.IO.File.Delete(fileMyPdf)
            End If

        End If

    End Sub

    ''' <summary>
    ''' クイズ終了後処理
    ''' </summary>
    Public Overrides Sub AfterClose()
        Dim desktopPath As String
        Dim backupFolder As String
        Dim fileBackupSetting As String


        desktopPath = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)


        _App.CloseOffice(False)

        backupFolder = IO.Path.Combine(clsMosBase.GetHistoryFolderPath, "backup")
        fileBackupSetting = IO.Path.Combine(backupFolder, "settingBackup.xml")

        _App.CloseOffice(False)

        Dim fileMyPdf, fileBackup As String
        fileMyPdf = IO.Path.Combine(desktopPath, "イベント案内.pdf")
        fileBackup = IO.Path.Combine(backupFolder, "イベント案内.pdf")
        ' Both the study-folder PDF and its backup are removed, so a later run does not start from
        ' this answer.
        If IO.File.Exists(fileMyPdf) Then
            IO.File.Delete(fileMyPdf)
        End If
        If IO.File.Exists(fileBackup) Then
            IO.File.Delete(fileBackup)
        End If

        MyBase.AfterClose()
    End Sub

    ''' <summary>
    ''' 採点します
    ''' </summary>
    ''' <returns></returns>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult

        logger.Info("QE01")

        Try

            ' Viewer processes are ended here as well before the PDF is read.
            For Each ps As Object In GetObject("winmgmts:root\cimv2").ExecQuery("select * from Win32_Process where Name='AcroRD32.exe' Or Name='Acrobat.exe'")
                ps.Terminate()
            Next

            If My.Computer.FileSystem.GetFileInfo(System.IO.Path.Combine(StudyCurrentFolderPath, "イベント案内.pdf")).Exists Then
                Dim pdfData As New clsPdfData

                pdfData.GetPdfData(System.IO.Path.Combine(StudyCurrentFolderPath, "イベント案内.pdf"))
                result.AddResult(pdfData.IsExists)
                result.AddResult(pdfData.Page = 5)
                ' The first entry of BinaryString must begin with this fixed digit string.
                result.AddResult(pdfData.BinaryString(0).StartsWith("050048050052090171090232090860901390901650901220904509019010010309021209018901101990904201101610902209063090173"))
            Else
                result.AddResult(False)
            End If


        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try

        logger.Info("QE02")

        Return result.IsRight
    End Function

End Class

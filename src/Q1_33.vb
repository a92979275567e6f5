' Sets up, cleans up and marks a PowerPoint task that adds a slide built from a Word file. For a
' task run, BeforeProject switches to normal view, hides two command bars and copies 「レッスン詳細.docx」
' from the first resources folder into the study folder on the desktop. AfterProject removes that
' copy. Mark passes only when three named slides sit at positions 3, 4 and 5 and the deck has
' exactly five slides.
Imports Microsoft.Office.Interop
Imports System.IO

Public Class Q1_33
    Inherits Q1Base
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger("LQ133")

    ''' <summary>
    ''' Does nothing unless isTask is True, so the view, command-bar and file changes only happen
    ''' for a task run.
    ''' </summary>
    Public Overrides Sub BeforeProject(isTask As Boolean)
        If isTask Then
            _PowerPoint.App.ActiveWindow.ViewType = PowerPoint.PpViewType.ppViewNormal

            _PowerPoint.App.CommandBars("Comments").Visible = False
            _PowerPoint.App.CommandBars("Custom Animation").Visible = False

            '必要なファイルをコピー
            Const fileName = "レッスン詳細.docx"
            Dim docDir As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            Dim resourceFolder As String = clsMosBase.GetResourcesFolderPath(1)

            ' Overwrite is True, so a copy left behind by an earlier run is replaced instead of
            ' making File.Copy throw.
            File.Copy(Path.Combine(resourceFolder, fileName), Path.Combine(docDir, fileName), True)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the same desktop path as BeforeProject, so the folder and file names must stay in
    ''' step between the two methods.
    ''' </summary>
    Public Overrides Sub AfterProject(isTask As Boolean)
        If isTask Then
            '使用したWordファイルを削除
            Const fileName = "レッスン詳細.docx"
            Dim docDir As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            Dim filePath = Path.Combine(docDir, fileName)
            ' The existence check lets this run safely after a BeforeProject that never copied the
            ' file.
            If File.Exists(filePath) Then
                File.Delete(filePath)
            End If
        End If
    End Sub

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        logger.Info("QE01")
        ' The slide count is read only after all three positions match; a deck with an extra slide
        ' after position 5 still fails on the count of 5.
        Try
            '「体験レッスン詳細」のスライドが、前から4枚目にあることを確認

            If findSlideNumber("リース作りの工程") = 3 AndAlso
                    findSlideNumber("体験レッスン詳細") = 4 AndAlso
                    findSlideNumber("オンライン講習の申込方法") = 5 Then

                '元々のスライド３枚＋Wordで作ったスライドの合計枚数
                result.AddResult(_PowerPoint.App.ActivePresentation.Slides.Count = 5)
            Else
                result.AddResult(False)
            End If

        Catch ex As Exception
            ' A missing slide or a failing interop call lands here and is recorded as a failed
            ' check.
            logger.Warn("QE03")
            result.AddResult(False)
        End Try

        logger.Info("QE02")
        Return result.IsRight
    End Function

End Class

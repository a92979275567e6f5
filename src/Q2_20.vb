' Grades a PowerPoint task on the active presentation. Mark checks that the slide size is custom
' at 841.875 by 606.625 points. It also checks the height and width of two text shapes on the
' slide titled イベントのご案内. When isTask is False, BeforeProject resets the view, hides two command
' bars and copies イベント.pptx from resources folder 2 into the desktop study folder, and
' AfterProject deletes that copy, so the two calls bracket one attempt.
Imports System.IO
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop

Public Class Q2_20
    Inherits Q2Base
    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ220")

    Sub New()
    End Sub

    Public Overrides Sub BeforeProject(ByVal isTask As Boolean)
        If isTask = False Then
            '名前を付けて保存ダイアログ設定問題対策
            ClsCommon.DeleteRegValue(clsMos.OfficeSlideLibraryKey, "Item 1")
            _PowerPoint.App.ActiveWindow.ViewType = Microsoft.Office.Interop.PowerPoint.PpViewType.ppViewNormal
            _PowerPoint.App.CommandBars("Comments").Visible = False
            _PowerPoint.App.CommandBars("Custom Animation").Visible = False

            Dim folderPath As String = Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            Dim orgFolderPath As String = clsMosBase.GetResourcesFolderPath(2)
            Dim path1 As String = Path.Combine(folderPath, "イベント.pptx")
            ' Overwrite is True, so a copy left from an earlier run is replaced rather than
            ' raising an error.
            File.Copy(Path.Combine(orgFolderPath, "イベント.pptx"), path1, True)
        End If
    End Sub

    Public Overrides Sub AfterProject(ByVal isTask As Boolean)
        If isTask = False Then
            '再利用ウィンドウ設定問題対策
            ClsCommon.DeleteRegValue(clsMos.OfficeSlideLibraryKey, "Item 1")
            _PowerPoint.App.CommandBars("Reuse Slides").Visible = False
            ' Builds the same desktop path as BeforeProject; the two must stay in step or the
            ' copied file is left behind.
            File.Delete(Path.Combine(Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName), "イベント.pptx"))

        End If
    End Sub
    ''' <summary>
    '''  アプリケーション終了後の処理
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub AfterClose()
        ' Office is closed before the registry value is removed and before the base class runs its
        ' own close handling.
        _App.CloseOffice(False)
        ClsCommon.DeleteRegValue(clsMos.OfficeSlideLibraryKey, "Item 1")
        MyBase.Afterclose()
    End Sub

    ''' <summary>
    ''' 採点処理の実体
    ''' </summary>
    ''' <remarks></remarks>   
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        logger.Info("QE01")
        Try
            Dim Prs As PowerPoint.Presentation = _PowerPoint.App.ActivePresentation
            ' Sizes are compared exactly as numbers, so a size that differs by any fraction of a
            ' point fails.
            result.AddResult(Prs.PageSetup.SlideSize = PowerPoint.PpSlideSizeType.ppSlideSizeCustom)
            result.AddResult(Prs.PageSetup.SlideHeight = 606.625)
            result.AddResult(Prs.PageSetup.SlideWidth = 841.875)

            Dim iNo As Integer = findSlideNumber("イベントのご案内")
            ' If no slide has this title, iNo is -1, Slides(-1) raises and the catch fails the task.
            Dim Sl5 As PowerPoint.Slide = Prs.Slides(iNo)
            ' Only shapes with text are examined, and the text must equal the whole string; a
            ' shape whose text differs adds no result at all.
            For Each Sh As PowerPoint.Shape In Sl5.Shapes
                If Sh.TextFrame.HasText = MsoTriState.msoTrue Then
                    If Sh.TextFrame.TextRange.Text = "イベントのご案内" Then
                        result.AddResult(Sh.Height = 115.2F)
                        result.AddResult(Sh.Width = 474.41803F)
                    ElseIf Sh.TextFrame.TextRange.Text = "わかば山ふれあいの里" Then
                        result.AddResult(Sh.Height = 129.4133F)
                        result.AddResult(Sh.Width = 220.9922F)
                    End If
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

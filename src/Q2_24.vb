' Grades the five slides numbered 6 to 10 of the active presentation. Each must have a first shape
' with a given title, a title font colour of RGB(71, 66, 51) and design index 1. When isTask is
' True, BeforeProject resets the view, hides two command bars and copies イベント.pptx into the
' desktop study folder. AfterProject deletes that copy, and AfterClose closes Office and clears
' the registry value.
Imports System.IO
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop

Public Class Q2_24
    Inherits Q2Base
    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ224")

    Sub New()
    End Sub

    Public Overrides Sub BeforeProject(ByVal isTask As Boolean)
        ' Runs only when isTask is True; any other call leaves the view, the bars and the files
        ' untouched.
        If isTask = True Then
            '名前を付けて保存ダイアログ設定問題対策
            ClsCommon.DeleteRegValue(clsMos.OfficeSlideLibraryKey, "Item 1")
            _PowerPoint.App.ActiveWindow.ViewType = Microsoft.Office.Interop.PowerPoint.PpViewType.ppViewNormal
            _PowerPoint.App.CommandBars("Comments").Visible = False
            _PowerPoint.App.CommandBars("Custom Animation").Visible = False

            Dim folderPath As String = Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            Dim orgFolderPath As String = clsMosBase.GetResourcesFolderPath(2)
            Dim path1 As String = Path.Combine(folderPath, "イベント.pptx")
            ' Overwriting replaces any copy left in the study folder by an earlier run.
            File.Copy(Path.Combine(orgFolderPath, "イベント.pptx"), path1, True)
        End If
    End Sub

    Public Overrides Sub AfterProject(ByVal isTask As Boolean)
        If isTask = True Then
            '再利用ウィンドウ設定問題対策
            ClsCommon.DeleteRegValue(clsMos.OfficeSlideLibraryKey, "Item 1")
            _PowerPoint.App.CommandBars("Reuse Slides").Visible = False
            ' Deletes the file that BeforeProject copied; the path must be built the same way in
            ' both methods.
            File.Delete(Path.Combine(Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName), "イベント.pptx"))

        End If
    End Sub
    ''' <summary>
    '''  アプリケーション終了後の処理
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub AfterClose()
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
            Dim cnt As Integer = 0
            ' Slides are matched by SlideNumber, not by their position in the loop, and slides
            ' outside 6 to 10 are skipped.
            For Each SL As PowerPoint.Slide In Prs.Slides
                Select Case SL.SlideNumber
                    Case Is = 6
                        ' The title must match exactly, including the full-width space in some
                        ' titles; Shapes(1) on a slide with no shapes raises, and the catch
                        ' records False.
                        result.AddResult(SL.Shapes(1).TextFrame2.TextRange.Text = "親子で化石発掘体験")
                        ' VB's RGB packs red + green*256 + blue*65536, so the expected value is 71
                        ' + 16896 + 3342336 = 3359303.
                        result.AddResult(SL.Shapes(1).TextFrame2.TextRange.Font.Fill.ForeColor.RGB = RGB(71, 66, 51))
                        result.AddResult(SL.Design.Index = 1)
                        cnt = cnt + 1
                    Case Is = 7
                        result.AddResult(SL.Shapes(1).TextFrame2.TextRange.Text = "星空ハイキング")
                        result.AddResult(SL.Shapes(1).TextFrame2.TextRange.Font.Fill.ForeColor.RGB = RGB(71, 66, 51))
                        result.AddResult(SL.Design.Index = 1)
                        cnt = cnt + 1
                    Case Is = 8
                        result.AddResult(SL.Shapes(1).TextFrame2.TextRange.Text = "早朝　森あそび")
                        result.AddResult(SL.Shapes(1).TextFrame2.TextRange.Font.Fill.ForeColor.RGB = RGB(71, 66, 51))
                        result.AddResult(SL.Design.Index = 1)
                        cnt = cnt + 1
                    Case Is = 9
                        result.AddResult(SL.Shapes(1).TextFrame2.TextRange.Text = "キッズ　秋の収穫祭")
                        result.AddResult(SL.Shapes(1).TextFrame2.TextRange.Font.Fill.ForeColor.RGB = RGB(71, 66, 51))
                        result.AddResult(SL.Design.Index = 1)
                        cnt = cnt + 1
                    Case Is = 10
                        result.AddResult(SL.Shapes(1).TextFrame2.TextRange.Text = "森のクリスマス")
                        result.AddResult(SL.Shapes(1).TextFrame2.TextRange.Font.Fill.ForeColor.RGB = RGB(71, 66, 51))
                        result.AddResult(SL.Design.Index = 1)
                        cnt = cnt + 1
                End Select
            Next
            ' cnt reaches 5 only if every number from 6 to 10 was met, so a deck with fewer slides
            ' fails even when the slides it does have are right.
            result.AddResult(cnt = 5)
        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try
        logger.Info("QE02")
        Return result.IsRight
    End Function
End Class

' Prepares, grades and cleans up a task about a 3D model on a slide. BeforeProject resets the
' PowerPoint view and copies book.glb into the study folder on the desktop, and AfterProject
' deletes that copy, so the two bracket the task. Mark finds the slide by title and checks the
' position and width of its 3D model.
Imports Microsoft.Office.Interop

Public Class Q3_14 : Inherits Q3Base
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger("LQ314")

    ''' <summary>
    ''' コンテンツを作成する前に行動する処理
    ''' </summary>
    ''' <param name="isTask"></param>
    Public Overrides Sub BeforeProject(isTask As Boolean)

        ' Both setup steps run only when isTask is True; otherwise the window and folder are left
        ' unchanged.
        If isTask Then
            '標準表示に戻します
            _PowerPoint.App.ActiveWindow.ViewType = PowerPoint.PpViewType.ppViewNormal
            'コメントを非表示に
            _PowerPoint.App.CommandBars("Comments").Visible = False
            'アニメーションの作成ウィンドウも非表示に
            _PowerPoint.App.CommandBars("Custom Animation").Visible = False


            'その後
            Dim folder As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            ' Source and target use the same file name, so the copy lands at exactly the path
            ' AfterProject later removes.
            Dim moto As String = clsMosBase.GetResourcesFolderPath(3)
            Dim saki As String = IO.Path.Combine(folder, "book.glb")
            clsCommon.CopyFile(IO.Path.Combine(moto, "book.glb"), saki)
            System.Threading.Thread.Sleep(1000)    '置いた後1秒待機
        End If

    End Sub

    ''' <summary>
    ''' コンテンツを作成した後に行動する処理
    ''' </summary>
    ''' <param name="isTask"></param>
    Public Overrides Sub AfterProject(isTask As Boolean)

        If isTask Then
            '資料のフォルダから book.glb を削除する
            Dim folder As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            Dim ff = IO.Path.Combine(folder, "book.glb")
            ' Deletion is attempted only when the file is present, for example not when
            ' BeforeProject ran with isTask False.
            If IO.File.Exists(ff) = True Then
                Call clsCommon.DeleteFile(ff, 0)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Markingを実施する ★必須
    ''' </summary>
    ''' <returns>正誤判定</returns>
    Protected Overrides Function Mark() As Boolean
        Dim r As New clsResult
        logger.Info("QE01")

        Try
            Dim index As Integer = Me.findSlideNumber("子供の英語教育調査の実施")
            ' Unless findSlideNumber returns a positive index, the slide counts as not found and a
            ' single failure is recorded.
            If index > 0 Then
                Dim pt As PowerPoint.Presentation = _PowerPoint.App.ActivePresentation
                With pt.Slides(index)
                    ' l is the top threshold and r1 is the left threshold. h and w come from
                    ' PageSetup, so the edge checks follow the deck's actual slide size.
                    Dim l As Single = 107.0F
                    Dim h As Single = pt.PageSetup.SlideHeight
                    Dim r1 As Single = 498.0F
                    Dim w As Single = pt.PageSetup.SlideWidth
                    If .Shapes.Count <> 0 Then
                        Dim cnt As Integer = 0
                        ' If several shapes have type mso3DModel, the last one in the collection is the
                        ' one graded.
                        For i As Integer = 1 To .Shapes.Count
                            If .Shapes(i).Type = Microsoft.Office.Core.MsoShapeType.mso3DModel Then
                                cnt = i
                            End If
                        Next

                        ' cnt stays 0 when the slide holds no 3D model, which records a failure.
                        If cnt > 0 Then
                            ' The left edge must be at least 498 and the top strictly
                            ' below 107. The bottom and right edges must stay within the slide
                            ' size taken from PageSetup.
                            r.AddResult((.Shapes(cnt).Left >= 498))
                            r.AddResult(l < .Shapes(cnt).Top)
                            ' The bottom and right edges are Top + Height and Left + Width. For
                            ' example, on a slide 960 wide, Left 500 and Width 226.77165 give a
                            ' right edge of 726.77, which passes.
                            r.AddResult(h >= .Shapes(cnt).Top + .Shapes(cnt).Height)
                            r.AddResult(r1 <= .Shapes(cnt).Left)
                            r.AddResult(w >= .Shapes(cnt).Left + .Shapes(cnt).Width)
                            ' The width is compared with = on Single values, so it must match
                            ' exactly rather than within a tolerance.
                            r.AddResult(.Shapes(cnt).Width = 226.77165F)
                        Else
                            r.AddResult(False)
                        End If
                    End If
                End With
            Else
                r.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            r.AddResult(False)
        End Try

        logger.Info("QE02")
        Return r.IsRight
    End Function

End Class

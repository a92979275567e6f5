' Marks the first slide. It passes only when the slide holds exactly four shapes, each ending left
' of the slide's right edge, and the presentation's RemovePersonalInformation setting is off. Each
' check is added to clsResult, whose IsRight is returned, and an exception adds a False entry.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop

Public Class Q2_26
    Inherits Q2Base

    Private logger As log4net.ILog =
    log4net.LogManager.GetLogger("LQ226")

    ' 問題
    ' プレゼンテーションの1ページ目において、他のスライドに影響を与えることなく
    ' スライドの範囲外にある図形を削除してください。
    ' ■問題
    ' スライドの範囲外にある図形を削除してください。

    ''' <summary>
    ''' マーキング処理
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult()

        logger.Info("QE01")
        Try
            With _PowerPoint.App.ActivePresentation
                Dim width As Single = .PageSetup.SlideWidth
                With .Slides(1)
                    Dim cnt As Integer = 0
                    ' A shape count other than four leaves cnt at 0, so the check after the block
                    ' fails.
                    If .Shapes.Count = 4 Then
                        For Each shape As PowerPoint.Shape In .Shapes
                            ' Only the right edge is tested: with a slide width of 960, a shape at
                            ' Left 900 with Width 100 ends at 1000 and is not counted.
                            If shape.Left + shape.Width < width Then
                                cnt = cnt + 1
                            End If
                        Next
                    End If
                    result.AddResult(cnt = 4)
                End With
                result.AddResult(.RemovePersonalInformation = MsoTriState.msoFalse)
            End With
        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try
        logger.Info("QE02")

        Return result.IsRight

    End Function

End Class

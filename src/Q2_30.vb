' Marks the sixth slide of a presentation that must contain exactly six slides. That slide's
' layout must be title-only, and its first shape's text must read 「会員募集」. Any other slide count,
' or an exception, adds False.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint

Public Class Q2_30
    Inherits Q2Base

    Private logger As log4net.ILog =
    log4net.LogManager.GetLogger("LQ230")

    ' 問題
    ' 「会員募集」というタイトルの設問です。
    ' ■問題
    ' 「会員募集」というタイトルのスライドのレイアウトをタイトルのみに変更してください。

    ''' <summary>
    ''' マーキング処理
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult()

        logger.Info("QE01")
        Try
            With _PowerPoint.App.ActivePresentation
                If .Slides.Count = 6 Then
                    ' The slide is chosen by its position rather than by findSlideNumber, so the
                    ' title check confirms it is the right slide. StrConv with vbWide widens the
                    ' title text, so half-width characters typed into it still compare equal.
                    With .Slides(6)
                        result.AddResult(.Layout = PpSlideLayout.ppLayoutTitleOnly)

                        ' タイトルが「会員募集」
                        result.AddResult(StrConv(.Shapes(1).TextFrame2.TextRange.Text, vbWide) = "会員募集")
                    End With
                Else
                    result.AddResult(False)
                End If
            End With
        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try
        logger.Info("QE02")

        Return result.IsRight

    End Function


End Class

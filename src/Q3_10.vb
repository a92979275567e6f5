' Grades the slide-number setting across the whole active presentation: the first slide must hide
' its slide number and every later slide must show it, with one check recorded per slide plus a
' final count check.
Imports Microsoft.Office.Interop

Public Class Q3_10
    Inherits Q3Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ310")

    '----------------------------------------------------------------------
    ' [機能] スライドオブジェクトなどの得点を採点する関数
    ' [引数] なし
    ' [戻値] True:正解 False:不正解
    ' [備考]
    '----------------------------------------------------------------------
    Protected Overrides Function Mark() As Boolean

        Dim ret As New clsResult

        logger.Info("QE01")
        Try
            Dim pres As PowerPoint.Presentation
            pres = _PowerPoint.App.ActivePresentation

            Dim i As Integer
            Dim cnt As Integer = 0

            ' すべてのスライドをチェック 
            For i = 1 To pres.Slides.Count

                ' A presentation with no slides skips the loop and records only the count check.
                If i = 1 Then
                    ret.AddResult(pres.Slides(i).HeadersFooters.SlideNumber.Visible = Microsoft.Office.Core.MsoTriState.msoFalse)
                    cnt += 1
                Else
                    ' 表示するよう設定されているオブジェクトか確認 
                    ret.AddResult(pres.Slides(i).HeadersFooters.SlideNumber.Visible = Microsoft.Office.Core.MsoTriState.msoTrue)
                    cnt += 1
                End If
            Next

            ret.AddResult(pres.Slides.Count = cnt)

        Catch ex As Exception
            ' A COM failure while reading any slide is recorded as a failed check rather than
            ' passed on.
            logger.Warn("QE03")
            ret.AddResult(False)
        End Try
        logger.Info("QE02")

        '結果を返す
        Return ret.IsRight

    End Function

End Class

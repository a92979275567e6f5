' Grades the slide master's title placeholder. It finds each placeholder with a text frame whose
' text equals the master title prompt, then checks its font name and text fill colour. Results
' come only from a matching placeholder; if none matches, rtn receives no checks at all.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint
Imports Office = Microsoft.Office.Core

Public Class Q5_09
    Inherits MOS365.Q5Base

    '採点処理で使用するロガー
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger("LQ509")


    '採点
    Protected Overrides Function Mark() As Boolean
        Dim rtn As New clsResult

        logger.Info("QE01")
        Try

            Dim slideIndex As Integer
            Dim pPre = _PowerPoint.App.ActivePresentation

            slideIndex = findSlideNumber("マスター タイトルの書式設定")

            Dim slideMaster As PowerPoint.Master = pPre.SlideMaster

            For s As Integer = 1 To slideMaster.Shapes.Count
                ' Only shapes that are placeholders and have a text frame are examined.
                If slideMaster.Shapes(s).Type = Office.MsoShapeType.msoPlaceholder AndAlso
                        slideMaster.Shapes(s).HasTextFrame Then
                    If slideMaster.Shapes(s).TextFrame2.TextRange.Text = "マスター タイトルの書式設定" Then
                        ' The font name must match exactly, including its full-width characters.
                        rtn.AddResult(slideMaster.Shapes(s).TextFrame2.TextRange.Font.Name = "ＭＳ ゴシック")
                        ' RGB(88, 182, 192) builds the colour value that is compared with the text
                        ' fill's foreground colour.
                        rtn.AddResult(slideMaster.Shapes(s).TextFrame2.TextRange.Font.Fill.ForeColor.RGB = RGB(88, 182, 192))

                    End If
                End If
            Next

        Catch ex As Exception
            logger.Warn("QE03")
            rtn.AddResult(False)
        End Try

        logger.Info("QE02")
        Return rtn.IsRight

    End Function

End Class

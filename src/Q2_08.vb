' Marks a five-slide task in which only slide 4 may show a footer, and that footer's text,
' upper-cased, must equal the expected string. Each slide adds one check to a clsResult, and one
' final check is added for the footer count. A slide count other than five, or any exception,
' records a failed check instead.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Core.MsoTriState
Imports Microsoft.Office.Interop.PowerPoint


Public Class Q2_08
    Inherits Q2Base

    ' ★2-8
    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ208")
    Public Sub New()

    End Sub

    Protected Overrides Function Mark() As Boolean
        Dim objResult As New clsResult

        logger.Info("QE01")

        Try
            Dim objPre As Presentation = _PowerPoint.App.ActivePresentation
            Dim objSlide As Slide = Nothing
            Dim i As Integer
            Dim cnt As Integer = 0

            If objPre.Slides.Count = 5 Then
                For i = 1 To objPre.Slides.Count
                    objSlide = objPre.Slides(i)
                    '４枚目スライド
                    If i = 4 Then
                        ' If slide 4's footer is hidden, its text is never checked and cnt stays
                        ' 0, so the final cnt = 1 check fails.
                        If objSlide.HeadersFooters.Footer.Visible = msoTrue Then
                            '検証「FCC企画室調べ」「footer」 → 2つめの検証
                            objResult.AddResult(StrConv(objSlide.HeadersFooters.Footer.Text, VbStrConv.Uppercase) = "FCC企画室調べ")
                            cnt = cnt + 1
                        End If
                    Else
                        ' フッターの非表示
                        objResult.AddResult(objSlide.HeadersFooters.Footer.Visible = msoFalse)
                    End If
                Next
                ' footer 
                objResult.AddResult(cnt = 1)
            Else
                ' With, for example, four or six slides, no slide is examined and this single
                ' False is the only check.
                objResult.AddResult(False)
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            objResult.AddResult(False)
        End Try

        logger.Info("QE02")

        Return objResult.IsRight
    End Function

End Class

' Marks the hyperlink task on the slide found by its title. The slide must hold exactly one
' hyperlink with the expected display text and address. It must also have exactly one text shape
' containing that display text, and that shape's full text must match a fixed block of lines.
Imports Microsoft.Office.Interop

Public Class Q1_21

    Inherits Q1Base

    Dim logger As log4net.ILog

    Public Sub New()
        logger = log4net.LogManager.GetLogger("LQ121")
    End Sub

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        logger.Info("QE01")

        Try
            Dim pre = _PowerPoint.App.ActivePresentation
            ' The slide number is used without a range check. An index Slides rejects throws, and
            ' the Catch records failure.
            Dim targetSlideNumber As Integer = findSlideNumber("FOMトラベルカフェのご案内")
            Dim nHyp = 0
            result.AddResult(pre.Slides(targetSlideNumber).Hyperlinks.Count = 1)
            result.AddResult(pre.Slides(targetSlideNumber).Hyperlinks(1).TextToDisplay = "来店予約")
            result.AddResult(pre.Slides(targetSlideNumber).Hyperlinks(1).Address.Equals("https://www.fomtravelcafe.xx.xx/"))
            For Each shape As PowerPoint.Shape In pre.Slides(targetSlideNumber).Shapes
                If shape.HasTextFrame AndAlso shape.TextFrame2.TextRange.Text.Contains("来店予約") Then
                    ' vbVerticalTab separates lines within a paragraph and vbCr ends each
                    ' paragraph. The expected text is therefore one three-line paragraph, an empty
                    ' paragraph and the link paragraph.
                    result.AddResult(shape.TextFrame2.TextRange.Text = "神奈川県川崎市中区幸町XX" + vbVerticalTab +
                        "テラスタワー2階" + vbVerticalTab + "★川崎駅直結★" + vbCr + vbCr + "来店予約" + vbCr)
                    nHyp = nHyp + 1
                End If
            Next
            ' nHyp counts shapes containing the link text, so a second such shape fails here even
            ' if each shape's text is right.
            result.AddResult(nHyp = 1)
        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try

        logger.Info("QE02")
        Return result.IsRight
    End Function
End Class

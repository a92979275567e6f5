Imports Microsoft.Office.Interop.PowerPoint

Public Class Q2_10
    Inherits Q2Base

    ' ★2-10
    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ210")

    Public Sub New()
    End Sub

    Protected Overrides Function Mark() As Boolean
        Dim objResult As New clsResult

        logger.Info("QE01")

        Try
            Dim objPre As Presentation = _PowerPoint.App.ActivePresentation

            Dim objMysp As Shape

            'ノートマスター・フッター
            For Each objMysp In objPre.NotesMaster.Shapes
                ' Shapes are matched by exact name. A footer placeholder with any other name falls
                ' into the first branch, and its text then fails the check.
                If objMysp.Name <> "Footer Placeholder 5" Then
                    ' Any other notes-master shape holding the text also fails, so the text must
                    ' appear only in the footer. A shape with no text frame, such as the slide
                    ' image, holds no text.
                    If objMysp.HasTextFrame Then objResult.AddResult(objMysp.TextFrame2.TextRange.Text.Contains("首都圏計画") = False)
                Else
                    '名前フッターが［首都圏計画］と入力される。
                    objResult.AddResult(objMysp.TextFrame2.TextRange.Text.Equals("首都圏計画"))
                End If
            Next


        Catch ex As Exception
            logger.Warn("QE03")
            objResult.AddResult(False)
        End Try

        logger.Info("QE02")

        Return objResult.IsRight
    End Function

End Class

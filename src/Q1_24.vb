Imports Microsoft.Office.Interop

Public Class Q1_24
    Inherits Q1Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ124")

    Protected Overrides Function Mark() As Boolean
        Dim ret As New clsResult()

        logger.Info("QE01")
        Try
            Dim slideNumber As Integer
            Dim slide As PowerPoint.Slide

            ' A slide number of zero or less means the slide was not found, which is scored as a
            ' failure in the Else branch.
            slideNumber = findSlideNumber("歯周病とは")
            If slideNumber > 0 Then
                slide = _PowerPoint.App.ActivePresentation.Slides(slideNumber)
                ' Every main-sequence effect on the placeholder must have type 154. When the
                ' placeholder has no effect, no result is added.
                For Each mainEffect As PowerPoint.Effect In slide.TimeLine.MainSequence
                    If mainEffect.Shape.Name = "コンテンツ プレースホルダー 3" Then
                        ret.AddResult(mainEffect.EffectType = 154)
                    End If
                Next
            Else
                ret.AddResult(False)
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            ' Any exception while reading the slide or its timeline is recorded as a failure
            ' instead of escaping, so Mark still returns a result.
            ret.AddResult(False)
        End Try
        ' Logged both after a normal check and after a caught exception.
        logger.Info("QE02")
        Return ret.IsRight
    End Function
End Class

' Passes when the slide with the given title has no comments. If the slide is missing or an
' exception occurs, False is recorded.
Imports Microsoft.Office.Interop

Public Class Q1_27
    Inherits Q1Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ127")

    Protected Overrides Function Mark() As Boolean
        Dim ret As New clsResult()

        logger.Info("QE01")
        Try
            Dim slideNumber As Integer
            Dim slide As PowerPoint.Slide

            slideNumber = findSlideNumber("参考資料")
            If slideNumber > 0 Then
                slide = _PowerPoint.App.ActivePresentation.Slides(slideNumber)
                ' When the slide has comments, no result is added on this path. The outcome then
                ' rests on what ret.IsRight reports for the results collected so far.
                If slide.Comments.Count = 0 Then
                    ret.AddResult(True)
                End If
            Else
                ret.AddResult(False)
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            ret.AddResult(False)
        End Try
        logger.Info("QE02")
        Return ret.IsRight
    End Function
End Class

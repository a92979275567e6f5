' Grades one exercise: it finds the slide with the given title through findSlideNumber and checks
' each media shape named "cafe" on it for a media end point of 10000. A missing slide, or any
' exception from the PowerPoint object model, records False. The verdict is whatever ret.IsRight
' reports over the recorded results.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop

Public Class Q1_23
    Inherits Q1Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ123")

    Protected Overrides Function Mark() As Boolean
        Dim ret As New clsResult()

        logger.Info("QE01")
        Try
            Dim slideNumber As Integer
            Dim slide As PowerPoint.Slide

            slideNumber = findSlideNumber("FOMトラベルカフェのご案内")
            If slideNumber > 0 Then
                slide = _PowerPoint.App.ActivePresentation.Slides(slideNumber)
                For Each shape As PowerPoint.Shape In slide.Shapes
                    If shape.Type = MsoShapeType.msoMedia Then
                        If shape.Name = "cafe" Then
                            ' EndPoint is compared exactly. Each matching shape adds one result,
                            ' so if no shape matches, nothing is added here.
                            ret.AddResult(shape.MediaFormat.EndPoint = 10000)
                        End If
                    End If
                Next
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

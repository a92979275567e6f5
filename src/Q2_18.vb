' Marks the presentation by checking each slide's transition duration, adding one check per slide.
Imports Microsoft.Office.Interop.PowerPoint
Imports Microsoft.Office.Interop

Public Class Q2_18
    Inherits Q2Base


    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ218")

    Protected Overrides Function Mark() As Boolean

        Dim result As New clsResult()

        logger.Info("QE01")

        Try

            Dim presentation = _PowerPoint.App.ActivePresentation
            For Each slide As Microsoft.Office.Interop.PowerPoint.Slide In presentation.Slides
                ' An exact comparison; 1.5 is exactly representable, so a duration set to 1.5
                ' seconds matches.
                result.AddResult(slide.SlideShowTransition.Duration = 1.5)
            Next

        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try

        logger.Info("QE02")
        Return result.IsRight

    End Function
End Class

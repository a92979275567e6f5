Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint

Public Class Q4_35
    Inherits Q4Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ435")

    ''' <summary>
    ''' Records one Boolean per slide in clsResult and returns its IsRight verdict; a slide passes
    ''' only when AdvanceOnClick equals msoTrue, so any other tri-state value counts as False.
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult

        logger.Info("QE01")
        Try
            With _PowerPoint.App.ActivePresentation
                For Each slide As Slide In .Slides
                    ' Each slide adds its own result. A presentation with no slides adds none
                    ' here.
                    result.AddResult(slide.SlideShowTransition.AdvanceOnClick = Microsoft.Office.Core.MsoTriState.msoTrue)
                Next
            End With
        Catch ex As Exception
            logger.Warn("QE03")
            ' Any exception while reading the presentation or a slide's transition adds a False,
            ' after whatever slide results were already added.
            result.AddResult(False)
        End Try
        logger.Info("QE02")

        Return result.IsRight
    End Function


End Class

''' <summary>
''' Marks slide transitions across the whole presentation, adding one clsResult entry per slide. The
''' slide titled お問い合わせ must use one of three accepted EntryEffect values. Every other slide must
''' not use 3857.
''' </summary>
Public Class Q4_16
    Inherits MOS365.Q4Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ416")

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        logger.Info("QE01")
        Try
            Dim oPresentation As Microsoft.Office.Interop.PowerPoint.Presentation
            oPresentation = _PowerPoint.App.ActivePresentation
            Dim sindex As Integer = findSlideNumber("お問い合わせ")
            For Each oSlide As Microsoft.Office.Interop.PowerPoint.Slide In oPresentation.Slides
                ' If findSlideNumber yields a number no slide has, every slide falls to the Else
                ' rule.
                If oSlide.SlideNumber = sindex Then
                    result.AddResult(oSlide.SlideShowTransition.EntryEffect = 3857 OrElse oSlide.SlideShowTransition.EntryEffect = 3862 OrElse oSlide.SlideShowTransition.EntryEffect = 3856)
                Else
                    result.AddResult(oSlide.SlideShowTransition.EntryEffect <> 3857)
                End If
            Next
        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try
        logger.Info("QE02")
        Return result.IsRight
    End Function
End Class

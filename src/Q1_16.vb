''' <summary>
''' Grades slide transitions. The two slides found by the texts "SWOT分析とは" and "ABC分析とは" must each
''' use one of four listed entry-effect codes, and every other slide must have no transition. Each
''' slide adds one result, and an exception adds a failure.
''' </summary>
Public Class Q1_16
    Inherits Q1Base


    Dim logger As log4net.ILog

    Public Sub New()
        MyBase.New()

        logger = log4net.LogManager.GetLogger("LQ116")
    End Sub


    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        logger.Info("QE01")
        Try
            Dim slNum1 = findSlideNumber("SWOT分析とは")
            Dim slNum2 = findSlideNumber("ABC分析とは")
            Dim presen = _PowerPoint.App.ActivePresentation
            For i = 1 To presen.Slides.Count
                ' A slide matching either number gets the effect check. If both texts find the
                ' same slide, that slide is checked only once.
                If i = slNum1 OrElse i = slNum2 Then
                    result.AddResult(presen.Slides(i).SlideShowTransition.EntryEffect = 3855 OrElse
                        presen.Slides(i).SlideShowTransition.EntryEffect = 3852 OrElse
                        presen.Slides(i).SlideShowTransition.EntryEffect = 3853 OrElse
                        presen.Slides(i).SlideShowTransition.EntryEffect = 3854)
                Else
                    result.AddResult(presen.Slides(i).SlideShowTransition.EntryEffect = Microsoft.Office.Interop.PowerPoint.PpEntryEffect.ppEffectNone)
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

' Marks slide transitions. The slide whose number equals the one findSlideNumber returns for the
' given title text must use one fixed entry effect. Every other slide must use one of the five
' listed effects. Each slide adds one check, and an exception adds a failed check.
Imports Microsoft.Office.Interop.PowerPoint

Public Class Q2_09
    Inherits Q2Base

    ' ★2-09
    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ209")

    Public Sub New()

    End Sub

    Protected Overrides Function Mark() As Boolean
        Dim objResult As New clsResult

        logger.Info("QE01")

        Try
            Dim objPre As Presentation = _PowerPoint.App.ActivePresentation

            Dim intSlideNum As Integer = findSlideNumber("SEASIDE CAFE")

            For Each objSlide As Slide In objPre.Slides
                ' Slides are matched by SlideNumber against the returned value, so only a slide
                ' with exactly that number gets the fixed-effect check instead of the five-effect
                ' list.
                If Not (objSlide.SlideNumber = intSlideNum) Then
                    objResult.AddResult(objSlide.SlideShowTransition.EntryEffect = PpEntryEffect.ppEffectCircleOut _
                                        OrElse objSlide.SlideShowTransition.EntryEffect = PpEntryEffect.ppEffectDiamondOut _
                                        OrElse objSlide.SlideShowTransition.EntryEffect = PpEntryEffect.ppEffectPlusOut _
                                        OrElse objSlide.SlideShowTransition.EntryEffect = PpEntryEffect.ppEffectBoxIn _
                                        OrElse objSlide.SlideShowTransition.EntryEffect = PpEntryEffect.ppEffectBoxOut)

                Else
                    objResult.AddResult(objSlide.SlideShowTransition.EntryEffect = CType(3884, PpEntryEffect))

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

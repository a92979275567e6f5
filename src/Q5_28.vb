' Checks that every slide has a nonzero automatic advance time by counting such slides and
' comparing the count with the slide total.
Imports log4net
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint
Public Class Q5_28
    Inherits Q5Base

    Dim logger As iLog = log4net.LogManager.GetLogger("LQ528")

    Protected Overrides Function Mark() As Boolean
        Dim vRet As New clsResult()
        logger.Info("QE01")
        Try
            Dim presentation As PowerPoint.Presentation = App.ActivePresentation
            Dim cnt As Integer
            cnt = 0
            For i As Integer = 1 To presentation.Slides.Count
                If presentation.Slides(i).SlideShowTransition.AdvanceTime <> 0.0 Then
                    cnt += 1
                End If
            Next
            ' One result covers all slides; with no slides both counts are 0, and the check
            ' passes.
            vRet.AddResult(cnt = presentation.Slides.Count)
        Catch ex As Exception
            logger.Warn("QE03")
            vRet.AddResult(False)
        End Try
        logger.Info("QE02")

        Return vRet.IsRight()
    End Function
End Class

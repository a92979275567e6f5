Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core
Imports System.Security.Policy
Imports System.Reflection.Emit
Imports System.Web
Imports System.CodeDom
Imports System.Diagnostics.Eventing.Reader
Imports System.Windows.Forms

''' <summary>
''' Marks the slide titled 可搬媒体の管理 by checking the order, target shapes and effect types of its main
''' animation sequence.
''' </summary>
Public Class Q4_11
    Inherits Q4Base
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger("LQ411")

    Public Sub New()
    End Sub

    Protected Overrides Function Mark() As Boolean
        Dim objResult As New clsResult
        logger.Info("QE01")

        Try
            Dim pageSlideNumber As Integer = findSlideNumber("可搬媒体の管理")
            If 0 < pageSlideNumber Then
                Dim objPres As PowerPoint.Presentation = _PowerPoint.App.ActivePresentation
                Dim objSlide As PowerPoint.Slide = objPres.Slides(pageSlideNumber)
                ' Exactly five main-sequence effects are required. More or fewer fails before any
                ' effect is inspected.
                If objSlide.TimeLine.MainSequence.Count = 5 Then

                    ' MainSequence is 1-based and order matters. The four shapes must wipe in in
                    ' this sequence, then the callout faded-zooms last. Shapes are matched by
                    ' name, so a renamed or replaced shape fails.
                    objResult.AddResult(objSlide.TimeLine.MainSequence(1).Shape.Name = "図形 3")
                    ' Each position is checked for both its shape name and its effect type, so the
                    ' right shape with the wrong effect still fails.
                    objResult.AddResult(objSlide.TimeLine.MainSequence(1).EffectType = PowerPoint.MsoAnimEffect.msoAnimEffectWipe)

                    objResult.AddResult(objSlide.TimeLine.MainSequence(2).Shape.Name = "図形 4")
                    objResult.AddResult(objSlide.TimeLine.MainSequence(2).EffectType = PowerPoint.MsoAnimEffect.msoAnimEffectWipe)

                    objResult.AddResult(objSlide.TimeLine.MainSequence(3).Shape.Name = "図形 5")
                    objResult.AddResult(objSlide.TimeLine.MainSequence(3).EffectType = PowerPoint.MsoAnimEffect.msoAnimEffectWipe)

                    objResult.AddResult(objSlide.TimeLine.MainSequence(4).Shape.Name = "図形 6")
                    objResult.AddResult(objSlide.TimeLine.MainSequence(4).EffectType = PowerPoint.MsoAnimEffect.msoAnimEffectWipe)

                    ' The callout's name must match exactly, including the colon and the space
                    ' after it.
                    objResult.AddResult(objSlide.TimeLine.MainSequence(5).Shape.Name = "吹き出し: 円形 7")
                    objResult.AddResult(objSlide.TimeLine.MainSequence(5).EffectType = PowerPoint.MsoAnimEffect.msoAnimEffectFadedZoom)


                Else
                    ' A count other than five adds a single failure and skips all ten detail
                    ' checks.
                    objResult.AddResult(False)
                End If
            Else
                objResult.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            ' Exceptions, such as one raised while reading the animation timeline, are logged by
            ' code only and recorded as a failure.
            objResult.AddResult(False)
        End Try
        logger.Info("QE02")

        ' The outcome is whatever objResult.IsRight reports after every added check.
        Return objResult.IsRight
    End Function

End Class

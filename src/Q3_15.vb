' Grades the animation on the slide titled 子供向けクラス開設のPRについて. For the shape named 図 3, it checks
' the effect type of the first entry in the main sequence and the display name of that shape's
' first animation.
Imports Microsoft.Office.Interop

Public Class Q3_15 : Inherits Q3Base
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger("LQ315")

    ''' <summary>
    ''' Markingを実施する ★必須
    ''' </summary>
    ''' <returns>正誤判定</returns>
    Protected Overrides Function Mark() As Boolean
        Dim r As New clsResult
        logger.Info("QE01")

        Try
            Dim index As Integer = Me.findSlideNumber("子供向けクラス開設のPRについて")
            If index > 0 Then
                With _PowerPoint.App.ActivePresentation.Slides(index)
                    For Each sp As PowerPoint.Shape In .Shapes
                        Dim ef As PowerPoint.Effect
                        ' The lookup runs for every shape, but its result is read only for 図 3. If
                        ' no shape has that name, the loop adds no result.
                        ef = .TimeLine.MainSequence.FindFirstAnimationFor(sp)
                        If sp.Name = "図 3" Then
                            ' MainSequence(1) is the first effect of the slide's sequence,
                            ' whichever shape it targets.
                            r.AddResult(.TimeLine.MainSequence(1).EffectType = 93)
                            r.AddResult(ef.DisplayName = "図 3")
                        End If
                    Next
                End With
            Else
                r.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            r.AddResult(False)
        End Try

        logger.Info("QE02")
        Return r.IsRight
    End Function

End Class

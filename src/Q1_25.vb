' Grades a picture on the slide with the given title. The picture named "図 4" must have a first
' picture effect of Type 14 and a soft-edge radius of 10. The markPicture flag adds a final
' result, so the check fails when no such picture with effects exists. A missing slide or an
' exception records False.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop

Public Class Q1_25
    Inherits Q1Base


    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ125")

    Protected Overrides Function Mark() As Boolean
        Dim ret As New clsResult()

        logger.Info("QE01")
        Try
            Dim activePptPresentation = _PowerPoint.App.ActivePresentation
            Dim slideNumber As Integer
            Dim slide As PowerPoint.Slide

            slideNumber = findSlideNumber("歯周病を予防するには")
            Dim markPicture As Boolean = False
            If slideNumber > 0 Then
                slide = activePptPresentation.Slides(slideNumber)
                For Each shape As PowerPoint.Shape In slide.Shapes
                    If shape.Type = MsoShapeType.msoPicture Then
                        If shape.Name = "図 4" Then
                            ' Count is an Integer used as a condition, so any nonzero count takes
                            ' this branch and zero records False.
                            If shape.Fill.PictureEffects.Count Then
                                ' Only the first effect in the collection is inspected.
                                ret.AddResult(shape.Fill.PictureEffects(1).Type = 14)
                                ret.AddResult(shape.SoftEdge.Radius = 10)
                                markPicture = True
                            Else
                                ret.AddResult(False)
                            End If
                        End If
                    End If
                Next
                ' markPicture becomes True only when a matching picture had effects, so a missing
                ' or effect-less picture adds False here too.
                ret.AddResult(markPicture)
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

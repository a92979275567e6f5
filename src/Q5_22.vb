Imports log4net
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint

Public Class Q5_22
    Inherits Q5Base
    Dim logger As ILog = log4net.LogManager.GetLogger("LQ522")

    ''' <summary>
    ''' Passes when the shape named 図プレースホルダー 3 on スタッフおすすめ図書 has the alternative text 魔法のいるかの表紙.
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        ' vRet gathers one Boolean per check, and Mark's result comes from vRet.IsRight once all
        ' checks are recorded.
        Dim vRet As New clsResult()

        logger.Info("QE01")
        Try
            ' The slide is found by its title text, so the check does not depend on where the
            ' slide sits in the deck.
            Dim iSlideNumber As Integer = findSlideNumber("スタッフおすすめ図書")
            Dim presentation As PowerPoint.Presentation = App.ActivePresentation
            Dim slide As PowerPoint.Slide = presentation.Slides(iSlideNumber)
            Dim boolShape As Boolean

            boolShape = False
            If iSlideNumber > 0 Then
                For Each shp As PowerPoint.Shape In slide.Shapes
                    ' Only shapes that report msoShapeNotPrimitive are examined, so a shape with
                    ' the right name but a primitive AutoShape type is ignored.
                    If shp.AutoShapeType = MsoAutoShapeType.msoShapeNotPrimitive Then
                        If shp.Name = "図プレースホルダー 3" Then
                            ' One alt-text result is recorded for each matching shape, so two
                            ' shapes with that name add two results.
                            vRet.AddResult(shp.AlternativeText = "魔法のいるかの表紙")
                            boolShape = True
                        End If
                    End If
                Next
                ' Fails if no shape both has that name and reports msoShapeNotPrimitive.
                vRet.AddResult(boolShape)
            End If

        Catch ex As Exception
            ' A COM or indexing error anywhere above is recorded as a failure instead of
            ' propagating out of Mark.
            logger.Warn("QE03")
            vRet.AddResult(False)
        End Try
        logger.Info("QE02")
        Return vRet.IsRight()
    End Function
End Class

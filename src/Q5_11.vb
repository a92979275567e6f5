' Checks the line of the shape named "乗算記号 17" on the slide found by its title: the line weight
' must be 3 and the colour value 192. Shapes with other names add no results, so the outcome rests
' on that shape alone.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint
Imports Office = Microsoft.Office.Core

Public Class Q5_11
    Inherits MOS365.Q5Base

    '採点処理で使用するロガー
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger("LQ511")

    '採点
    Protected Overrides Function Mark() As Boolean
        Dim rtn As New clsResult

        logger.Info("QE01")

        Try

            Dim slideIndex As Integer = findSlideNumber("具体的施策①")

            Dim pPre = _PowerPoint.App.ActivePresentation
            Dim slide = pPre.Slides(slideIndex)
            ' A non-positive slide index fails the question.
            If slideIndex > 0 Then
                For s As Integer = 1 To slide.Shapes.Count
                    Dim shp = slide.Shapes(s)
                    Dim shpName As String = shp.Name
                    Dim shpType = shp.Type
                    Dim shpAutoShapeType = shp.AutoShapeType

                    ' Select Case True runs the first Case whose condition is True; here only an
                    ' exact name match qualifies.
                    Select Case True
                        Case shpName = "乗算記号 17"

                            ' Line.Weight is measured in points.
                            rtn.AddResult(shp.Line.Weight = 3)
                            rtn.AddResult(shp.Line.ForeColor.RGB = 192)
                    End Select

                Next
            Else
                rtn.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            rtn.AddResult(False)
        End Try


        logger.Info("QE02")
        Return rtn.IsRight

    End Function

End Class

' Checks the shape named "Graphic 5" on the slide with the given title against fixed fill colour,
' line weight, line colour and size values. Shapes are walked by index, and each match adds five
' results. A missing slide adds no result on this path, and an exception adds False.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop

Public Class Q1_26
    Inherits Q1Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ126")

    Protected Overrides Function Mark() As Boolean
        Dim ret As New clsResult()

        logger.Info("QE01")
        Try
            Dim activePptPresentation = _PowerPoint.App.ActivePresentation
            Dim slideNumber As Integer = findSlideNumber("歯ぐきのチェック")
            If slideNumber > 0 Then
                Dim slide As PowerPoint.Slide = activePptPresentation.Slides(slideNumber)
                ' Shape collections are 1-based, so the loop runs from 1 through Count inclusive.
                For idx = 1 To slide.Shapes.Count
                    Dim shape As PowerPoint.Shape = slide.Shapes(idx)
                    If shape.Name = "Graphic 5" Then
                        ret.AddResult(shape.Fill.ForeColor.RGB = 14473458)
                        ' The values are compared as exact Single equality, so a weight or size
                        ' that differs in any digit fails.
                        ret.AddResult(shape.Line.Weight = 1.606378F)
                        ret.AddResult(shape.Line.ForeColor.RGB = 5324730)
                        ret.AddResult(shape.Height = 113.385826F)
                        ret.AddResult(shape.Width = 113.385826F)
                    End If
                Next
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            ret.AddResult(False)
        End Try
        logger.Info("QE02")
        Return ret.IsRight
    End Function
End Class

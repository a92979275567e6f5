' Grades a text box on the slide found by its title. The slide must hold exactly five shapes.
' Exactly one shape whose name before its last space is "TextBox" must carry the given text, a
' size 36 font, colour value 192 and horizontal orientation. That shape must also lie inside a
' fixed rectangle.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint
Imports Office = Microsoft.Office.Core

Public Class Q5_10
    Inherits MOS365.Q5Base

    '採点処理で使用するロガー
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger("LQ510")


    '採点
    Protected Overrides Function Mark() As Boolean
        Dim rtn As New clsResult

        logger.Info("QE01")

        Try

            Dim slideIndex As Integer
            Dim pPre = _PowerPoint.App.ActivePresentation

            Dim count As Integer = 0

            slideIndex = findSlideNumber("具体的施策①")

            ' Allowed area in points: top at least 390, bottom edge at most 559, left at least
            ' 406, right edge at most 976. For example, Top 400 with Height 150 ends at 550 and
            ' passes.
            Dim minTop As Single = 390
            Dim maxBottom As Single = 559
            Dim minLeft As Single = 406
            Dim maxRight As Single = 976
            Dim slide As PowerPoint.Slide
            If slideIndex > 0 AndAlso pPre.Slides(slideIndex).Shapes.Count = 5 Then
                slide = pPre.Slides(slideIndex)
                For s As Integer = 1 To slide.Shapes.Count
                    With slide.Shapes(s)
                        ' Takes the name prefix before the last space, so "TextBox 7" gives
                        ' "TextBox"; a name with no space makes Substring throw, and the Catch
                        ' turns that into a failure.
                        If .Name.Substring(0, .Name.LastIndexOf(" ")) = "TextBox" Then
                            ' StrConv to Wide turns half-width characters into full-width before
                            ' comparing, so a half-width "!" still matches.
                            rtn.AddResult(StrConv(.TextFrame.TextRange.Text, VbStrConv.Wide) = "無駄にしない！")
                            rtn.AddResult(.TextFrame.TextRange.Font.Size = 36)
                            rtn.AddResult(.TextFrame.TextRange.Font.Color.RGB = 192)
                            rtn.AddResult(.TextFrame.Orientation = Office.MsoTextOrientation.msoTextOrientationHorizontal)
                            count = count + 1

                            rtn.AddResult(minTop <= .Top)
                            rtn.AddResult((.Top + .Height) <= maxBottom)
                            rtn.AddResult(minLeft <= .Left)
                            rtn.AddResult((.Left + .Width) <= maxRight)
                        End If
                    End With
                Next
                ' Requires exactly one matching text box; each extra match would also add its own
                ' set of checks above.
                rtn.AddResult(count = 1)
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

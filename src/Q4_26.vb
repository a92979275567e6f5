' Grades the text box named TextBox 3 on the slide found by its title. It requires an exact
' two-paragraph text, a fixed font color, bold, and a shadow on every character. AfterProject
' hides the Format Object pane after the task.
Imports log4net
Imports Microsoft.Office.Interop
Public Class Q4_26
    Inherits Q4Base

    Private logger As ILog

    Public Sub New()
        MyBase.New()
        logger = LogManager.GetLogger("LQ426")
    End Sub

    Public Overrides Sub AfterProject(isTask As Boolean)
        If isTask Then
            _PowerPoint.App.CommandBars("Format Object").Visible = False
        End If
    End Sub

    '採点
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult

        logger.Info("QE01")


        Try
            Dim slideNo As Integer
            slideNo = findSlideNumber("フォト川柳とは")

            Dim current As PowerPoint.Presentation
            current = _PowerPoint.App.ActivePresentation
            If 0 < slideNo Then
                Dim slide As PowerPoint.Slide
                slide = current.Slides(slideNo)
                Dim Shape As PowerPoint.Shape
                For Each Shape In slide.Shapes
                    If Shape.Type = Microsoft.Office.Core.MsoShapeType.msoTextBox Then
                        If Shape.Name = "TextBox 3" Then

                            ' The two lines must be separated by one carriage return, the
                            ' paragraph break in a PowerPoint text range.
                            result.AddResult(Shape.TextFrame.TextRange.Text = "何気ない日常の中に" + ControlChars.Cr +
                                                 "新しい発見がある！")
                            ' The color is compared as one packed RGB integer against a fixed
                            ' value.
                            result.AddResult(Shape.TextFrame.TextRange.Font.Color.RGB = &H7554B5)

                            result.AddResult(Shape.TextFrame.TextRange.Font.Bold = Microsoft.Office.Core.MsoTriState.msoTrue)
                            ' Adds one check per character index from 1 to the text length. A text
                            ' of n characters, paragraph break included, therefore adds n shadow
                            ' checks, and any one of them failing fails the task.
                            For i As Integer = 1 To Shape.TextFrame.TextRange.Text.Length
                                result.AddResult(Shape.TextFrame2.TextRange.Characters(i, -1).Font.Shadow.Visible = Microsoft.Office.Core.MsoTriState.msoTrue)
                            Next


                        End If
                    End If
                Next
            Else
                result.AddResult(False)
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try


        logger.Info("QE02")
        Return result.IsRight

    End Function

End Class

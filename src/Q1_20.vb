''' <summary>
''' Marks slide titles by comparing the text of the first shape on each of slides 1 to 7 with a
''' fixed expected title. Slides past 7 add nothing, missing slides are simply not checked, and any
''' exception adds one failing check.
''' </summary>
Public Class Q1_20

    Inherits Q1Base

    Dim logger As log4net.ILog

    Public Sub New()
        logger = log4net.LogManager.GetLogger("LQ120")
    End Sub

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        logger.Info("QE01")

        Try
            Dim pre = _PowerPoint.App.ActivePresentation
            ' Shapes(1) is taken to hold the title. A slide with no shapes makes the index throw,
            ' which the Catch records as a failure.
            For nSlide = 1 To pre.Slides.Count
                Select Case nSlide
                    Case 1
                        ' vbVerticalTab is the line break PowerPoint keeps inside a paragraph, so
                        ' the first title must be two lines in one paragraph.
                        result.AddResult(pre.Slides(nSlide).Shapes(1).TextFrame.TextRange.Text = "中華四大料理を堪能！" + vbVerticalTab + "香港グルメツアー")
                    Case 2
                        result.AddResult(pre.Slides(nSlide).Shapes(1).TextFrame.TextRange.Text = "ツアーの特長")
                    Case 3
                        result.AddResult(pre.Slides(nSlide).Shapes(1).TextFrame.TextRange.Text = "中華四大料理")
                    Case 4
                        result.AddResult(pre.Slides(nSlide).Shapes(1).TextFrame.TextRange.Text = "香港ツアー参加者の推移")
                    Case 5
                        result.AddResult(pre.Slides(nSlide).Shapes(1).TextFrame.TextRange.Text = "ツアー概要")
                    Case 6
                        result.AddResult(pre.Slides(nSlide).Shapes(1).TextFrame.TextRange.Text = "ツアー日程表")
                    Case 7
                        result.AddResult(pre.Slides(nSlide).Shapes(1).TextFrame.TextRange.Text = "FOMトラベルカフェのご案内")
                End Select
            Next
        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try

        logger.Info("QE02")
        Return result.IsRight
    End Function
End Class

' Grades the text box named "テキスト ボックス 2" on the slide with the given title. For every character
' of its text, it checks the box height and the character spacing read through TextFrame2. A
' missing slide adds no result on this path, and an exception records False.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop

Public Class Q1_31
    Inherits Q1Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ131")

    Protected Overrides Function Mark() As Boolean
        Dim ret As New clsResult()

        logger.Info("QE01")
        Try
            Dim activePptPresentation = _PowerPoint.App.ActivePresentation
            Dim slideNumber As Integer = findSlideNumber("クリスマスを彩るリース作り")
            If slideNumber > 0 Then
                Dim slide As PowerPoint.Slide = activePptPresentation.Slides(slideNumber)
                For idx = 1 To slide.Shapes.Count
                    Dim shape As PowerPoint.Shape = slide.Shapes(idx)
                    If shape.Name = "テキスト ボックス 2" Then
                        ' The loop length comes from the TextFrame text, and each pass adds two
                        ' results. An empty text box therefore adds none.
                        For idx2 = 1 To shape.TextFrame.TextRange.Text.Length
                            ' The height is compared with exact Single equality.
                            ret.AddResult(shape.Height = 228.18898F)
                            ' The range starts at character idx2 in TextFrame2, and its
                            ' Font.Spacing must equal 3.
                            ret.AddResult(shape.TextFrame2.TextRange.Characters(idx2, -1).Font.Spacing = 3)
                        Next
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

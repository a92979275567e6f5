' Marks note colors. The notes master's notes placeholder must have black text. Only then is the
' first slide whose second notes placeholder holds the expected sentence checked for red text.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint

Public Class Q4_33
    Inherits Q4Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ433")

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult

        logger.Info("QE01")
        Try
            With _PowerPoint.App.ActivePresentation
                For Each sp As Shape In .NotesMaster.Shapes
                    If sp.Name = "Notes Placeholder 4" Then
                        ' Office RGB packs red in the low byte, so 0 is black and 255 below is
                        ' pure red.
                        result.AddResult(sp.TextFrame2.TextRange.Font.Fill.ForeColor.RGB = 0)
                        Exit For
                    End If
                Next

                If result.IsRight Then
                    For i As Integer = 1 To .Slides.Count
                        Dim sld As Slide = .Slides(i)
                        ' A slide with an empty NotesPage stops the search for all later slides.
                        If sld.NotesPage.Count = 0 Then
                            Exit For
                        End If
                        If sld.NotesPage.Shapes.Placeholders(2).TextFrame.TextRange.Text = "担当者を交代し、簡単に挨拶をする。" Then
                            result.AddResult(sld.NotesPage.Shapes.Placeholders(2).TextFrame.TextRange.Font.Color.RGB = 255)
                            ' Only the first slide with the exact sentence is checked.
                            Exit For
                        End If
                    Next
                End If
            End With
        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try
        logger.Info("QE02")

        Return result.IsRight
    End Function

End Class

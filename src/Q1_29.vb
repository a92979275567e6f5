' Grades the presentation's slide master. A first pass checks font sizes on the slide-number field
' and the date placeholder. A second pass records one result per placeholder, rejecting footer
' placeholders, and counts them. A final result requires the count to be four. An exception
' records False.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop

Public Class Q1_29
    Inherits Q1Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ129")

    ''' <summary>
    ''' Checks master font sizes and placeholder types. These checks run only when the master's name
    ''' is "SlideMaster"; otherwise only the placeholder count (then 0) is recorded, and it fails.
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        Dim ret As New clsResult()

        logger.Info("QE01")
        Try
            Dim slideMaster As PowerPoint.Master = _PowerPoint.App.ActivePresentation.SlideMaster
            Dim placeholderCnt As Integer = 0
            For Each shape As PowerPoint.Shape In slideMaster.Shapes
                If slideMaster.Name = "SlideMaster" Then
                    ' The slide-number field is recognised by its text rather than by its name.
                    ' The date placeholder is matched by its shape name instead.
                    If shape.TextFrame.TextRange.Text = "‹#›" Then
                        ret.AddResult(shape.TextFrame.TextRange.Font.Size = 18)
                    ElseIf shape.Name = "Date Placeholder 3" Then

                        ret.AddResult(shape.TextFrame.TextRange.Font.Size = 10)
                    End If
                End If
            Next
            ' The outer loop acts only as a gate. On its first iteration the inner loop walks
            ' every shape, and Exit For ends it, so each placeholder is counted once. With no
            ' shapes the count stays 0.
            For i As Integer = 1 To slideMaster.Shapes.Count
                If slideMaster.Name = "SlideMaster" Then
                    For k As Integer = 1 To slideMaster.Shapes.Count
                        If slideMaster.Shapes(k).Type = MsoShapeType.msoPlaceholder Then

                            ' Each placeholder adds a result that is True unless its placeholder
                            ' type is footer.
                            ret.AddResult(slideMaster.Shapes(k).PlaceholderFormat.Type <> PowerPoint.PpPlaceholderType.ppPlaceholderFooter)
                            placeholderCnt += 1
                        End If
                    Next
                    Exit For
                End If
            Next
            ' For example, a master with three placeholders gives 3 = 4, which is False. Five
            ' placeholders also fail.
            ret.AddResult(placeholderCnt = 2 * 2)

        Catch ex As Exception
            logger.Warn("QE03")
            ret.AddResult(False)
        End Try
        logger.Info("QE02")
        Return ret.IsRight
    End Function

End Class

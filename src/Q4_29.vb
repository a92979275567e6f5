' Marks paragraph alignment on the slide master and on one of its layouts. The master's title
' placeholder must be left aligned. The first custom layout with the expected name then adds one
' True for existing, and each of its placeholders is matched by name to a required alignment. Any
' exception records False, and the clsResult's IsRight is returned.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint

Public Class Q4_29
    Inherits Q4Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ429")

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        logger.Info("QE01")
        Try
            Dim sm As Master = _PowerPoint.App.ActivePresentation.SlideMaster
            Dim lay As Integer = 0

            ' Placeholders are found by their default English names, so a renamed title
            ' placeholder adds no result here.
            For Each sp As Shape In sm.Shapes
                If sp.Name = "Title Placeholder 1" Then
                    result.AddResult(sp.TextFrame.TextRange.ParagraphFormat.Alignment = PpParagraphAlignment.ppAlignLeft)
                End If
            Next

            ' CustomLayouts is 1-based; if no layout has the name, nothing beyond the master check
            ' is recorded.
            For i As Integer = 1 To sm.CustomLayouts.Count
                If sm.CustomLayouts(i).Name = "タイトルとコンテンツ" Then
                    lay = i
                    result.AddResult(True) 'スライドレイアウト「タイトルとコンテンツ」が存在する場合、+1点にする
                    For Each sp As Shape In sm.CustomLayouts(lay).Shapes.Placeholders
                        If sp.Type = MsoShapeType.msoPlaceholder AndAlso sp.Name = "Title 1" Then
                            result.AddResult(sp.TextFrame.TextRange.ParagraphFormat.Alignment = PpParagraphAlignment.ppAlignCenter)
                        ElseIf sp.Type = MsoShapeType.msoPlaceholder AndAlso sp.Name = "Content Placeholder 2" Then
                            result.AddResult(sp.TextFrame.TextRange.ParagraphFormat.Alignment = PpParagraphAlignment.ppAlignLeft)
                        ElseIf sp.Type = MsoShapeType.msoPlaceholder AndAlso sp.Name = "Date Placeholder 3" Then
                            result.AddResult(sp.TextFrame.TextRange.ParagraphFormat.Alignment = PpParagraphAlignment.ppAlignLeft)
                        ElseIf sp.Type = MsoShapeType.msoPlaceholder AndAlso sp.Name = "Footer Placeholder 4" Then
                            result.AddResult(sp.TextFrame.TextRange.ParagraphFormat.Alignment = PpParagraphAlignment.ppAlignCenter)
                        ElseIf sp.Type = MsoShapeType.msoPlaceholder AndAlso sp.Name = "Slide Number Placeholder 5" Then
                            result.AddResult(sp.TextFrame.TextRange.ParagraphFormat.Alignment = PpParagraphAlignment.ppAlignRight)
                        Else
                            ' Any other placeholder on the layout, such as an extra one added by
                            ' the user, fails the mark.
                            result.AddResult(False)
                        End If
                    Next
                    ' Later layouts with the same name are not examined.
                    Exit For
                End If
            Next
        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try
        logger.Info("QE02")

        Return result.IsRight
    End Function


End Class

' Marks the slide master's custom layouts. Each layout adds at least one check to the result. The
' layout named 「タイトルのみ」 must have a background fore color equal to one fixed RGB integer, and none
' of its placeholders may be a footer, date or slide number. Every other layout's background must
' match one of two other fixed RGB integers. If no layout has that name, only the other layouts
' are checked.
Imports Microsoft.Office.Interop

Public Class Q1_34
    Inherits Q1Base
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger("LQ134")

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        logger.Info("QE01")


        Try
            Dim sldMaster As PowerPoint.Master = _PowerPoint.App.ActivePresentation.SlideMaster
            For i As Integer = 1 To sldMaster.CustomLayouts.Count
                ' Layouts are matched by display name, so a renamed layout is held to the color
                ' rule for all other layouts.
                If sldMaster.CustomLayouts.Item(i).Name = "タイトルのみ" Then
                    result.AddResult(sldMaster.CustomLayouts.Item(i).Background.Fill.ForeColor.RGB = 1464533)
                    For j As Integer = 1 To sldMaster.CustomLayouts.Item(i).Shapes.Count
                        ' Each placeholder shape adds three checks, one per forbidden placeholder
                        ' type. A layout with no placeholders adds only the background check.
                        If sldMaster.CustomLayouts.Item(i).Shapes.Item(j).Type = Microsoft.Office.Core.MsoShapeType.msoPlaceholder Then
                            'プレースホルダーなので削除されていることを確認
                            result.AddResult(sldMaster.CustomLayouts.Item(i).Shapes(j).PlaceholderFormat.Type <> PowerPoint.PpPlaceholderType.ppPlaceholderFooter)
                            result.AddResult(sldMaster.CustomLayouts.Item(i).Shapes(j).PlaceholderFormat.Type <> PowerPoint.PpPlaceholderType.ppPlaceholderDate)
                            result.AddResult(sldMaster.CustomLayouts.Item(i).Shapes(j).PlaceholderFormat.Type <> PowerPoint.PpPlaceholderType.ppPlaceholderSlideNumber)
                        End If
                    Next

                Else
                    ' OrElse lets a layout pass with either of the two accepted background colors.
                    result.AddResult(sldMaster.CustomLayouts.Item(i).Background.Fill.ForeColor.RGB = 3289650 OrElse
                                     sldMaster.CustomLayouts.Item(i).Background.Fill.ForeColor.RGB = 16777215)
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

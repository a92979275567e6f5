' Checks the table on the slide found by its title text. The first table shape there must use the
' expected style name, with the header row and banded rows on, and the first column, last column,
' total row and banded columns off. Each check is recorded in a clsResult, and its IsRight is
' returned as the mark.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint

Public Class Q4_28
    Inherits Q4Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ428")

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult

        logger.Info("QE01")
        Try
            Dim i As Integer = findSlideNumber("年間活動予定")
            ' findSlideNumber gives a positive number only for a found slide; otherwise a single
            ' False is recorded.
            If i > 0 Then
                Dim slide As Slide = _PowerPoint.App.ActivePresentation.Slides(i)
                For Each shape As Shape In slide.Shapes
                    If shape.HasTable = MsoTriState.msoTrue Then
                        result.AddResult(shape.Table.Style.Name = "中間スタイル 1 - アクセント 1")
                        result.AddResult(shape.Table.HorizBanding)
                        result.AddResult(shape.Table.FirstRow)
                        result.AddResult(Not shape.Table.FirstCol)
                        result.AddResult(Not shape.Table.LastCol)
                        result.AddResult(Not shape.Table.LastRow)
                        result.AddResult(Not shape.Table.VertBanding)
                        ' Only the first table on the slide is judged, and a slide without a table
                        ' adds no result.
                        Exit For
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

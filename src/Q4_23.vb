' Grades a task on the slide found by its title by inspecting the first table on it. The table
' must have 2 columns and 7 rows and fixed dates in rows 5 and 7. Row 6 must hold the given date
' and an exact event name.
Imports log4net
Public Class Q4_23
    Inherits Q4Base

    Private logger As ILog

    Public Sub New()
        MyBase.New()
        logger = log4net.LogManager.GetLogger("LQ423")
    End Sub

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult

        logger.Info("QE01")

        Try

            Dim pageNo As Integer
            pageNo = findSlideNumber("今後の予定")

            If 0 < pageNo Then
                Dim slide As Microsoft.Office.Interop.PowerPoint.Slide
                slide = _PowerPoint.App.ActivePresentation.Slides(pageNo)
                Dim shape As Microsoft.Office.Interop.PowerPoint.Shape
                For Each shape In slide.Shapes
                    If shape.HasTable = Microsoft.Office.Core.MsoTriState.msoTrue Then
                        Dim table As Microsoft.Office.Interop.PowerPoint.Table
                        table = shape.Table
                        '表が唯一だと思うので、それで判定
                        If table.Columns.Count <> 2 Or table.Rows.Count <> 7 Then
                            Return False
                        End If
                        ' Cell takes (row, column) counted from 1, so these read the first column
                        ' of rows 5 and 7. Either mismatch fails the task outright.
                        If table.Cell(5, 1).Shape.TextFrame2.TextRange.Text <> "9月28日（土）" Or _
                            table.Cell(7, 1).Shape.TextFrame2.TextRange.Text <> "12月22日（日）" Then
                            Return False
                        End If
                        Dim s1 As String
                        Dim s2 As String
                        s1 = table.Cell(6, 1).Shape.TextFrame2.TextRange.Text
                        s2 = table.Cell(6, 2).Shape.TextFrame2.TextRange.Text
                        ' The date cell is tested through IsInnerInputStr, while the name cell
                        ' must equal its string exactly.
                        result.AddResult(clsPowerPointQuest.IsInnerInputStr(s1, "12月15日（日）"))
                        result.AddResult(s2.Equals("みなと市工場夜景バスツアー"))
                        Return result.IsRight
                    End If
                Next
                ' Reached only when no shape on the slide holds a table.
                result.AddResult(False)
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

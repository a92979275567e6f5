' Marks the table on slide 6. Every table there must have two columns and four rows, fixed text in
' all eight cells at 18 point, left-aligned header cells, and the named table style. The nested
' conditions raise flagTitleTable only when every cell passes, and that flag must equal 1. All
' checks go into one clsResult whose IsRight is returned, and any exception is recorded as False.
Imports Office = Microsoft.Office.Core
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint

Public Class Q1_15
Inherits Q1Base
  Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ115")

  Protected Overrides Function Mark() As Boolean
    Dim rt As New clsResult '結果返却用
    logger.Info("QE01")
    Try
      Dim i As Integer = 6
      If i > 0 Then

        Dim slide As PowerPoint.Slide = App.ActivePresentation.Slides(i)
        Dim flagTitleTable As Integer = 0
        For Each shape As PowerPoint.Shape In slide.Shapes
          ' HasTable is a tri-state value. Every table on the slide is checked,
          ' and a slide with no table records nothing in this loop.
          If shape.HasTable = Office.MsoTriState.msoTrue Then
            Dim myTable As PowerPoint.Table = shape.Table
            ' These size checks are recorded but do not stop the cell reads below. A table with
            ' too few rows can throw when a missing row is read, and the Catch then records False.
            rt.AddResult(myTable.Columns.Count = 2)
            rt.AddResult(myTable.Rows.Count = 4)
            ' Each cell is read through its Shape's TextFrame2. Alignment is checked only in the
            ' header row, while every cell's font size must be 18.
            If shape.Table.Rows(1).Cells(1).Shape.TextFrame2.TextRange.Text.Equals("区分") Then
              If shape.Table.Rows(1).Cells(1).Shape.TextFrame2.TextRange.Font.Size.Equals(18) Then
                If shape.Table.Rows(1).Cells(1).Shape.TextFrame2.TextRange.ParagraphFormat.Alignment.Equals(Office.MsoParagraphAlignment.msoAlignLeft) Then
                  If shape.Table.Rows(1).Cells(2).Shape.TextFrame2.TextRange.Text.Equals("内容") Then
                    If shape.Table.Rows(1).Cells(2).Shape.TextFrame2.TextRange.Font.Size.Equals(18) Then
                      If shape.Table.Rows(1).Cells(2).Shape.TextFrame2.TextRange.ParagraphFormat.Alignment.Equals(Office.MsoParagraphAlignment.msoAlignLeft) Then
                        If shape.Table.Rows(2).Cells(1).Shape.TextFrame2.TextRange.Text.Equals("A") Then
                          If shape.Table.Rows(2).Cells(1).Shape.TextFrame2.TextRange.Font.Size.Equals(18) Then
                            If shape.Table.Rows(2).Cells(2).Shape.TextFrame2.TextRange.Text.Equals("影響度大") Then
                              If shape.Table.Rows(2).Cells(2).Shape.TextFrame2.TextRange.Font.Size.Equals(18) Then
                                If shape.Table.Rows(3).Cells(1).Shape.TextFrame2.TextRange.Text.Equals("B") Then
                                  If shape.Table.Rows(3).Cells(1).Shape.TextFrame2.TextRange.Font.Size.Equals(18) Then
                                    If shape.Table.Rows(3).Cells(2).Shape.TextFrame2.TextRange.Text = "影響度は中程度" Then
                                      If shape.Table.Rows(3).Cells(2).Shape.TextFrame2.TextRange.Font.Size.Equals(18) Then
                                        If shape.Table.Rows(4).Cells(1).Shape.TextFrame2.TextRange.Text.Equals("C") Then
                                          If shape.Table.Rows(4).Cells(1).Shape.TextFrame2.TextRange.Font.Size.Equals(18) Then
                                            If shape.Table.Rows(4).Cells(2).Shape.TextFrame2.TextRange.Text = "影響度小" Then
                                              If shape.Table.Rows(4).Cells(2).Shape.TextFrame2.TextRange.Font.Size.Equals(18) Then
                                                ' This is reached only if all eighteen conditions
                                                ' above hold, so any single mismatch leaves the flag
                                                ' unchanged.
                                                flagTitleTable += 1
                                              End If
                                            End If
                                          End If
                                        End If
                                      End If
                                    End If
                                  End If
                                End If
                              End If
                            End If
                          End If
                        End If
                      End If
                    End If
                  End If
                End If
              End If
            End If
            ' flagTitleTable is declared once per slide, not once per table. With two correct
            ' tables, the second sees 2 and records False.
            rt.AddResult(flagTitleTable = 1)
            If shape.HasTable = Office.MsoTriState.msoTrue Then
              ' The style is matched exactly by its name string.
              rt.AddResult(shape.Table.Style.Name = "スタイル (淡色) 3")
            End If
          End If
        Next

      Else
        rt.AddResult(False)
      End If

    Catch ex As Exception
      logger.Warn("QE03")
      rt.AddResult(False)
    End Try
    logger.Info("QE02")
    Return rt.IsRight
  End Function
End Class

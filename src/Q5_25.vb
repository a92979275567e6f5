' Checks the tables on the slide findSlideNumber reports for 参考：操作研修. For each table shape it
' verifies a 3 by 3 size and the exact text of all nine cells; only when all the text matches does
' it check every cell's fill colour row by row. Results accumulate in one clsResult, and a missing
' slide or any exception adds False.
Imports log4net
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint

Public Class Q5_25
    Inherits Q5Base
    Dim logger As iLog = log4net.LogManager.GetLogger("LQ525")

    Protected Overrides Function Mark() As Boolean
        Dim vRet As New clsResult()

        logger.Info("QE01")
        Try
            Dim iSlideNumber As Integer = findSlideNumber("参考：操作研修")
            Dim cntTable As Integer

            'スライド「参考：操作研修」に追加されているテーブルの行の数が3、列の数が3であることを確認する
            'スライド「参考：操作研修」に追加されているテーブルの見出しの背景色が緑　アクセント 1　白+基本色 40%(7771650)であることを確認する
            'スライド「参考：操作研修」に追加されているテーブルの2行目の背景色が緑　アクセント 1　白+基本色 80%(15527911)であることを確認する
            'スライド「参考：操作研修」に追加されているテーブルの 1 行目セルの値が「対象」「時間」「研修内容」である事を確認する。
            '2 行目セルの値が「管理者向け」「2 時間」「アクセシビリティ ホームページデザイン」である事を確認する。
            '3 行目セルの値が「担当者向け」「8 時間」「アクセシビリティ 操作方法 コンテンツの取り扱い」である事を確認する。
            If iSlideNumber > 0 Then
                Dim presentation As PowerPoint.Presentation = App.ActivePresentation
                Dim slide As PowerPoint.Slide = presentation.Slides(iSlideNumber)
                ' Counts tables whose text all matched; it is compared against 1 after each table
                ' shape.
                cntTable = 0
                For Each shape As PowerPoint.Shape In slide.Shapes
                    ' HasTable is an MsoTriState, so it is compared with msoTrue rather than used
                    ' as a Boolean.
                    If shape.HasTable = MsoTriState.msoTrue Then
                        Dim table = shape.Table
                        '行数、列数
                        vRet.AddResult(table.Columns.Count = 3)
                        vRet.AddResult(table.Rows.Count = 3)
                        ' String.Equals is an exact ordinal comparison, so spacing must match:
                        ' "2時間" has no space, and multi-line cells join their paragraphs with
                        ' vbCr, as in "アクセシビリティ" & vbCr & "ホームページデザイン". If any cell differs, no
                        ' colour checks are added for this table.
                        If shape.Table.Rows.Item(1).Cells.Item(1).Shape.TextFrame2.TextRange.Text.Equals("対象") AndAlso
                            shape.Table.Rows.Item(1).Cells.Item(2).Shape.TextFrame2.TextRange.Text.Equals("時間") AndAlso
                            shape.Table.Rows.Item(1).Cells.Item(3).Shape.TextFrame2.TextRange.Text.Equals("研修内容") AndAlso
                            shape.Table.Rows.Item(2).Cells.Item(1).Shape.TextFrame2.TextRange.Text.Equals("管理者向け") AndAlso
                            shape.Table.Rows.Item(2).Cells.Item(2).Shape.TextFrame2.TextRange.Text.Equals("2時間") AndAlso
                            shape.Table.Rows.Item(2).Cells.Item(3).Shape.TextFrame2.TextRange.Text.Equals("アクセシビリティ" & vbCr & "ホームページデザイン") AndAlso
                            shape.Table.Rows.Item(3).Cells.Item(1).Shape.TextFrame2.TextRange.Text.Equals("担当者向け") AndAlso
                            shape.Table.Rows.Item(3).Cells.Item(2).Shape.TextFrame2.TextRange.Text.Equals("8時間") AndAlso
                            shape.Table.Rows.Item(3).Cells.Item(3).Shape.TextFrame2.TextRange.Text.Equals("アクセシビリティ" & vbCr &
                                                                                                           "操作方法" & vbCr & "コンテンツの取り扱い") Then
                            '見出しの背景色
                            vRet.AddResult(shape.Table.Rows.Item(1).Cells.Item(1).Shape.Fill.ForeColor.RGB = 7771650)
                            vRet.AddResult(shape.Table.Rows.Item(1).Cells.Item(2).Shape.Fill.ForeColor.RGB = 7771650)
                            vRet.AddResult(shape.Table.Rows.Item(1).Cells.Item(3).Shape.Fill.ForeColor.RGB = 7771650)

                            '2行目の背景色
                            vRet.AddResult(shape.Table.Rows.Item(2).Cells.Item(1).Shape.Fill.ForeColor.RGB = 15527911)
                            vRet.AddResult(shape.Table.Rows.Item(2).Cells.Item(2).Shape.Fill.ForeColor.RGB = 15527911)
                            vRet.AddResult(shape.Table.Rows.Item(2).Cells.Item(3).Shape.Fill.ForeColor.RGB = 15527911)

                            '3行目の背景色 - シェイプの塗りつぶし色を白にしている
                            vRet.AddResult(shape.Table.Rows.Item(3).Cells.Item(1).Shape.Fill.ForeColor.RGB = 16777215)
                            vRet.AddResult(shape.Table.Rows.Item(3).Cells.Item(2).Shape.Fill.ForeColor.RGB = 16777215)
                            vRet.AddResult(shape.Table.Rows.Item(3).Cells.Item(3).Shape.Fill.ForeColor.RGB = 16777215)
                            cntTable += 1

                        End If
                        ' Because this runs once per table shape, a first table whose text does
                        ' not match adds False at once. A second matching table raises the count
                        ' to 2, which also fails.
                        vRet.AddResult(cntTable = 1)
                    End If
                Next
            Else
                ' Reached when findSlideNumber returns 0 or less.
                vRet.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            vRet.AddResult(False)
        End Try
        logger.Info("QE02")
        Return vRet.IsRight()
    End Function
End Class

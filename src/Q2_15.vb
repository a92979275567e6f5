''' <summary>
''' Marks the slide that findSlideNumber locates by its title text. Each grouped shape on it adds a
''' check that it holds exactly two items, and its items bearing either of two fixed names raise
''' matchCount. After the loop, two more checks follow: exactly two name matches in total, and at
''' least one group seen. Any exception logs a warning and adds a failing check.
''' </summary>
Public Class Q2_15
    Inherits Q2Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ215")

    Protected Overrides Function Mark() As Boolean

        Dim result As New clsResult()

        logger.Info("QE01")

        Try


            ' When this slide is not found, matchCount stays 0 and the task fails.
            Dim pageNum = findSlideNumber("アクセス ")
            'オブジェクト用のスライドを取得
            Dim presentation = _PowerPoint.App.ActivePresentation
            Dim flg As Boolean
            flg = False
            Dim matchCount As Integer = 0
            If pageNum > 0 Then
                Dim slide = presentation.Slides(pageNum)
                For Each shape As Microsoft.Office.Interop.PowerPoint.Shape In slide.Shapes

                    If shape.Type = Microsoft.Office.Core.MsoShapeType.msoGroup Then
                        result.AddResult(shape.GroupItems.Count = 2)
                        For i As Integer = 1 To shape.GroupItems.Count
                            If shape.GroupItems(i).Name = "四角形: メモ 3" Then
                                matchCount = matchCount + 1
                            ElseIf shape.GroupItems(i).Name = "グラフィックス 4" Then
                                matchCount = matchCount + 1
                            End If
                        Next
                        ' Set by any group. matchCount totals name matches across all groups, so two
                        ' matches are needed overall.
                        flg = True
                    End If
                Next
            End If
            ' Example: one group of three items, two of them named, gives matchCount 2 here, but
            ' it already failed the item-count check inside the loop.
            result.AddResult(matchCount = 2)
            result.AddResult(flg)
        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try

        logger.Info("QE02")
        Return result.IsRight

    End Function
End Class

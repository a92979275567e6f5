''' <summary>
''' Grades the slide at index 9 of the active presentation: its name must be "Slide10", and when it
''' holds exactly two shapes, the first shape must be named "Title 1" with fill color 8934721.
''' </summary>
Public Class Q3_03
    Inherits Q3Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ303")

    'テキスト、図形、画像の挿入と書式設定
    Protected Overrides Function Mark() As Boolean
        Dim retResult As New clsResult
        '1.プレゼンテーション『230130A』を開き、10 枚目のスライドを選択する。
        'スライドの名前：Slide10
        '背景が次の条件を満たしているかを確認する
        '色：RGB (65, 85, 136)
        'Shapesが2つの時(3つはタイトルを見つけられない)
        logger.Info("QE01")

        Try
            Dim slide = _PowerPoint.App.ActivePresentation.Slides(9)
            retResult.AddResult(slide.Name.Equals("Slide10"))
            ' With any other shape count, the fill and name checks are skipped, so the slide-name
            ' result alone decides the grade.
            If slide.Shapes.Count = 2 Then
                retResult.AddResult(slide.Shapes(1).Fill.ForeColor.RGB = 8934721)
                retResult.AddResult(slide.Shapes(1).Name.Equals("Title 1"))
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            retResult.AddResult(False)
        End Try
        logger.Info("QE02")
        Return retResult.IsRight
    End Function

End Class

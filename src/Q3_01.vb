' Grades the active presentation by checking that every slide's transition entry effect equals
' 3929. Each slide adds one result to a clsResult, and the method returns that object's IsRight
' verdict.
Imports Microsoft.Office.Interop

Public Class Q3_01
    Inherits Q3Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ301")

    '画面切り替えやアニメーションの適用
    '画面切り替えの設定
    Protected Overrides Function Mark() As Boolean
        Dim retResult As New clsResult
        '1．プレゼンテーション『210110A』を開き、次の条件を満たしているかを確認する。
        'すべてのスライドの画面切り替え効果：ずらす（左から）
        logger.Info("QE01")
        '画面切り替え効果：ずらす（左から）を入れて置くこと
        Try
            Dim work = _PowerPoint.App.ActivePresentation
            For Each s As PowerPoint.Slide In work.Slides
                retResult.AddResult(s.SlideShowTransition.EntryEffect = 3929)
            Next
        Catch ex As Exception
            logger.Warn("QE03")
            ' An exception from the PowerPoint object model is logged and recorded as a failing
            ' result.
            retResult.AddResult(False)
        End Try
        logger.Info("QE02")
        Return retResult.IsRight
    End Function

End Class

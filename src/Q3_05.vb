''' <summary>
''' Grades the active presentation's slide show settings: the show type must be kiosk (the
''' full-screen automatic presentation), the starting slide 2 and the ending slide 7, each added as
''' a separate check to a clsResult. An exception is logged and recorded as False, and Mark returns
''' IsRight.
''' </summary>
Public Class Q3_05
    Inherits Q3Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ305")

    'プレゼンテーションの管理
    Protected Overrides Function Mark() As Boolean
        Dim retResult As New clsResult
        '1.スライド ショーの種類が『自動プレゼンテーション (全画面表示)』となっているか、また、スライド ショーの開始と終了が、次の条件を満たしているかを確認する。

        ' スライド ショーの種類：自動プレゼンテーション (全画面表示)
        ' スライド ショーの開始：2
        ' スライド ショーの終了：7
        logger.Info("QE01")

        Try
            Dim work = _PowerPoint.App.ActivePresentation

            'スライドショー：ショーの種類
            retResult.AddResult(work.SlideShowSettings.ShowType = Microsoft.Office.Interop.PowerPoint.PpSlideShowType.ppShowTypeKiosk)
            'スライドショー：スライド指定開始
            retResult.AddResult(work.SlideShowSettings.StartingSlide = 2)
            '再生終了
            retResult.AddResult(work.SlideShowSettings.EndingSlide = 7)

        Catch ex As Exception
            logger.Warn("QE03")
            ' A missing presentation or unreadable settings counts as one extra failed check.
            retResult.AddResult(False)
        End Try
        logger.Info("QE02")
        Return retResult.IsRight
    End Function

End Class

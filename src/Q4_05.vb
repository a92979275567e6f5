' Grades the custom slide show. The presentation must hold exactly one named show with five slides
' and the expected name, whose IDs are those of slides 1, 3, 5, 7 and 8.
Option Explicit On

Public Class Q4_05
    Inherits Q4Base
    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ405")

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        logger.Info("QE01")

        Try
            'アイテムの未選択
            'スライドの固定
            Dim presentation As Microsoft.Office.Interop.PowerPoint.Presentation =
               App.ActivePresentation
            Dim showSetting As Microsoft.Office.Interop.PowerPoint.SlideShowSettings =
            App.ActivePresentation.SlideShowSettings
            'カスタムスライドショー数は１つであること
            Dim findFlg As Boolean = False
            ' With any other number of shows, nothing is added except the final False from
            ' findFlg.
            If showSetting.NamedSlideShows.Count = 1 Then
                'カスタムスライドショーの名称が「短時間用」であることを確認する。
                Dim ShowItem As Microsoft.Office.Interop.PowerPoint.NamedSlideShow =
                    showSetting.NamedSlideShows(1)
                'カスタムスライドショーに設定しているスライド数は５枚であること
                If ShowItem.Count = 5 Then
                    result.AddResult(ShowItem.Name = "短時間用")
                    ' SlideIDs comes back through COM as an Array, so its bounds are read rather
                    ' than assumed to start at zero.
                    Dim slideIDs As Array = ShowItem.SlideIDs
                    Dim judge As Integer = 0
                    ' The ElseIf chain adds at most one to judge per ID. For example, the IDs of
                    ' slides 1, 3, 5, 7 and 8 give 5, while swapping slide 3 for slide 2 gives 4
                    ' and fails. With fewer than eight slides, a reached index throws and the
                    ' Catch adds False.
                    For i As Integer = slideIDs.GetLowerBound(0) To slideIDs.GetUpperBound(0)
                        If CInt(slideIDs.GetValue(i)) = presentation.Slides(1).SlideID Then
                            judge += 1
                        ElseIf CInt(slideIDs.GetValue(i)) = presentation.Slides(3).SlideID Then
                            judge += 1
                        ElseIf CInt(slideIDs.GetValue(i)) = presentation.Slides(5).SlideID Then
                            judge += 1
                        ElseIf CInt(slideIDs.GetValue(i)) = presentation.Slides(7).SlideID Then
                            judge += 1
                        ElseIf CInt(slideIDs.GetValue(i)) = presentation.Slides(8).SlideID Then
                            judge += 1
                        End If
                    Next
                    result.AddResult(judge = 5)

                    findFlg = True

                Else
                    result.AddResult(False)
                End If


            End If
            result.AddResult(findFlg)

        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try
        logger.Info("QE02")
        Return result.IsRight


    End Function


End Class

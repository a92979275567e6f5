' Marks the animations on the slide found by the title 「ボランティア活動報告」. Its main sequence must hold
' exactly three effects, and each effect on the shapes 「グラフィックス 4」 or 「グラフィックス 5」 must match a
' fixed effect type, duration and trigger type. Each check is added to clsResult, and an exception
' adds False.
Imports Microsoft.Office.Interop

Public Class Q2_27
    Inherits Q2Base

    Private logger As log4net.ILog =
    log4net.LogManager.GetLogger("LQ227")

    ' 問題
    ' 「ボランティア活動報告」というタイトルの設問です。


    ''' <summary>
    ''' マーキング処理
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult()

        logger.Info("QE01")
        Try
            Dim target As Integer = findSlideNumber("ボランティア活動報告")
            With _PowerPoint.App.ActivePresentation
                Dim flg As Boolean = False


                If target > 0 Then
                    With .Slides(target)
                        ' flg is set only when there are exactly three effects and is recorded
                        ' after the block, so a missing slide or any other effect count adds a
                        ' False entry.
                        If .TimeLine.MainSequence.Count() = 3 Then
                            flg = True
                            For i As Integer = 1 To .TimeLine.mainSequence.Count()
                                If .timeLine.MainSequence(i).Shape.Name = "グラフィックス 4" OrElse .timeLine.MainSequence(i).Shape.Name = "グラフィックス 5" Then
                                    result.AddResult((.Timeline.MainSequence(i).EffectType = 31))

                                    ' Duration is in seconds and is compared exactly; 1.25 is
                                    ' exactly representable as a Single.
                                    result.AddResult((.Timeline.MainSequence(i).Timing.Duration = 1.25F))

                                    result.AddResult(.Timeline.MainSequence(i).Timing.TriggerType = 2)
                                End If
                            Next
                        End If

                    End With
                End If
                result.AddResult(flg)
            End With
        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try
        logger.Info("QE02")

        Return result.IsRight

    End Function

End Class

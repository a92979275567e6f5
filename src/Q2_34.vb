Imports Microsoft.Office.Interop

Public Class Q2_34
    Inherits Q2Base

    Private logger As log4net.ILog =
    log4net.LogManager.GetLogger("LQ234")

    ' 問題
    ' 「食料・生活必需品の備蓄対策」というタイトルの設問です。

    ''' <summary>
    ''' マーキング処理
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult()

        logger.Info("QE01")
        Try
            ' Only a positive slide number is treated as the titled slide having been found.
            Dim target As Integer = findSlideNumber("食料・生活必需品の備蓄対策")
            With _PowerPoint.App.ActivePresentation

                If target > 0 Then
                    With .Slides(target)
                        ' Every main-sequence effect whose display name is "図 4" must be one
                        ' of the four accepted effect types. Effects on other shapes are
                        ' ignored.
                        For i As Integer = 1 To .TimeLine.MainSequence.Count
                            If .TimeLine.MainSequence(i).DisplayName = "図 4" Then
                                ' If no effect in the main sequence has that display name, this
                                ' line never runs and no result is added for the slide.
                                result.AddResult(.TimeLine.MainSequence(i).EffectType = 135 OrElse .TimeLine.MainSequence(i).EffectType = 121 OrElse .TimeLine.MainSequence(i).EffectType = 128 OrElse .TimeLine.MainSequence(i).EffectType = 142)
                            End If
                        Next i
                    End With
                Else
                    ' When the titled slide is not found, no animation is inspected and a single
                    ' False is added.
                    result.AddResult(False)
                End If
            End With
        Catch ex As Exception
            logger.Warn("QE03")
            ' An exception while reading slides or effects becomes a False result, so the method
            ' still reaches its Return.
            result.AddResult(False)
        End Try
        logger.Info("QE02")

        Return result.IsRight
    End Function

End Class

' Grades the entrance animation on the slide found by its title. For each object placeholder
' there, the slide's main sequence must hold one or five effects, each a Fly entrance from the
' left. A single effect must also pass CompStr against its shape's text.
Option Explicit On

Public Class Q4_03
    Inherits Q4Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ403")

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        logger.Info("QE01")
        Try
            'アイテムの未選択
            'スライドに移動
            Dim slideNumber As Integer =
                findSlideNumber("おいしいお茶の入れ方 2")
            Dim presentation As Microsoft.Office.Interop.PowerPoint.Presentation =
                App.ActivePresentation
            'スライドのオブジェクトであることの確認
            'スライドのプレースホルダーであるか
            Dim findFlg As Boolean = False
            ' A slide number of zero or less skips every check and leaves findFlg False.
            If slideNumber > 0 Then
                With presentation.Slides(slideNumber)
                    For Each shape As Microsoft.Office.Interop.PowerPoint.Shape In .Shapes

                        If shape.Type = Microsoft.Office.Core.MsoShapeType.msoPlaceholder _
                        AndAlso shape.PlaceholderFormat.Type =
                            Microsoft.Office.Interop.PowerPoint.PpPlaceholderType.ppPlaceholderObject Then

                            ' The count is for the whole slide's main sequence, not the
                            ' placeholder's own effects. With any other count nothing is added and
                            ' findFlg stays False, which fails the final check.
                            If .TimeLine.MainSequence.Count = 5 OrElse .TimeLine.MainSequence.Count = 1 Then

                                findFlg = True
                                ' Runs once per matching placeholder, so two object placeholders
                                ' add each effect's checks twice.
                                For i As Integer = 1 To .TimeLine.MainSequence.Count
                                    'アニメーションの設定
                                    result.AddResult(.TimeLine.MainSequence(i).EffectType =
                            Microsoft.Office.Interop.PowerPoint.MsoAnimEffect.msoAnimEffectFly)
                                    result.AddResult(.TimeLine.MainSequence(i).Exit =
                            Microsoft.Office.Core.MsoTriState.msoFalse)
                                    result.AddResult(.TimeLine.MainSequence(i).EffectParameters.Direction =
                                            Microsoft.Office.Interop.PowerPoint.MsoAnimDirection.msoAnimDirectionLeft)
                                    If .TimeLine.MainSequence.Count = 1 Then
                                        ' Passes the effect's DisplayName and the text of the
                                        ' shape it animates to CompStr.
                                        result.AddResult(
                                       CompStr(.TimeLine.MainSequence(i).DisplayName, .TimeLine.MainSequence(i).Shape.TextFrame2.TextRange.Text))

                                    End If

                                Next
                            End If

                        End If
                    Next

                End With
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

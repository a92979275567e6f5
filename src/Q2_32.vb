Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop

Public Class Q2_32
    Inherits Q2Base

    Private logger As log4net.ILog =
    log4net.LogManager.GetLogger("LQ232")

    ' 問題
    ' 「家庭でできる防災対策」というタイトルの設問です。
    ' ■問題
    ' 「家庭でできる防災対策」というタイトルのスライドにある SmartArt グラフィック（ブロックリスト）に含まれる次の 3 つの要素の色を白黒モード（白黒（グレーの傾斜））に設定してください。
    ' ・「すぐに手に取れる場所に備蓄品リストを作成する」
    ' ・「家族みんなが持ち出し品の場所を知る」
    ' ・「玄関に履物の準備をしておく」

    ''' <summary>
    ''' マーキング処理
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult()

        logger.Info("QE01")
        Try
            Dim target As Integer = findSlideNumber("家庭でできる防災対策")
            If target > 0 Then
                With _PowerPoint.App.ActivePresentation.Slides(target)
                    Dim cnt As Integer = 0
                    For Each shape As PowerPoint.Shape In .Shapes
                        ' The three target shapes are picked by the names they have in the
                        ' exercise file. Every other shape on the slide must keep msoBlackWhiteAutomatic.
                        If shape.Name = "Snip Single Corner Rectangle 3" OrElse shape.Name = "Snip Single Corner Rectangle 5" OrElse shape.Name = "Snip Single Corner Rectangle 7" Then
                            result.AddResult((shape.BlackWhiteMode = MsoBlackWhiteMode.msoBlackWhiteLightGrayScale))
                            cnt = cnt + 1
                        Else
                            result.AddResult((shape.BlackWhiteMode = MsoBlackWhiteMode.msoBlackWhiteAutomatic))
                        End If
                    Next
                    ' cnt must be exactly 3. A deleted or renamed target gives fewer, and a
                    ' repeated name gives more, so both fail.
                    result.AddResult(cnt = 3)
                End With
            Else
                result.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try
        logger.Info("QE02")

        Return result.IsRight
    End Function

End Class

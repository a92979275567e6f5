' Marks the slide titled 「防災の日の由来」. Every placeholder named "Content Placeholder 2" must have its
' text set to one column. flg records whether such a placeholder was found, so a slide without one
' adds False, and a missing slide adds False twice. An exception also adds False.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop

Public Class Q2_31
    Inherits Q2Base

    Private logger As log4net.ILog =
    log4net.LogManager.GetLogger("LQ231")

    ' 問題
    ' 「防災の日の由来」というタイトルの設問です。
    ' ■問題
    ' 「防災の日の由来」というタイトルのスライドにある内容のテキスト（「1 ～」の行から「…整備を呼びかけています。」の行まで）の段組を 1 段に設定してください。

    ''' <summary>
    ''' マーキング処理
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult()

        logger.Info("QE01")
        Try
            With _PowerPoint.App.ActivePresentation
                Dim target As Integer = findSlideNumber("防災の日の由来")

                Dim flg As Boolean = False
                If target > 0 Then
                    With .Slides(target)
                        For Each s As PowerPoint.Shape In .Shapes
                            '図形の種類
                            If s.Type = MsoShapeType.msoPlaceholder AndAlso s.Name = "Content Placeholder 2" Then
                                'テキストボックスの段数
                                result.AddResult(s.TextFrame2.Column.Number = 1)
                                ' flg is set only in this branch, so the check after the loop
                                ' fails when the placeholder has been renamed or removed.
                                flg = True
                            End If
                        Next
                    End With
                Else
                    result.AddResult(False)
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

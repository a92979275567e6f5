Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop

Public Class Q2_25
    Inherits Q2Base

    Private logger As log4net.ILog =
    log4net.LogManager.GetLogger("LQ225")

    ' 問題
    ' プレゼンテーションに含まれるセクションにスライドを移動してください。それ
    ' ぞれ、次のように移動します。
    ' 「施設概要」 移動元スライド： 2～4スライド
    ' 「イベント情報」 移動元スライド： 5～8スライド

    ''' <summary>
    ''' マーキング処理
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        ' Each check below adds one boolean to result, so the number of checks grows with the
        ' slide count, and the method's answer comes from result.IsRight.
        Dim result As New clsResult()

        logger.Info("QE01")
        Try
            With _PowerPoint.App.ActivePresentation

                '全てのシートに自分のセクションが割り当てていること
                For i As Integer = 1 To .Slides.Count
                    ' Slide 1 must sit in section 1, slides 2 to 4 in section 2, and every later
                    ' slide in section 3; in a nine-slide deck, slides 5 to 9 all fall to Case
                    ' Else.
                    Select Case i
                        Case 1
                            result.AddResult((.Slides(i).sectionIndex = 1))
                        Case 2 To 4
                            result.AddResult((.Slides(i).sectionIndex = 2))
                        Case Else
                            result.AddResult((.Slides(i).sectionIndex = 3))
                    End Select
                Next i

                '3つのセクションに分かれていること
                If .SectionProperties.Count = 3 Then
                    ' Names are compared by exact string equality, so any difference in spelling
                    ' or spacing yields False.
                    result.AddResult(.SectionProperties.Name(1).Equals("表紙"))
                    result.AddResult(.SectionProperties.Name(2).Equals("施設概要"))
                    result.AddResult(.SectionProperties.Name(3).Equals("イベント情報"))
                Else
                    ' With any section count other than three, no names are read and a single
                    ' False is added.
                    result.AddResult(False)
                End If

            End With

        Catch ex As Exception
            logger.Warn("QE03")
            ' An exception while reading the presentation becomes a False result instead of
            ' escaping the method.
            result.AddResult(False)
        End Try
        logger.Info("QE02")

        Return result.IsRight

    End Function


End Class

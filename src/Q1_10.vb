' Marks the schedule slides. The two titled slides must be adjacent at 12 and 13, in one section,
' with the same layout. The second slide must carry a SmartArt with a set layout, colour scheme
' and six node texts, plus a five-shape group whose text shapes read one of two labels. flagCheck
' tallies the shapes inspected and must end at exactly 3.
Imports Office = Microsoft.Office.Core
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint

Public Class Q1_10
Inherits Q1Base
  Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ110")

  Protected Overrides Function Mark() As Boolean
    Dim rt As New clsResult '結果返却用
    logger.Info("QE01")
    Try
      Dim pre As PowerPoint.Presentation = App.ActivePresentation

      Dim num1 As Integer = findSlideNumber("導入スケジュール")
      Dim num2 As Integer = findSlideNumber("富士人材派遣株式会社様導入スケジュール")
      Dim flagCheck As Integer = 0

      If num1 > 0 Then
        ' num2 must directly follow num1. For example, 12 and 14 skips every check, which leaves
        ' flagCheck at 0, so the final check fails.
        If num1 = num2 - 1 Then

          rt.AddResult(pre.Slides(num1).sectionIndex = pre.Slides(num2).sectionIndex)
          rt.AddResult(num1 = 12)
          rt.AddResult(num2 = 13)
          rt.AddResult(pre.Slides(num1).Layout = pre.Slides(num2).Layout)
          rt.AddResult(pre.Slides(num2).Shapes.Title.TextFrame.TextRange.Text.Equals("富士人材派遣株式会社様導入スケジュール"))

          For Each shape As PowerPoint.Shape In pre.Slides(num2).Shapes
            If shape.Type = Office.MsoShapeType.msoSmartArt Then
              If shape.HasSmartArt = Office.MsoTriState.msoTrue Then
                rt.AddResult(shape.SmartArt.Layout.Name = "基本ステップ")
                rt.AddResult(shape.SmartArt.Color.Name = "カラフル - 全アクセント")

                If shape.SmartArt.Nodes.Count = 6 Then
                  ' The vertical tab is the manual line break PowerPoint stores inside a
                  ' paragraph, so the first node must hold its two words on separate lines.
                  Dim names() As String = {"基本" & vbVerticalTab & "システム", "カスタマイズ", "インストール",
                                          "サーバー設定", "テスト運用", "本運用"}
                  For j = 1 To shape.SmartArt.Nodes.Count
                    ' names is zero-based while Nodes is one-based, hence j - 1.
                    rt.AddResult(shape.SmartArt.Nodes(j).TextFrame2.TextRange.Text = names(j - 1))
                  Next
                Else
                  rt.AddResult(False)
                End If
                flagCheck = flagCheck + 1
              End If
            ElseIf shape.Type = Office.MsoShapeType.msoGroup Then
              If shape.GroupItems.Count = 5 Then
                For j = 1 To shape.GroupItems.Count
                  If shape.GroupItems(j).HasTextFrame Then
                    rt.AddResult(shape.GroupItems(j).TextFrame2.TextRange.Text = "仕様確定" OrElse
                                 shape.GroupItems(j).TextFrame2.TextRange.Text = "稼働")
                    ' Only group items with a text frame are counted. For example, one SmartArt
                    ' plus two labelled group items gives the required 3.
                    flagCheck = flagCheck + 1
                  End If
                Next
              Else
                rt.AddResult(False)
              End If
            End If
          Next
        End If
      End If
      rt.AddResult(flagCheck = 3)

    Catch ex As Exception
      logger.Warn("QE03")
      rt.AddResult(False)
    End Try
    logger.Info("QE02")
    Return rt.IsRight
  End Function
End Class

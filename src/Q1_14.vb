' Marks the bullet list on slide 3. The placeholder with the given name must use Arabic numbering
' with periods and a line spacing of 0.95, and flagText confirms that the placeholder was found.
Imports Office = Microsoft.Office.Core
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint

Public Class Q1_14
Inherits Q1Base
  Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ114")

  Protected Overrides Function Mark() As Boolean
    Dim rt As New clsResult '結果返却用
    logger.Info("QE01")
    Try
      Dim i As Integer = 3
      If i > 0 Then

        'コンテンツ プレースホルダーに設定された箇条書き
        Dim slide As PowerPoint.Slide = App.ActivePresentation.Slides(i)
        Dim flagText As Boolean = False
        For Each shape As PowerPoint.Shape In slide.Shapes
          If shape.Type = Office.MsoShapeType.msoPlaceholder Then
            ' The placeholder is matched by its exact name, so a renamed placeholder is skipped,
            ' and each shape carrying this name is checked.
            If shape.Name = "コンテンツ プレースホルダー 2" Then
              rt.AddResult(shape.TextFrame2.TextRange.ParagraphFormat.Bullet.Type = Office.MsoBulletType.msoBulletNumbered)
              rt.AddResult(shape.TextFrame2.TextRange.ParagraphFormat.Bullet.Style = Office.MsoNumberedBulletStyle.msoBulletArabicPeriod)
              rt.AddResult(shape.TextFrame2.TextRange.ParagraphFormat.SpaceWithin = 0.95F)
              flagText = True
            End If
          End If
        Next
        ' If no shape matches, flagText stays False and that is the only result recorded.
        rt.AddResult(flagText)
      Else
        rt.AddResult(False)
      End If

    Catch ex As Exception
      logger.Warn("QE03")
      rt.AddResult(False)
    End Try
    logger.Info("QE02")
    Return rt.IsRight
  End Function
End Class

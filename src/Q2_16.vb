' Marks the content placeholder on the slide found by its title text. Each shape's name is cut at
' its last space, and a placeholder called Content Placeholder adds checks on its exact text,
' bullet type and style, and line spacing. A SmartArt shape adds a failing check and ends the
' walk. ret then records whether any placeholder matched.
Imports Microsoft.Office.Interop.PowerPoint
Imports Microsoft.Office.Interop

Public Class Q2_16
    Inherits Q2Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ216")

    Protected Overrides Function Mark() As Boolean

        Dim result As New clsResult()

        logger.Info("QE01")

        Try


            'オブジェクト用のスライドを取得
            Dim presentation = _PowerPoint.App.ActivePresentation
            Dim pageNum = findSlideNumber("ご入会キャンペーン")
            ' No pageNum check guards this index; if Slides cannot resolve it, the exception
            ' reaches the Catch and records a failing check.
            Dim slide = presentation.Slides(pageNum)
            Dim ret As Boolean
            ret = False

            For Each shape As Microsoft.Office.Interop.PowerPoint.Shape In slide.Shapes

                Dim targetName As String
                targetName = shape.Name
                Dim i As Integer
                ' Example: "Content Placeholder 2" becomes "Content Placeholder". A name with no
                ' space gives -1, so Substring throws and marking ends with a failing check.
                i = targetName.LastIndexOf(" ")

                targetName = targetName.Substring(0, i)
                If shape.HasSmartArt = Microsoft.Office.Core.MsoTriState.msoTrue Then
                    result.AddResult(False)
                    Exit For
                Else

                    '名前で確認
                    If shape.Type = Microsoft.Office.Core.MsoShapeType.msoPlaceholder Then
                        If targetName = "Content Placeholder" Then
                            ' The whole text is compared at once, with paragraphs joined by vbCr,
                            ' so an extra paragraph or trailing space fails it.
                            result.AddResult(shape.TextFrame2.TextRange.Text = "お二人以上でご入会の場合" + vbCr + "10%OFF" + vbCr + "複数コースをお申し込みの場合" + vbCr + "5%OFF")
                            result.AddResult(shape.TextFrame2.TextRange.ParagraphFormat.Bullet.Type = Microsoft.Office.Core.MsoBulletType.msoBulletUnnumbered)
                            result.AddResult(shape.TextFrame2.TextRange.ParagraphFormat.Bullet.Style = Microsoft.Office.Core.MsoNumberedBulletStyle.msoBulletArabicPeriod)

                            result.AddResult(shape.TextFrame2.TextRange.ParagraphFormat.SpaceWithin = 1)
                            ret = True
                        End If
                    End If
                End If
            Next
            result.AddResult(ret)

        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try

        logger.Info("QE02")
        Return result.IsRight

    End Function
End Class

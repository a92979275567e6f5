' Scores the slide titled お問い合わせ. On it, a picture named 図 4 must be 425.19684 points wide and
' must sit behind a graphic named グラフィックス 3. findSlideNumber locates the slide. A first pass over
' its shapes records the graphic's ZOrderPosition, and a second pass checks the picture against
' that value.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint

Public Class Q1_03
    Inherits Q1Base
    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ103")

    Protected Overrides Function Mark() As Boolean
        Dim gret As New clsResult

        logger.Info("QE01")
        Try

            Dim ppt = App.ActivePresentation
            ' スライドNoの取得
            Dim nSldNo As Integer = findSlideNumber("お問い合わせ")
            Dim IsFind As Boolean = False
            If nSldNo > 0 Then
                Dim sld As Slide = ppt.Slides(nSldNo)

                Dim nGraphicZOrder As Integer = 0
                For Each shp As Shape In sld.Shapes
                    If shp.Type = MsoShapeType.msoGraphic AndAlso
                        shp.Name = "グラフィックス 3" Then
                        ' If several shapes match, the last one wins. A value of 0 means no
                        ' graphic was found.
                        nGraphicZOrder = shp.ZOrderPosition
                    End If
                Next
                For Each shp As Shape In sld.Shapes
                    If nGraphicZOrder = 0 Then Exit For
                    If shp.Type = MsoShapeType.msoPicture AndAlso
                        shp.Name = "図 4" Then
                        IsFind = True
                        gret.AddResult(shp.Width = 425.19684F)
                        ' A lower ZOrderPosition is further back. For example, a picture at
                        ' position 2 against the graphic at position 3 passes.
                        gret.AddResult(shp.ZOrderPosition < nGraphicZOrder)
                    End If
                Next
            Else
                gret.AddResult(False)
            End If
            gret.AddResult(IsFind)
        Catch ex As Exception

            logger.Warn("QE03")
            gret.AddResult(False)
        End Try

        logger.Info("QE02")
        Return gret.IsRight
    End Function

End Class

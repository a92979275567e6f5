' Scores the SmartArt on the slide titled コースのご案内. A shape qualifies when its name, cut at its
' last space, is Content Placeholder. Each qualifying shape must use the named layout and colour
' style and hold exactly two items, reading 料理コース and 製菓コース in that order. IsFind records whether
' at least one such shape was seen, and a missing slide adds False.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint

Public Class Q1_04
    Inherits Q1Base
    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ104")

    Protected Overrides Function Mark() As Boolean
        Dim gret As New clsResult
        logger.Info("QE01")
        Try
            ' スライドNoの取得
            Dim nSldNo As Integer = findSlideNumber("コースのご案内")
            If nSldNo > 0 Then
                Dim sld As Slide = App.ActivePresentation.Slides(nSldNo)
                Dim IsFind As Boolean = False

                For Each shp As Shape In sld.Shapes
                    Dim nLastSpacePos As Integer = 0
                    Dim sName As String = shp.Name
                    nLastSpacePos = sName.LastIndexOf(" ")  ' 最後のスペースの位置
                    ' For example, Content Placeholder 2 is cut to Content Placeholder. A shape
                    ' name with no space gives -1, and Substring(0, -1) then throws, which the
                    ' Catch scores as False.
                    If sName.Substring(0, nLastSpacePos) = "Content Placeholder" Then
                        gret.AddResult(shp.SmartArt.Layout.Name = "カード型リスト")
                        gret.AddResult(shp.SmartArt.Color.Name = "グラデーション 透過 - アクセント 1")
                        ' GroupItems is 1-based, so Item(1) and Item(2) below are the first and
                        ' second SmartArt items, and their order matters.
                        gret.AddResult(shp.GroupItems.Count = 2)
                        gret.AddResult(shp.GroupItems.Item(1).TextFrame.TextRange.Text.Equals("料理コース"))
                        gret.AddResult(shp.GroupItems.Item(2).TextFrame.TextRange.Text.Equals("製菓コース"))
                        IsFind = True
                    End If
                Next
                gret.AddResult(IsFind)
            Else
                gret.AddResult(False)
            End If
        Catch ex As Exception

            logger.Warn("QE03")
            gret.AddResult(False)
        End Try

        logger.Info("QE02")
        Return gret.IsRight
    End Function

End Class

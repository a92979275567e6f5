' Scores the bullet task on the slide titled 申告方法 by comparing the bullet character of every
' paragraph in one named content placeholder with 252.
Imports Microsoft.Office.Interop

Public Class Q3_33
    Inherits Q3Base
    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ333")

    Protected Overrides Function Mark() As Boolean
        Dim ret As New clsResult
        logger.Info("QE01")

        Try
            Dim indexNo As Integer = findSlideNumber("申告方法")
            If indexNo > 0 Then
                Dim presen As PowerPoint.Presentation = _PowerPoint.App.ActivePresentation
                Dim slide As PowerPoint.Slide = presen.Slides(indexNo)
                ' One result is added per paragraph, so five paragraphs add five checks. If no
                ' placeholder has that name nothing is added, while a slide lookup of 0 or less
                ' adds False.
                For Each shape As PowerPoint.Shape In slide.Shapes
                    If shape.Type = Microsoft.Office.Core.MsoShapeType.msoPlaceholder Then
                        If shape.Name = "コンテンツ プレースホルダー 3" Then
                            For idx As Integer = 1 To shape.TextFrame2.TextRange.Paragraphs.Count
                                With shape.TextFrame2.TextRange.Paragraphs(idx)
                                    ret.AddResult(.ParagraphFormat.Bullet.Character = 252)
                                End With
                            Next

                        End If

                    End If
                Next

            Else
                ret.AddResult(False)

            End If
        Catch ex As Exception
            logger.Warn("QE03")
            ret.AddResult(False)
        End Try
        logger.Info("QE02")
        Return ret.IsRight
    End Function
End Class

' Marks the slide whose title is Q5TitleList(1) by reading the entry effect of the picture named
' "図 4" and comparing it with 2306. A missing slide or any exception counts as a failure.
Imports Microsoft.Office.Interop
Public Class Q5_03
    Inherits Q5Base
    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ503")
    Protected Overrides Function Mark() As Boolean
        Dim retResult As New clsResult
        Dim slideNo As Integer
        Dim mySld As PowerPoint.Slide
        Dim objAnim As PowerPoint.AnimationSettings

        logger.Info("QE01")

        Try
            slideNo = findSlideNumber(Q5TitleList(1))

            If slideNo > 0 Then

                mySld = _PowerPoint.App.ActivePresentation.Slides(slideNo)

                ' Only shapes that are pictures with that exact name are checked, so a slide
                ' without such a picture adds no result.
                For n As Integer = 1 To mySld.Shapes.Count
                    If mySld.Shapes(n).Type = Microsoft.Office.Core.MsoShapeType.msoPicture Then
                        If mySld.Shapes(n).Name = "図 4" Then
                            objAnim = mySld.Shapes(n).AnimationSettings
                            retResult.AddResult(objAnim.EntryEffect = 2306)
                        End If
                    End If
                Next

            Else
                retResult.AddResult(False)
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            retResult.AddResult(False)
        End Try

        logger.Info("QE02")

        Return retResult.IsRight
    End Function

End Class

''' <summary>
''' Grades a custom slide show. The presentation must have exactly one named show, called "SWOT分析",
''' listing four slides whose IDs are those of the presentation's slides 1 to 4. Each condition adds
''' a result, and an exception adds a failure.
''' </summary>
Public Class Q1_17
    Inherits Q1Base


    Dim logger As log4net.ILog

    Public Sub New()
        MyBase.New()

        logger = log4net.LogManager.GetLogger("LQ117")
    End Sub

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        logger.Info("QE01")
        Try
            Dim presen = _PowerPoint.App.ActivePresentation

            Dim shows As Microsoft.Office.Interop.PowerPoint.SlideShowSettings = _PowerPoint.App.ActivePresentation.SlideShowSettings
            ' This is set only when the single show has four slides. With zero or several named
            ' shows, this False is the only result added, so it fails the question.
            Dim findSw As Boolean = False

            If 1 = shows.NamedSlideShows.Count Then
                Dim slideShow As Microsoft.Office.Interop.PowerPoint.NamedSlideShow = shows.NamedSlideShows(1)
                If slideShow.Count = 4 Then
                    result.AddResult(slideShow.Name = "SWOT分析")
                    Dim arry As Array = slideShow.SlideIDs
                    Dim searchCnt As Integer = 0
                    ' Each entry matching the ID of slide 1, 2, 3 or 4 adds one, so searchCnt
                    ' reaches 4 only when all four entries are among those slides. Their order in
                    ' the show does not matter.
                    For i = 1 To arry.Length
                        If CInt(arry.GetValue(i)) = presen.Slides(1).SlideID Then
                            searchCnt += 1
                        ElseIf CInt(arry.GetValue(i)) = presen.Slides(2).SlideID Then
                            searchCnt += 1
                        ElseIf CInt(arry.GetValue(i)) = presen.Slides(3).SlideID Then
                            searchCnt += 1
                        ElseIf CInt(arry.GetValue(i)) = presen.Slides(4).SlideID Then
                            searchCnt += 1
                        End If
                    Next
                    result.AddResult(searchCnt = 4)
                    findSw = True
                Else
                    result.AddResult(False)
                End If
            End If
            result.AddResult(findSw)

        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try
        logger.Info("QE02")
        Return result.IsRight
    End Function

End Class

' Checks the stacking order of three hexagons on the slide titled 過ごし方, using each shape's index
' in Shapes, which follows z-order from back to front.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop

Public Class Q2_23
    Inherits Q2Base
    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ223")


    ''' <summary>
    ''' 採点処理の実体
    ''' </summary>
    ''' <remarks></remarks>   
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        logger.Info("QE01")
        Try
            Dim prs As PowerPoint.Presentation = _PowerPoint.App.ActivePresentation
            ' -1 means no slide has this title, which fails the task.
            Dim iNo As Integer = findSlideNumber("過ごし方")
            If iNo > 0 Then
                Dim sld = prs.Slides(iNo)
                Dim shpCnt As Integer = 0
                Dim sh3 As Integer = 0
                Dim sh4 As Integer = 0
                Dim sh5 As Integer = 0
                ' A shape matches at most one name, so shpCnt rises by one at a time and the order
                ' test runs exactly once, when the third hexagon is found; bumping the count to 4
                ' stops a repeat. Example: Hexagon 5, 4 and 3 at indexes 2, 3 and 5 pass, since 2
                ' < 3 < 5.
                For i As Integer = 1 To sld.Shapes.Count
                    Dim shp = sld.Shapes(i)

                    If shp.Name = "Hexagon 5" Then
                        sh5 = i
                        shpCnt = shpCnt + 1
                    End If
                    If shp.Name = "Hexagon 4" Then
                        sh4 = i
                        shpCnt = shpCnt + 1
                    End If
                    If shp.Name = "Hexagon 3" Then
                        sh3 = i
                        shpCnt = shpCnt + 1
                    End If
                    If shpCnt = 3 Then
                        result.AddResult((sh5 < sh4) AndAlso (sh4 < sh3))
                        shpCnt = shpCnt + 1
                    End If
                Next
                ' A missing hexagon leaves shpCnt below 4, and a duplicate name pushes it past 4;
                ' both fail.
                result.AddResult(shpCnt = 4)
            Else
                result.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try
        logger.Info("QE02")
        Return result.IsRight
    End Function
End Class

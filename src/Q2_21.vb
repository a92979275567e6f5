' Grades one shape on the slide titled わかば山ふれあいの里: a shape named 図 3 must exist there and have
' AutoShapeType 179.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop

Public Class Q2_21
    Inherits Q2Base
    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ221")


    ''' <summary>
    ''' 採点処理の実体
    ''' </summary>
    ''' <remarks></remarks>   
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        logger.Info("QE01")
        Try
            Dim iNo As Integer = findSlideNumber("わかば山ふれあいの里")
            Dim Sl10 As PowerPoint.Slide = _PowerPoint.App.ActivePresentation.Slides(iNo)
            Dim judge As Boolean = False

            ' judge becomes True at the first 図 3. If that shape has any other type, the function
            ' returns False at once, without adding to result or writing the QE02 log. With no
            ' such shape, judge stays False.
            For i As Integer = 1 To Sl10.Shapes.Count
                Dim shpCrop As PowerPoint.Shape = Sl10.Shapes(i)
                If shpCrop.Name = "図 3" Then
                    judge = True
                    If CInt(shpCrop.AutoShapeType) = 179 Then
                        Exit For
                    Else
                        Return False
                    End If
                End If
            Next
            result.AddResult(judge)
        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try

        logger.Info("QE02")
        Return result.IsRight
    End Function
End Class

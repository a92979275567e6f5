' Grades a task on the slide found by its title by comparing the stacking order of the two
' pictures named by the constants below. The second picture must sit behind the first.
Imports log4net
Public Class Q4_22
    Inherits Q4Base

    Private logger As ILog

    Public Sub New()
        MyBase.New()
        logger = log4net.LogManager.GetLogger("LQ422")
    End Sub

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult

        logger.Info("QE01")

        Try

            Dim pageNo As Integer
            pageNo = findSlideNumber("コースの見どころ")

            If 0 < pageNo Then
                Dim slide As Microsoft.Office.Interop.PowerPoint.Slide
                slide = _PowerPoint.App.ActivePresentation.Slides(pageNo)
                Const c_CONST_NAME_Pic1 As String = "図 3"
                Const c_CONST_NAME_Pic2 As String = "図 4"

                Dim zOrderList(1) As Integer '//0:picture 1 , 1:picture 2
                Dim shape As Microsoft.Office.Interop.PowerPoint.Shape

                ' -1 marks a picture not yet found, since a real ZOrderPosition starts at 1.
                zOrderList(0) = -1
                zOrderList(1) = -1

                For Each shape In slide.Shapes
                    If shape.Type = Microsoft.Office.Core.MsoShapeType.msoPicture Then
                        If shape.Name = c_CONST_NAME_Pic1 Then
                            zOrderList(0) = shape.ZOrderPosition
                        End If
                        If shape.Name = c_CONST_NAME_Pic2 Then
                            zOrderList(1) = shape.ZOrderPosition
                        End If
                    End If
                Next

                ' If either picture is missing, the method returns False at once and skips the
                ' QE02 log.
                If zOrderList(0) = -1 Or zOrderList(1) = -1 Then
                    Return False
                End If

                ' A higher ZOrderPosition is nearer the front. For example, position 5 for 図 3 and
                ' position 2 for 図 4 passes, because 2 < 5.
                result.AddResult(zOrderList(1) < zOrderList(0))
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

' Grades the picture effect on the slide found by its title: the picture named "図 3" must have a
' circle top bevel.
Option Explicit On

Public Class Q4_04
    Inherits Q4Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ404")

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        logger.Info("QE01")
        Try
            'アイテムの未選択
            Dim presentation As Microsoft.Office.Interop.PowerPoint.Presentation =
                App.ActivePresentation
            Dim slideNumber As Integer =
                findSlideNumber("中国茶を購入できるお店")
            Dim findFlg As Boolean = False
            If slideNumber > 0 Then

                With presentation.Slides(slideNumber)
                    For Each item As Microsoft.Office.Interop.PowerPoint.Shape In .Shapes
                        ' Only pictures with exactly that name count. If none exists, findFlg
                        ' stays False and the final check fails.
                        If item.Type = Microsoft.Office.Core.MsoShapeType.msoPicture Then
                            If item.Name = "図 3" Then
                                ' One bevel check is added for each picture with that name.
                                result.AddResult(item.ThreeD.BevelTopType = Microsoft.Office.Core.MsoBevelType.msoBevelCircle)
                                findFlg = True
                            End If
                        End If

                    Next

                End With
            Else
                ' A missing slide adds False here and again through findFlg.
                result.AddResult(False)
            End If

            result.AddResult(findFlg)
        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try
        logger.Info("QE02")
        Return result.IsRight

    End Function
End Class

' Marks the heart shapes on the slide titled 「イベント活動」. Every shape whose name, without its last
' space-separated part, is "Heart" must have a fixed fill colour, be 100.34646 points square, and
' have no outline and no shadow. It must also lie inside a fixed box. Each check is added to
' clsResult and IsRight is returned; an exception adds False.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop

Public Class Q2_28
    Inherits Q2Base

    Private logger As log4net.ILog =
    log4net.LogManager.GetLogger("LQ228")

    ' 問題
    ' 「イベント活動」というタイトルの設問です。


    ''' <summary>
    ''' マーキング処理
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult()

        logger.Info("QE01")
        Try
            Dim ix As Integer = findSlideNumber("イベント活動")
            With _PowerPoint.App.ActivePresentation

                ' The box bounds are in points: the top must lie below 295, the bottom above 570,
                ' the left at least 0 and the right at most 472.
                Dim minTop As Single = 295
                Dim maxBottom As Single = 570
                Dim minLeft As Single = 0
                Dim maxRight As Single = 472


                If ix > 0 Then
                    With .Slides(ix)
                        For jx As Integer = 1 To .Shapes.Count()
                            With .Shapes(jx)
                                Dim pos As Integer = 0
                                Dim nam As String = .Name

                                ' 後ろから数えて最初の空白をみつける
                                pos = nam.LastIndexOf(" ")

                                ' For the name "Heart 5", LastIndexOf gives 5 and Substring(0, 5)
                                ' is "Heart", so every numbered copy of the shape is matched.
                                If nam.Substring(0, pos) = "Heart" Then
                                    result.AddResult(.Fill.ForeColor.RGB = 12107766)
                                    result.AddResult(.Height = 100.34646F)
                                    result.AddResult(.Width = 100.34646F)

                                    result.AddResult(.Line.Visible = MsoTriState.msoFalse)

                                    result.AddResult(.Shadow.Visible = MsoTriState.msoFalse)

                                    result.AddResult(minTop < .Top)
                                    result.AddResult(maxBottom > .Top + .Height)
                                    result.AddResult(minLeft <= .Left)
                                    ' A heart at Left 380 with Width 100.34646 ends at about
                                    ' 480.3, which is beyond 472, so this check fails.
                                    result.AddResult(maxRight >= .Left + .Width)
                                End If
                            End With
                        Next
                    End With
                End If
            End With
        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try
        logger.Info("QE02")

        Return result.IsRight

    End Function

End Class

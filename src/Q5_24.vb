' Checks the slide findSlideNumber reports for スケジュール for pentagon shapes styled with shape-style
' preset 37, identified by name. Each matching shape adds a shape-type check and a style check,
' and a final check requires exactly five matches.
Imports log4net
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint
Public Class Q5_24
    Inherits Q5Base
    Dim logger As ILog = log4net.LogManager.GetLogger("LQ524")

    Protected Overrides Function Mark() As Boolean
        Dim vRet As New clsResult()

        logger.Info("QE01")
        Try
            Dim iSlideNumber As Integer = findSlideNumber("スケジュール")
            If iSlideNumber > 0 Then
                Dim presentation As PowerPoint.Presentation = App.ActivePresentation
                Dim slide As PowerPoint.Slide = presentation.Slides(iSlideNumber)
                Dim cntShape As Integer = 0
                For i As Integer = 1 To slide.Shapes.Count
                    Dim wkShape = slide.Shapes.Item(i)
                    Dim strName As String = wkShape.Name
                    ' A shape matches if it is named "Pentagon 3", or "正方形/長方形 " followed by its
                    ' own 1-based position; for example, the fourth shape must be named "正方形/長方形
                    ' 4". Other shapes are ignored.
                    If strName = "Pentagon 3" OrElse strName = "正方形/長方形 " & i.ToString Then
                        vRet.AddResult(wkShape.AutoShapeType = MsoAutoShapeType.msoShapePentagon)

                        '色彩 - シェイプのスタイル設定が「グラデーション - 濃色 2 - アクセント 1」(インデックス 37) であることを確認する
                        vRet.AddResult(wkShape.ShapeStyle = (MsoShapeStyleIndex.msoShapeStylePreset37))

                        cntShape += 1
                    End If
                Next
                vRet.AddResult(cntShape = 5)
            Else
                vRet.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            vRet.AddResult(False)
        End Try
        logger.Info("QE02")


        Return vRet.IsRight()
    End Function
End Class

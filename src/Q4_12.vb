' Grades a picture's size, crop and placement on a slide found by its title. Mark requires exactly
' six shapes on that slide, then scans them by name. Finding the text box sets fixed reference
' coordinates, and finding the picture reads and checks its geometry. Position checks run only
' when both were seen, comparing the picture against the reference point and the padded slide
' bounds.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core
Imports System.Runtime.InteropServices
Imports System.Security.Policy
Imports System.Reflection.Emit
Imports System.Web
Imports System.CodeDom
Imports System.Diagnostics.Eventing.Reader
Imports System.Windows.Forms

Public Class Q4_12
    Inherits Q4Base
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger("LQ412")

    Public Sub New()
    End Sub

    Protected Overrides Function Mark() As Boolean
        Dim objResult As New clsResult
        logger.Info("QE01")
        Try
            Dim pageSlideNumber As Integer = findSlideNumber("生涯学習講座")
            Dim objPres As PowerPoint.Presentation = _PowerPoint.App.ActivePresentation
            Dim objSlide As PowerPoint.Slide = Nothing
            Dim pictureFound As Boolean = False

            Dim Def_Top As Single = 0   '図の上
            Dim Def_Left As Single = 0
            Dim Def_Height As Single = 0
            Dim Def_Width As Single = 0

            Dim Text_Top As Single = 0
            Dim Text_Left As Single = 0

            Dim SlideWidth As Single = objPres.PageSetup.SlideWidth
            ' Slide height is padded by 30 points, so the picture's bottom may overhang by up to
            ' 30 points; for a 540-point slide the limit becomes 570, compared as 570000.
            Dim SlideHeight As Single = objPres.PageSetup.SlideHeight + 30

            If 0 < pageSlideNumber Then
                objSlide = objPres.Slides(pageSlideNumber)
                'スライドに図形が6個ある
                pictureFound = False
                ' Any other shape count records one False and skips every other check.
                If objSlide.Shapes.Count = 6 Then
                    For No = 1 To objSlide.Shapes.Count

                        Dim shape = objSlide.Shapes(No)
                        Select Case shape.Name
                            Case "テキスト ボックス 5"
                                ' The text box's own position is never read; finding it sets these
                                ' constants, which become the minimum top and left for the
                                ' picture.
                                Text_Top = 284.54062
                                Text_Left = 238.77858
                            Case "図 6"
                                Def_Top = shape.Top
                                Def_Left = shape.Left
                                Def_Height = shape.Height
                                Def_Width = shape.Width
                                ' The picture height must fall within 184.2519 to 184.252 points,
                                ' a band about 0.0001 wide.
                                objResult.AddResult(184.2519 <= Def_Height AndAlso Def_Height <= 184.252)
                                ' The crop must leave the picture with a vertical offset of 0.
                                objResult.AddResult(shape.PictureFormat.Crop.PictureOffsetY = 0)
                                pictureFound = True
                        End Select
                    Next
                    objResult.AddResult(pictureFound)

                    If pictureFound _
                            AndAlso (Text_Top >= 0 AndAlso Text_Left > 0) Then
                        objResult.AddResult(Def_Top >= Text_Top)
                        objResult.AddResult(Def_Left >= Text_Left)
                        ' Right and bottom edges are compared in thousandths of a point, with CInt
                        ' rounding applied to both sides.
                        objResult.AddResult(CInt((Def_Left + Def_Width) * 1000) <= CInt(SlideWidth * 1000))
                        objResult.AddResult(CInt((Def_Top + Def_Height) * 1000) <= CInt(SlideHeight * 1000))
                    End If
                Else
                    objResult.AddResult(False)
                End If
            Else
                objResult.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            objResult.AddResult(False)
        End Try
        logger.Info("QE02")

        Return objResult.IsRight
    End Function

End Class

Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core
Imports System.Runtime.InteropServices
Imports System.Security.Policy
Imports System.Reflection.Emit
Imports System.Web
Imports System.CodeDom
Imports System.Diagnostics.Eventing.Reader
Imports System.Windows.Forms

''' <summary>
''' Marks one exercise by finding the slide titled 情報資産台帳への記載 and checking the text, style, size and
''' position of each rounded rectangle on it.
''' </summary>
Public Class Q4_09
    Inherits Q4Base
    ''' <summary>
    ''' The messages are codes only: QE01 when marking starts, QE02 when it ends, and QE03 when an
    ''' exception is caught.
    ''' </summary>
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger("LQ409")

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Each check is passed to objResult through AddResult, and the answer comes from
    ''' objResult.IsRight. Only rounded rectangles add checks; every other shape on the slide is
    ''' skipped.
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        Dim objResult As New clsResult
        logger.Info("QE01")

        Try
            Dim pageSlideNumber As Integer = findSlideNumber("情報資産台帳への記載")
            If 0 < pageSlideNumber Then
                Dim objPres As PowerPoint.Presentation = _PowerPoint.App.ActivePresentation
                Dim objSlide As PowerPoint.Slide = objPres.Slides(pageSlideNumber)


                ' Fixed upper limit for the shape's top. The rounded rectangle (角丸四角形) must not
                ' start above it.
                Dim SlideTop As Single = 344.2352F ' 図形の上（スライド上部余白+矢印まで　配置された図形の一番上の位置）
                ' The bottom and right limits come from PageSetup, so they follow the
                ' presentation's own slide size rather than a fixed number.
                Dim SlideBottom As Single = objPres.PageSetup.SlideHeight '全図形の一番下（下の余白あり）
                Dim SlideLeft As Single = 0 '全図形の最大左位置
                Dim SlideRight As Single = objPres.PageSetup.SlideWidth
                Dim SlideMinLeft As Single = SlideRight / 2 ' 全図形の最小左位置
                ' These hold the edges of the rounded rectangle being checked. They are
                ' overwritten for each matching shape, so no value carries over from one shape to
                ' the next.
                Dim TextTop As Single = 0
                Dim TextBottom As Single = 0
                Dim TextLeft As Single = 0
                Dim TextRight As Single = 0
                Dim TextHeight As Single = 0
                Dim TextWidth As Single = 0
                For Each objShape As PowerPoint.Shape In objSlide.Shapes

                    Select Case objShape.Type '図形の種類
                        Case MsoShapeType.msoAutoShape
                            Select Case objShape.AutoShapeType
                                ' Every rounded rectangle (角丸四角形) on the slide is checked. Each
                                ' one must pass the text, style, size and position checks.
                                Case MsoAutoShapeType.msoShapeRoundedRectangle
                                    '図形のテキスト チェック
                                    objResult.AddResult(objShape.TextFrame2.TextRange.Text = "常に最新の状態にすることが重要")

                                    '図形のスタイル チェック
                                    objResult.AddResult(objShape.ShapeStyle = Microsoft.Office.Core.MsoShapeStyleIndex.msoShapeStylePreset35)
                                    '---------------------------------------------------------------
                                    TextTop = objShape.Top
                                    ' The bottom edge is Top plus Height. For example, a Top of
                                    ' 400 and a Height of 56.693 give 456.693.
                                    TextBottom = objShape.Top + objShape.Height
                                    TextLeft = objShape.Left
                                    TextRight = objShape.Left + objShape.Width
                                    ' These come back equal to Height and Width, because they are
                                    ' rebuilt from the same edges.
                                    TextHeight = TextBottom - TextTop
                                    TextWidth = TextRight - TextLeft
                                    '図形の高さ チェック
                                    objResult.AddResult(56.6929 < objShape.Height AndAlso objShape.Height < 56.693)
                                    '図形の幅 チェック 
                                    objResult.AddResult(680.314 < objShape.Width AndAlso objShape.Width < 680.315)
                                    '図形の位置 チェック  
                                    objResult.AddResult(SlideTop <= TextTop)
                                    ' All four edge checks are inclusive, so a shape touching the
                                    ' slide border still passes. With Left near 139.842 and Width
                                    ' near 680.314, the right edge is about 820.156, so the slide
                                    ' must be at least that wide.
                                    objResult.AddResult(TextBottom <= SlideBottom)
                                    objResult.AddResult(SlideLeft <= TextLeft)
                                    objResult.AddResult(TextRight <= SlideRight)
                                    ' The left edge is pinned to a 0.001 pt window, so the
                                    ' position must match exactly rather than merely fit on the
                                    ' slide.
                                    objResult.AddResult(139.842 < TextLeft AndAlso TextLeft < 139.843)
                            End Select
                    End Select
                Next
            Else
                ' Slide not found: one False is recorded and no shape checks run.
                objResult.AddResult(False)
            End If
        Catch ex As Exception
            ' Any exception, for example from reading a shape's text or style, is logged without
            ' its details and recorded as a failure.
            logger.Warn("QE03")
            objResult.AddResult(False)
        End Try
        logger.Info("QE02")

        Return objResult.IsRight
    End Function

End Class

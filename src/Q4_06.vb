' Prepares, grades and cleans up a task that places a video on a slide of the active PowerPoint
' presentation. BeforeProject switches the window to normal view and copies tea.mp4 from resource
' folder 4 into the study folder on the desktop, overwriting any earlier copy. AfterProject
' deletes that copy, so the two calls are meant to bracket one task run. Mark finds the slide by
' its title, measures the media shape named tea against a named content placeholder and the slide
' bounds, and adds each check to a clsResult whose IsRight it returns.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core
Imports System.IO

Public Class Q4_06
    Inherits Q4Base

    Dim logger As log4net.ILog = log4net.LogManager.GetLogger("LQ406")

    Public Sub New()
    End Sub

    Public Overrides Sub BeforeProject(isTask As Boolean)
        If isTask Then
            _PowerPoint.App.ActiveWindow.ViewType = PowerPoint.PpViewType.ppViewNormal
            Dim studyPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            Dim Resources As String = clsMosBase.GetResourcesFolderPath(4)
            System.IO.File.Copy(Path.Combine(Resources, "tea.mp4"), Path.Combine(studyPath, "tea.mp4"), True)
        End If
    End Sub
    Public Overrides Sub AfterProject(isTask As Boolean)
        If isTask Then
            Dim studyPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            System.IO.File.Delete(Path.Combine(studyPath, "tea.mp4"))
        End If
    End Sub

    ''' <summary>
    ''' Any exception inside the Try, including one from a COM call, adds a False result instead of
    ''' propagating, so Mark always returns a verdict rather than throwing.
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        logger.Info("QE01")

        Try
            Dim pageSlideNumber As Integer = findSlideNumber("中国茶の入れ方のポイント")
            ' The value from findSlideNumber is used directly as a slide index, so only a positive
            ' value goes on; zero or less records a single False.
            If 0 < pageSlideNumber Then
                Dim objPres As PowerPoint.Presentation = _PowerPoint.App.ActivePresentation
                Dim objSlide As PowerPoint.Slide = objPres.Slides(pageSlideNumber)
                'このスライドの3番目の図形
                Dim Def As PowerPoint.Shape = objSlide.Shapes(3)
                Dim DefFlg As Boolean = False

                Dim count As Integer = 0

                Dim SlideTop As Single = 0
                Dim placeholderRight As Single = 0
                Dim SlideHeight As Single = objPres.PageSetup.SlideHeight
                Dim SlideWidth As Single = objPres.PageSetup.SlideWidth
                Dim videoTop As Single = 0
                Dim TextBottom As Single = Def.Top + Def.Height
                Dim videoLeft As Single = 0
                Dim videoHeight As Single = 0
                Dim videoWidth As Single = 0

                For Each objShape As PowerPoint.Shape In objSlide.Shapes
                    ' count gains one for each shape with exactly this name and one for each media
                    ' shape named tea, so the position checks below run only when the total is
                    ' exactly 2.
                    If objShape.Name = "コンテンツ プレースホルダー 2" Then
                        placeholderRight = objShape.Left + objShape.Width
                        count += 1
                    End If
                    '動画 "tea" のチェック
                    Select Case objShape.Type
                        Case MsoShapeType.msoMedia
                            If objShape.Name = "tea" Then
                                videoTop = objShape.Top
                                videoLeft = objShape.Left
                                videoHeight = objShape.Height
                                videoWidth = objShape.Width
                                ' Height is compared in thousandths of a point after CInt
                                ' rounding: 170.1 points gives 170100, inside 170078 to 170200,
                                ' while 170.0 gives 170000 and fails.
                                result.AddResult((CInt(videoHeight * 1000) >= 170078 AndAlso CInt(videoHeight * 1000) <= 170200))
                                count += 1
                            End If
                    End Select
                Next

                If count = 2 Then
                    ' The video must start at or right of the placeholder's right edge and lie
                    ' below the slide top, since SlideTop stays 0; its right and bottom edges must
                    ' also stay within the slide size, compared in thousandths.
                    result.AddResult(placeholderRight <= videoLeft)
                    result.AddResult(SlideTop < videoTop)
                    result.AddResult(CInt((videoLeft + videoWidth) * 1000) <= SlideWidth * 1000)
                    result.AddResult(CInt((videoTop + videoHeight) * 1000) <= SlideHeight * 1000)
                    result.AddResult(260.948883 <= TextBottom)
                    DefFlg = True
                End If
                ' DefFlg stays False whenever count is not 2, so a missing or duplicated shape
                ' still fails here even though the checks above were skipped.
                result.AddResult(DefFlg)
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

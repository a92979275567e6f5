' Prepares, cleans up after and scores one PowerPoint task. BeforeProject clears a slide-library
' registry value, switches the active window to normal view and copies a resource presentation
' into the study folder on the desktop. AfterProject clears the same value, hides the Reuse Slides
' command bar and deletes the copied file. Mark walks the active presentation's slides in order,
' checking each title text and, on slides 7 to 9, the title font name and size, then returns
' gret.IsRight.
Imports System.IO
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint

Public Class Q1_02
    Inherits Q1Base
    ''' <summary>
    ''' Per-question logger; Mark writes QE01 on entry, QE03 in its Catch and QE02 before returning.
    ''' </summary>
    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ102")

    Public Overrides Sub BeforeProject(isTask As Boolean)
        If isTask Then
            ' Both BeforeProject and AfterProject delete the "Item 1" value, so each task run
            ' starts and ends without it. Registry, view and file work only happen when isTask is
            ' True.
            clsCommon.DeleteRegValue(clsMos.OfficeSlideLibraryKey, "Item 1")

            App.ActiveWindow.ViewType = PpViewType.ppViewNormal

            Dim sStudyFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory),
                                          clsMos._StudyDocumentsFolderName,
                                          clsMos._StudyFolderName)
            ' Overwrite is True, so a copy left in the study folder by an earlier run is replaced
            ' instead of making File.Copy throw.
            File.Copy(Path.Combine(clsMosBase.GetResourcesFolderPath(1), "製菓コース.pptx"), Path.Combine(sStudyFolder, "製菓コース.pptx"), True)
        End If
    End Sub

    Public Overrides Sub AfterProject(isTask As Boolean)
        If isTask Then
            clsCommon.DeleteRegValue(clsMos.OfficeSlideLibraryKey, "Item 1")
            ' The command bar is looked up by its name, Reuse Slides, and hidden.
            App.CommandBars("Reuse Slides").Visible = False

            Dim sStudyFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory),
                                          clsMos._StudyDocumentsFolderName,
                                          clsMos._StudyFolderName)
            ' File.Delete does not throw when the file is already gone, so cleanup still completes
            ' if the user removed it, as long as the folder exists.
            File.Delete(Path.Combine(sStudyFolder, "製菓コース.pptx"))
        End If
    End Sub
    Protected Overrides Function Mark() As Boolean

        Dim gret As New clsResult
        logger.Info("QE01")
        Try
            Dim ppp = App.ActivePresentation
            Dim nCnt As Integer = 0
            ' 11枚 あるか？
            If ppp.Slides.Count = 11 Then
                Dim sld As Slide
                For Each sld In ppp.Slides
                    Dim nSlideNo As Integer
                    nSlideNo = sld.SlideNumber
                    ' Each slide is matched by SlideNumber, and Shapes(1) is taken as its title. A
                    ' slide with no shapes makes Shapes(1) throw, and the Catch scores that as
                    ' False.
                    Select Case nSlideNo
                        Case 1
                            gret.AddResult(sld.Shapes(1).TextFrame2.TextRange.Text = "FOMクッキングスクール")
                        Case 2
                            gret.AddResult(sld.Shapes(1).TextFrame2.TextRange.Text = "スクールの特長")
                        Case 3
                            gret.AddResult(sld.Shapes(1).TextFrame2.TextRange.Text = "コースのご案内")
                        Case 4
                            gret.AddResult(sld.Shapes(1).TextFrame2.TextRange.Text = "料理コース")
                        Case 5
                            gret.AddResult(sld.Shapes(1).TextFrame2.TextRange.Text = "日本料理コース")
                        Case 6
                            gret.AddResult(sld.Shapes(1).TextFrame2.TextRange.Text = "中華料理コース")
                        Case 7
                            gret.AddResult(sld.Shapes(1).TextFrame2.TextRange.Text = "製菓コース")
                            ' Slide 7 must be Calibri at 72 pt, while slides 8 and 9 below must be
                            ' Calibri at 44 pt. Sizes are compared exactly.
                            gret.AddResult((sld.Shapes(1).TextFrame2.TextRange.Font.Name = "Calibri"))
                            gret.AddResult((sld.Shapes(1).TextFrame2.TextRange.Font.Size = 72.0))
                        Case 8
                            gret.AddResult(sld.Shapes(1).TextFrame2.TextRange.Text = "和菓子コース")
                            gret.AddResult((sld.Shapes(1).TextFrame2.TextRange.Font.Name = "Calibri"))
                            gret.AddResult((sld.Shapes(1).TextFrame2.TextRange.Font.Size = 44.0))
                        Case 9
                            gret.AddResult(sld.Shapes(1).TextFrame2.TextRange.Text = "洋菓子コース")
                            gret.AddResult((sld.Shapes(1).TextFrame2.TextRange.Font.Name = "Calibri"))
                            gret.AddResult((sld.Shapes(1).TextFrame2.TextRange.Font.Size = 44.0))
                        Case 10
                            gret.AddResult(sld.Shapes(1).TextFrame2.TextRange.Text = "受講料")
                        Case 11
                            ' Slide 11 is checked by shape name rather than by position. If no
                            ' shape is named Title 1, this slide adds no result.
                            For Each shp As Shape In sld.Shapes
                                If shp.Name = "Title 1" Then
                                    gret.AddResult(shp.TextFrame2.TextRange.Text = "お問い合わせ")
                                End If
                            Next
                    End Select
                    ' Stops at the first slide after which gret.IsRight is False, so nCnt is not
                    ' incremented for the failing slide.
                    If Not gret.IsRight Then
                        Exit For
                    End If

                    nCnt += 1
                Next
                ' nCnt only reaches 11 when the loop passed every slide without an early exit. For
                ' example, a wrong title on slide 4 exits with nCnt = 3, and this line adds False.
                gret.AddResult(nCnt = 11)
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            gret.AddResult(False)
        End Try

        logger.Info("QE02")
        Return gret.IsRight
    End Function

End Class

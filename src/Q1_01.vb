' Sets up and grades one PowerPoint practice question. When the run is not a task, BeforeProject
' clears the "Item 1" value under the slide-library registry key and copies 製菓コース.pptx from the
' exam 1 resources folder into the desktop study folder. AfterProject then clears that value
' again, hides the Reuse Slides bar and deletes the copy. Mark finds the slide titled スクールの特長 in
' the active presentation and records checks on its SmartArt placeholders in a clsResult.
Imports System.IO
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop


Public Class Q1_01
    Inherits Q1Base

    Dim logger As log4net.ILog = log4net.LogManager.GetLogger("LQ101")

    Public Overrides Sub BeforeProject(ByVal isTask As Boolean)

        _PowerPoint.App.ActiveWindow.ViewType = Microsoft.Office.Interop.PowerPoint.PpViewType.ppViewNormal

        If isTask = False Then
            Dim _targetFolder As String
            Dim _backupFolder As String
            Dim ppt As Microsoft.Office.Interop.PowerPoint.Presentation
            _targetFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            _backupFolder = Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")

            ppt = _PowerPoint.App.ActivePresentation

            clsCommon.DeleteRegValue(clsMos.OfficeSlideLibraryKey, "Item 1")

            '製菓コースのファイルをコピーする
            Dim srcFile = Path.Combine(clsMosBase.GetResourcesFolderPath(1), "製菓コース.pptx")
            Dim dstFile = Path.Combine(_targetFolder, "製菓コース.pptx")

            ' A missing resource file is skipped silently, and an existing copy in the study
            ' folder is overwritten.
            If File.Exists(srcFile) = True Then
                File.Copy(srcFile, dstFile, True)
            End If

        End If

    End Sub

    Public Overrides Sub AfterProject(ByVal isTask As Boolean)


        If isTask = False Then '課題でない場合

            clsCommon.DeleteRegValue(clsMos.OfficeSlideLibraryKey, "Item 1")
            _PowerPoint.App.CommandBars.Item("Reuse Slides").Visible = False
            ' File.Delete does nothing when the file is absent, so this also runs cleanly when the
            ' copy was skipped.
            File.Delete(Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName), "製菓コース.pptx"))

        End If

    End Sub
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult()
        logger.Info("QE01")
        Try
            Dim slideNo As Integer = findSlideNumber("スクールの特長")
            Dim myPresentation As Microsoft.Office.Interop.PowerPoint.Presentation = _PowerPoint.App.ActivePresentation
            Dim isExist As Boolean = False

            ' A slide number of zero or less is treated as not found, which leaves isExist False
            ' and fails the final check.
            If slideNo > 0 Then
                With myPresentation.Slides(slideNo)
                    For Each oShape As PowerPoint.Shape In .Shapes
                        If oShape.Type = MsoShapeType.msoPlaceholder Then
                            If oShape.HasSmartArt = MsoTriState.msoTrue Then
                                ' Each SmartArt placeholder adds its own layout check, so a slide
                                ' with two of them records two results.
                                result.AddResult(oShape.SmartArt.Layout.Name = "線区切りリスト")
                                isExist = True
                            End If
                        End If
                    Next

                End With
            End If
            ' Without this check, a slide lacking any SmartArt placeholder would record no failing
            ' result at all.
            result.AddResult(isExist)

        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try

        logger.Info("QE02")

        Return result.IsRight

    End Function

End Class

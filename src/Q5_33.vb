' Sets up and grades a trimmed video. Before the task, it copies torikeshi.mp4 from resource set 5
' into the study folder on the desktop, and after the task it deletes that copy. Mark checks that
' the media shape named torikeshi on the slide found by findSlideNumber is trimmed to start at 0
' and end at 9000.
Imports log4net
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop

Public Class Q5_33
    Inherits Q5Base
    Private logger As ILog = LogManager.GetLogger("LQ533")

    Public Overrides Sub BeforeProject(ByVal isTask As Boolean)
        If isTask Then
            _PowerPoint.App.ActiveWindow.ViewType = PowerPoint.PpViewType.ppViewNormal
            Dim destFolder As String = System.IO.Path.Combine(Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            Dim resourcesFolder As String = clsMosBase.GetResourcesFolderPath(5)
            Dim copyFile As String = System.IO.Path.Combine(destFolder, "torikeshi.mp4")
            ' Overwrite is on, so a copy left from an earlier run does not throw; a missing
            ' destination folder still throws, and nothing here catches it.
            System.IO.File.Copy(System.IO.Path.Combine(resourcesFolder, "torikeshi.mp4"), copyFile, True)
        End If
    End Sub

    Public Overrides Sub AfterProject(isTask As Boolean)
        If isTask Then
            System.IO.File.Delete(System.IO.Path.Combine(System.IO.Path.Combine(Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName), "torikeshi.mp4"))
        End If
    End Sub

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult()
        logger.Info("QE01")
        Try
            Dim slideNumber As Integer = findSlideNumber("③申請取消")
            If slideNumber > 0 Then
                Dim objSlide As PowerPoint.Slide = _PowerPoint.App.ActivePresentation.Slides(slideNumber)
                Dim foundVideoFile As Boolean = False
                For Each oShape As PowerPoint.Shape In objSlide.Shapes
                    ' Only a media shape with exactly this name counts; any other media on the
                    ' slide is skipped.
                    If oShape.Type <> MsoShapeType.msoMedia OrElse oShape.Name <> "torikeshi" Then
                        Continue For
                    End If
                    result.AddResult(oShape.MediaFormat.StartPoint = 0)
                    ' MediaFormat trim points are in milliseconds, so the clip must end at 9
                    ' seconds.
                    result.AddResult(oShape.MediaFormat.EndPoint = 9000)
                    foundVideoFile = True
                    ' The loop stops at the first match, so a second shape with the same name is
                    ' never checked.
                    Exit For
                Next
                result.AddResult(foundVideoFile)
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

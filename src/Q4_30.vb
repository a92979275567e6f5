' Sets up, tears down and marks a hyperlink task. BeforeProject copies the linked presentation
' from the resources folder into the study folder on the desktop, and AfterProject deletes that
' copy. Mark requires the titled slide to carry exactly one hyperlink that shows the expected text
' and points at that file.
Imports System.IO
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint

Public Class Q4_30
    Inherits Q4Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ430")

    Public Overrides Sub BeforeProject(isTask As Boolean)
        If isTask Then
            Dim tgtPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            Dim resPath As String = clsMosBase.GetResourcesFolderPath(4)
            Dim file As String = Path.Combine(tgtPath, "春夏秋冬の句.pptx")
            ' Passing True lets the copy replace a file already at the target instead of throwing.
            System.IO.File.Copy(Path.Combine(resPath, "春夏秋冬の句.pptx"), file, True)

            _PowerPoint.App.ActiveWindow.ViewType = PpViewType.ppViewNormal
        End If
    End Sub

    Public Overrides Sub AfterProject(isTask As Boolean)
        Dim tgtPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
        Dim file As String = Path.Combine(tgtPath, "春夏秋冬の句.pptx")
        ' The copy is deleted whether or not isTask is set, while the command bar is only hidden
        ' for a task.
        System.IO.File.Delete(file)

        If isTask Then
            _PowerPoint.App.CommandBars("Custom Animation").Visible = False
        End If
    End Sub

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        logger.Info("QE01")
        Try
            Dim i As Integer = findSlideNumber("フォト川柳とは")
            If i > 0 Then
                Dim slide As Slide = _PowerPoint.App.ActivePresentation.Slides(i)
                ' Zero or several hyperlinks return False at once; this return and the one after
                ' the With block skip the QE02 log line.
                If slide.Hyperlinks.Count <> 1 Then
                    Return False
                End If
                With slide.Hyperlinks(1)
                    result.AddResult(.TextToDisplay = "作品例")
                    ' EndsWith accepts both a full path and a bare file name as the address.
                    result.AddResult(.Address.EndsWith("春夏秋冬の句.pptx"))
                End With
                Return result.IsRight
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

' Prepares and cleans up files for an exercise and grades it. BeforeProject switches to Normal
' view and copies "music.mp3", plus a .docx when isTask is False, from the resources folder into
' the study folder on the desktop. AfterProject deletes the same files using the same isTask rule.
' Mark checks that the media shape named "music" on the slide with the given title has its advance
' mode set to ppAdvanceOnTime.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports System.IO

Public Class Q1_30
    Inherits Q1Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ130")

    Public Overrides Sub BeforeProject(isTask As Boolean)
        ' The window is put into Normal view before the exercise begins.
        _PowerPoint.App.ActiveWindow.ViewType = PowerPoint.PpViewType.ppViewNormal
        ' This path is the desktop joined with two folder names from clsMos. AfterProject rebuilds
        ' the same path, so both must stay in step.
        Dim destPath As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
        Dim resourcePath = clsMosBase.GetResourcesFolderPath(1)
        Dim sourceFile = IO.Path.Combine(resourcePath, "music.mp3")
        Dim destFile = IO.Path.Combine(destPath, "music.mp3")
        ' Overwrite is True, so a copy left from an earlier run is replaced instead of making Copy
        ' throw.
        File.Copy(sourceFile, destFile, True)

        ' The .docx is copied only when isTask is False, and AfterProject removes it under the
        ' same condition.
        If Not isTask Then
            sourceFile = IO.Path.Combine(resourcePath, "レッスン詳細.docx")
            destFile = IO.Path.Combine(destPath, "レッスン詳細.docx")
            File.Copy(sourceFile, destFile, True)
        End If

    End Sub


    Public Overrides Sub AfterProject(isTask As Boolean)
        Dim destPath As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
        ' File.Delete does not throw when the file is absent, though it does throw if the folder
        ' itself is missing.
        File.Delete(IO.Path.Combine(destPath, "music.mp3"))
        If Not isTask Then
            Dim destFile = IO.Path.Combine(destPath, "レッスン詳細.docx")
            ' The .docx is deleted only after an existence check.
            If File.Exists(destFile) Then
                File.Delete(destFile)
            End If
        End If

    End Sub

    Protected Overrides Function Mark() As Boolean
        Dim ret As New clsResult()

        logger.Info("QE01")
        Try
            Dim activePptPresentation = _PowerPoint.App.ActivePresentation
            Dim slideNumber As Integer = findSlideNumber("クリスマスリースを作ろう")
            Dim flg As Boolean = False
            If slideNumber > 0 Then
                Dim slide As PowerPoint.Slide = activePptPresentation.Slides(slideNumber)
                For Each shape As PowerPoint.Shape In slide.Shapes
                    If shape.Type = MsoShapeType.msoMedia Then
                        If shape.Name = "music" Then
                            ' One result is added per media shape named "music".
                            ret.AddResult(shape.AnimationSettings.AdvanceMode = PowerPoint.PpAdvanceMode.ppAdvanceOnTime)
                            flg = True
                        End If
                    End If
                Next
                ' flg adds False when no media shape named "music" was found, so the check cannot
                ' pass without one.
                ret.AddResult(flg)
            Else
                ret.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            ret.AddResult(False)
        End Try
        logger.Info("QE02")
        Return ret.IsRight
    End Function

End Class

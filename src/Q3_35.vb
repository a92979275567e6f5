' Copies a Word document into the study folder for the task and deletes it afterwards. Mark checks
' that three slides titled 医療費控除の対象① to ③ sit at positions 6, 7 and 8.
Imports System.IO
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint

Public Class Q3_35
    Inherits Q3Base
    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ335")

    ''' <summary>
    ''' Unlike Q2_01, this runs only when isTask is True. The source comes from resources folder 3,
    ''' and File.Copy overwrites any copy left from an earlier run.
    ''' </summary>
    Public Overrides Sub BeforeProject(isTask As Boolean)
        If isTask Then
            _PowerPoint.App.ActiveWindow.ViewType = PpViewType.ppViewNormal

            'コメント非表示
            _PowerPoint.App.CommandBars.Item("Comments").Visible = False

            'カスタムアニメーションを閉じる
            _PowerPoint.App.CommandBars.Item("Custom Animation").Visible = False

            Dim pptFolderName = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            Dim resourcesFolderName = clsMosBase.GetResourcesFolderPath(3)
            Dim destFilePath As String = Path.Combine(pptFolderName, "医療費控除の対象.docx")
            System.IO.File.Copy(Path.Combine(resourcesFolderName, "医療費控除の対象.docx"), destFilePath, True)    '資料コピー
        End If
    End Sub

    Public Overrides Sub AfterProject(isTask As Boolean)
        If isTask Then
            '資料ファイルを削除
            Dim pptFolderName As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            Dim filePath As String = Path.Combine(pptFolderName, "医療費控除の対象.docx")
            If File.Exists(filePath) Then
                File.Delete(filePath)
            End If
        End If
    End Sub
    Protected Overrides Function Mark() As Boolean
        Dim ret As New clsResult
        logger.Info("QE01")

        Try
            ' AndAlso stops at the first title not found at its expected index. With all three at
            ' 6 to 8, a total of exactly 8 slides means they are the last three slides of the
            ' presentation.
            If findSlideNumber("医療費控除の対象①") = 6 AndAlso findSlideNumber("医療費控除の対象②") = 7 AndAlso findSlideNumber("医療費控除の対象③") = 8 Then
                Dim presen As PowerPoint.Presentation = _PowerPoint.App.ActivePresentation
                ret.AddResult(presen.Slides.Count = 8)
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

' Grades the notes and handouts page setup: notes orientation must be landscape, and on the
' handout master the header placeholder must hold the expected company text, the date must not
' contain it, the footer must be empty and the slide-number placeholder must keep its field token.
Imports Microsoft.Office.Interop

Public Class Q3_11
    Inherits Q3Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ311")

    '----------------------------------------------------------------------
    ' [機能] スライドオブジェクトなどの得点を採点する関数
    ' [引数] なし
    ' [戻値] True:正解 False:不正解
    ' [備考]
    '----------------------------------------------------------------------
    Protected Overrides Function Mark() As Boolean
        Dim ret As New clsResult

        logger.Info("QE01")
        Try

            Dim pres As PowerPoint.Presentation = _PowerPoint.App.ActivePresentation
            ret.AddResult(pres.PageSetup.NotesOrientation = Microsoft.Office.Core.MsoOrientation.msoOrientationHorizontal)

            ' Without a handout master only the orientation check is recorded.
            If pres.HasHandoutMaster = True Then

                For Each shape As PowerPoint.Shape In pres.HandoutMaster.Shapes

                    ' Placeholders are matched by their default English names, so a renamed
                    ' placeholder is skipped rather than failed.
                    If shape.Name = "Header Placeholder 1" Then

                        ret.AddResult(shape.TextFrame2.TextRange.Text = "富士山電器株式会社")

                    ElseIf shape.Name = "Date Placeholder 2" Then

                        ' The date passes with any text that does not include the header string,
                        ' including empty text.
                        ret.AddResult(Not shape.TextFrame2.TextRange.Text.Contains("富士山電器株式会社"))

                    ElseIf shape.Name = "Footer Placeholder 3" Then

                        ret.AddResult(shape.TextFrame2.TextRange.Text = "")

                    ElseIf shape.Name = "Slide Number Placeholder 4" Then

                        ret.AddResult(shape.TextFrame2.TextRange.Text = "‹#›")

                    End If

                Next
            End If

            ' 上記まででエラーがあってはならない 
            If ret.IsRight = False Then
                Return False
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            ret.AddResult(False)
        End Try
        logger.Info("QE02")

        '結果を返す
        Return ret.IsRight

    End Function

End Class

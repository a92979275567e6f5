Imports log4net
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint
Public Class Q5_29
    Inherits Q5Base
    Dim logger As iLog = log4net.LogManager.GetLogger("LQ529")


    Protected Overrides Function Mark() As Boolean
        Dim vRet As New clsResult()
        logger.Info("QE01")
        Try
            Dim presentation As PowerPoint.Presentation = App.ActivePresentation
            Dim cnt1 As Integer
            Dim cnt2 As Integer
            ' cnt1 counts slides with no comments and cnt2 counts slides with empty notes text.
            cnt1 = 0
            cnt2 = 0
            '個人情報を削除する
            vRet.AddResult(presentation.RemovePersonalInformation = MsoTriState.msoTrue)
            'ドキュメントのプロパティをすべて削除する
            vRet.AddResult(clsPowerPointQuest.GetDocumentPropertyValue(presentation.BuiltInDocumentProperties, "title") = "")
            ' Document property removal is judged only by the title property being empty.
            For i As Integer = 1 To presentation.Slides.Count
                ' The notes text is read from the second placeholder of each slide's notes page.
                Dim slide As PowerPoint.Slide = presentation.Slides(i)
                'コメントを削除する
                If slide.Comments.Count = 0 Then cnt1 += 1
                'スピーカーノートのテキストを確認する
                If slide.NotesPage.Shapes.Placeholders(2).TextFrame.TextRange.Text = "" Then cnt2 += 1
            Next
            ' Every slide must be free of comments; with five slides and one commented, cnt1 is 4
            ' and the check fails.
            vRet.AddResult(cnt1 = presentation.Slides.Count)
            ' Passes only when at least one slide still has notes text. It does not require every
            ' slide's notes to be empty.
            vRet.AddResult(cnt2 <> presentation.Slides.Count)
        Catch ex As Exception
            ' An error while reading properties, comments or notes placeholders is recorded as a
            ' failure.
            logger.Warn("QE03")
            vRet.AddResult(False)
        End Try
        logger.Info("QE02")


        ' With zero slides, cnt2 equals the count of 0, so the notes check fails.
        Return vRet.IsRight()
    End Function


End Class

' Marks slide order: each of seven titles must be found on the slide whose number matches its
' place in the array.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint

Public Class Q4_34
    Inherits Q4Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ434")

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult

        logger.Info("QE01")
        Try
            ' vbVerticalTab is the vertical tab that PowerPoint stores for a line break inside a
            ' paragraph.
            Dim titles() As String = {"グループ概要", "事業紹介", "グループコンセプト", "グループ会社一覧" & vbVerticalTab & "-Food-", "レストラン", "カフェ", "ケータリング"}
            For i As Integer = 1 To 7
                ' If the second title sits on slide 3, findSlideNumber returns 3 rather than 2,
                ' and that check fails while the others are still judged.
                result.AddResult(findSlideNumber(titles(i - 1)) = i)
            Next
        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try
        logger.Info("QE02")

        Return result.IsRight
    End Function


End Class

' Scores slide backgrounds. The slide titled 楓が丘地区防災訓練 must use the 50% pattern fill, and every
' other slide must not. findSlideNumber gives that slide's index, and each slide is then checked
' by position.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint

Public Class Q2_35
    Inherits Q2Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ235")

    Protected Overrides Function Mark() As Boolean

        Dim gret As New clsResult
        logger.Info("QE01")
        Try
            Dim sldNo As Integer = findSlideNumber("楓が丘地区防災訓練")
            ' Without the titled slide the 50% pattern has nowhere to be.
            gret.AddResult(sldNo > 0)
            Dim ppt = App.ActivePresentation
            ' When the title is missing, sldNo is not positive, so no Idx equals it and every
            ' slide is checked for not using the pattern. The entry above has already failed in
            ' that case.
            For Idx As Integer = 1 To ppt.Slides.Count
                Dim s3 As Slide = ppt.Slides(Idx)
                If Idx = sldNo Then
                    gret.AddResult(s3.Background.Fill.Pattern = MsoPatternType.msoPattern50Percent)
                Else
                    ' Not (a = b) acts as a <> b here, so any other pattern on the remaining
                    ' slides passes.
                    gret.AddResult(Not s3.Background.Fill.Pattern = MsoPatternType.msoPattern50Percent)
                End If
            Next
        Catch ex As Exception

            logger.Warn("QE03")
            gret.AddResult(False)
        End Try

        logger.Info("QE02")
        Return gret.IsRight
    End Function

End Class

' Grades the section layout of the active presentation. Each slide's section index is checked
' against its position, with four slides found by title expected in section 3. Then the section
' count and the four section names are checked. Every check goes into one clsResult whose IsRight
' is returned, and any exception records a failure instead of propagating.
Imports Microsoft.Office.Interop

Public Class Q3_13 : Inherits Q3Base
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger("LQ313")

    ''' <summary>
    ''' Markingを実施する ★必須
    ''' </summary>
    ''' <returns>正誤判定</returns>
    Protected Overrides Function Mark() As Boolean
        Dim r As New clsResult
        logger.Info("QE01")

        Try
            Dim pt As PowerPoint.Presentation = _PowerPoint.App.ActivePresentation
            Dim r1 As Boolean = False

            Dim ind1 As Integer = Me.findSlideNumber("子供の英語教育調査の実施")
            Dim indResult1 As Integer = Me.findSlideNumber("調査結果①")
            Dim indResult2 As Integer = Me.findSlideNumber("調査結果②")
            Dim indResult3 As Integer = Me.findSlideNumber("調査結果③")

            ' Select Case takes the first matching branch, so slides 1 to 6 are held to sections 1
            ' and 2 even if a titled slide sits there. For example, slide 8 titled 調査結果② must be
            ' in section 3, while an untitled slide 7 must be in section 4.
            For i As Integer = 1 To pt.Slides.Count
                Select Case i
                    Case 1
                        r.AddResult(pt.Slides(i).sectionIndex = 1)
                    Case 2 To 6
                        r.AddResult(pt.Slides(i).sectionIndex = 2)
                    Case ind1, indResult1, indResult2, indResult3
                        r.AddResult(pt.Slides(i).sectionIndex = 3)
                    Case Else
                        r.AddResult(pt.Slides(i).sectionIndex = 4)
                End Select
            Next

            ' With any count other than 4, the name checks are skipped and a single False is
            ' added.
            If pt.SectionProperties.Count = 4 Then
                r.AddResult(pt.SectionProperties.Name(1) = "タイトル")
                r.AddResult(pt.SectionProperties.Name(2) = "新規クラス開設案")
                r.AddResult(pt.SectionProperties.Name(3) = "英語教育調査")
                r.AddResult(pt.SectionProperties.Name(4) = "PRについて")
                r1 = True
            End If
            r.AddResult(r1)
        Catch ex As Exception
            logger.Warn("QE03")
            r.AddResult(False)
        End Try

        logger.Info("QE02")
        Return r.IsRight
    End Function

End Class

Imports log4net
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint
Public Class Q5_27
    Inherits Q5Base
    Dim logger As iLog = log4net.LogManager.GetLogger("LQ527")

    Protected Overrides Function Mark() As Boolean
        Dim vRet As New clsResult()
        logger.Info("QE01")
        Try
            Dim presentation As PowerPoint.Presentation = App.ActivePresentation
            ' Slide 1 must be in section 1, slides 2–4 in section 2, and every later slide in
            ' section 3.
            For i As Integer = 1 To presentation.Slides.Count
                ' Expected section index depends only on slide position; a six-slide deck must
                ' read 1, 2, 2, 2, 3, 3.
                Select Case i
                    Case 1
                        ' SectionIndex is 1-based, matching the section order that is checked by
                        ' name below.
                        vRet.AddResult(presentation.Slides.Item(i).sectionIndex = 1)
                    Case 2, 3, 4
                        vRet.AddResult(presentation.Slides.Item(i).sectionIndex = 2)
                    Case Else
                        vRet.AddResult(presentation.Slides.Item(i).sectionIndex = 3)
                End Select
            Next
            ' There must be exactly three sections, and their names are checked in order.
            If presentation.SectionProperties.Count = 3 Then
                'セクションが3 つ存在し、順番に「表紙」「コンセプト」「スケジュールと体制」である事を確認する
                vRet.AddResult(presentation.SectionProperties.Name(1).Equals("表紙"))
                ' The names are compared by exact string equality, so extra spaces or different
                ' width characters fail.
                vRet.AddResult(presentation.SectionProperties.Name(2).Equals("コンセプト"))
                vRet.AddResult(presentation.SectionProperties.Name(3).Equals("スケジュールと体制"))
            Else
                ' A section count other than three adds one failure in place of the three name
                ' checks.
                vRet.AddResult(False)
            End If
        Catch ex As Exception
            ' Failures from reading slides or section properties are turned into a single false
            ' result.
            logger.Warn("QE03")
            vRet.AddResult(False)
        End Try
        logger.Info("QE02")


        Return vRet.IsRight()
    End Function


End Class

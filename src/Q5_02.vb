' Marks the slide titled "コース別開講科目" by checking that its table has 6 columns and 4 rows. The first
' cell of the header row must be empty, followed by the five subjects in the fixed order 国語, 算数,
' 理科, 社会, 英語. A missing slide or any exception counts as a failure.
Imports Microsoft.Office.Interop
Public Class Q5_02
    Inherits Q5Base
    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ502")
    Protected Overrides Function Mark() As Boolean
        Dim retResult As New clsResult
        Dim slideNo As Integer
        Dim mySld As PowerPoint.Slide
        Dim myTable As PowerPoint.Table = Nothing

        logger.Info("QE01")

        Try
            slideNo = findSlideNumber("コース別開講科目")

            If slideNo > 0 Then

                mySld = _PowerPoint.App.ActivePresentation.Slides(slideNo)

                ' Only the first shape that holds a table is checked, because Exit For stops the
                ' loop after it. A slide with no table adds no result here.
                For n As Integer = 1 To mySld.Shapes.Count
                    If mySld.Shapes(n).HasTable Then
                        myTable = mySld.Shapes(n).Table
                        retResult.AddResult(myTable.Columns.Count = 6)
                        retResult.AddResult(myTable.Rows.Count = 4)
                        retResult.AddResult(myTable.Cell(1, 1).Shape.TextFrame.TextRange.Text = "")
                        retResult.AddResult(myTable.Cell(1, 2).Shape.TextFrame.TextRange.Text = "国語")
                        retResult.AddResult(myTable.Cell(1, 3).Shape.TextFrame.TextRange.Text = "算数")
                        retResult.AddResult(myTable.Cell(1, 4).Shape.TextFrame.TextRange.Text = "理科")
                        retResult.AddResult(myTable.Cell(1, 5).Shape.TextFrame.TextRange.Text = "社会")
                        retResult.AddResult(myTable.Cell(1, 6).Shape.TextFrame.TextRange.Text = "英語")
                        Exit For
                    End If
                Next

            Else
                retResult.AddResult(False)
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            retResult.AddResult(False)
        End Try

        logger.Info("QE02")

        Return retResult.IsRight
    End Function

End Class

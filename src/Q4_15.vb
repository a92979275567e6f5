''' <summary>
''' Marks the folded-corner shape on the slide titled 受講生の満足度②. Each folded-corner AutoShape found
''' adds four entries to the clsResult: name prefix, shape Id, exact text and bold font. IsRight
''' gives the verdict, and a missing slide or an exception adds False.
''' </summary>
Public Class Q4_15
    Inherits Q4Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ415")

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        logger.Info("QE01")
        Try
            Dim sindex As Integer = findSlideNumber("受講生の満足度②")
            If sindex > 0 Then
                Dim oSlide = _PowerPoint.App.ActivePresentation.Slides(sindex)
                Dim Name As String = ""
                Dim pos As Integer = 0
                For Each shp As Microsoft.Office.Interop.PowerPoint.Shape In oSlide.Shapes
                    If shp.Type = Microsoft.Office.Core.MsoShapeType.msoAutoShape AndAlso shp.AutoShapeType = Microsoft.Office.Core.MsoAutoShapeType.msoShapeFoldedCorner Then
                        Name = shp.Name
                        pos = Name.IndexOf(" ")
                        ' The name is cut at its first space, so a name such as "四角形: X" keeps
                        ' "四角形:". A name with no space makes IndexOf return -1, so Substring
                        ' throws and the Catch records False.
                        Name = Name.Substring(0, pos)
                        result.AddResult(Name = "四角形:")
                        ' Every folded-corner shape is checked, so a second one with another Id or
                        ' text adds failing entries.
                        result.AddResult(shp.Id = 3)
                        result.AddResult(shp.TextFrame2.TextRange.Text = "すべての講座で高い満足度")
                        result.AddResult(shp.TextFrame2.TextRange.Font.Bold = Microsoft.Office.Core.MsoTriState.msoTrue)
                    End If
                Next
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

Imports UglyToad.PdfPig

''' <summary>
''' Reads a PDF file: whether it exists, its page count and each page's text as a digit string.
''' </summary>
Public Class clsPdfData
    Public IsExists As Boolean = False
    Public Page As Integer = 0
    Private _PageTexts As New List(Of String)

    Public Sub GetPdfData(ByVal filePath As String)
        IsExists = IO.File.Exists(filePath)
        _PageTexts.Clear()
        Page = 0
        If Not IsExists Then
            Return
        End If
        Using document As PdfDocument = PdfDocument.Open(filePath)
            Page = document.NumberOfPages
            For Each pdfPage As Content.Page In document.GetPages()
                _PageTexts.Add(pdfPage.Text)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' The text of a page (0 for the first) as the UTF-8 bytes of its characters, each written
    ''' as three decimal digits; "" for a page that is not there.
    ''' </summary>
    Public Function BinaryString(ByVal pageIndex As Integer) As String
        If pageIndex < 0 OrElse pageIndex >= _PageTexts.Count Then
            Return ""
        End If
        Return String.Concat(Text.Encoding.UTF8.GetBytes(_PageTexts(pageIndex)).Select(Function(b) b.ToString("000")))
    End Function
End Class

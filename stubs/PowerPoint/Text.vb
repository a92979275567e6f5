' Stand-in for the PowerPoint interop object model (text frames), so the program builds and runs
' where PowerPoint cannot. A shape's TextFrame and TextFrame2 hold the same text.
Option Strict Off
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.PowerPoint

    Public Class TextFrame
        Friend Sub New(r2 As TextRange2)
            TextRange = New TextRange With {.R2 = r2}
        End Sub
        Public ReadOnly Property TextRange As TextRange
        Public Property Orientation As MsoTextOrientation = MsoTextOrientation.msoTextOrientationHorizontal
        Public ReadOnly Property HasText As MsoTriState
            Get
                Return If(TextRange.Text = "", MsoTriState.msoFalse, MsoTriState.msoTrue)
            End Get
        End Property
    End Class

    Public Class TextRange
        Friend R2 As TextRange2
        Public Property Font As New Font
        Public Property ParagraphFormat As New ParagraphFormat
        Public Property Text As String
            Get
                Return R2.Text
            End Get
            Set(value As String)
                R2.Text = value
            End Set
        End Property
    End Class

    Public Class Font
        Public Property Size As Single
        Public Property Bold As MsoTriState
        Public Property Color As New ColorFormat
    End Class

    Public Class ParagraphFormat
        Public Property Alignment As PpParagraphAlignment = PpParagraphAlignment.ppAlignLeft
    End Class

End Namespace

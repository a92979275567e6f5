' Stand-in for the PowerPoint interop object model (text frames), so the program builds and runs
' where PowerPoint cannot. A shape's TextFrame and TextFrame2 are two views of one text: they share
' its text, font size and weight, and paragraph alignment.
Option Strict Off
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.PowerPoint

    Public Class TextFrame
        Friend Sub New(r2 As TextRange2)
            TextRange = New TextRange With {.R2 = r2, .Font = New Font With {.F2 = r2.Font}, .ParagraphFormat = New ParagraphFormat With {.P2 = r2.ParagraphFormat}}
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
        Public Property Font As Font
        Public Property ParagraphFormat As ParagraphFormat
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
        Friend F2 As Font2
        Public Property Size As Single
            Get
                Return F2.Size
            End Get
            Set(value As Single)
                F2.Size = value
            End Set
        End Property
        Public Property Bold As MsoTriState
            Get
                Return F2.Bold
            End Get
            Set(value As MsoTriState)
                F2.Bold = value
            End Set
        End Property
        Public Property Color As New ColorFormat
    End Class

    ' PpParagraphAlignment and MsoParagraphAlignment number their alignments alike.
    Public Class ParagraphFormat
        Friend P2 As ParagraphFormat2
        Public Property Alignment As PpParagraphAlignment
            Get
                Return CType(P2.Alignment, PpParagraphAlignment)
            End Get
            Set(value As PpParagraphAlignment)
                P2.Alignment = CType(value, MsoParagraphAlignment)
            End Set
        End Property
    End Class

End Namespace

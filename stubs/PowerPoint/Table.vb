' Stand-in for the PowerPoint interop object model (tables), so the program builds and runs where
' PowerPoint cannot.
Option Strict Off
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.PowerPoint

    Public Class Table
        ' A grid of empty cells, as Shapes.AddTable makes it.
        Public Sub New(Optional NumRows As Integer = 0, Optional NumColumns As Integer = 0)
            For c = 1 To NumColumns
                Columns.Add(New Column)
            Next
            For r = 1 To NumRows
                Dim row = Rows.Add(New Row)
                For c = 1 To NumColumns
                    row.Cells.Add(New Cell)
                Next
            Next
        End Sub
        Public Property Rows As New Rows
        Public Property Columns As New Columns
        Public Property Style As New TableStyle
        Public Property FirstRow As Boolean
        Public Property LastRow As Boolean
        Public Property FirstCol As Boolean
        Public Property LastCol As Boolean
        Public Property HorizBanding As Boolean
        Public Property VertBanding As Boolean
        Public Function Cell(Row As Integer, Column As Integer) As Cell
            Return Rows(Row).Cells(Column)
        End Function
    End Class

    Public Class Rows
        Inherits StandInCollection(Of Row)
    End Class

    Public Class Row
        Public Property Cells As New CellRange
    End Class

    Public Class Columns
        Inherits StandInCollection(Of Column)
    End Class

    ''' <summary>
    ''' Column has no members here, while PowerPoint's Column has Width, Cells and others.
    ''' </summary>
    Public Class Column
    End Class

    Public Class CellRange
        Inherits StandInCollection(Of Cell)
    End Class

    Public Class Cell
        Public Property Shape As New Shape
    End Class

    Public Class TableStyle
        Public Property Name As String = ""
    End Class

End Namespace

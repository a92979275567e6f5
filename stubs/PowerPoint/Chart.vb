' Stand-in for the PowerPoint interop object model (charts), so the program builds and runs where
' PowerPoint cannot. As in PowerPoint, Axes, SeriesCollection, ChartGroups, LegendEntries and
' DataLabels return Object. Without an index SeriesCollection, ChartGroups, LegendEntries and
' DataLabels give the whole collection, else one item; Axes always gives one axis.
Option Strict Off
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.PowerPoint

    Friend Module ChartParts
        Friend Function Pick(c As Object, Index As Object) As Object
            Return If(Index Is Nothing OrElse TypeOf Index Is System.Reflection.Missing, c, c(Index))
        End Function
    End Module

    Public Class Chart
        Private ReadOnly Ax As New Dictionary(Of String, Axis), HasAx As New Dictionary(Of String, Object)
        Private ReadOnly Sc As New SeriesCollection, Cg As New ChartGroups
        Public Property ChartType As XlChartType
        Public Property ChartStyle As Object = 0
        Public Property HasTitle As Boolean
        Public Property HasLegend As Boolean
        Public Property HasDataTable As Boolean
        Public Property Legend As New Legend
        ' An axis is made the first time it is asked for and kept from then on.
        Public Function Axes(Optional Type As Object = Nothing, Optional AxisGroup As XlAxisGroup = XlAxisGroup.xlPrimary) As Object
            Dim k = $"{CInt(Type)}/{CInt(AxisGroup)}"
            ' Any axis asked for is made, whatever HasAxis holds, where PowerPoint raises an error
            ' for an axis the chart does not have.
            If Not Ax.ContainsKey(k) Then Ax(k) = New Axis
            Return Ax(k)
        End Function
        Public Property HasAxis(Optional Index1 As Object = Nothing, Optional Index2 As Object = Nothing) As Object
            Get
                Dim v As Object = False
                Return If(HasAx.TryGetValue($"{CInt(Index1)}/{CInt(If(Index2, 1))}", v), v, False)
            End Get
            Set(value As Object)
                HasAx($"{CInt(Index1)}/{CInt(If(Index2, 1))}") = value
            End Set
        End Property
        ''' <summary>
        ''' Series, chart groups, legend entries and data labels start empty here, unlike
        ''' PowerPoint, where they come from the chart's data.
        ''' </summary>
        Public Function SeriesCollection(Optional Index As Object = Nothing) As Object
            Return Pick(Sc, Index)
        End Function
        Public Function ChartGroups(Optional Index As Object = Nothing) As Object
            Return Pick(Cg, Index)
        End Function
    End Class

    Public Class Axis
        Public Property Top As Double
        Public Property Left As Double
        Public Property HasMajorGridlines As Boolean
        Public Property HasMinorGridlines As Boolean
    End Class

    Public Class Legend
        Private ReadOnly Le As New LegendEntries
        Public Property Position As XlLegendPosition = XlLegendPosition.xlLegendPositionRight
        Public Property IncludeInLayout As Boolean = True
        Public Function LegendEntries(Optional Index As Object = Nothing) As Object
            Return Pick(Le, Index)
        End Function
    End Class

    Public Class LegendEntries
        Inherits StandInCollection(Of LegendEntry)
    End Class

    Public Class LegendEntry
        Public Property Font As New ChartFont
    End Class

    Public Class ChartFont
        Public Property Size As Object = 10
    End Class

    Public Class SeriesCollection
        Inherits StandInCollection(Of Series)
    End Class

    Public Class Series
        Private ReadOnly Dl As New DataLabels
        Public Property Name As String = ""
        Public Property Values As Object
        Public Property XValues As Object
        Public Property HasErrorBars As Boolean
        Public Function DataLabels(Optional Index As Object = Nothing) As Object
            Return Pick(Dl, Index)
        End Function
    End Class

    Public Class DataLabels
        Inherits StandInCollection(Of DataLabel)
    End Class

    Public Class DataLabel
        Public Property Font As New ChartFont
    End Class

    Public Class ChartGroups
        Inherits StandInCollection(Of ChartGroup)
    End Class

    Public Class ChartGroup
        Public Property HasSeriesLines As Boolean
    End Class

End Namespace

' Stand-in for the PowerPoint interop object model (slides, masters and layouts), so the program
' builds and runs where PowerPoint cannot.
Option Strict Off
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.PowerPoint

    Public Class Slides
        Inherits StandInCollection(Of Slide)
        Friend Pres As Presentation
    End Class

    Public Class SlideRange
        Inherits StandInCollection(Of Slide)
        Public ReadOnly Property Shapes As Shapes
            Get
                Return L(0).Shapes
            End Get
        End Property
    End Class

    Public Class Slide
        Implements IOwned
        Private Shared LastId As Integer = 255
        Private Notes As SlideRange
        Friend Property Owner As Object Implements IOwned.Owner
        Public Property SlideID As Integer = Threading.Interlocked.Increment(LastId)
        Public Property Name As String = ""
        Public Property Layout As PpSlideLayout
        Public Property Shapes As New Shapes
        Public Property SlideShowTransition As New SlideShowTransition
        Public Property HeadersFooters As New HeadersFooters
        Public Property Hyperlinks As New Hyperlinks
        Public Property Comments As New Comments
        Public Property TimeLine As New TimeLine
        Public Property Background As New ShapeRange
        Public Property CustomLayout As CustomLayout
        Public Property Design As Design
        ' Follows the slide's place in its presentation.
        Public ReadOnly Property SlideIndex As Integer
            Get
                Return IndexIn(Me)
            End Get
        End Property
        Public ReadOnly Property SlideNumber As Integer
            Get
                ' SlideNumber equals SlideIndex here; PowerPoint adds the presentation's starting
                ' slide number (PageSetup.FirstSlideNumber), so in PowerPoint the two differ when
                ' that number is not 1.
                Return IndexIn(Me)
            End Get
        End Property
        ' The section whose first slide is the last one at or before this slide.
        Public ReadOnly Property sectionIndex As Integer
            Get
                Dim p = TryCast(Owner, Slides)?.Pres
                Return If(p Is Nothing, 0, p.SectionProperties.N.FindLastIndex(Function(t) t.Item1 <= SlideIndex) + 1)
            End Get
        End Property
        ' The notes page: a slide of its own, made when first asked for.
        Public ReadOnly Property NotesPage As SlideRange
            Get
                ' The notes page made here is a slide with no shapes, whereas PowerPoint's notes
                ' page already holds placeholders such as the notes body.
                If Notes Is Nothing Then Notes = New SlideRange : Notes.Add(New Slide)
                Return Notes
            End Get
        End Property
        ' Becomes the selection of the presentation's windows.
        Public Sub [Select]()
            Dim s = TryCast(Owner, Slides)
            If s?.Pres Is Nothing Then Return
            For Each w In s.Pres.Windows
                w.Selection.SlideRange.L.Clear() : w.Selection.SlideRange.Add(Me)
            Next
        End Sub
    End Class

    Public Class Master
        Public Property Name As String = ""
        Public Property CustomLayouts As New CustomLayouts
        Public Property Shapes As New Shapes
        Public Property HeadersFooters As New HeadersFooters
    End Class

    Public Class CustomLayouts
        Inherits StandInCollection(Of CustomLayout)
    End Class

    Public Class CustomLayout
        Implements IOwned
        Friend Property Owner As Object Implements IOwned.Owner
        Public Property Name As String = ""
        Public Property Shapes As New Shapes
        Public Property DisplayMasterShapes As MsoTriState = MsoTriState.msoTrue
        Public Property Background As New ShapeRange
        Public ReadOnly Property Index As Integer
            Get
                Return IndexIn(Me)
            End Get
        End Property
        ''' <summary>
        ''' Empty body: selecting a layout changes nothing here, whereas PowerPoint selects it in
        ''' the window.
        ''' </summary>
        Public Sub [Select]()
        End Sub
    End Class

    Public Class HeadersFooters
        Public Property SlideNumber As New HeaderFooter
        Public Property Footer As New HeaderFooter
        Public Property DateAndTime As New HeaderFooter
    End Class

    Public Class HeaderFooter
        Public Property Visible As MsoTriState
        Public Property Text As String = ""
        Public Property UseFormat As MsoTriState
        Public Property Format As PpDateTimeFormat
    End Class

    Public Class SlideShowTransition
        Public Property EntryEffect As PpEntryEffect
        Public Property Hidden As MsoTriState
        Public Property Duration As Single
        Public Property AdvanceTime As Single
        Public Property AdvanceOnClick As MsoTriState = MsoTriState.msoTrue
    End Class

    Public Class Hyperlinks
        Inherits StandInCollection(Of Hyperlink)
    End Class

    Public Class Hyperlink
        Public Property Address As String = ""
        Public Property TextToDisplay As String = ""
    End Class

    Public Class Comments
        Inherits StandInCollection(Of Comment)
    End Class

    Public Class Comment
        Public Property Text As String = ""
    End Class

End Namespace

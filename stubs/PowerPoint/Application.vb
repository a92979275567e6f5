' Stand-in for the PowerPoint interop object model (application, presentations, windows and the
' 1-based collections), so the program builds and runs where PowerPoint cannot.
Option Strict Off
Imports System.IO
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.PowerPoint

    ' An item that knows the collection it was first added to (for its index, and to leave it).
    Friend Interface IOwned
        Property Owner As Object
    End Interface

    Friend Interface IColl
        ReadOnly Property Items As IList
    End Interface

    Friend Module StandIn
        Friend Function IndexIn(o As IOwned) As Integer
            Return If(o.Owner Is Nothing, 0, DirectCast(o.Owner, IColl).Items.IndexOf(o) + 1)
        End Function
        Friend Sub RemoveFrom(o As IOwned)
            If o.Owner IsNot Nothing Then DirectCast(o.Owner, IColl).Items.Remove(o)
        End Sub
    End Module

    ' Base of the 1-based collections: Item by number or by Name, Count and For Each.
    Public Class StandInCollection(Of T)
        Implements IEnumerable(Of T), IColl
        Friend ReadOnly L As New List(Of T)
        Private ReadOnly Property Items As IList Implements IColl.Items
            Get
                Return L
            End Get
        End Property
        Public ReadOnly Property Count As Integer
            Get
                Return L.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(Index As Object) As T
            Get
                If TypeOf Index Is String Then Return L.First(Function(x) String.Equals(CObj(x).Name, Index, StringComparison.OrdinalIgnoreCase))
                Return L(CInt(Index) - 1)
            End Get
        End Property
        Public Function Add(item As T) As T
            L.Add(item)
            Dim o = TryCast(item, IOwned)
            If o IsNot Nothing AndAlso o.Owner Is Nothing Then o.Owner = Me
            Return item
        End Function
        Friend Function Remove(item As T) As Boolean
            Return L.Remove(item)
        End Function
        Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            Return L.ToList().GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class _Application
        Private W As DocumentWindow
        Public Sub New()
            Presentations = New Presentations With {.App = Me}
        End Sub
        Public ReadOnly Property Presentations As Presentations
        Public ReadOnly Property Windows As New DocumentWindows
        Public ReadOnly Property CommandBars As New CommandBars
        Public Property Visible As MsoTriState
        Public Property DisplayGuides As MsoTriState
        Public Property DisplayAlerts As PpAlertLevel = PpAlertLevel.ppAlertsAll
        Public Property HWND As Integer
        Public ReadOnly Property ActiveWindow As DocumentWindow
            Get
                ' When no window is active this gives Nothing, where PowerPoint raises an error.
                Return If(Windows.L.Contains(W), W, Windows.L.LastOrDefault())
            End Get
        End Property
        Public ReadOnly Property ActivePresentation As Presentation
            Get
                ' With no window it falls back to the last opened presentation, or Nothing, where
                ' PowerPoint raises an error.
                Return If(ActiveWindow?.Presentation, Presentations.L.LastOrDefault())
            End Get
        End Property
        Friend Sub Activate(w As DocumentWindow)
            Me.W = w
        End Sub
        Public Sub Quit()
            For Each p In Presentations
                p.Close()
            Next
        End Sub
    End Class

    <System.Runtime.InteropServices.ProgId("PowerPoint.Application")>
    Public Class Application
        Inherits _Application
    End Class

    Public Class Presentations
        Inherits StandInCollection(Of Presentation)
        Friend App As _Application
        ' Records the file and gives it one window, which becomes the active one.
        Public Function Open(FileName As String, Optional [ReadOnly] As MsoTriState = MsoTriState.msoFalse, Optional Untitled As MsoTriState = MsoTriState.msoFalse, Optional WithWindow As MsoTriState = MsoTriState.msoTrue) As Presentation
            ' The file is never read or checked. A missing path opens an empty presentation with
            ' no slides, where PowerPoint raises an error. ReadOnly and Untitled are ignored.
            Dim p = Add(New Presentation)
            p.SetFile(FileName)
            If WithWindow <> MsoTriState.msoFalse Then
                Dim w = p.Windows.Add(New DocumentWindow With {.Presentation = p})
                App.Windows.Add(w)
                App.Activate(w)
            End If
            Return p
        End Function
    End Class

    Public Class Presentation
        Implements IOwned
        Friend Property Owner As Object Implements IOwned.Owner
        Friend ReadOnly Property App As _Application
            Get
                Return TryCast(Owner, Presentations)?.App
            End Get
        End Property
        Public Sub New()
            Slides = New Slides With {.Pres = Me}
        End Sub
        Public ReadOnly Property Name As String = ""
        Public ReadOnly Property FullName As String = ""
        Public ReadOnly Property Path As String = ""
        Public Property Final As Boolean
        Public Property Saved As MsoTriState
        Public Property RemovePersonalInformation As MsoTriState
        Public ReadOnly Property Slides As Slides
        Public ReadOnly Property Windows As New DocumentWindows
        Public Property SlideMaster As New Master
        Public Property NotesMaster As New Master
        Public Property HandoutMaster As Master
        Public ReadOnly Property HasHandoutMaster As Boolean
            Get
                Return HandoutMaster IsNot Nothing
            End Get
        End Property
        Public Property PrintOptions As New PrintOptions
        Public Property PageSetup As New PageSetup
        Public Property SlideShowSettings As New SlideShowSettings
        Public Property Guides As New Guides
        ''' <summary>
        ''' This starts empty, where a PowerPoint presentation always has at least one design.
        ''' </summary>
        Public Property Designs As New Designs
        Public Property SectionProperties As New SectionProperties
        ''' <summary>
        ''' This starts empty, so asking for a property by name throws, where PowerPoint always
        ''' holds its built-in properties such as Title and Author.
        ''' </summary>
        Public Property BuiltInDocumentProperties As Object = New DocumentProperties
        Friend Sub SetFile(fileName As String)
            _FullName = IO.Path.GetFullPath(fileName) : _Name = IO.Path.GetFileName(_FullName) : _Path = IO.Path.GetDirectoryName(_FullName)
        End Sub
        ''' <summary>
        ''' This does nothing here, where PowerPoint writes the presentation to its file.
        ''' </summary>
        Public Sub Save()
        End Sub
        ' Writes the opened file's bytes at the new path; the presentation then names that file.
        Public Sub SaveAs(FileName As String, Optional FileFormat As PpSaveAsFileType = PpSaveAsFileType.ppSaveAsDefault, Optional EmbedTrueTypeFonts As MsoTriState = MsoTriState.msoFalse)
            Dim target = IO.Path.GetFullPath(FileName)
            ' This only copies the opened file as it is, ignoring FileFormat, EmbedTrueTypeFonts
            ' and any changes made since opening. PowerPoint writes the current presentation in
            ' the asked format.
            If File.Exists(FullName) AndAlso Not String.Equals(target, FullName, StringComparison.OrdinalIgnoreCase) Then File.Copy(FullName, target, True)
            SetFile(target)
        End Sub
        Public Sub Close()
            For Each w In Windows
                Windows.Remove(w) : App?.Windows.Remove(w)
            Next
            RemoveFrom(Me)
        End Sub
    End Class

    Public Class DocumentWindows
        Inherits StandInCollection(Of DocumentWindow)
    End Class

    Public Class DocumentWindow
        Private Shared LastHwnd As Integer = 1000
        ''' <summary>
        ''' This is a counter starting at 1001 here, not a real window handle as in PowerPoint.
        ''' </summary>
        Public Property HWND As Integer = Threading.Interlocked.Increment(LastHwnd)
        Public Property Presentation As Presentation
        Public Property ViewType As PpViewType = PpViewType.ppViewNormal
        Public Property Selection As New Selection
        Public Sub Activate()
            Presentation?.App?.Activate(Me)
        End Sub
        ' Closing the last window of a presentation closes the presentation.
        Public Sub Close()
            If Presentation Is Nothing Then Return
            Presentation.Windows.Remove(Me) : Presentation.App?.Windows.Remove(Me)
            If Presentation.Windows.Count = 0 Then Presentation.Close()
        End Sub
    End Class

    Public Class Selection
        Public Property SlideRange As New SlideRange
    End Class

    Public Class PrintOptions
        Public Property Ranges As New PrintRanges
        Public Property RangeType As PpPrintRangeType = PpPrintRangeType.ppPrintAll
        Private _OutputType As PpPrintOutputType = PpPrintOutputType.ppPrintOutputSlides, _NumberOfCopies As Integer = 1
        ' As in PowerPoint, an output type or a copy count below 1 is refused.
        Public Property OutputType As PpPrintOutputType
            Get
                Return _OutputType
            End Get
            Set(value As PpPrintOutputType)
                If value < 1 Then Throw New ArgumentException("The value is out of range.")
                _OutputType = value
            End Set
        End Property
        Public Property PrintColorType As PpPrintColorType
        Public Property NumberOfCopies As Integer
            Get
                Return _NumberOfCopies
            End Get
            Set(value As Integer)
                If value < 1 Then Throw New ArgumentException("The value is out of range.")
                _NumberOfCopies = value
            End Set
        End Property
        Public Property Collate As MsoTriState = MsoTriState.msoTrue
        Public Property HandoutOrder As PpPrintHandoutOrder
        Public Property SectionIndex As Integer
    End Class

    Public Class PrintRanges
        Inherits StandInCollection(Of PrintRange)
        Public Overloads Function Add(Start As Integer, [End] As Integer) As PrintRange
            Return Add(New PrintRange With {.Start = Start, .End = [End]})
        End Function
    End Class

    Public Class PrintRange
        Public Property Start As Integer
        Public Property [End] As Integer
    End Class

    Public Class PageSetup
        Public Property SlideWidth As Single = 960
        Public Property SlideHeight As Single = 540
        Public Property SlideSize As PpSlideSizeType
        Public Property NotesOrientation As MsoOrientation = MsoOrientation.msoOrientationVertical
    End Class

    Public Class SlideShowSettings
        Public Property ShowType As PpSlideShowType = PpSlideShowType.ppShowTypeSpeaker
        Public Property StartingSlide As Integer = 1
        Public Property EndingSlide As Integer
        Public Property ShowWithNarration As MsoTriState
        Public Property ShowWithAnimation As MsoTriState
        Public Property LoopUntilStopped As MsoTriState
        Public Property AdvanceMode As PpSlideShowAdvanceMode
        Public Property NamedSlideShows As New NamedSlideShows
    End Class

    Public Class NamedSlideShows
        Inherits StandInCollection(Of NamedSlideShow)
    End Class

    Public Class NamedSlideShow
        Public Property Name As String = ""
        Public Property SlideIDs As Object
        Public ReadOnly Property Count As Integer
            Get
                Return If(SlideIDs Is Nothing, 0, DirectCast(SlideIDs, Array).Length)
            End Get
        End Property
    End Class

    Public Class Guides
        Inherits StandInCollection(Of Guide)
    End Class

    Public Class Guide
        Public Property Orientation As PpGuideOrientation
        Public Property Position As Single
    End Class

    Public Class Designs
        Inherits StandInCollection(Of Design)
    End Class

    Public Class Design
        Implements IOwned
        Friend Property Owner As Object Implements IOwned.Owner
        Public ReadOnly Property Index As Integer
            Get
                Return IndexIn(Me)
            End Get
        End Property
    End Class

    ' Sections in slide order, each a name and the index of its first slide.
    Public Class SectionProperties
        Friend ReadOnly N As New List(Of Tuple(Of Integer, String))
        Public ReadOnly Property Count As Integer
            Get
                Return N.Count
            End Get
        End Property
        Public Function Name(sectionIndex As Integer) As String
            Return N(sectionIndex - 1).Item2
        End Function
        Public Function AddBeforeSlide(SlideIndex As Integer, sectionName As String) As Integer
            Dim i = N.FindLastIndex(Function(t) t.Item1 <= SlideIndex) + 1
            N.Insert(i, Tuple.Create(SlideIndex, sectionName))
            Return i + 1
        End Function
    End Class

End Namespace

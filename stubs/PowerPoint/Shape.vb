' Stand-in for the PowerPoint interop object model (shapes and their formats), so the program builds
' and runs where PowerPoint cannot.
Option Strict Off
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.PowerPoint

    Public Class Shapes
        Inherits StandInCollection(Of Shape)
        Private Function TitleShape() As Shape
            Return L.FirstOrDefault(Function(s) s.Type = MsoShapeType.msoPlaceholder AndAlso
                {PpPlaceholderType.ppPlaceholderTitle, PpPlaceholderType.ppPlaceholderCenterTitle, PpPlaceholderType.ppPlaceholderVerticalTitle}.Contains(s.PlaceholderFormat.Type))
        End Function
        ' Follow the shapes present: the title is the first title placeholder.
        Public ReadOnly Property HasTitle As MsoTriState
            Get
                Return If(TitleShape() Is Nothing, MsoTriState.msoFalse, MsoTriState.msoTrue)
            End Get
        End Property
        Public ReadOnly Property Title As Shape
            Get
                Dim t = TitleShape()
                ' PowerPoint raises a COM error when a slide has no title; this stub throws
                ' InvalidOperationException instead.
                If t Is Nothing Then Throw New InvalidOperationException("This slide has no title.")
                Return t
            End Get
        End Property
        Public ReadOnly Property Placeholders As Placeholders
            Get
                Dim p As New Placeholders
                p.L.AddRange(L.Where(Function(s) s.Type = MsoShapeType.msoPlaceholder))
                Return p
            End Get
        End Property
    End Class

    Public Class Placeholders
        Inherits StandInCollection(Of Shape)
    End Class

    Public Class GroupShapes
        Inherits StandInCollection(Of Shape)
    End Class

    Public Class Shape
        Implements IOwned
        Private Shared LastId As Integer
        Friend Property Owner As Object Implements IOwned.Owner
        Public Sub New()
            TextFrame = New TextFrame(TextFrame2.TextRange)
        End Sub
        ''' <summary>
        ''' Ids come from one counter shared by every shape the process makes, so no two shapes get
        ''' the same id even on different slides, whereas PowerPoint numbers shapes within their own
        ''' slide.
        ''' </summary>
        Public Property Id As Integer = Threading.Interlocked.Increment(LastId)
        Public Property Name As String = ""
        Public Property AlternativeText As String = ""
        Public Property Type As MsoShapeType
        Public Property AutoShapeType As MsoAutoShapeType
        Public Property Left As Single
        Public Property Top As Single
        Public Property Width As Single
        Public Property Height As Single
        ''' <summary>
        ''' HasTextFrame is settable here and starts as msoFalse although every shape gets a
        ''' TextFrame; in PowerPoint it is read-only and follows the kind of shape.
        ''' </summary>
        Public Property HasTextFrame As MsoTriState
        Public ReadOnly Property TextFrame2 As New TextFrame2
        Public ReadOnly Property TextFrame As TextFrame
        Public Property PlaceholderFormat As New PlaceholderFormat
        Public Property GroupItems As New GroupShapes
        Public Property Fill As New FillFormat
        Public Property Line As New LineFormat
        Public Property Shadow As New ShadowFormat
        Public Property Glow As New GlowFormat
        Public Property SoftEdge As New SoftEdgeFormat
        Public Property Reflection As New ReflectionFormat
        Public Property ThreeD As New ThreeDFormat
        Public Property PictureFormat As New PictureFormat
        Public Property ShapeStyle As MsoShapeStyleIndex
        Public Property BlackWhiteMode As MsoBlackWhiteMode
        Public Property MediaType As PpMediaType
        Public Property MediaFormat As New MediaFormat
        Public Property AnimationSettings As New AnimationSettings
        ''' <summary>
        ''' Table, Chart and SmartArt give Nothing until set, while PowerPoint raises an error when
        ''' they are read on a shape that has none.
        ''' </summary>
        Public Property Table As Table
        Public Property Chart As Chart
        Public Property SmartArt As SmartArt
        Public ReadOnly Property HasTable As MsoTriState
            Get
                Return If(Table Is Nothing, MsoTriState.msoFalse, MsoTriState.msoTrue)
            End Get
        End Property
        Public ReadOnly Property HasChart As MsoTriState
            Get
                Return If(Chart Is Nothing, MsoTriState.msoFalse, MsoTriState.msoTrue)
            End Get
        End Property
        Public ReadOnly Property HasSmartArt As MsoTriState
            Get
                Return If(SmartArt Is Nothing, MsoTriState.msoFalse, MsoTriState.msoTrue)
            End Get
        End Property
        ' Follows the shape's place in its slide's shapes.
        Public ReadOnly Property ZOrderPosition As Integer
            Get
                Return IndexIn(Me)
            End Get
        End Property
    End Class

    Public Class ShapeRange
        Public Property Fill As New FillFormat
    End Class

    Public Class PlaceholderFormat
        Public Property Type As PpPlaceholderType
        Public Property ContainedType As MsoShapeType
    End Class

    Public Class FillFormat
        Public Property ForeColor As New ColorFormat
        Public Property Pattern As MsoPatternType
        Public Property PictureEffects As New PictureEffects
    End Class

    Public Class ColorFormat
        Public Property RGB As Integer
    End Class

    Public Class LineFormat
        Public Property Visible As MsoTriState
        Public Property Weight As Single
        Public Property ForeColor As New ColorFormat
    End Class

    Public Class ShadowFormat
        Public Property Visible As MsoTriState
        Public Property Type As MsoShadowType
        Public Property Style As MsoShadowStyle
        Public Property OffsetX As Single
        Public Property OffsetY As Single
    End Class

    Public Class ThreeDFormat
        Public Property BevelTopType As MsoBevelType
    End Class

    Public Class PictureFormat
        Public Property Crop As New Crop
    End Class

    Public Class MediaFormat
        Public Property StartPoint As Integer
        Public Property EndPoint As Integer
        Public Property FadeInDuration As Integer
        Public Property FadeOutDuration As Integer
        Public Property VideoFrameRate As Integer
        Public Property VideoCompressionType As String = ""
        Public Property SampleWidth As Integer
        Public Property SampleHeight As Integer
        Public Property ResamplingStatus As PpMediaTaskStatus
    End Class

    Public Class AnimationSettings
        Public Property Animate As MsoTriState
        Public Property EntryEffect As PpEntryEffect
        Public Property AdvanceMode As PpAdvanceMode = PpAdvanceMode.ppAdvanceOnClick
        Public Property PlaySettings As New PlaySettings
    End Class

    Public Class PlaySettings
        Public Property PlayOnEntry As MsoTriState
        Public Property HideWhileNotPlaying As MsoTriState
        Public Property LoopUntilStopped As MsoTriState
        Public Property RewindMovie As MsoTriState
    End Class

End Namespace

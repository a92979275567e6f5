' Stand-in for the PowerPoint interop object model (Office core part: Microsoft.Office.Core), so the
' program builds and runs where PowerPoint cannot. Objects keep what is set and read it back.
Option Strict Off
Imports Microsoft.Office.Interop.PowerPoint

Namespace Microsoft.Office.Core

    Public Class _CommandBars
        Inherits StandInCollection(Of CommandBar)
        ' A built-in bar is always there in PowerPoint, so a name not yet seen makes a new bar.
        Default Public Shadows ReadOnly Property Item(Index As Object) As CommandBar
            Get
                If TypeOf Index Is String AndAlso Not L.Exists(Function(b) String.Equals(b.Name, Index, StringComparison.OrdinalIgnoreCase)) Then Add(New CommandBar With {.Name = Index})
                Return MyBase.Item(Index)
            End Get
        End Property
        ''' <summary>
        ''' This does nothing here, where PowerPoint runs the ribbon command named by idMso.
        ''' </summary>
        Public Sub ExecuteMso(idMso As String)
        End Sub
    End Class

    Public Class CommandBars
        Inherits _CommandBars
    End Class

    Public Class CommandBar
        Public Property Name As String = ""
        Public Property Visible As Boolean
    End Class

    Public Class DocumentProperties
        Inherits StandInCollection(Of DocumentProperty)
    End Class

    Public Class DocumentProperty
        Public Property Name As String = ""
        Public Property Value As Object
    End Class

    Public Class TextFrame2
        Public ReadOnly Property TextRange As New TextRange2
        Public Property Column As New TextColumn2
    End Class

    Public Class TextColumn2
        Public Property Number As Integer
        Public Property Spacing As Single
    End Class

    ' A part of a text (Paragraphs, Characters) reads and writes its stretch of the whole text and
    ' shares the font and paragraph format of the whole text.
    Public Class TextRange2
        Private ReadOnly P As TextRange2, S As Integer, U As String = ""
        Private N As Integer
        Private T As String = ""
        Public Property Font As New Font2
        Public Property ParagraphFormat As New ParagraphFormat2
        Public Sub New()
        End Sub
        Private Sub New(parent As TextRange2, start As Integer, length As Integer, unit As String)
            ' So setting Font.Bold on Characters(1, 1) changes the whole text here, where
            ' PowerPoint formats only that stretch.
            P = parent : S = start : N = length : U = unit : Font = parent.Font : ParagraphFormat = parent.ParagraphFormat
        End Sub
        Public Property Text As String
            Get
                If P Is Nothing Then Return T
                Dim w = P.Text, b = Math.Min(S, w.Length)
                Return w.Substring(b, Math.Min(N, w.Length - b))
            End Get
            Set(value As String)
                If P Is Nothing Then T = If(value, "") : Return
                Dim w = P.Text, b = Math.Min(S, w.Length)
                P.Text = w.Substring(0, b) & value & w.Substring(b + Math.Min(N, w.Length - b))
                N = If(value, "").Length
            End Set
        End Property
        Public ReadOnly Property Count As Integer
            Get
                Return If(U = "c", Text.Length, If(U = "p", Text.Split(ChrW(13)).Length, 1))
            End Get
        End Property
        Public ReadOnly Property Characters(Optional Start As Integer = -1, Optional Length As Integer = -1) As TextRange2
            Get
                If Start < 1 Then Return New TextRange2(Me, 0, Integer.MaxValue, "c")
                Return New TextRange2(Me, Start - 1, If(Length < 0, 1, Length), "c")
            End Get
        End Property
        Public ReadOnly Property Paragraphs(Optional Start As Integer = -1, Optional Length As Integer = -1) As TextRange2
            Get
                If Start < 1 Then Return New TextRange2(Me, 0, Integer.MaxValue, "p")
                Dim ps = Text.Split(ChrW(13)), b = 0
                For i = 0 To Math.Min(Start - 1, ps.Length) - 1
                    b += ps(i).Length + 1
                Next
                Dim e = b
                For i = Start - 1 To Math.Min(Start - 1 + If(Length < 0, 1, Length), ps.Length) - 1
                    e += ps(i).Length + 1
                Next
                ' The range leaves out the carriage return after its last paragraph, where a
                ' PowerPoint paragraph range includes its paragraph mark.
                Return New TextRange2(Me, b, Math.Max(0, e - b - 1), "p")
            End Get
        End Property
    End Class

    Public Class Font2
        Public Property Name As String = ""
        Public Property Size As Single
        Public Property Bold As MsoTriState
        Public Property Italic As MsoTriState
        Public Property Spacing As Single
        Public Property Fill As New FillFormat
        Public Property Shadow As New ShadowFormat
    End Class

    Public Class ParagraphFormat2
        Public Property Alignment As MsoParagraphAlignment = MsoParagraphAlignment.msoAlignLeft
        Public Property SpaceWithin As Single
        Public Property Bullet As New BulletFormat2
    End Class

    Public Class BulletFormat2
        Public Property Type As MsoBulletType
        Public Property Style As MsoNumberedBulletStyle
        Public Property Character As Integer
    End Class

    Public Class FillFormat
        Public Property ForeColor As New ColorFormat
    End Class

    Public Class ColorFormat
        Public Property RGB As Integer
        Public Property ObjectThemeColor As MsoThemeColorIndex
    End Class

    Public Class ShadowFormat
        Public Property Visible As MsoTriState
    End Class

    Public Class GlowFormat
        Public Property Radius As Single
        Public Property Color As New ColorFormat
    End Class

    Public Class SoftEdgeFormat
        Public Property Radius As Single
    End Class

    Public Class ReflectionFormat
        Public Property Transparency As Single
        Public Property Size As Single
        Public Property Blur As Single
    End Class

    Public Class Crop
        Public Property ShapeWidth As Single
        Public Property PictureOffsetX As Single
        Public Property PictureOffsetY As Single
    End Class

    Public Class PictureEffects
        Inherits StandInCollection(Of PictureEffect)
    End Class

    Public Class PictureEffect
        Public Property Type As MsoPictureEffectType
        Public Property EffectParameters As New EffectParameters
    End Class

    Public Class EffectParameters
        Inherits StandInCollection(Of EffectParameter)
    End Class

    Public Class EffectParameter
        Public Property Name As String = ""
    End Class

    Public Class SmartArt
        Public Property Layout As New SmartArtLayout
        Public Property Color As New SmartArtColor
        Public Property Nodes As New SmartArtNodes
        ' Every node at any depth, in document order.
        Public ReadOnly Property AllNodes As SmartArtNodes
            Get
                Dim r As New SmartArtNodes
                Nodes.AddAllTo(r)
                Return r
            End Get
        End Property
    End Class

    Public Class SmartArtLayout
        Public Property Name As String = ""
    End Class

    Public Class SmartArtColor
        Public Property Name As String = ""
    End Class

    Public Class SmartArtNodes
        Inherits StandInCollection(Of SmartArtNode)
        Friend Up As SmartArtNode
        Friend Sub AddAllTo(r As SmartArtNodes)
            For Each n In L
                r.Add(n) : n.Nodes.AddAllTo(r)
            Next
        End Sub
    End Class

    Public Class SmartArtNode
        Implements IOwned
        Friend Property Owner As Object Implements IOwned.Owner
        Public Sub New()
            Nodes = New SmartArtNodes With {.Up = Me}
        End Sub
        Public ReadOnly Property Nodes As SmartArtNodes
        Public Property TextFrame2 As New TextFrame2
        ' 1 for a top node, one more for each node above it.
        Public ReadOnly Property Level As Integer
            Get
                Return If(TryCast(Owner, SmartArtNodes)?.Up?.Level, 0) + 1
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Only msoTrue and msoFalse are defined here. PowerPoint's MsoTriState also has msoCTrue,
    ''' msoTriStateMixed and msoTriStateToggle.
    ''' </summary>
    Public Enum MsoTriState
        msoTrue = -1
        msoFalse = 0
    End Enum

    Public Enum MsoShapeType
        msoShapeTypeMixed = -2
        msoAutoShape = 1
        msoChart = 3
        msoGroup = 6
        msoPicture = 13
        msoPlaceholder = 14
        msoMedia = 16
        msoTextBox = 17
        msoInkComment = 23
        msoSmartArt = 24
        msoGraphic = 28
        mso3DModel = 30
    End Enum

    Public Enum MsoAutoShapeType
        msoShapeRectangle = 1
        msoShapeRoundedRectangle = 5
        msoShapeOval = 9
        msoShapeFoldedCorner = 16
        msoShapePentagon = 51
        msoShapeCloudCallout = 108
        msoShapeNotPrimitive = 138
    End Enum

    Public Enum MsoBlackWhiteMode
        msoBlackWhiteAutomatic = 1
        msoBlackWhiteLightGrayScale = 3
    End Enum

    Public Enum MsoBevelType
        msoBevelCircle = 3
    End Enum

    Public Enum MsoBulletType
        msoBulletUnnumbered = 1
        msoBulletNumbered = 2
    End Enum

    Public Enum MsoNumberedBulletStyle
        msoBulletArabicPeriod = 3
    End Enum

    Public Enum MsoOrientation
        msoOrientationHorizontal = 1
        msoOrientationVertical = 2
    End Enum

    Public Enum MsoParagraphAlignment
        msoAlignLeft = 1
        msoAlignCenter = 2
        msoAlignRight = 3
    End Enum

    Public Enum MsoPatternType
        msoPattern50Percent = 7
    End Enum

    Public Enum MsoPictureEffectType
        msoEffectPastelsSmooth = 20
    End Enum

    Public Enum MsoShadowStyle
        msoShadowStyleOuterShadow = 2
    End Enum

    Public Enum MsoShadowType
        msoShadow23 = 23
    End Enum

    Public Enum MsoShapeStyleIndex
        msoShapeStylePreset35 = 35
        msoShapeStylePreset37 = 37
    End Enum

    Public Enum MsoTextOrientation
        msoTextOrientationHorizontal = 1
    End Enum

    Public Enum MsoThemeColorIndex
        msoThemeColorAccent1 = 5
    End Enum

    Public Enum XlChartType
        xl3DPie = -4102
        xlColumnClustered = 51
        xlColumnStacked = 52
        xlBarStacked = 58
        xlBarStacked100 = 59
    End Enum

    Public Enum XlLegendPosition
        xlLegendPositionBottom = -4107
        xlLegendPositionRight = -4152
    End Enum

End Namespace

' Stand-in for the PowerPoint interop object model (animation timeline), so the program builds and
' runs where PowerPoint cannot.
Option Strict Off
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.PowerPoint

    Public Class TimeLine
        Public Property MainSequence As New Sequence
    End Class

    Public Class Sequence
        Inherits StandInCollection(Of Effect)
        ' The first effect of the shape, or Nothing when it has none.
        Public Function FindFirstAnimationFor(Shape As Shape) As Effect
            Return L.FirstOrDefault(Function(e) e.Shape Is Shape)
        End Function
    End Class

    Public Class Effect
        Public Property Shape As Shape
        Public Property EffectType As MsoAnimEffect
        Public Property [Exit] As MsoTriState
        ' Named after the animated shape as the animation list shows it: its text when it holds
        ' text (Q2_02, Q4_03 compare that), else its name (Q3_15).
        Public ReadOnly Property DisplayName As String
            Get
                If Shape Is Nothing Then Return ""
                Return If(Shape.TextFrame.TextRange.Text = "", Shape.Name, Shape.TextFrame.TextRange.Text)
            End Get
        End Property
        Public Property Timing As New Timing
        Public Property EffectParameters As New EffectParameters
        Public Property Behaviors As New AnimationBehaviors
    End Class

    Public Class Timing
        Public Property TriggerType As MsoAnimTriggerType = MsoAnimTriggerType.msoAnimTriggerOnPageClick
        Public Property Duration As Single
        Public Property TriggerDelayTime As Single
    End Class

    Public Class EffectParameters
        Public Property Direction As MsoAnimDirection
    End Class

    Public Class AnimationBehaviors
        Inherits StandInCollection(Of AnimationBehavior)
    End Class

    Public Class AnimationBehavior
    End Class

End Namespace

' Marks the SmartArt on slide 3. It must use the expected color scheme and layout and hold exactly
' three nodes, which must carry the three expected texts in order, all at level 1. Results go to a
' clsResult whose IsRight is returned.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint

Public Class Q4_32
    Inherits Q4Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ432")

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult

        logger.Info("QE01")
        Try
            With _PowerPoint.App.ActivePresentation
                With .Slides(3)
                    'シェイプの走査
                    For Each shape As Shape In .Shapes
                        If shape.HasSmartArt = MsoTriState.msoTrue Then
                            With shape.SmartArt
                                ' A wrong color, layout or node count leaves the shape loop at
                                ' once with no result added, so later SmartArt shapes are not
                                ' looked at.
                                If .Color.Name <> "カラフル - アクセント 3 から 4" Then
                                    Exit For
                                End If

                                If .Layout.Name <> "ターゲット リスト" Then
                                    Exit For
                                End If

                                If .AllNodes.Count <> 3 Then
                                    Exit For
                                End If

                                Dim list As String() = New String() {"自然との調和", "自然なリズム", "自然の美"}
                                ' AllNodes is 1-based while the array is 0-based, hence list(j -
                                ' 1); node 2 must read the second entry.
                                For j As Integer = 1 To list.Length
                                    Dim node As SmartArtNode = .AllNodes(j)
                                    result.AddResult(node.TextFrame2.TextRange.Text.Equals(list(j - 1)))
                                    result.AddResult(node.Level = 1)
                                Next
                            End With
                        End If
                    Next

                End With
            End With
        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try
        logger.Info("QE02")

        Return result.IsRight
    End Function

End Class

' Marks the SmartArt on the slide titled 「身近な収集活動」. Inside the shape named 「コンテンツ プレースホルダー 2」,
' each top-level node must have exactly three child nodes. Their texts must be, in order,
' 「ペットボトルのフタ」, 「アルミ缶」 and 「古切手」. A missing slide, a SmartArt with no nodes or a node with any
' other child count adds False, and so does an exception.
Imports Microsoft.Office.Interop

Public Class Q2_29
    Inherits Q2Base

    Private logger As log4net.ILog =
    log4net.LogManager.GetLogger("LQ229")

    ' 問題
    ' 「身近な収集活動」というタイトルの設問です。
    ' ■問題
    ' 「身近な収集活動」というタイトルの箇条書きの SmartArt グラフィックを基本ベン図に変換してください。

    ''' <summary>
    ''' マーキング処理
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult()

        logger.Info("QE01")
        Try
            Dim ix As Integer = findSlideNumber("身近な収集活動")
            If ix > 0 Then
                With _PowerPoint.App.ActivePresentation.Slides(ix)
                    For Each shape As PowerPoint.Shape In .Shapes
                        With shape
                            If .Name = "コンテンツ プレースホルダー 2" Then
                                If .SmartArt.Nodes.Count > 0 Then
                                    ' SmartArt node collections are 1-based, so both loops run
                                    ' from 1 to Count.
                                    For node As Integer = 1 To .SmartArt.Nodes.Count
                                        If .SmartArt.Nodes(node).Nodes.Count = 3 Then
                                            For child As Integer = 1 To .SmartArt.Nodes(node).Nodes.Count
                                                ' Children are matched by position, so the same
                                                ' three texts in a different order fail.
                                                If child = 1 Then
                                                    ' Equals compares the whole text exactly, so an
                                                    ' extra space or a trailing character makes the
                                                    ' entry False.
                                                    result.AddResult(.SmartArt.Nodes(node).Nodes(child).TextFrame2.TextRange.Text.Equals("ペットボトルのフタ"))
                                                End If
                                                If child = 2 Then
                                                    result.AddResult(.SmartArt.Nodes(node).Nodes(child).TextFrame2.TextRange.Text.Equals("アルミ缶"))
                                                End If
                                                If child = 3 Then
                                                    result.AddResult(.SmartArt.Nodes(node).Nodes(child).TextFrame2.TextRange.Text.Equals("古切手"))
                                                End If
                                            Next
                                        Else
                                            ' This runs for each top-level node, so one node with
                                            ' two children adds False even when the other nodes
                                            ' match.
                                            result.AddResult(False)
                                        End If
                                    Next
                                Else
                                    result.AddResult(False)
                                End If
                            End If
                        End With
                    Next
                End With
            Else
                result.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try
        logger.Info("QE02")

        Return result.IsRight

    End Function

End Class

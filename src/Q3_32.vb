' Grades a drawing task on the slide found by its title. It collects the ink shapes lying over a
' fixed target area, exports the presentation to XML, and reads each collected shape's ink part to
' see whether its brush has the expected width, height and color. One matching stroke is enough to
' pass; no ink in the area, a failed export or any exception fails. BeforeProject prepares the
' window for a task by switching to normal view and hiding two command bars.
Imports System.Xml
Imports Microsoft.Office.Interop.PowerPoint

Public Class Q3_32
    Inherits Q3Base

    Private logger As log4net.ILog

    Public Sub New()
        logger = log4net.LogManager.GetLogger("LQ332")
    End Sub

    ''' <summary>
    ''' メイン処理前に実行する
    ''' </summary>
    Public Overrides Sub BeforeProject(isTask As Boolean)
        ' Only task runs change the view and command bars; otherwise the window is left as it is.
        If isTask Then
            App.ActiveWindow.ViewType = PpViewType.ppViewNormal

            ' アニメーション履歴メニュー▶非表示
            App.CommandBars("Comments").Visible = False
            App.CommandBars("Custom Animation").Visible = False

        End If
    End Sub

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Dim pptXmlFolder As String = ""
        Dim lineColorFlg As Boolean = False
        logger.Info("QE01")
        Try
            Dim slideNo As Integer = findSlideNumber("医療費控除とは")

            If slideNo > 0 Then
                Dim targetSlide As Slide = App.ActivePresentation.Slides(slideNo)
                Dim checkData As New List(Of String)

                For Each shape As Shape In targetSlide.Shapes
                    If shape.Type = Microsoft.Office.Core.MsoShapeType.msoInkComment Then
                        If IsSafeArea(shape.Top, shape.Left, shape.Width, shape.Height) Then
                            checkData.Add(shape.Id.ToString())
                        End If
                    ElseIf shape.Type = Microsoft.Office.Core.MsoShapeType.msoGroup Then
                        ' A group counts as ink only when its first item is ink. Every item's Id
                        ' is then added, but the area test uses the group's own bounds, so all
                        ' items pass or fail together.
                        If shape.GroupItems.Item(1).Type = Microsoft.Office.Core.MsoShapeType.msoInkComment Then
                            For i As Integer = 1 To shape.GroupItems.Count
                                If IsSafeArea(shape.Top, shape.Left, shape.Width, shape.Height) Then
                                    checkData.Add(shape.GroupItems.Item(i).Id.ToString())
                                End If
                            Next
                        End If
                    End If
                Next

                ' With no ink in the area the export is skipped and lineColorFlg stays False, so
                ' the task fails.
                If checkData.Count > 0 Then
                    Dim xmlDoc As New XmlDocument()
                    Dim nsMgr As New XmlNamespaceManager(xmlDoc.NameTable)
                    clsXml.AddNamespace(nsMgr)


                    pptXmlFolder = clsPowerPointQuest.WritePowerPointXML(App)
                    If pptXmlFolder.Length > 0 Then

                        For Each id As String In checkData
                            ' GetInkFile maps the slide number and shape Id to an ink part name; a
                            ' null or empty name skips that shape.
                            Dim inkFileName As String = clsPowerPointQuest.GetInkFile(pptXmlFolder, slideNo, id)

                            If Not String.IsNullOrEmpty(inkFileName) Then
                                xmlDoc.LoadXml(My.Computer.FileSystem.ReadAllText(IO.Path.Combine(pptXmlFolder, "ppt\ink\" & inkFileName)))

                                ' Takes the document's second top-level node, its first child and
                                ' that child's last child. Each node under it must carry name and
                                ' value attributes, otherwise reading them throws and the Catch
                                ' fails the task.
                                Dim tagList As XmlNodeList = xmlDoc.ChildNodes(1).ChildNodes(0).LastChild.ChildNodes

                                Dim matchCount As Integer = 0
                                For Each node As XmlNode In tagList
                                    Select Case node.Attributes("name").Value
                                        Case "width"
                                            If node.Attributes("value").Value = "0.05" Then
                                                matchCount += 1
                                            End If
                                        Case "height"
                                            If node.Attributes("value").Value = "0.05" Then
                                                matchCount += 1
                                            End If
                                        Case "color"
                                            If node.Attributes("value").Value = "#E71224" Then
                                                matchCount += 1
                                            End If
                                    End Select
                                Next
                                ' A stroke passes only when exactly three entries match. One
                                ' passing stroke sets the flag, and later strokes cannot clear it.
                                If matchCount = 3 Then
                                    lineColorFlg = True
                                End If
                            End If
                        Next
                    Else
                        ' Returning here still runs Finally, but skips the QE02 log line.
                        Return False
                    End If
                End If
                result.AddResult(lineColorFlg)
            Else
                result.AddResult(False)
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        Finally
            clsPowerPointQuest.DeletePowerPointXML(pptXmlFolder)
        End Try
        logger.Info("QE02")
        Return result.IsRight
    End Function
    ''' <summary>
    ''' Returns True when the shape's box overlaps or touches the target rectangle: top 422.49 to
    ''' 521.66 (422.49048 + 99.169846) and left 312.45 to 561.06 (312.45282 + 248.60378).
    ''' areaWidth is the horizontal span and areaHeight the vertical one.
    ''' </summary>
    Private Function IsSafeArea(top As Single, left As Single, width As Single, height As Single) As Boolean

        ' 座標
        Dim areaTop As Single = 422.49048
        Dim areaLeft As Single = 312.45282
        Dim areaWidth As Single = 248.60378
        Dim areaHeight As Single = 99.169846

        ' The four point_ flags test whether a corner of the target area lies inside the shape's
        ' box, edges included. For a shape at Top 400, Left 300, Width 100, Height 50, the corner
        ' at 422.49, 312.45 falls inside, so point_Min is True.
        Dim point_Min As Boolean = top <= areaTop AndAlso areaTop <= top + height AndAlso left <= areaLeft AndAlso areaLeft <= left + width
        Dim point_Max As Boolean = top <= areaTop AndAlso areaTop <= top + height AndAlso left <= areaLeft + areaWidth AndAlso areaLeft + areaWidth <= left + width
        Dim point_htoMin As Boolean = top <= areaTop + areaHeight AndAlso areaTop + areaHeight <= top + height AndAlso left <= areaLeft AndAlso areaLeft <= left + width
        Dim point_htoMax As Boolean = top <= areaTop + areaHeight AndAlso areaTop + areaHeight <= top + height AndAlso left <= areaLeft + areaWidth AndAlso areaLeft + areaWidth <= left + width
        Dim point_In As Boolean = point_Min OrElse point_Max OrElse point_htoMin OrElse point_htoMax

        ' The nonPoint_ flags cover overlaps where no area corner is inside the shape. Each tests
        ' whether one edge of the shape lies within the area's range on its axis while the spans
        ' on the other axis overlap.
        Dim nonPoint_Min_left As Boolean = False
        ' Tests the shape's top edge. A shape at Top 450, Height 20, Left 350, Width 50 sits
        ' wholly inside the area, so no corner test holds but this one does.
        If areaTop <= top And top <= areaTop + areaHeight Then
            If areaLeft + areaWidth < left Or left + width < areaLeft Then
                nonPoint_Min_left = False
            Else
                nonPoint_Min_left = True
            End If
        End If

        Dim nonPoint_Min_right As Boolean = False
        If areaTop <= top + height And top + height <= areaTop + areaHeight Then
            If areaLeft + areaWidth < left Or left + width < areaLeft Then
                nonPoint_Min_right = False
            Else
                nonPoint_Min_right = True
            End If
        End If

        Dim nonPoint_Max_left As Boolean = False
        ' Tests the shape's left edge against the area's horizontal range, catching a narrow shape
        ' that crosses the area from above to below.
        If areaLeft <= left And left <= areaLeft + areaWidth Then
            If areaTop + areaHeight < top Or top + height < areaTop Then
                nonPoint_Max_left = False
            Else
                nonPoint_Max_left = True
            End If
        End If

        Dim nonPoint_Max_right As Boolean = False
        If areaLeft <= left + width And left + width <= areaLeft + areaWidth Then
            If areaTop + areaHeight < top Or top + height < areaTop Then
                nonPoint_Max_right = False
            Else
                nonPoint_Max_right = True
            End If
        End If

        If point_In OrElse nonPoint_Min_left OrElse nonPoint_Min_right OrElse nonPoint_Max_left OrElse nonPoint_Max_right Then
            Return True
        End If

        Return False

    End Function

End Class

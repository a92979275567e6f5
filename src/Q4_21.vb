' Grades a task on the slide found by its title. A text box holding a fixed string must have an
' outer shadow of one specific type. Only when those checks pass is the presentation exported as
' XML, so the style references of the shape named "テキスト ボックス 3" can be compared. Each check is
' appended to a clsResult, and the method returns its IsRight verdict. The export folder is handed
' to DeletePowerPointXML in Finally, whether the checks pass, fail or throw.
Imports log4net
Public Class Q4_21
    Inherits Q4Base

    ''' <summary>
    ''' Writes QE01 when Mark starts, QE02 on its normal exit, and QE03 when an exception is caught.
    ''' </summary>
    Private logger As ILog

    Public Sub New()
        MyBase.New()
        logger = LogManager.GetLogger("LQ421")
    End Sub

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        ' Starts as an empty string rather than Nothing, so the Finally block can always pass it
        ' to DeletePowerPointXML, even when no export ran.
        Dim exportFolder As String = ""

        logger.Info("QE01")

        Try

            Dim pageNo As Integer
            ' A non-positive slide number is treated as the title not being found.
            pageNo = findSlideNumber("ウォーキングコース")

            If 0 < pageNo Then
                Dim slide As Microsoft.Office.Interop.PowerPoint.Slide
                slide = _PowerPoint.App.ActivePresentation.Slides(pageNo)
                ' Set when the expected text box is found. It is added as its own check after the
                ' loop, so a missing text box is recorded as a failure even though no shadow
                ' checks were added.
                Dim hitFlg As Boolean = False
                Dim shape As Microsoft.Office.Interop.PowerPoint.Shape
                For Each shape In slide.Shapes
                    If shape.Type = Microsoft.Office.Core.MsoShapeType.msoTextBox Then
                        ' The whole text must match, including the full-width space, so one extra
                        ' or missing character skips this shape.
                        If shape.TextFrame2.TextRange.Text = "歩行距離　約7km" Then
                            result.AddResult(shape.Shadow.Style = Microsoft.Office.Core.MsoShadowStyle.msoShadowStyleOuterShadow)
                            result.AddResult(shape.Shadow.Type = Microsoft.Office.Core.MsoShadowType.msoShadow23)
                            hitFlg = True
                        End If
                    End If
                Next
                result.AddResult(hitFlg)

            Else
                result.AddResult(False)
            End If

            ' The XML export runs only when every COM-level check so far has passed, so a failing
            ' answer skips the export.
            If result.IsRight Then
                Dim xd As Xml.XmlDocument
                xd = New Xml.XmlDocument
                Dim mgr As Xml.XmlNamespaceManager
                mgr = New Xml.XmlNamespaceManager(xd.NameTable)
                clsXml.AddNamespace(mgr)

                ' An empty path means the export produced nothing. The method then returns False
                ' directly, and Finally still runs.
                exportFolder = clsPowerPointQuest.WritePowerPointXML(_PowerPoint.App)
                If exportFolder.Length <= 0 Then
                    Return False
                End If

                ' The slide part is chosen by the slide's position. For example, pageNo 3 reads
                ' ppt\slides\slide3.xml under the export folder.
                xd.LoadXml(My.Computer.FileSystem.ReadAllText(System.IO.Path.Combine(exportFolder, "ppt\slides\slide" & pageNo & ".xml")))

                Dim nodeSlide As Xml.XmlNode
                Dim nodeWrk As Xml.XmlNode

                ' Walks each top-level shape of the slide tree and picks the one whose non-visual
                ' properties carry the expected name.
                For Each nodeSlide In xd.SelectNodes("p:sld/p:cSld/p:spTree/p:sp", mgr)
                    nodeWrk = nodeSlide.SelectSingleNode("./p:nvSpPr/p:cNvPr", mgr)
                    If Not IsNothing(nodeWrk) Then
                        If nodeWrk.Attributes("name").Value = "テキスト ボックス 3" Then
                            ' The line, fill and effect references are checked in that order, each
                            ' by index and theme color. A missing element at any level adds one
                            ' False and skips the deeper checks.
                            nodeWrk = nodeSlide.SelectSingleNode("./p:style/a:lnRef", mgr)
                            If Not IsNothing(nodeWrk) Then
                                result.AddResult(nodeWrk.Attributes("idx").Value = "0")


                                nodeWrk = nodeSlide.SelectSingleNode("./p:style/a:lnRef/a:schemeClr", mgr)
                                If Not IsNothing(nodeWrk) Then
                                    result.AddResult(nodeWrk.Attributes("val").Value = "accent2")
                                    nodeWrk = nodeSlide.SelectSingleNode("./p:style/a:fillRef", mgr)
                                    If Not IsNothing(nodeWrk) Then
                                        result.AddResult(nodeWrk.Attributes("idx").Value = "3")

                                        nodeWrk = nodeSlide.SelectSingleNode("./p:style/a:fillRef/a:schemeClr", mgr)
                                        If Not IsNothing(nodeWrk) Then
                                            result.AddResult(nodeWrk.Attributes("val").Value = "accent2")
                                            nodeWrk = nodeSlide.SelectSingleNode("./p:style/a:effectRef", mgr)
                                            If Not IsNothing(nodeWrk) Then
                                                result.AddResult(nodeWrk.Attributes("idx").Value = "3")
                                                nodeWrk = nodeSlide.SelectSingleNode("./p:style/a:effectRef/a:schemeClr", mgr)
                                                If Not IsNothing(nodeWrk) Then
                                                    result.AddResult(nodeWrk.Attributes("val").Value = "accent2")
                                                Else
                                                    result.AddResult(False)

                                                End If
                                            Else
                                                result.AddResult(False)

                                            End If
                                        Else
                                            result.AddResult(False)

                                        End If
                                    Else
                                        result.AddResult(False)

                                    End If

                                Else
                                    result.AddResult(False)

                                End If
                            Else
                                result.AddResult(False)
                            End If
                        End If
                    End If
                Next
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        Finally
            clsPowerPointQuest.DeletePowerPointXML(exportFolder)
        End Try


        logger.Info("QE02")
        Return result.IsRight
    End Function

End Class

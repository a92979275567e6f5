' Marks a section zoom task on slide 2 by reading both the live slide and its exported XML. The
' live slide must hold two shapes whose type reads as mixed. WritePowerPointXML then exports the
' package to a folder, and the slide XML and its relationships file are parsed. The two zoom
' pictures must link to slide4.xml and slide8.xml, and each zoom frame's position on the live
' slide is checked against fixed bounds. The export folder path is shared with the Finally block,
' which deletes it.
Imports System.IO
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint

Public Class Q4_31
    Inherits Q4Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ431")

    Protected Overrides Function Mark() As Boolean
        Dim exportFolder As String = ""
        Dim result As New clsResult

        logger.Info("QE01")

        Try
            With _PowerPoint.App.ActivePresentation
                Dim iPageNo As Integer = 2
                ' The slide index is fixed, and the same number builds the slide2.xml and
                ' slide2.xml.rels file names below.
                Dim sld As Slide = .Slides(iPageNo)
                Dim ct As Integer = 0
                For Each shp As Shape In sld.Shapes
                    ' Exactly two shapes whose Type reads msoShapeTypeMixed are required.
                    ' Otherwise Exit Try skips the XML checks with no result added, and Finally
                    ' still runs with exportFolder empty.
                    If shp.Type = MsoShapeType.msoShapeTypeMixed Then
                        ct += 1
                    End If
                Next
                If ct <> 2 Then
                    Exit Try
                End If

                'CheckPPTXFile
                Dim xmlDoc As New Xml.XmlDocument
                Dim nsmgr As New Xml.XmlNamespaceManager(xmlDoc.NameTable)
                clsXml.AddNamespace(nsmgr)
                exportFolder = WritePowerPointXML(_PowerPoint.App)
                ' An empty path means the export failed, and the mark is False.
                If exportFolder.Length <= 0 Then Return False
                xmlDoc.LoadXml(My.Computer.FileSystem.ReadAllText(Path.Combine(exportFolder, "ppt\slides\slide" & iPageNo & ".xml")))

                ' Exactly two pictures are expected; with any other count linkFlags stays 0 and
                ' the link check below fails.
                Dim n9 As Xml.XmlNodeList = xmlDoc.SelectNodes("//p:pic/p:nvPicPr/p:cNvPr", nsmgr)
                Dim targetdata As String = ""
                Dim linkFlags As Integer = 0
                If n9.Count = 2 Then
                    For Each ND As Xml.XmlNode In n9
                        ' The second attribute by position must contain the zoom name text; a
                        ' picture without it ends marking with False.
                        If ND.Attributes.Item(1).Value.IndexOf("セクション ズーム") = -1 Then
                            Return False
                        End If
                        ' Only a click hyperlink placed as the first child is followed. Its first
                        ' attribute is looked up in the slide's .rels file through
                        ' _GetXmlTargetValue to get the target part name.
                        If ND.FirstChild.Name = "a:hlinkClick" Then
                            targetdata = ND.FirstChild.Attributes(0).Value

                            'check slide2.xml.rels
                            Dim xmlDoc2 As New Xml.XmlDocument
                            Dim linkSlideName As String = ""
                            xmlDoc2.LoadXml(My.Computer.FileSystem.ReadAllText(Path.Combine(exportFolder, "ppt\slides\_rels\slide" & iPageNo & ".xml.rels")))
                            linkSlideName = clsPowerPointQuest._GetXmlTargetValue(xmlDoc2, targetdata)
                            If linkSlideName = "slide4.xml" Then
                                linkFlags = linkFlags Or 1
                            ElseIf linkSlideName = "slide8.xml" Then
                                linkFlags = linkFlags Or 2
                            End If
                        End If
                    Next
                End If
                ' A link to slide4.xml sets bit 1 and one to slide8.xml bit 2, and both are needed.
                result.AddResult(linkFlags = 3)

                ' Bounds in points for the two zoom frames. Frame 1 must lie strictly inside left
                ' 35 to right 365 and top 41 to bottom 355. Frame 2 must lie inside left 335 to
                ' right 650, with the same top and bottom.
                Dim maxBottom1 As Single = 355
                Dim maxBottom2 As Single = 355
                Dim maxRight1 As Single = 365
                Dim maxRight2 As Single = 650
                Dim minLeft1 As Single = 35
                Dim minLeft2 As Single = 335
                Dim minTop1 As Single = 41
                Dim minTop2 As Single = 41
                Dim top1 As Single = 0.0
                Dim bottom1 As Single = 0.0
                Dim top2 As Single = 0.0
                Dim bottom2 As Single = 0.0
                Dim left1 As Single = 0.0
                Dim right1 As Single = 0.0
                Dim left2 As Single = 0.0
                Dim right2 As Single = 0.0
                ' Each graphicFrame whose graphicData starts with a section zoom element is
                ' matched to its live shape through the id on its cNvPr.
                For Each n As Xml.XmlNode In xmlDoc.SelectNodes("//p:graphicFrame", nsmgr)
                    Dim test As Xml.XmlNode = n.FirstChild
                    Dim childnodes As Xml.XmlNodeList = test.ChildNodes

                    Dim n0 As Xml.XmlNode = n.SelectSingleNode("a:graphic/a:graphicData", nsmgr)
                    Dim n1 As Xml.XmlNode = n.SelectSingleNode("p:nvGraphicFramePr/p:cNvPr", nsmgr)


                    If n0.FirstChild.Name = "psez:sectionZm" Then
                        For Each nd As Xml.XmlNode In n0.FirstChild.ChildNodes
                            If nd.Name = "psez:sectionZmObj" Then
                                ' The first attribute of each zoom object is compared with two
                                ' fixed identifiers to choose which bounds apply; any other value
                                ' records False.
                                If nd.Attributes(0).Value = "{C3466BC4-36DD-4E39-8F1C-BF786719C3EE}" Then
                                    For Each sp As Shape In sld.Shapes
                                        ' CInt converts the XML id so it can equal Shape.Id; a
                                        ' frame with no matching live shape adds no result.
                                        If sp.Id = CInt(n1.Attributes("id").Value) Then
                                            'picshapes
                                            top1 = sp.Top
                                            bottom1 = sp.Top + sp.Height
                                            left1 = sp.Left
                                            right1 = sp.Left + sp.Width
                                            ' Comparisons are strict. With Left 40 and Width 300
                                            ' the right edge is 340, under 365, so it passes. Top
                                            ' 50 and Height 310 give a bottom of 360, over 355, so
                                            ' it fails.
                                            result.AddResult(minTop1 < top1)
                                            result.AddResult(maxBottom1 > bottom1)
                                            result.AddResult(minLeft1 < left1)
                                            result.AddResult(maxRight1 > right1)
                                        End If

                                    Next

                                ElseIf nd.Attributes(0).Value = "{D6A7E4B3-E2A3-44A9-9E47-D6FA936AA8C4}" Then
                                    For Each sp As Shape In sld.Shapes
                                        If sp.Id = CInt(n1.Attributes("id").Value) Then
                                            'picshapes
                                            top2 = sp.Top
                                            bottom2 = sp.Top + sp.Height
                                            left2 = sp.Left
                                            right2 = sp.Left + sp.Width
                                            result.AddResult(minTop2 < top2)
                                            result.AddResult(maxBottom2 > bottom2)
                                            result.AddResult(minLeft2 < left2)
                                            result.AddResult(maxRight2 > right2)
                                        End If

                                    Next

                                Else
                                    result.AddResult(False)
                                End If
                            End If

                        Next

                    End If

                Next
            End With

        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        Finally
            ' Runs on early return and on exceptions. exportFolder is still empty when extraction never
            ' happened.
            DeletePowerPointXML(exportFolder)
        End Try
        logger.Info("QE02")
        Return result.IsRight
    End Function

End Class

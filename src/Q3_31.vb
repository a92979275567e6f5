' Grades one slide, found by its title, by checking the zoom data in its exported XML and then the
' placement of the shapes whose names start with Slide Zoom in the live presentation. Both checks
' feed one clsResult whose IsRight is returned. Any exception counts as a failure, and Finally
' deletes the exported folder on every path.
Imports System.Xml
Imports Microsoft.Office.Interop
Public Class Q3_31
    Inherits Q3Base
    Private logger As log4net.ILog

    Public Sub New()
        logger = log4net.LogManager.GetLogger("LQ331")
    End Sub

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Dim pptXmlFolder As String = ""
        logger.Info("QE01")
        Try
            Dim slideNo As Integer = findSlideNumber("医療費の控除について")

            If slideNo > 0 Then
                Dim slide As PowerPoint.Slide = App.ActivePresentation.Slides(slideNo)

                Dim xmlDoc As New XmlDocument()
                Dim nsMgr As New XmlNamespaceManager(xmlDoc.NameTable)
                ' Registers the namespace prefixes the XPath query needs; SelectNodes throws if
                ' the a: prefix is unknown, and the Catch turns that into a failure.
                clsXml.AddNamespace(nsMgr)

                pptXmlFolder = clsPowerPointQuest.WritePowerPointXML(App)
                If pptXmlFolder.Length > 0 Then
                    ' Reads the slide part named after the slide's position, so slide 3 reads
                    ' ppt\slides\slide3.xml.
                    xmlDoc.LoadXml(My.Computer.FileSystem.ReadAllText(IO.Path.Combine(pptXmlFolder, "ppt\slides\slide" & slideNo & ".xml")))
                    Dim graphicDataNodes As XmlNodeList = xmlDoc.SelectNodes("//a:graphic/a:graphicData", nsMgr)
                    ' Exactly two graphicData elements must exist; any other count fails without
                    ' inspecting them.
                    If graphicDataNodes.Count = 2 Then
                        For Each nodegraphicData As XmlNode In graphicDataNodes
                            If nodegraphicData.FirstChild.Name = "pslz:sldZm" Then
                                Dim objnode As XmlNodeList = nodegraphicData.FirstChild.ChildNodes
                                For Each node As XmlNode In objnode
                                    If node.Name = "pslz:sldZmObj" Then
                                        ' Attributes are picked by position, so this depends on
                                        ' their order in the XML: the second attribute selects
                                        ' which expected value applies, and the first must equal
                                        ' it. An object matching neither adds no result.
                                        If node.Attributes(1).Value = "926496917" Then
                                            result.AddResult(node.Attributes(0).Value = "259")
                                        ElseIf node.Attributes(1).Value = "2496016028" Then
                                            result.AddResult(node.Attributes(0).Value = "260")
                                        End If
                                        If result.IsRight = False Then
                                            ' Leaves only the inner loop over this element's
                                            ' children; the outer loop still visits the other
                                            ' graphicData element.
                                            Exit For
                                        End If
                                    End If
                                Next

                            End If
                        Next
                    Else
                        result.AddResult(False)
                    End If
                Else
                    result.AddResult(False)
                End If
                ' Runs whether or not the XML check passed. Each matching shape must lie fully
                ' inside the bands: with Top 250 and Height 200 the bottom is 450, within 480.901,
                ' but Height 240 gives 490 and fails.
                For i As Integer = 1 To slide.Shapes.Count
                    If slide.Shapes(i).AutoShapeType = -2 AndAlso slide.Shapes(i).Name.StartsWith("Slide Zoom") Then
                        result.AddResult(slide.Shapes(i).Top >= 247.986 And slide.Shapes(i).Top + slide.Shapes(i).Height <= 480.901)
                        result.AddResult(slide.Shapes(i).Left >= 73.899 And slide.Shapes(i).Left + slide.Shapes(i).Width <= 878.601)

                        If result.IsRight = False Then
                            Exit For
                        End If
                    End If
                Next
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
End Class

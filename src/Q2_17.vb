' Marks the slide titled コース紹介. It must be slide 2 and hold exactly two pictures whose click
' hyperlinks between them reach slide3.xml and slide7.xml, and the second section must carry a
' fixed name. Links are read from an XML export made by clsPowerPointQuest, which is handed to
' DeletePowerPointXML in Finally. If the slide is not found, no check is recorded.
Imports System.IO
Imports System.Xml
Imports Microsoft.Office.Interop.PowerPoint
Imports Microsoft.Office.Interop

Public Class Q2_17
    Inherits Q2Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ217")

    Protected Overrides Function Mark() As Boolean

        Dim result As New clsResult()
        ' path is declared outside Try so that Finally can pass it on even when the export never
        ' ran or threw.
        Dim path As String
        path = ""
        logger.Info("QE01")

        Try

            Dim pageNum = findSlideNumber("コース紹介")
            If pageNum > 0 Then

                'オブジェクト用のスライドを取得
                Dim presentation = _PowerPoint.App.ActivePresentation
                Dim slide = presentation.Slides(pageNum)
                ' Position and title are separate checks, so the same title on slide 3 still fails
                ' this one.
                result.AddResult(pageNum = 2)
                result.AddResult(slide.Shapes.Title.TextFrame.TextRange.Text.Equals("コース紹介"))

                Dim _XmlDocument As New XmlDocument
                Dim _NameTable As XmlNameTable = _XmlDocument.NameTable
                Dim _XmlNamespaceManager As New XmlNamespaceManager(_NameTable)
                Call clsXml.AddNamespace(_XmlNamespaceManager)
                Dim hLinkId As String
                hLinkId = ""
                Dim linkedSlideBits As Integer
                linkedSlideBits = 0
                path = clsPowerPointQuest.WritePowerPointXML(_PowerPoint.App)
                If path.Length > 0 Then

                    ' The part name follows the slide position: pageNum 2 reads
                    ' ppt\slides\slide2.xml, and its rels file is found the same way below.
                    _XmlDocument.LoadXml(My.Computer.FileSystem.ReadAllText((System.IO.Path.Combine(path, "ppt\slides\slide" & pageNum & ".xml"))))


                    Dim picNodes = _XmlDocument.SelectNodes("//p:pic/p:nvPicPr/p:cNvPr", _XmlNamespaceManager)

                    If picNodes.Count = 2 Then
                        For Each node As XmlNode In picNodes
                            ' Only a cNvPr whose first child is a:hlinkClick counts. Its first
                            ' attribute is taken as the relationship id looked up in the rels
                            ' part.
                            If node.FirstChild.Name = "a:hlinkClick" Then
                                hLinkId = node.FirstChild.Attributes(0).Value
                                ' Get sourcelink string value from rels.xml.
                                Dim xmlDoc1 As XmlDocument = New XmlDocument()

                                Dim _pathname As String
                                _pathname = ""
                                xmlDoc1.LoadXml(My.Computer.FileSystem.ReadAllText((System.IO.Path.Combine(path, "ppt\slides\_rels\slide" & pageNum & ".xml.rels"))))

                                _pathname = clsPowerPointQuest._GetXmlTargetValue(xmlDoc1, hLinkId)

                                If _pathname = "slide3.xml" Then
                                    ' Example: both pictures linking to slide3.xml give 1 Or 1 =
                                    ' 1, which fails; any other target adds nothing.
                                    linkedSlideBits = linkedSlideBits Or 1
                                ElseIf _pathname = "slide7.xml" Then
                                    linkedSlideBits = linkedSlideBits Or 2
                                End If

                            End If
                        Next
                        ' A link to slide3.xml sets bit 1 and one to slide7.xml bit 2, and both are needed.
                        result.AddResult(linkedSlideBits = 3)

                        result.AddResult(presentation.SectionProperties.Name(2) = "サマリー セクション")
                    Else
                        result.AddResult(False)
                    End If

                Else
                    result.AddResult(False)
                End If

            End If
        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        Finally
            clsPowerPointQuest.DeletePowerPointXML(path)

        End Try

        logger.Info("QE02")
        Return result.IsRight

    End Function
End Class

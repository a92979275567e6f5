' Grades picture hyperlinks on the slide just before the one findSlideNumber reports for 図書館カレンダー.
' It exports the presentation's package XML, reads that slide's part and its relationships, and
' counts links to four target slides, then checks the second section's name. Finally deletes the
' exported folder whether grading succeeded or threw.
Imports log4net
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint
Imports System.Xml
Public Class Q5_21
    Inherits Q5Base
    Dim logger As ILog = log4net.LogManager.GetLogger("LQ521")

    Protected Overrides Function Mark() As Boolean
        Dim vRet As New clsResult()
        Dim str As String = ""
        logger.Info("QE01")
        Try

            Dim iSlideNumber As Integer = findSlideNumber("図書館カレンダー")
            ' The inspected slide is the one before the found slide; a found number of 1 gives 0
            ' here, and no check is added.
            iSlideNumber -= 1
            If iSlideNumber > 0 Then
                Dim presentation As PowerPoint.Presentation = App.ActivePresentation
                Dim slide As PowerPoint.Slide = presentation.Slides(iSlideNumber)
                Dim xmlDoc As New XmlDocument
                Dim nsmManager As New XmlNamespaceManager(xmlDoc.NameTable)
                clsXml.AddNamespace(nsmManager)
                Dim id As String = ""
                Dim cnt As Integer = 0

                str = clsPowerPointQuest.WritePowerPointXML(App)
                If str.Length > 0 Then
                    ' The Slides index doubles as the XML part number, e.g. slide 5 reads
                    ' ppt\slides\slide5.xml.
                    xmlDoc.LoadXml(My.Computer.FileSystem.ReadAllText(IO.Path.Combine(str, "ppt\slides\" & "slide" & iSlideNumber & ".xml")))
                    Dim xmlNodeList = xmlDoc.SelectNodes("//p:pic/p:nvPicPr/p:cNvPr", nsmManager)
                    If xmlNodeList.Count = 4 Then

                        For Each node As XmlNode In xmlNodeList
                            If node.FirstChild.Name = "a:hlinkClick" Then
                                ' The first attribute of the click hyperlink is used as the
                                ' relationship id and resolved through the slide's .rels part to a
                                ' target file name.
                                id = node.FirstChild.Attributes.Item(0).Value
                                Dim xmlRels As New XmlDocument
                                Dim str1 As String = ""
                                xmlRels.LoadXml(My.Computer.FileSystem.ReadAllText(IO.Path.Combine(str, "ppt\slides\_rels\" & "slide" & iSlideNumber & ".xml.rels")))
                                str1 = clsPowerPointQuest._GetXmlTargetValue(xmlRels, id)
                                ' Each picture linked to any of the four targets adds one, so two
                                ' pictures linking to slide3.xml count twice toward cnt = 4.
                                If str1 = "slide3.xml" Then
                                    cnt += 1
                                ElseIf str1 = "slide4.xml" Then
                                    cnt += 1
                                ElseIf str1 = "slide6.xml" Then
                                    cnt += 1
                                ElseIf str1 = "slide8.xml" Then
                                    cnt += 1
                                End If
                            End If
                        Next
                        vRet.AddResult(cnt = 4)
                        vRet.AddResult(presentation.SectionProperties.Name(2) = "サマリー セクション")
                    Else
                        vRet.AddResult(False)
                    End If
                Else
                    vRet.AddResult(False)
                End If
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            vRet.AddResult(False)
        Finally
            clsPowerPointQuest.DeletePowerPointXML(str)
        End Try
        logger.Info("QE02")
        Return vRet.IsRight()
    End Function
End Class

' Grades slide backgrounds from the presentation's XML. WritePowerPointXML returns a folder
' holding the written package, and each slide's XML file is inspected in turn. The three slides
' found by their titles must each have one picture background whose image file in ppt\media is
' 2847 bytes long. Any other slide with a picture background fails the question. The folder is
' deleted in Finally, including after an exception.
Imports System.Xml
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint
Imports Office = Microsoft.Office.Core

Public Class Q5_12
    Inherits MOS365.Q5Base

    '採点処理で使用するロガー
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger("LQ512")


    '採点
    Protected Overrides Function Mark() As Boolean
        Dim rtn As New clsResult
        Dim baseFolder As String = ""

        logger.Info("QE01")

        Try

            Dim presen = _PowerPoint.App.ActivePresentation
            Dim slideIndex As Integer = findSlideNumber("具体的施策①")
            Dim slideIndex2 As Integer = findSlideNumber("具体的施策②")
            Dim slideIndex3 As Integer = findSlideNumber("具体的施策③")

            Dim doc As New XmlDocument
            Dim ns As New XmlNamespaceManager(doc.NameTable)

            ' Registers the namespace prefixes so that p: and a: in the XPath queries resolve.
            Call clsXml.AddNamespace(ns) '名前空間を追加

            Dim imgRelId As String = ""
            Dim imgName As String = ""
            baseFolder = clsPowerPointQuest.WritePowerPointXML(_PowerPoint.App)

            ' An empty folder path means no XML was written, and the question fails.
            If baseFolder.Length > 0 Then
                For s As Integer = 1 To presen.Slides.Count

                    If s = slideIndex OrElse s = slideIndex2 OrElse s = slideIndex3 Then
                        ' Slide s is read from the file with the matching number; for example, s =
                        ' 2 reads ppt\slides\slide2.xml.
                        doc.LoadXml(My.Computer.FileSystem.ReadAllText(System.IO.Path.Combine(baseFolder, "ppt\slides\slide" & s & ".xml")))

                        ' Looks for a picture fill in the slide's own background properties; zero
                        ' matches or several matches fail.
                        Dim node As XmlNodeList = doc.SelectNodes("//p:bg/p:bgPr/a:blipFill", ns)

                        If node.Count = 1 Then
                            For Each n As XmlNode In node
                                If n.FirstChild.Name = "a:blip" Then
                                    ' The first attribute of a:blip is taken as the relationship
                                    ' id; if no a:blip is found, imgRelId keeps its value from an
                                    ' earlier slide.
                                    imgRelId = n.FirstChild.Attributes(0).Value
                                End If
                            Next
                        Else
                            rtn.AddResult(False)
                        End If

                        Dim docR As New XmlDocument
                        docR.LoadXml(My.Computer.FileSystem.ReadAllText(System.IO.Path.Combine(baseFolder, "ppt\slides\_rels\slide" & s & ".xml.rels")))
                        ' Looks up the target for that id in the slide's .rels file.
                        imgName = clsPowerPointQuest._GetXmlTargetValue(docR, imgRelId)

                        If imgName.Length > 0 Then
                            ' Keeps only the file name after the last slash; for example,
                            ' ../media/image3.png gives image3.png.
                            imgName = imgName.Substring(imgName.LastIndexOf("/") + 1)
                            Dim ImgFile As New System.IO.FileInfo(System.IO.Path.Combine(baseFolder, "ppt\media", imgName))

                            If ImgFile.Exists = True Then
                                ' A missing image file adds no result.
                                rtn.AddResult(ImgFile.Length = 2847)
                            End If
                        Else
                            rtn.AddResult(False)
                        End If

                    Else
                        doc.LoadXml(My.Computer.FileSystem.ReadAllText(System.IO.Path.Combine(baseFolder, "ppt\slides\slide" & s & ".xml")))
                        Dim node2 As XmlNodeList = doc.SelectNodes("//p:bg/p:bgPr/a:blipFill", ns)
                        ' Any other slide fails only when it too carries a picture background.
                        If node2.Count = 1 Then
                            rtn.AddResult(False)
                        End If
                    End If
                Next
            Else
                rtn.AddResult(False)
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            rtn.AddResult(False)
        Finally
            Call clsPowerPointQuest.DeletePowerPointXML(baseFolder)
        End Try


        logger.Info("QE02")
        Return rtn.IsRight

    End Function

End Class

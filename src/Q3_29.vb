' Grades slide 7 of the active presentation by checking it two ways. First it exports the
' presentation as XML through clsPowerPointQuest and requires exactly one picture element in the
' slide's shape tree, with a preset geometry. It then walks the slide's shapes through PowerPoint
' interop and checks the first picture placeholder's shape type, outer shadow, shadow offsets,
' line weight and white line colour. Each check is added to a clsResult, and its IsRight is
' returned. The exported folder is deleted in the Finally block whatever the outcome.
Imports log4net

Public Class Q3_29
    Inherits Q3Base

    Private logger As ILog = LogManager.GetLogger("LQ329")

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult '採点結果オブジェクト
        Dim saveFolderName As String = ""

        logger.Info("QE01")
        Try
            ' The same number selects both the interop slide and the exported part slide7.xml, so
            ' both checks look at the same slide.
            Dim PSlideIndex As Integer = 7

            If PSlideIndex > 0 Then
                Dim pptSlide As Microsoft.Office.Interop.PowerPoint.Slide = _PowerPoint.App.ActivePresentation.Slides(PSlideIndex)
                Dim CheckCnt As Integer = 0

                Dim xmlDoc As New Xml.XmlDocument
                Dim nsmgr As Xml.XmlNamespaceManager = New Xml.XmlNamespaceManager(xmlDoc.NameTable)

                clsXml.AddNamespace(nsmgr)

                Dim nodes As Xml.XmlNodeList
                ' Returns the folder holding the exported package. An empty string means nothing
                ' was exported, and grading then ends with False instead of recording results.
                saveFolderName = clsPowerPointQuest.WritePowerPointXML(_PowerPoint.App)
                If saveFolderName.Length > 0 Then
                    xmlDoc.LoadXml(My.Computer.FileSystem.ReadAllText(IO.Path.Combine(saveFolderName, "ppt\slides\slide" & PSlideIndex & ".xml")))
                    '図を取得
                    nodes = xmlDoc.SelectNodes("/p:sld/p:cSld/p:spTree/p:pic", nsmgr)
                    ' Exactly one picture element must sit directly in the shape tree. With zero
                    ' or several, CheckCnt stays 0 and the final count check fails.
                    If nodes.Count = 1 Then
                        Dim node As Xml.XmlNode = nodes(0)
                        Dim prstGeom As Xml.XmlNode
                        Dim noFill As Xml.XmlNode
                        Dim brightnessContrast As Xml.XmlNode

                        prstGeom = node.SelectSingleNode("./p:spPr/a:prstGeom", nsmgr)
                        noFill = node.SelectSingleNode("./p:spPr/a:ln/a:noFill", nsmgr)
                        ' If the picture has no blip under blipFill, this call throws, and the
                        ' Catch records a failure.
                        brightnessContrast = node.SelectSingleNode("p:blipFill/a:blip", nsmgr).SelectSingleNode("a:extLst/a:ext/a14:imgProps/a14:imgLayer/a14:imgEffect/a14:brightnessContrast", nsmgr)
                        ' Without a preset geometry on the picture, no interop checks run, so
                        ' CheckCnt stays 0 and the grade fails.
                        If Not IsNothing(prstGeom) Then
                            ' Only the first placeholder whose contained type is a picture is
                            ' checked. Exit For stops the loop there, so CheckCnt can reach at
                            ' most 1.
                            For Each PPShape As Microsoft.Office.Interop.PowerPoint.Shape In pptSlide.Shapes
                                If PPShape.Type = Microsoft.Office.Core.MsoShapeType.msoPlaceholder AndAlso PPShape.PlaceholderFormat.ContainedType = Microsoft.Office.Core.MsoShapeType.msoPicture Then
                                    Dim pptPicFrmt As Microsoft.Office.Interop.PowerPoint.PictureFormat = PPShape.PictureFormat

                                    result.AddResult(PPShape.AutoShapeType = Microsoft.Office.Core.MsoAutoShapeType.msoShapeRectangle)
                                    result.AddResult(PPShape.Shadow.Style = Microsoft.Office.Core.MsoShadowStyle.msoShadowStyleOuterShadow)
                                    ' The shadow offsets are compared as exact Single values, so
                                    ' any other offset, even a slightly different one, fails that
                                    ' check.
                                    result.AddResult(PPShape.Shadow.OffsetX = -7.4714603F)
                                    result.AddResult(PPShape.Shadow.OffsetY = 0.65366805F)
                                    result.AddResult(PPShape.Line.Weight = 10)
                                    result.AddResult(PPShape.Line.ForeColor.RGB = RGB(255, 255, 255))

                                    CheckCnt += 1
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                    ' Added on every path that loaded the XML. It fails when the picture-count
                    ' check, the geometry check or the placeholder search did not reach the
                    ' interop checks.
                    result.AddResult(CheckCnt = 1)
                Else
                    Return False
                End If
            Else
                '採点項目要確認（対象のスライドが存在しない）
                result.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        Finally
            ' Runs on every path, including the early Return False. In that case it is handed the
            ' empty folder name.
            clsPowerPointQuest.DeletePowerPointXML(saveFolderName)
        End Try

        logger.Info("QE02")
        Return result.IsRight
    End Function

End Class

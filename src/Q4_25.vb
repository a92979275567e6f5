' Prepares, cleans up and grades a task built around a copied presentation and an audio clip. When
' isTask is False, BeforeProject copies the source presentation from resources folder 4 into the
' study folder and deletes one registry value under the slide library key. AfterProject then
' deletes that value again, hides the Reuse Slides pane and deletes the copy. Mark finds the audio
' shape on the titled slide and checks its media settings through COM. It then exports the
' presentation as XML to check timing values in the slide part.
Imports log4net
Public Class Q4_25
    Inherits Q4Base

    Private logger As ILog

    Public Sub New()
        MyBase.New()
        logger = LogManager.GetLogger("LQ425")
    End Sub

    Public Overrides Sub BeforeProject(isTask As Boolean)
        If Not isTask Then

            Dim desktopPath As String
            Dim OriginFolder As String
            Dim fileMyPpt As String
            Dim fileOriginPpt As String

            desktopPath = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            OriginFolder = clsMosBase.GetResourcesFolderPath(4)

            fileMyPpt = IO.Path.Combine(desktopPath, "春夏秋冬の句.pptx")
            fileOriginPpt = IO.Path.Combine(OriginFolder, "春夏秋冬の句.pptx")

            ' Overwrite is allowed, so a copy left by an earlier run is replaced with the
            ' original.
            System.IO.File.Copy(fileOriginPpt, fileMyPpt, True)
            _PowerPoint.App.ActiveWindow.ViewType = Microsoft.Office.Interop.PowerPoint.PpViewType.ppViewNormal
            ' The value Item 1 is deleted here and again in AfterProject, so it is absent both
            ' when the task starts and after it ends.
            clsCommon.DeleteRegValue(clsMos.OfficeSlideLibraryKey, "Item 1")
        End If
    End Sub

    Public Overrides Sub AfterProject(isTask As Boolean)
        If Not isTask Then
            clsCommon.DeleteRegValue(clsMos.OfficeSlideLibraryKey, "Item 1")

            _PowerPoint.App.CommandBars("Reuse Slides").Visible = False

            Dim fileMyPpt As String

            fileMyPpt = IO.Path.Combine(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName), "春夏秋冬の句.pptx")

            IO.File.Delete(fileMyPpt)

        End If

    End Sub


    ''' <summary>
    ''' 採点します
    ''' </summary>
    ''' <returns></returns>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        ' Initialized to an empty string so Finally can always pass it to DeletePowerPointXML.
        Dim exportFolder As String = ""

        logger.Info("QE01")

        Try

            Dim pageNo As Integer
            ' The title holds a vertical tab between its two parts, which is how a line break
            ' inside a PowerPoint text range appears.
            pageNo = findSlideNumber("2024年度" + ControlChars.VerticalTab + "会員募集のご案内")

            If 0 < pageNo Then
                Dim slide As Microsoft.Office.Interop.PowerPoint.Slide
                slide = _PowerPoint.App.ActivePresentation.Slides(pageNo)

                Dim shape As Microsoft.Office.Interop.PowerPoint.Shape
                For Each shape In slide.Shapes
                    If shape.Type = Microsoft.Office.Core.MsoShapeType.msoMedia Then
                        ' Only the media shape with this exact name is graded.
                        If shape.Name = "musicguitar" Then
                            result.AddResult(shape.MediaType = Microsoft.Office.Interop.PowerPoint.PpMediaType.ppMediaTypeSound)
                            result.AddResult(shape.MediaFormat.FadeOutDuration = 0)
                            ' Fade durations are in milliseconds: no fade-out and a 500 ms
                            ' fade-in. Rewind and loop must both be off.
                            result.AddResult(shape.MediaFormat.FadeInDuration = 500)
                            result.AddResult(shape.AnimationSettings.PlaySettings.RewindMovie = Microsoft.Office.Core.MsoTriState.msoFalse)
                            result.AddResult(shape.AnimationSettings.PlaySettings.LoopUntilStopped = Microsoft.Office.Core.MsoTriState.msoFalse)

                            Dim xmlDoc As Xml.XmlDocument
                            xmlDoc = New Xml.XmlDocument
                            Dim ns As Xml.XmlNamespaceManager
                            ns = New Xml.XmlNamespaceManager(xmlDoc.NameTable)
                            clsXml.AddNamespace(ns)

                            ' The export happens inside the loop only once the named shape is
                            ' found, so exportFolder stays empty when no such shape exists.
                            exportFolder = clsPowerPointQuest.WritePowerPointXML(_PowerPoint.App)
                            If exportFolder.Length > 0 Then
                                xmlDoc.LoadXml(My.Computer.FileSystem.ReadAllText(
                                            System.IO.Path.Combine(exportFolder, "ppt\slides\slide" & pageNo & ".xml")))
                                Dim nodeList As Xml.XmlNodeList
                                ' Collects the child time-node lists of the slide's top timing
                                ' node. Exactly one is required before the deeper path is
                                ' followed.
                                nodeList = xmlDoc.SelectNodes("/p:sld/p:timing/p:tnLst/p:par/p:cTn/p:childTnLst", ns)

                                Dim node As Xml.XmlNode
                                ' The audio media node must have showWhenStopped set to 0, and a
                                ' missing node counts as a failed check.
                                node = xmlDoc.SelectSingleNode("/p:sld/p:timing/p:tnLst/p:par/p:cTn/p:childTnLst/p:audio/p:cMediaNode", ns)
                                If node IsNot Nothing Then
                                    result.AddResult(node.Attributes("showWhenStopped").Value = "0")
                                Else
                                    result.AddResult(False)
                                End If


                                If nodeList.Count = 1 Then
                                    ' Follows the fixed nesting of sequence and parallel time
                                    ' nodes down to the command behavior's time node, whose dur
                                    ' attribute must be 1.
                                    node = nodeList(0).SelectSingleNode("./p:seq/p:cTn/p:childTnLst/p:par/p:cTn/p:childTnLst/p:par/p:cTn/p:childTnLst/p:par/p:cTn/p:childTnLst/p:cmd" &
                                                                            "/p:cBhvr/p:cTn", ns)
                                    If Not IsNothing(node) Then
                                        result.AddResult(node.Attributes("dur").Value = "1")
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
            Else
                result.AddResult(False)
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

' Grades a video on one slide of the open presentation, the slide whose number findSlideNumber
' returns for the given title. Through the PowerPoint object model, each media shape must advance
' on click, not be animated, not rewind and not loop. When result.IsRight is still true after
' that, the slide's exported package XML must mark the video full-screen and must not carry a
' showWhenStopped attribute. The XML comes from clsPowerPointQuest.WritePowerPointXML, and the
' Finally block deletes that export folder. Every check is recorded in one clsResult, and its
' IsRight value is returned as the verdict.
Imports System.Xml
Imports log4net
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop

Public Class Q5_32
    Inherits Q5Base
    Private logger As ILog = LogManager.GetLogger("LQ532")

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult()
        ' Declared outside the Try so that the Finally block can pass it to the cleanup call.
        Dim xmlFolder As String = ""
        logger.Info("QE01")
        Try
            Dim slideNumber As Integer = findSlideNumber("②新規申請")
            ' A number of zero or less is treated as the slide not being found, and that case
            ' fails.
            If slideNumber > 0 Then
                Dim objSlide As PowerPoint.Slide = _PowerPoint.App.ActivePresentation.Slides(slideNumber)
                Dim foundVideoFile As Boolean = False
                For Each oShape As PowerPoint.Shape In objSlide.Shapes
                    If oShape.Type = MsoShapeType.msoMedia Then
                        foundVideoFile = True
                        result.AddResult(oShape.AnimationSettings.AdvanceMode = PowerPoint.PpAdvanceMode.ppAdvanceOnClick)
                        result.AddResult(oShape.AnimationSettings.Animate = MsoTriState.msoFalse)
                        result.AddResult(oShape.AnimationSettings.PlaySettings.RewindMovie = MsoTriState.msoFalse)
                        result.AddResult(oShape.AnimationSettings.PlaySettings.LoopUntilStopped = MsoTriState.msoFalse)
                        ' The export runs only after the object-model checks leave IsRight true;
                        ' if the slide has several media shapes, the XML checks run again for each
                        ' one.
                        If result.IsRight Then
                            Dim doc As New XmlDocument()
                            Dim objXmlNSManager As New XmlNamespaceManager(doc.NameTable)
                            clsXml.AddNamespace(objXmlNSManager)

                            xmlFolder = clsPowerPointQuest.WritePowerPointXML(_PowerPoint.App)
                            If xmlFolder.Length > 0 Then
                                ' The slide part is found from the slide's position, so slide 2
                                ' reads ppt\slides\slide2.xml.
                                doc.LoadXml(My.Computer.FileSystem.ReadAllText(System.IO.Path.Combine(xmlFolder, "ppt\slides\slide" & slideNumber & ".xml")))
                                Dim nodeVideo As XmlNode = doc.SelectSingleNode("/p:sld/p:timing/p:tnLst/p:par/p:cTn/p:childTnLst/p:video", objXmlNSManager)
                                Dim nodeVideoMedia As XmlNode = doc.SelectSingleNode("/p:sld/p:timing/p:tnLst/p:par/p:cTn/p:childTnLst/p:video/p:cMediaNode", objXmlNSManager)
                                If nodeVideo IsNot Nothing Then
                                    ' If the p:video node has no fullScrn attribute, Attributes
                                    ' returns Nothing and .Value throws, so the Catch records
                                    ' False.
                                    result.AddResult(nodeVideo.Attributes("fullScrn").Value = "1")
                                Else
                                    result.AddResult(False)
                                End If
                                If nodeVideoMedia IsNot Nothing Then
                                    ' This passes only when the attribute is absent; a
                                    ' showWhenStopped attribute with any value fails.
                                    result.AddResult((IsNothing(nodeVideoMedia.Attributes("showWhenStopped"))))
                                Else
                                    result.AddResult(False)
                                End If
                            Else
                                result.AddResult(False)
                            End If
                        End If
                    End If
                Next
                ' A slide with no media shape fails here, even though no other check was added for
                ' it.
                result.AddResult(foundVideoFile)
            Else
                result.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        Finally
            ' Runs even after an exception. If the export never ran, xmlFolder is still "".
            clsPowerPointQuest.DeletePowerPointXML(xmlFolder)
        End Try
        logger.Info("QE02")
        Return result.IsRight
    End Function
End Class

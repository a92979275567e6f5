' Grades slide backgrounds in a presentation that must have exactly 12 slides. The exported XML of
' slide 12 must hold exactly one p:bg element. Each slide's background fill colour is then
' compared through the object model: slides 3, 8 and 12 share one colour, slide 1 has another, and
' all other slides have a third. Slide 12 must also use the blank layout.
Imports System.Xml
Imports log4net
Imports Microsoft.Office.Interop

Public Class Q5_34
    Inherits Q5Base
    Private logger As ILog = LogManager.GetLogger("LQ534")

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult()
        Dim xmlFolder As String = ""
        logger.Info("QE01")
        Try
            Dim pre As PowerPoint.Presentation = _PowerPoint.App.ActivePresentation
            ' Any other slide count fails at once, and no export is made.
            If pre.Slides.Count = 12 Then
                Dim doc As New XmlDocument()
                Dim objXmlNSManager As New XmlNamespaceManager(doc.NameTable)
                clsXml.AddNamespace(objXmlNSManager)

                xmlFolder = clsPowerPointQuest.WritePowerPointXML(_PowerPoint.App)
                If xmlFolder.Length > 0 Then
                    doc.LoadXml(My.Computer.FileSystem.ReadAllText(System.IO.Path.Combine(xmlFolder, "ppt\slides\slide12.xml")))
                    Dim nodes As XmlNodeList = doc.SelectNodes("//p:bg", objXmlNSManager)

                    ' This counts every p:bg anywhere in the slide part, so a single background
                    ' defined on the slide gives 1.
                    result.AddResult(nodes.Count = 1)

                    For Each objSlide As PowerPoint.Slide In pre.Slides
                        If objSlide.SlideNumber = 3 OrElse objSlide.SlideNumber = 8 OrElse objSlide.SlideNumber = 12 Then
                            ' RGB packs red + green*256 + blue*65536, which matches the order
                            ' Office uses in ForeColor.RGB; for example, RGB(166, 183, 39) is
                            ' 2602918.
                            result.AddResult(objSlide.Background.Fill.ForeColor.RGB = RGB(166, 183, 39))
                            If objSlide.SlideNumber = 12 Then
                                result.AddResult(objSlide.Layout = PowerPoint.PpSlideLayout.ppLayoutBlank)
                            End If
                        ElseIf objSlide.SlideNumber = 1 Then
                            result.AddResult(objSlide.Background.Fill.ForeColor.RGB = RGB(65, 138, 179))
                        Else
                            result.AddResult(objSlide.Background.Fill.ForeColor.RGB = RGB(221, 221, 221))
                        End If
                    Next
                Else
                    ' The Finally block still runs on this Return, but the closing log line is
                    ' skipped.
                    Return False
                End If
            Else
                result.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        Finally
            clsPowerPointQuest.DeletePowerPointXML(xmlFolder)
        End Try
        logger.Info("QE02")
        Return result.IsRight
    End Function
End Class

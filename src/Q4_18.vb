' Marks the theme and slide size. First, clsPowerPointQuest.WritePowerPointXML writes the
' presentation out as Open XML, and theme1.xml is read with the namespaces clsXml registers to
' check the theme and colour scheme names. Next, the live slide size and every shape's size are
' compared through the object model. The Finally block hands the written folder to
' DeletePowerPointXML.
Imports System.Xml
Imports System.IO

Public Class Q4_18
    Inherits MOS365.Q4Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ418")

    ''' <summary>
    ''' 設問
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        ' dir is declared outside the Try so the Finally block can pass it to DeletePowerPointXML
        ' whether or not the reads below succeed.
        Dim dir As String = ""
        logger.Info("QE01")

        Try
            Dim xmlDoc As New Xml.XmlDocument
            Dim xmlns As New Xml.XmlNamespaceManager(xmlDoc.NameTable)
            clsXml.AddNamespace(xmlns)

            dir = clsPowerPointQuest.WritePowerPointXML(_PowerPoint.App)
            xmlDoc.LoadXml(My.Computer.FileSystem.ReadAllText(Path.Combine(dir, "ppt\theme\theme1.xml")))
            Dim theme As XmlNode = xmlDoc.SelectSingleNode("//a:theme", xmlns)
            ' A missing theme node or name attribute throws, and the Catch records that as a False
            ' entry.
            result.AddResult(clsPowerPointQuest.IsInnerInputStr(theme.Attributes("name").Value, "イオン"))

            ' The colour scheme name must equal イオン exactly, while the theme name goes through
            ' IsInnerInputStr.
            result.AddResult(theme.SelectSingleNode("./a:themeElements/a:clrScheme", xmlns).Attributes("name").Value = "イオン")

            With _PowerPoint.App.ActivePresentation
                result.AddResult(.PageSetup.SlideSize = Microsoft.Office.Interop.PowerPoint.PpSlideSizeType.ppSlideSizeOnScreen16x10)
                result.AddResult(.PageSetup.SlideHeight = 450)
                result.AddResult(.PageSetup.SlideWidth = 720)

                For i As Integer = 1 To .Slides.Count
                    Dim oSlide = .Slides(i)
                    ' Each shape on each slide adds two entries, so every shape must be strictly
                    ' narrower than 720 and shorter than 450, the slide size required just above.
                    For Each shp As Microsoft.Office.Interop.PowerPoint.Shape In oSlide.Shapes
                        result.AddResult(shp.Width < 720)
                        result.AddResult(shp.Height < 450)
                    Next
                Next
            End With

        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        Finally
            clsPowerPointQuest.DeletePowerPointXML(dir)
        End Try
        logger.Info("QE02")
        Return result.IsRight
    End Function
End Class

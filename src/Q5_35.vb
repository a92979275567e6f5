' Checks that the open presentation embeds TrueType fonts and saves only the subset of characters
' used. It does this by exporting the package XML and reading both attributes on the root
' p:presentation element of ppt\presentation.xml. Each attribute must be present and equal to 1.
Imports System.Xml
Imports log4net
Imports Microsoft.Office.Interop

Public Class Q5_35
    Inherits Q5Base
    Private logger As ILog = LogManager.GetLogger("LQ535")

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult()
        Dim xmlFolder As String = ""
        logger.Info("QE01")
        Try
            Dim doc As New XmlDocument()
            Dim objXmlNSManager As New XmlNamespaceManager(doc.NameTable)
            clsXml.AddNamespace(objXmlNSManager)

            xmlFolder = clsPowerPointQuest.WritePowerPointXML(_PowerPoint.App)
            If xmlFolder.Length > 0 Then
                doc.LoadXml(My.Computer.FileSystem.ReadAllText(System.IO.Path.Combine(xmlFolder, "ppt\presentation.xml")))
                Dim rootPresentationNode As XmlNode = doc.SelectSingleNode("/p:presentation", objXmlNSManager)

                ' AndAlso skips reading Value when the attribute is absent, so a missing attribute
                ' fails the check instead of throwing; a missing root node still throws and is
                ' caught.
                result.AddResult(Not IsNothing(rootPresentationNode.Attributes("embedTrueTypeFonts")) AndAlso rootPresentationNode.Attributes("embedTrueTypeFonts").Value = "1")
                result.AddResult(Not IsNothing(rootPresentationNode.Attributes("saveSubsetFonts")) AndAlso rootPresentationNode.Attributes("saveSubsetFonts").Value = "1")
            Else
                ' This returns before the closing log line, although the Finally block still
                ' deletes the export.
                Return False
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

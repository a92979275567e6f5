' Marks a comment on the slide found by its title. The slide must have comments, and the
' presentation is then exported to XML. The comment whose text matches the expected reply must
' carry status resolved. The export folder is deleted in Finally, where xml stays empty if no
' export was made.
Imports System.IO
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint

Public Class Q5_05
    Inherits Q5Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ505")

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Dim xml As String = ""
        logger.Info("QE01")
        Try
            Dim i As Integer = findSlideNumber("校舎一覧")
            If i > 0 Then
                If _PowerPoint.App.ActivePresentation.Slides(i).Comments.Count <> 0 Then
                    Dim xmlDoc As New Xml.XmlDocument
                    Dim nsmgr As New Xml.XmlNamespaceManager(xmlDoc.NameTable)
                    clsXml.AddNamespace(nsmgr)
                    xml = WritePowerPointXML(_PowerPoint.App)
                    If xml.Length > 0 Then
                        ' The comment part is read under one fixed file name, so a comment stored
                        ' in another part is not seen.
                        xmlDoc.LoadXml(My.Computer.FileSystem.ReadAllText(Path.Combine(xml, "ppt\comments\modernComment_106_1CDEBEA4.xml")))
                        ' ChildNodes(1) is taken as the root element, the node after the XML
                        ' declaration, and each of its children is compared by InnerText.
                        For j As Integer = 0 To xmlDoc.ChildNodes(1).ChildNodes.Count - 1
                            If xmlDoc.ChildNodes(1).ChildNodes(j).InnerText = "確認して修正しました。電話番号を確認してください。" Then
                                ' A matching comment without a status attribute adds no result.
                                If Not IsNothing(xmlDoc.ChildNodes(1).ChildNodes(j).Attributes("status")) Then
                                    result.AddResult(xmlDoc.ChildNodes(1).ChildNodes(j).Attributes("status").Value = "resolved")
                                End If
                            End If
                        Next
                    End If
                Else
                    result.AddResult(False)
                End If
            Else
                result.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        Finally
            DeletePowerPointXML(xml)
        End Try
        logger.Info("QE02")
        Return result.IsRight
    End Function


End Class

' Grades an animation on the 3D model on the slide titled わかば山ビジターセンター in two ways. Through the
' object model, each main-sequence effect on 3D Model 3 must have effect type 152. Through the
' slide's saved XML, each timing node's presetSubtype and attrName are checked. WritePowerPointXML
' exports the package to a folder, the slide part is read from there, and Finally removes the
' folder on every path, including the early return.
Imports System.IO
Imports System.Xml
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop

Public Class Q2_22
    Inherits Q2Base
    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ222")


    ''' <summary>
    ''' 採点処理の実体
    ''' </summary>
    ''' <remarks></remarks>   
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Dim folderPath As String = ""
        logger.Info("QE01")
        Try
            '3D Model "わかば山ビジターセンター"
            Dim iNo As Integer = findSlideNumber("わかば山ビジターセンター")
            If iNo > 0 Then
                Dim slide = _PowerPoint.App.ActivePresentation.Slides(iNo)
                For Each Eff As PowerPoint.Effect In slide.TimeLine.MainSequence
                    If Eff.Shape.Name = "3D Model 3" Then
                        result.AddResult(CInt(Eff.EffectType) = 152)
                    End If
                Next

                Dim mXML As New System.Xml.XmlDocument
                Dim nsmgr As New System.Xml.XmlNamespaceManager(mXML.NameTable)
                ' The p prefix in the XPath below resolves only through the namespaces registered
                ' on nsmgr here.
                clsXml.AddNamespace(nsmgr)

                folderPath = clsPowerPointQuest.WritePowerPointXML(_PowerPoint.App)
                If folderPath.Length <= 0 Then
                    Return False
                End If

                'スライドのXMLドキュメントを読み込む
                mXML.LoadXml(My.Computer.FileSystem.ReadAllText(Path.Combine(folderPath, "ppt\slides\slide" & iNo & ".xml")))

                Dim effex As XmlNodeList = mXML.SelectNodes("//p:par/p:cTn", nsmgr)
                ' Nodes that carry neither attribute add nothing, so only timing nodes that have
                ' them are judged.
                For cnt As Integer = 0 To effex.Count - 1
                    If Not IsNothing(effex(cnt).Attributes("presetSubtype")) Then
                        result.AddResult(effex(cnt).Attributes("presetSubtype").Value = "256" OrElse effex(cnt).Attributes("presetSubtype").Value = "2")
                    End If
                    If Not IsNothing(effex(cnt).Attributes("p:attrName")) Then
                        result.AddResult(effex(cnt).Attributes("p:attrName").Value = "3d.object.rotation.y")
                    End If
                Next
            Else
                result.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        Finally
            clsPowerPointQuest.DeletePowerPointXML(folderPath)
        End Try
        logger.Info("QE02")
        Return result.IsRight
    End Function
End Class

' Marks the 3D model 3D モデル 4 on the slide titled 春の植物満喫 フリーウォーキング in two ways. Its main-sequence
' animation is read through the object model, and its rotation is read from the slide XML that
' clsPowerPointQuest.WritePowerPointXML writes out. effectcnt ties the two checks together,
' counting matching animations and matching rotations, and it must end at exactly two. The Finally
' block passes the written folder to DeletePowerPointXML, also after the early return.
Imports System.Xml
Imports System.IO

Public Class Q4_20
    Inherits MOS365.Q4Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ420")

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Dim dir As String = ""
        logger.Info("QE01")
        Try

            With _PowerPoint.App.ActivePresentation
                Dim sindex As Integer = findSlideNumber("春の植物満喫 フリーウォーキング")
                If sindex > 0 Then
                    Dim oSlide As Microsoft.Office.Interop.PowerPoint.Slide = .Slides(sindex)
                    Dim effectcnt As Integer = 0
                    For Each effect As Microsoft.Office.Interop.PowerPoint.Effect In oSlide.TimeLine.MainSequence
                        ' Each effect on that shape adds two entries and raises effectcnt. Any
                        ' extra animation on it must therefore also be type 151 and not an exit,
                        ' and it still pushes the count past one.
                        If effect.Shape.Name = "3D モデル 4" Then
                            ' Exit = msoFalse means the effect must not be an exit effect.
                            result.AddResult(effect.EffectType = 151)
                            result.AddResult(effect.Exit = Microsoft.Office.Core.MsoTriState.msoFalse)
                            effectcnt += 1
                        End If
                    Next
                    Dim rotateok As Boolean = False
                    Dim xmlDoc As New Xml.XmlDocument
                    Dim xmlns As New Xml.XmlNamespaceManager(xmlDoc.NameTable)
                    clsXml.AddNamespace(xmlns)

                    dir = clsPowerPointQuest.WritePowerPointXML(_PowerPoint.App)
                    ' An empty folder path ends marking with False directly, skipping the
                    ' remaining entries and the QE02 log line.
                    If dir.Length <= 0 Then
                        Return False
                    End If
                    ' The slide part is chosen by the slide's position; for example, sindex 3
                    ' reads ppt\slides\slide3.xml.
                    xmlDoc.LoadXml(My.Computer.FileSystem.ReadAllText(Path.Combine(dir, "ppt\slides\slide" & sindex & ".xml")))
                    For Each graphicData As Xml.XmlNode In xmlDoc.SelectNodes("//a:graphic/a:graphicData", xmlns)
                        For Each child3d As Xml.XmlNode In graphicData
                            If child3d.Name = "am3d:model3d" Then
                                For Each trans As Xml.XmlNode In child3d.ChildNodes
                                    If trans.Name = "am3d:trans" Then
                                        ' The rotation is taken as the fourth child of am3d:trans.
                                        ' With fewer children, ChildNodes(3) gives Nothing, the
                                        ' attribute access throws, and the Catch records False.
                                        Dim rotNode As Xml.XmlNode = trans.ChildNodes(3)
                                        ' The node must carry ay and no other attribute, so a
                                        ' rotation that also sets other attributes does not count.
                                        If rotNode.Attributes.Count = 1 AndAlso rotNode.Attributes("ay").Value = "16200000" Then
                                            rotateok = True
                                            effectcnt += 1
                                        End If
                                    End If
                                Next
                            End If
                        Next
                    Next
                    ' One result for all graphic frames: some frame must hold the rotated model.
                    result.AddResult(rotateok)

                    ' One matching animation and one rotated model frame give 1 + 1 = 2. A second
                    ' animation or a second rotated frame makes the count miss.
                    result.AddResult(effectcnt = 2)
                Else
                    result.AddResult(False)
                End If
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

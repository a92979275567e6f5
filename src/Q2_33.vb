' Marks the 3D model on the slide titled 「家具の転倒対策」. After confirming that the slide holds a 3D
' model shape, it exports the presentation as XML files and loads that slide's XML. It then
' compares the ax, ay and az rotation attributes with fixed values. The export directory is kept
' in dirPath and deleted in the Finally block, whether marking completes, returns early or throws.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Public Class Q2_33
    Inherits Q2Base

    Private logger As log4net.ILog =
    log4net.LogManager.GetLogger("LQ233")

    ' 問題
    ' 「家具の転倒対策」というタイトルの設問です。
    ' ■問題
    ' 「家具の転倒対策」というタイトルのスライドにある図の Z 軸の回転を 600000、X 軸の回転を 1200000、Y 軸の回転を 1800000 に設定してください。


    ''' <summary>
    ''' マーキング処理
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult()
        ' Starts empty, so the Finally block has a value even when the export is never reached.
        Dim dirPath As String = ""

        logger.Info("QE01")
        Try
            With _PowerPoint.App.ActivePresentation
                Dim target As Integer = findSlideNumber("家具の転倒対策")
                If target > 0 Then
                    With .Slides(target)
                        Dim flg As Boolean = False
                        For ix As Integer = 1 To .Shapes.Count
                            ' Exit For stops at the first 3D model; with none on the slide, flg
                            ' stays False and only that failure is recorded.
                            If .Shapes(ix).Type = MsoShapeType.mso3DModel Then
                                flg = True
                                Exit For
                            End If
                        Next
                        If flg Then
                            Dim tmpFlg As Boolean = False
                            Dim xmlSlide As New Xml.XmlDocument
                            Dim xnt As Xml.XmlNameTable = xmlSlide.NameTable
                            Dim xnm As Xml.XmlNamespaceManager = New Xml.XmlNamespaceManager(xnt)
                            ' Must run before SelectNodes, because the a: prefix in the XPath has
                            ' to be registered in xnm to resolve.
                            clsXml.AddNamespace(xnm)
                            dirPath = clsPowerPointQuest.WritePowerPointXML(_PowerPoint.App)
                            ' An empty path ends marking with False, and the Finally block still
                            ' runs.
                            If dirPath.Length <= 0 Then Return False
                            ' The slide file is chosen by the slide's position: a target of 4
                            ' reads ppt\slides\slide4.xml.
                            xmlSlide.LoadXml(My.Computer.FileSystem.ReadAllText(IO.Path.Combine(dirPath, "ppt\slides\slide" & target & ".xml")))
                            For Each nd As Xml.XmlNode In xmlSlide.SelectNodes("//a:graphic/a:graphicData", xnm)
                                For Each nd1 As Xml.XmlNode In nd
                                    If nd1.Name = "am3d:model3d" Then
                                        For Each nd2 As Xml.XmlNode In nd1.ChildNodes
                                            If nd2.Name = "am3d:trans" Then
                                                ' ChildNodes is zero-based, so index 3 is the fourth
                                                ' child of am3d:trans, the element whose rotation
                                                ' attributes are read.
                                                Dim node As Xml.XmlNode = nd2.ChildNodes(3)
                                                If node.Attributes.Count = 3 Then
                                                    ' Attribute values are compared as text, so the
                                                    ' value must be exactly "1200000".
                                                    result.AddResult(node.Attributes("ax").Value = "1200000")
                                                    result.AddResult(node.Attributes("ay").Value = "1800000")
                                                    result.AddResult(node.Attributes("az").Value = "600000")
                                                    tmpFlg = True
                                                End If
                                            End If

                                        Next
                                    End If
                                Next
                                ' Added once for each graphicData element; tmpFlg is never reset,
                                ' so it shows whether a matching rotation element has been seen so
                                ' far.
                                result.AddResult(tmpFlg)

                            Next
                            flg = True
                        End If
                        result.AddResult(flg)
                    End With
                End If
            End With
        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        Finally
            clsPowerPointQuest.DeletePowerPointXML(dirPath)
        End Try
        logger.Info("QE02")

        Return result.IsRight
    End Function

End Class

' Grades a text-formatting task on the slide found for アクセス by checking one content placeholder
' twice. An Interop pass checks that its text holds both access lines in the expected font colour,
' and returns False before the XML pass if either fails. The XML pass walks the placeholder's runs
' in the exported slide XML, with four flags acting as a small state machine. Runs before the 山
' line must carry no underline or spacing, and the 山 line's runs must be single-underlined in
' accent2 with no spacing. The 地 line's runs need the same underline with spc of -80, and the
' joined run text of each line must equal the expected line.
Imports System.Drawing
Imports System.Xml
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint

Public Class Q2_14
    Inherits Q2Base
    ''' <summary>
    ''' Mark logs QE01 on entry, QE02 on exit and QE03 on an exception under this logger.
    ''' </summary>
    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ214")


    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Dim xmlfile As String = ""
        logger.Info("QE01")
        Try
            ' The search text ends with a space as written, and a result of 0 or less is graded
            ' False in the Else branch.
            Dim slideNo = findSlideNumber("アクセス ")
            If slideNo > 0 Then
                Dim slide = _PowerPoint.App.ActivePresentation.Slides(slideNo)
                ' Run texts are collected per line so that each line can be compared as a whole
                ' once its closing run is reached.
                Dim targetTxt As New List(Of String)
                Dim targetTxt2 As New List(Of String)

                ' Found marks a line's first run and Done marks its closing run ending in 分. The
                ' first line must be Done before any second-line check runs.
                Dim isAccess1Found As Boolean = False
                Dim isAccess2Found As Boolean = False
                Dim isAccess1Done As Boolean = False
                Dim isAccess2Done As Boolean = False

                Dim xmlDom As New XmlDocument
                Dim nt As XmlNameTable = xmlDom.NameTable
                Dim ns As XmlNamespaceManager = New XmlNamespaceManager(nt)
                clsXml.AddNamespace(ns)


                xmlfile = clsPowerPointQuest.WritePowerPointXML(_PowerPoint.App)
                If xmlfile.Length <= 0 Then
                    Return False
                End If
                xmlDom.LoadXml(My.Computer.FileSystem.ReadAllText(IO.Path.Combine(xmlfile, "ppt\slides\slide" & slideNo & ".xml")))

                For Each shape As PowerPoint.Shape In slide.Shapes
                    ' Both passes match the placeholder by its English or its Japanese name.
                    If shape.Name = "Content Placeholder 2" OrElse shape.Name = "コンテンツ プレースホルダー 2" Then

                        result.AddResult(shape.TextFrame.TextRange.Text Like "*山王線：西赤沢駅から徒歩5分*" AndAlso shape.TextFrame.TextRange.Text Like "*地下鉄みなと線：赤沢駅から徒歩9分*")
                        result.AddResult(shape.TextFrame.TextRange.Font.Color.RGB = 2500134) 'Black, Text 1
                    End If
                Next
                ' A failed Interop check returns at once, and the Finally block still deletes the
                ' exported files.
                If result.IsRight = False Then
                    Return False
                End If

                ' Only shapes directly under the slide's shape tree are visited, so a placeholder
                ' inside a group shape is not checked here.
                For Each shape As XmlNode In xmlDom.SelectNodes("p:sld/p:cSld/p:spTree/p:sp", ns)
                    Dim node = shape.SelectSingleNode("./p:nvSpPr/p:cNvPr", ns)
                    If (IsNothing(node) = False AndAlso (node.Attributes("name").Value = "コンテンツ プレースホルダー 2" OrElse node.Attributes("name").Value = "Content Placeholder 2")) Then
                        ' Runs are read across all paragraphs in document order, so a line split
                        ' over several runs is tracked by the flags and not per paragraph.
                        Dim rNodes = shape.SelectNodes("./p:txBody/a:p/a:r", ns)
                        For Each tmp As XmlNode In rNodes
                            Dim tnode = tmp.SelectSingleNode("./a:t", ns)
                            Dim rnode = tmp.SelectSingleNode("./a:rPr", ns)
                            If Not isAccess1Done Then
                                ' Runs before the first 山 run must have no u attribute, no uFill
                                ' and no spc. Each passing run moves straight on to the next run.
                                If Not tnode.InnerText.StartsWith("山") AndAlso Not isAccess1Found Then
                                    result.AddResult(IsNothing(rnode.Attributes("u")))
                                    result.AddResult(IsNothing(tmp.SelectSingleNode("./a:rPr/a:uFill", ns)))
                                    result.AddResult(IsNothing(rnode.Attributes("spc")))
                                    If result.IsRight Then
                                        Continue For
                                    Else
                                        Return False
                                    End If
                                End If

                                ' Example: for runs 山王線：, 西赤沢駅から and 徒歩5分, the first opens the
                                ' line here, the second is taken as a middle run, and the third
                                ' closes the line; their join equals the expected text.
                                If tnode.InnerText.StartsWith("山") AndAlso Not isAccess1Found Then
                                    isAccess1Found = True
                                    targetTxt.Add(tnode.InnerText)
                                    If IsNothing(rnode.Attributes("u")) = False Then
                                        result.AddResult(rnode.Attributes("u").Value = "sng")
                                        result.AddResult(tmp.SelectSingleNode("./a:rPr/a:uFill/a:solidFill/a:schemeClr", ns).Attributes("val").Value = "accent2")
                                        result.AddResult(IsNothing(tmp.SelectSingleNode("./a:rPr/a:uFill/a:solidFill/a:schemeClr/a:lumMod", ns)))
                                        result.AddResult(IsNothing(rnode.Attributes("spc")))
                                    Else
                                        result.AddResult(False)
                                    End If
                                    If result.IsRight Then
                                        ' A run that also ends with 分 holds the whole first line
                                        ' and closes it. P1 skips the remaining first-line checks
                                        ' for this run, and the second-line block there does
                                        ' nothing with it.
                                        isAccess1Done = tnode.InnerText.EndsWith("分")
                                        GoTo P1
                                    Else
                                        Return False
                                    End If
                                End If
                                ' The closing run gets the same underline checks, and then the
                                ' collected texts must join to the exact first line.
                                If tnode.InnerText.EndsWith("分") AndAlso Not isAccess1Done Then
                                    If isAccess1Found Then
                                        isAccess1Done = True
                                        targetTxt.Add(tnode.InnerText)
                                        If IsNothing(rnode.Attributes("u")) = False Then
                                            result.AddResult(rnode.Attributes("u").Value = "sng")
                                            result.AddResult(tmp.SelectSingleNode("./a:rPr/a:uFill/a:solidFill/a:schemeClr", ns).Attributes("val").Value = "accent2")
                                            result.AddResult(IsNothing(tmp.SelectSingleNode("./a:rPr/a:uFill/a:solidFill/a:schemeClr/a:lumMod", ns)))
                                            result.AddResult(IsNothing(rnode.Attributes("spc")))
                                        Else
                                            result.AddResult(False)
                                        End If

                                        result.AddResult(String.Join("", targetTxt.ToArray) = "山王線：西赤沢駅から徒歩5分")
                                        If result.IsRight Then
                                            GoTo P1
                                        Else
                                            Return False
                                        End If
                                    End If
                                End If

                                ' A middle run of the first line is collected and must match the
                                ' opening run's underline and spacing. A run starting with 地
                                ' before the line closes gets no checks and is not collected.
                                If Not tnode.InnerText.StartsWith("地") Then
                                    If isAccess1Found Then
                                        targetTxt.Add(tnode.InnerText)
                                        If IsNothing(rnode.Attributes("u")) = False Then
                                            result.AddResult(rnode.Attributes("u").Value = "sng")
                                            result.AddResult(tmp.SelectSingleNode("./a:rPr/a:uFill/a:solidFill/a:schemeClr", ns).Attributes("val").Value = "accent2")
                                            result.AddResult(IsNothing(tmp.SelectSingleNode("./a:rPr/a:uFill/a:solidFill/a:schemeClr/a:lumMod", ns)))
                                            result.AddResult(IsNothing(rnode.Attributes("spc")))
                                        Else
                                            result.AddResult(False)
                                        End If
                                        If result.IsRight Then
                                            Continue For
                                        Else
                                            Return False
                                        End If
                                    End If
                                End If
                            End If
P1:
                            ' After the first line closes, runs between the two lines are neither
                            ' collected nor checked. Once isAccess2Done is set, every later run is
                            ' ignored.
                            If isAccess1Done AndAlso Not isAccess2Done Then
                                ' The second line uses the same underline checks as the first, but
                                ' requires spc to be exactly -80 instead of absent.
                                If tnode.InnerText.StartsWith("地") AndAlso Not isAccess2Found Then
                                    isAccess2Found = True
                                    targetTxt2.Add(tnode.InnerText)
                                    If IsNothing(rnode.Attributes("u")) = False Then
                                        result.AddResult(rnode.Attributes("u").Value = "sng")
                                        result.AddResult(tmp.SelectSingleNode("./a:rPr/a:uFill/a:solidFill/a:schemeClr", ns).Attributes("val").Value = "accent2")
                                        result.AddResult(IsNothing(tmp.SelectSingleNode("./a:rPr/a:uFill/a:solidFill/a:schemeClr/a:lumMod", ns)))
                                        ' A run without spc makes this lookup throw. The Catch below
                                        ' then grades the task as wrong.
                                        result.AddResult(rnode.Attributes("spc").Value = "-80")
                                    Else
                                        result.AddResult(False)
                                    End If
                                    If result.IsRight Then
                                        Continue For
                                    Else
                                        Return False
                                    End If
                                End If
                                ' A failing closing run of the second line does not return here;
                                ' the failure stays in result and is returned at the end.
                                If tnode.InnerText.EndsWith("分") AndAlso Not isAccess2Done AndAlso isAccess2Found Then
                                    isAccess2Done = True
                                    targetTxt2.Add(tnode.InnerText)
                                    If IsNothing(rnode.Attributes("u")) = False Then
                                        result.AddResult(rnode.Attributes("u").Value = "sng")
                                        result.AddResult(tmp.SelectSingleNode("./a:rPr/a:uFill/a:solidFill/a:schemeClr", ns).Attributes("val").Value = "accent2")
                                        result.AddResult(IsNothing(tmp.SelectSingleNode("./a:rPr/a:uFill/a:solidFill/a:schemeClr/a:lumMod", ns)))
                                        result.AddResult(rnode.Attributes("spc").Value = "-80")
                                    Else
                                        result.AddResult(False)
                                    End If

                                    result.AddResult(String.Join("", targetTxt2.ToArray) = "地下鉄みなと線：赤沢駅から徒歩9分")
                                ElseIf Not tnode.InnerText.EndsWith("分") Then
                                    If isAccess2Found Then
                                        targetTxt2.Add(tnode.InnerText)
                                        If IsNothing(rnode.Attributes("u")) = False Then
                                            result.AddResult(rnode.Attributes("u").Value = "sng")
                                            result.AddResult(tmp.SelectSingleNode("./a:rPr/a:uFill/a:solidFill/a:schemeClr", ns).Attributes("val").Value = "accent2")
                                            result.AddResult(IsNothing(tmp.SelectSingleNode("./a:rPr/a:uFill/a:solidFill/a:schemeClr/a:lumMod", ns)))
                                            result.AddResult(rnode.Attributes("spc").Value = "-80")
                                        Else
                                            result.AddResult(False)
                                        End If
                                        If result.IsRight = False Then
                                            Return False
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If
                Next

            Else
                result.AddResult(False)
            End If
        Catch ex As Exception
            ' A run without a:t or a:rPr, or an underline without the expected colour node, throws
            ' before reaching here. Each such case is logged and graded False.
            logger.Warn("QE03")
            result.AddResult(False)
        Finally
            ' The exported files are removed on every exit from the Try, including the early
            ' Return False paths.
            clsPowerPointQuest.DeletePowerPointXML(xmlfile)
        End Try
        logger.Info("QE02")
        Return result.IsRight
    End Function


End Class

' Scores the section zooms on slide 1 of the active presentation. The live slide supplies the
' title's bottom edge, and a count of mixed-type shapes gates the rest.
' clsPowerPointQuest.WritePowerPointXML then writes the presentation out as XML. slide1.xml and
' its .rels file are parsed to check that two section-zoom pictures link to slide2.xml and
' slide6.xml. Each section-zoom graphic frame is matched back to a live shape by id so its bounds
' can be tested and the two frames checked for overlap. The exported folder is passed to
' DeletePowerPointXML in Finally on every exit.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint
Imports System.Xml
Imports Microsoft.VisualBasic.FileIO
Imports System.IO

Public Class Q1_07
    Inherits Q1Base
    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ107")

    Protected Overrides Function Mark() As Boolean

        Dim gret As New clsResult
        ' Declared outside Try so that Finally can pass it to DeletePowerPointXML. It stays empty
        ' if the export never ran.
        Dim PptxDir As String = ""
        logger.Info("QE01")
        Try
            Dim ppp = App.ActivePresentation
            ' Fixed at 1. Both the live shapes and the exported slide1.xml and slide1.xml.rels
            ' come from the first slide.
            Dim nSlideIndex As Integer = 1
            Dim sld As Slide = ppp.Slides(nSlideIndex)

            Dim GraphCnt As Integer = 0
            Dim titleBottom As Single = 0.0

            'スライドの右端
            Dim nSide_Right As Single = ppp.PageSetup.SlideWidth

            '１番目のセクションズーム画像の上端と下端
            Dim Ptr1stTop As Integer = 0
            ' Integer, so the Single positions assigned below are rounded to whole points. All Ptr
            ' values stay 0 for a frame that is never matched.
            Dim Ptr1stBottom As Integer = 0
            '１番目のセクションズーム画像の左端と右端
            Dim Ptr1stLeft As Integer = 0
            Dim Ptr1stRight As Integer = 0

            '２番目のセクションズーム画像の上端と下端
            Dim Ptr2ndTop As Integer = 0
            Dim Ptr2ndBottom As Integer = 0
            '２番目のセクションズーム画像の左端と右端
            Dim Ptr2ndLeft As Integer = 0
            Dim Ptr2ndRight As Integer = 0
            '１つめのSubtitle　2の下端
            Dim FirstSubTitle_Bottom As Single = 0

            logger.Info("QE01_1")
            For Each shp As Shape In sld.Shapes
                ' Only placeholders are considered. If several share a name, the last one's edges
                ' are kept.
                If shp.Type = MsoShapeType.msoPlaceholder Then
                    If shp.Name = "Title 1" Then
                        titleBottom = shp.Top + shp.Height
                    End If
                    If shp.Name = "Subtitle 2" Then
                        FirstSubTitle_Bottom = shp.Top
                        FirstSubTitle_Bottom += shp.Height
                    End If
                End If
            Next

            logger.Info("QE01_2")
            For Each shp As Shape In sld.Shapes
                If shp.Type = MsoShapeType.msoShapeTypeMixed Then
                    GraphCnt += 1
                End If
            Next

            logger.Info("QE01_3")
            If GraphCnt = 2 Then  '#Disable Warning BC42016 ' 暗黙的な変換
                Dim doc As New XmlDocument
                Dim nsmanager As New XmlNamespaceManager(doc.NameTable)

                ' 利用する名前空間を設定する
                clsXml.AddNamespace(nsmanager)

                logger.Info("QE01_4")
                PptxDir = clsPowerPointQuest.WritePowerPointXML(App)
                ' An empty path ends the method with False without touching gret. Finally still
                ' runs.
                If PptxDir.Length <= 0 Then
                    Return False
                End If

                logger.Info("QE01_5")
                ' The file is read as text from ppt\slides\slide1.xml inside the exported folder,
                ' using a Windows-style relative path.
                doc.LoadXml(My.Computer.FileSystem.ReadAllText(Path.Combine(PptxDir,
                                                                    "ppt\slides\slide" & nSlideIndex & ".xml")))

                '写真がセクションズーム２つ（quizletなど）の言語説明参照
                ' ｐｐｔ\slides の slide?.xmlファイル内の下記
                ' Title 1
                ' ----<a:hlinkClick r:id="rId2" action="ppaction://noaction"/>
                ' Subtitle 2
                ' ----<a:hlinkClick r:id="rId3" action="ppaction://noaction"/>
                ' ppt\slides\_rels の上記番号　slide?.xml.relsファイル内を確認
                ' "rId3" はスライド６を参照 
                ' "rId2" はスライド２を参照
                'quizlet　スライド７、　電子単語帳スライド６、　言語確認用小テストスライド４
                logger.Info("QE01_6")
                'pic/nvPicPr/cNvPrの記述を持つ　＆　name が、hlinkClickの参照を持つnodelist
                Dim node_cNvPrList As XmlNodeList = doc.SelectNodes("//p:pic/p:nvPicPr/p:cNvPr", nsmanager)

                'node_cNvPrList内の name が、hlinkClickの参照を持つ　＆　num　-1 = "rId3", -2 = "rId2"
                Dim StrRid As String = ""

                Dim num As Integer = 0

                logger.Info("QE01_7")
                ' Exactly two pictures with cNvPr nodes must be present. With any other count, all
                ' link, placement and overlap checks are skipped.
                If node_cNvPrList.Count = 2 Then
                    logger.Info("QE01_8")
                    For Each node_cNvPr As XmlNode In node_cNvPrList
                        ' The second attribute of cNvPr, taken by position, must contain セクション
                        ' ズーム. Otherwise the method returns False at once.
                        If node_cNvPr.Attributes(1).Value.IndexOf("セクション ズーム") = -1 Then
                            Return False
                        End If
                        logger.Info("QE01_9")
                        ' Only a picture whose cNvPr's first child is a:hlinkClick counts toward
                        ' num. That child's first attribute is used as the relationship id in the
                        ' .rels file.
                        If node_cNvPr.FirstChild.Name = "a:hlinkClick" Then
                            StrRid = node_cNvPr.FirstChild.Attributes(0).Value

                            logger.Info("QE01_10")
                            'node_cNvPrList内のhlinkClickのvalueに一致するname を明にする
                            Dim docR As New XmlDocument
                            Dim gotoSlideTarget As String = ""
                            docR.LoadXml(My.Computer.FileSystem.ReadAllText(Path.Combine(PptxDir,
                                                                        "ppt\slides\_rels\slide" & nSlideIndex & ".xml.rels")))
                            ' The .rels file is reloaded for each picture. _GetXmlTargetValue
                            ' receives the relationship id and returns the target compared below.
                            gotoSlideTarget = clsPowerPointQuest._GetXmlTargetValue(docR, StrRid)
                            logger.Info("QE01_11")
                            ' スライド2,　6 をチェックする
                            If gotoSlideTarget = "slide2.xml" Then
                                num += 1
                            ElseIf gotoSlideTarget = "slide6.xml" Then
                                num += 1
                            End If
                        End If
                    Next

                    logger.Info("QE01_12")
                    ' pic　をセクションズームに置き換えた場合を想定してる
                    For Each graphicFrameNode As XmlNode In doc.SelectNodes("//p:graphicFrame", nsmanager)
                        Dim graphicFrameChildList As XmlNodeList = graphicFrameNode.FirstChild.ChildNodes
                        ' SelectSingleNode returns Nothing when the path is absent. The If below
                        ' then throws and the catch scores False.
                        Dim SectionZm As XmlNode = graphicFrameNode.SelectSingleNode("a:graphic/a:graphicData", nsmanager)
                        Dim graphicFrame_cNvPr As XmlNode = graphicFrameNode.SelectSingleNode("p:nvGraphicFramePr/p:cNvPr", nsmanager)
                        ' Frames whose graphicData does not start with psez:sectionZm are skipped.
                        If SectionZm.FirstChild.Name = "psez:sectionZm" Then
                            For Each childNode As XmlNode In SectionZm.FirstChild.ChildNodes
                                If childNode.Name.ToString = "psez:sectionZmObj" Then
                                    ' The first attribute of each sectionZmObj is compared with
                                    ' two fixed strings. A frame carrying either one is located on
                                    ' the live slide by matching Shape.Id to its cNvPr id
                                    ' attribute.
                                    If childNode.Attributes(0).Value = "{0E67A39C-ABB0-4088-9442-4578F6CC6D88}" Then
                                        logger.Info("QE01_13")
                                        For Each ps1s As Shape In sld.Shapes
                                            If ps1s.Id = CInt(graphicFrame_cNvPr.Attributes("id").Value) Then
                                                ' With several matching frames, later ones overwrite
                                                ' these values, so the overlap test uses the last
                                                ' match. Each match still adds its own bound checks.
                                                Ptr1stTop = ps1s.Top
                                                Ptr1stBottom = ps1s.Top + ps1s.Height
                                                Ptr1stLeft = ps1s.Left
                                                Ptr1stRight = ps1s.Left + ps1s.Width
                                                ' セクションズーム（ID : 0E67A39C - ABB0 - 4088 - 9442 - 4578F6CC6D88）を配置する
                                                ' オートシェイプ、セクションズーム等の上端または下端が、タイトルの下端を超えて配置されているか確認する
                                                gret.AddResult(Ptr1stTop > titleBottom)
                                                ' セクションズーム（ID : 0E67A39C - ABB0 - 4088 - 9442 - 4578F6CC6D88）を配置する
                                                ' オートシェイプ、セクションズーム等の上端または下端が、１つめのSubtitle　2の上端を超えて配置されているか確認する
                                                gret.AddResult(Ptr1stBottom < 401)
                                                ' The frame must also stay inside the slide
                                                ' horizontally: its left edge past 0 and its right
                                                ' edge short of SlideWidth.
                                                gret.AddResult(Ptr1stLeft > 0)
                                                gret.AddResult(Ptr1stRight < nSide_Right)
                                            End If
                                        Next
                                    ElseIf childNode.Attributes(0).Value = "{B175BA06-021C-4DE8-82EB-D4FCE5C2BE76}" Then
                                        logger.Info("QE01_14")
                                        For Each ps2s As Shape In sld.Shapes
                                            ' Same lookup as above, filling the Ptr2nd values for
                                            ' the second string.
                                            If ps2s.Id = CInt(graphicFrame_cNvPr.Attributes("id").Value) Then
                                                Ptr2ndTop = ps2s.Top
                                                Ptr2ndBottom = ps2s.Top + ps2s.Height
                                                Ptr2ndLeft = ps2s.Left
                                                Ptr2ndRight = ps2s.Left + ps2s.Width
                                                ' セクションズーム（ID : B175BA06 - 021C - 4DE8 - 82EB - D4FCE5C2BE76）を配置する
                                                ' オートシェイプ、セクションズーム等の上端または下端が、タイトルの下端を超えて配置されているか確認する
                                                gret.AddResult(Ptr2ndTop > titleBottom)
                                                ' セクションズーム（ID : B175BA06 - 021C - 4DE8 - 82EB - D4FCE5C2BE76）を配置する
                                                ' オートシェイプ、セクションズーム等の上端または下端が、１つめのSubtitle　2の上端を超えて配置されているか確認する
                                                gret.AddResult(Ptr2ndBottom < 401)
                                                gret.AddResult(Ptr2ndLeft > 0)
                                                gret.AddResult(Ptr2ndRight < nSide_Right)
                                            End If
                                        Next
                                    End If
                                End If
                            Next
                        End If
                    Next

                    logger.Info("QE01_15")
                    'セクション壁紙の表示条件 : 1つのスライド内に配置されているセクションズーム（ID : 0E67A39C - ABB0 - 4088 - 9442 - 4578F6CC6D88)のサイズはすべて同じである
                    'あわせて2つのセクションズームオブジェクト（ID : 0E67A39C - ABB0 - 4088 - 9442 - 4578F6CC6D88)が重ならないように配置されている。
                    If Ptr1stLeft < Ptr2ndLeft Then
                        If Ptr1stBottom > Ptr2ndTop AndAlso
                            Ptr2ndBottom > Ptr1stTop Then
                            gret.AddResult(Ptr1stRight <= Ptr2ndLeft)
                        End If
                    ElseIf Ptr1stLeft > Ptr2ndLeft Then
                        If Ptr1stBottom > Ptr2ndTop AndAlso
                            Ptr2ndBottom > Ptr1stTop Then
                            gret.AddResult(Ptr2ndRight <= Ptr1stLeft)
                        End If
                    Else
                        ' Equal left edges require vertical separation instead. For example, y
                        ' 150–250 against y 260–360 gives 250 <= 260, which is True.
                        If Ptr1stBottom < Ptr2ndBottom Then
                            gret.AddResult(Ptr1stBottom <= Ptr2ndTop)
                        ElseIf Ptr2ndBottom < Ptr1stBottom Then
                            gret.AddResult(Ptr2ndBottom <= Ptr1stTop)
                        Else
                            ' Equal bottoms score False, including when both frames were never
                            ' matched and all Ptr values are still 0.
                            gret.AddResult(False)
                        End If
                    End If
                    logger.Info("QE01_16")
                    ' Both hyperlinked pictures must have resolved to one of the two target
                    ' slides.
                    gret.AddResult(num = 2)
                End If
            Else
                gret.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            gret.AddResult(False)
        Finally
            logger.Info("QE01_17")
            ' Runs after the early Return False paths too, so the exported folder is handed for
            ' deletion. PptxDir is still empty if the export never happened.
            DeletePowerPointXML(PptxDir)
            logger.Info("QE01_18")
        End Try

        logger.Info("QE02")
        Return gret.IsRight
    End Function

End Class

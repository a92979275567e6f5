' Grades the 3-D pie chart on the slide that findSlideNumber locates, which must be slide 3. The
' object model is used first to check each chart's five values, its chart style, and its legend
' and data-label font sizes. The presentation is then exported to XML parts with
' clsPowerPointQuest to read the category names from the chart part. chartFlg and chartName carry
' the last chart found in the shape loop into the XML step, and the export folder is removed in
' Finally.
Imports System.Xml
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop

Public Class Q3_08
    Inherits Q3Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ308")

    '2-3 グラフを挿入する
    Protected Overrides Function Mark() As Boolean
        Dim retResult As New clsResult
        ' The path stays empty until the export runs; it is declared before Try so that Finally
        ' can always pass it to the delete call.
        Dim strTempPath As String = ""
        '1.スライド『商品カテゴリー別売上構成比』を開き、グラフのグループ化オブジェクトに設定されている 3-D 円グラフが、次の条件を満たしているかを確認する。
        logger.Info("QE01")

        Try
            Dim slideNo As Integer = findSlideNumber("商品カテゴリー別売上構成比")
            ' Any other slide number records a failure in the Else branch, and no chart checks
            ' run.
            If slideNo = 3 Then
                Dim slide = _PowerPoint.App.ActivePresentation.Slides(slideNo)

                'グラフオブジェクトの確認
                Dim chartFlg As Boolean = False
                Dim chartName As String = ""
                For Each o As PowerPoint.Shape In slide.Shapes
                    If o.HasChart = MsoTriState.msoTrue Then
                        Dim s As PowerPoint.SeriesCollection = o.Chart.SeriesCollection
                        chartFlg = True
                        chartName = o.Name

                        'グラフデータの確認
                        Dim points As Array = s.Item(1).Values
                        ' Points are read at indices 1 through 5 against a length of 5, so the
                        ' Values array is taken to be 1-based.
                        If points.Length = 5 Then
                            '家電：1404.4万
                            retResult.AddResult(CInt(points.GetValue(1)) = 14044)
                            'パソコン：1565.4万
                            retResult.AddResult(CInt(points.GetValue(2)) = 15654)
                            'AV機器：1823.3万
                            retResult.AddResult(CInt(points.GetValue(3)) = 18233)
                            'カメラ：1491.4万
                            retResult.AddResult(CInt(points.GetValue(4)) = 14914)
                            'その他：1152.1万
                            retResult.AddResult(CInt(points.GetValue(5)) = 11521)
                        Else
                            ' A chart without exactly five points clears chartFlg and stops the
                            ' scan, so the chartFlg result fails and the XML step is skipped.
                            chartFlg = False
                            Exit For
                        End If

                        'プリセットスタイル：スタイル 7
                        retResult.AddResult(CInt(o.Chart.ChartStyle) = 258)

                        'グラフの要素を確認：織り出し
                        Dim legends As PowerPoint.LegendEntries = o.Chart.Legend.LegendEntries()
                        ' Every legend entry must be 18pt; when there are no entries, the loop
                        ' adds nothing.
                        For i = 1 To legends.Count
                            'フォントの種類：游ゴシック（本文）：Yu Gothic
                            'フォントサイズ:18pt
                            retResult.AddResult(CSng(legends.Item(i).Font.Size) = 18)
                        Next i

                        'グラフの要素を確認：織り出し
                        'データ系列の書式設定
                        Dim labels As PowerPoint.DataLabels = s.Item(1).DataLabels()
                        'フォントの種類：游ゴシック（本文）：Yu Gothic
                        'フォントサイズ:18pt
                        retResult.AddResult(CSng(labels.Item(1).Font.Size) = 18)
                        ' Only labels 1 to 5 are checked, which matches the five points confirmed
                        ' above.
                        retResult.AddResult(CSng(labels.Item(2).Font.Size) = 18)
                        retResult.AddResult(CSng(labels.Item(3).Font.Size) = 18)
                        retResult.AddResult(CSng(labels.Item(4).Font.Size) = 18)
                        retResult.AddResult(CSng(labels.Item(5).Font.Size) = 18)
                    End If
                Next
                ' This is False when no shape on the slide has a chart, or when a chart failed the
                ' five-point check.
                retResult.AddResult(chartFlg)

                If chartFlg Then
                    ' XMLファイルの書き出し
                    Dim doc As New XmlDocument
                    Dim list As XmlNodeList
                    Dim nsmgr As XmlNamespaceManager = New XmlNamespaceManager(doc.NameTable)
                    clsXml.AddNamespace(nsmgr)
                    strTempPath = clsPowerPointQuest.WritePowerPointXML(_PowerPoint.App)
                    ' The code treats an empty path as a failed export and returns before any
                    ' chart file is read.
                    If strTempPath.Length <= 0 Then
                        retResult.AddResult(False)
                        Return False
                    End If
                    ' The category check reads the part of the last chart graded above, found
                    ' through the slide's relationships.
                    doc.LoadXml(My.Computer.FileSystem.ReadAllText(GetChartFile(strTempPath, slideNo, chartName, nsmgr)))

                    'グラフデータの確認
                    '◇系列1：1月から12月の構成比 家電（153077A7.xlsxシートの「売上集計」テーブルのB3セルからB7セルの値）
                    list = doc.SelectNodes("c:chartSpace/c:chart/c:plotArea/c:pie3DChart/c:ser/c:cat/c:strRef/c:strCache/c:pt", nsmgr)
                    Dim itemValues = {"家電", "パソコン", "AV機器", "カメラ", "その他"}

                    ' This counts how many expected category names have matched in order so far.
                    Dim iItemIndex As Integer = 0
                    For Each l As XmlNode In list
                        Dim value As String = l.InnerText
                        ' Blank category names are skipped without using up an expected name.
                        If IsNothing(value) Or value = "" Then
                            Continue For
                        Else
                            If value = itemValues(iItemIndex) Then
                                iItemIndex += 1
                            Else
                                ' The first non-blank name that is out of order records a failure
                                ' and stops the scan; for example, 家電 followed by AV機器 fails at
                                ' the second name.
                                retResult.AddResult(False)
                                Exit For
                            End If
                            ' Stopping after the fifth match ignores any later pt nodes, such as
                            ' the categories repeated by another series.
                            If iItemIndex = itemValues.Length Then
                                Exit For
                            End If
                        End If
                    Next

                    ' This fails when fewer than five names matched; for example, a cache that
                    ' ends after カメラ leaves iItemIndex at 4.
                    retResult.AddResult(iItemIndex = itemValues.Length)
                End If
            Else
                retResult.AddResult(False)
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            retResult.AddResult(False)
        Finally
            clsPowerPointQuest.DeletePowerPointXML(strTempPath)
        End Try
        logger.Info("QE02")
        Return retResult.IsRight
    End Function

End Class

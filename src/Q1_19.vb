' Marks a chart task on the slide found by its title. Every chart there must show both primary
' axes, with the value axis top at 8, the category axis left at 33, and major gridlines on the
' value axis only. Exactly one content placeholder must then exist, holding a clustered column
' chart with no title or legend. The presentation is written out as XML, the linked chart part is
' loaded, and its first series name, category labels and cached values are compared with fixed
' text. Any exception counts as one failing check, and Finally passes the XML path to
' DeletePowerPointXML on every exit.
Imports System.IO
Imports System.Xml
Imports Microsoft.Office.Interop

Public Class Q1_19

    Inherits Q1Base

    Dim logger As log4net.ILog

    Public Sub New()
        logger = log4net.LogManager.GetLogger("LQ119")
    End Sub

    ''' <summary>
    ''' Checks accumulate in result and the return value is result.IsRight. The early Return False
    ''' below skips result entirely but still runs Finally.
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        ' path stays empty until the XML is written, so an earlier exit or exception hands an
        ' empty string to the Finally call.
        Dim path As String = ""

        logger.Info("QE01")
        Try
            ' Only a positive slide number counts as found. Any other value takes the outer Else
            ' and adds one failing check.
            Dim targetSlideNumber As Integer = findSlideNumber("香港ツアー参加者の推移")
            If targetSlideNumber > 0 Then
                Dim targetSlide = _PowerPoint.App.ActivePresentation.Slides(targetSlideNumber)
                Dim targetChart As PowerPoint.Chart = Nothing
                Dim nChart = 0
                Dim targetChartPosition = 0
                ' Every chart-bearing shape on the slide adds eight checks, so any extra chart is
                ' held to the same axis rules as the target.
                For Each shape As PowerPoint.Shape In targetSlide.Shapes
                    If shape.HasChart = True Then
                        Dim vertAxis = shape.Chart.Axes(PowerPoint.XlAxisType.xlValue, PowerPoint.XlAxisGroup.xlPrimary)
                        Dim horzAxis = shape.Chart.Axes(PowerPoint.XlAxisType.xlCategory, PowerPoint.XlAxisGroup.xlPrimary)
                        result.AddResult(vertAxis.Top = 8)
                        result.AddResult(horzAxis.Left = 33)
                        result.AddResult(vertAxis.HasMajorGridlines = True)
                        result.AddResult(horzAxis.HasMajorGridlines = False)
                        result.AddResult(vertAxis.HasMinorGridlines = False)
                        result.AddResult(horzAxis.HasMinorGridlines = False)
                        result.AddResult(shape.Chart.HasAxis(PowerPoint.XlAxisType.xlCategory, PowerPoint.XlAxisGroup.xlPrimary))
                        result.AddResult(shape.Chart.HasAxis(PowerPoint.XlAxisType.xlValue, PowerPoint.XlAxisGroup.xlPrimary))
                    End If
                Next
                ' Every shape name, placeholder or not, loses its final space-separated token
                ' before the comparison: "Content Placeholder 3" becomes "Content Placeholder". A
                ' name without a space gives LastIndexOf -1, Substring throws, and the Catch
                ' records failure.
                For nShape = 1 To targetSlide.Shapes.Count
                    Dim baseName As String
                    Dim lastNamePos As Integer = 0
                    baseName = targetSlide.Shapes(nShape).Name
                    lastNamePos = baseName.LastIndexOf(" ")
                    baseName = baseName.Substring(0, lastNamePos)
                    If targetSlide.Shapes(nShape).Type = Microsoft.Office.Core.MsoShapeType.msoPlaceholder AndAlso baseName = "Content Placeholder" Then
                        targetChartPosition = nShape
                        targetChart = targetSlide.Shapes(targetChartPosition).Chart
                        nChart = nChart + 1
                    End If
                Next

                ' The loop above keeps the last match, but any count other than one returns False
                ' here without recording a check.
                If targetChart Is Nothing OrElse nChart <> 1 Then
                    Return False
                End If

                result.AddResult(targetChart.HasTitle = False)
                result.AddResult(targetChart.HasLegend = False)
                ' Other chart types add one failing check and skip the XML comparison.
                If targetChart.ChartType = Microsoft.Office.Core.XlChartType.xlColumnClustered Then
                    Dim xmlDoc = New XmlDocument()
                    Dim xmlNsMgr As XmlNamespaceManager = New XmlNamespaceManager(xmlDoc.NameTable)
                    clsXml.AddNamespace(xmlNsMgr)
                    path = clsPowerPointQuest.WritePowerPointXML(_PowerPoint.App)
                    If path.Length > 0 Then
                        ' The chart part read is the one that the matched placeholder's frame links
                        ' to through the slide's relationships.
                        xmlDoc.LoadXml(My.Computer.FileSystem.ReadAllText(GetChartFile(path, targetSlideNumber, targetSlide.Shapes(targetChartPosition).Name, xmlNsMgr)))
                        ' Only the first node of each list, which is the first series of the bar
                        ' chart, is examined. An index past the end returns Nothing from
                        ' XmlNodeList, and the resulting exception is caught as a failure.
                        Dim seriesNameNodes = xmlDoc.SelectNodes("/c:chartSpace/c:chart/c:plotArea/c:barChart/c:ser/c:tx/c:strRef/c:strCache", xmlNsMgr)
                        Dim categoryNodes = xmlDoc.SelectNodes("/c:chartSpace/c:chart/c:plotArea/c:barChart/c:ser/c:cat/c:strRef/c:strCache", xmlNsMgr)
                        Dim valueNodes = xmlDoc.SelectNodes("/c:chartSpace/c:chart/c:plotArea/c:barChart/c:ser/c:val/c:numRef/c:numCache", xmlNsMgr)
                        result.AddResult(seriesNameNodes(0).InnerText = "人数")
                        ' In a string cache, child 0 is ptCount, whose value attribute must be 4.
                        ' Children 1 to 4 are the category points in order.
                        result.AddResult(categoryNodes(0).ChildNodes(0).Attributes(0).InnerText = "4")
                        result.AddResult(categoryNodes(0).ChildNodes(1).InnerText = "2019年")
                        result.AddResult(categoryNodes(0).ChildNodes(2).InnerText = "2020年")
                        result.AddResult(categoryNodes(0).ChildNodes(3).InnerText = "2021年")
                        result.AddResult(categoryNodes(0).ChildNodes(4).InnerText = "2022年")
                        ' A number cache with formatCode present puts ptCount at child 1 and the
                        ' four values at children 2 to 5. Without formatCode every index shifts by
                        ' one and these checks fail.
                        result.AddResult(valueNodes(0).ChildNodes(1).Attributes(0).InnerText = "4")
                        result.AddResult(valueNodes(0).ChildNodes(2).InnerText = "690")
                        result.AddResult(valueNodes(0).ChildNodes(3).InnerText = "451")
                        result.AddResult(valueNodes(0).ChildNodes(4).InnerText = "574")
                        result.AddResult(valueNodes(0).ChildNodes(5).InnerText = "748")
                    Else
                        result.AddResult(False)
                    End If

                Else
                    '問題にあったグラフが本番スライドになかった場合はマーク失敗
                    result.AddResult(False)
                End If

            Else
                '問題にあったスライドが本番スライドになかった場合はマーク失敗
                result.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        Finally
            clsPowerPointQuest.DeletePowerPointXML(path)
        End Try

        logger.Info("QE02")
        Return result.IsRight

    End Function


End Class

' Grades one task by exporting the active presentation's package to a temporary folder, reading
' the chart's user-shape drawing part as XML and comparing fixed positions in it against the
' expected arrow name, text, width and height. The temporary export is removed in the Finally
' block whichever way the check ends.
Imports Microsoft.Office.Interop

Public Class Q3_09
    Inherits Q3Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ309")

    '----------------------------------------------------------------------
    ' [機能] スライドオブジェクトなどの得点を採点する関数
    ' [引数] なし
    ' [戻値] True:正解 False:不正解
    ' [備考]
    '----------------------------------------------------------------------
    Protected Overrides Function Mark() As Boolean

        Dim ret As New clsResult
        ' Starts empty so the Finally block has a value to pass even when the export was never
        ' reached.
        Dim temppath As String = ""

        logger.Info("QE01")

        Try
            Dim slideNumber As Integer = Me.findSlideNumber("店舗別売上実績と達成率")

            ' When the slide is not found, no check is recorded at all.
            If slideNumber > 0 Then

                Dim slide As PowerPoint.Slide = _PowerPoint.App.ActivePresentation.Slides(slideNumber)
                Dim shp As PowerPoint.Shape

                ';_PowerPointからddocxディレクトリにコピーされた方を読む
                Dim xmlDoc As New System.Xml.XmlDocument()

                Dim manager As New System.Xml.XmlNamespaceManager(xmlDoc.NameTable)
                clsXml.AddNamespace(manager)

                '読み込むxmlを選択
                temppath = clsPowerPointQuest.WritePowerPointXML(_PowerPoint.App)

                xmlDoc.LoadXml(My.Computer.FileSystem.ReadAllText(IO.Path.Combine(temppath, "ppt\drawings\drawing1.xml")))

                ' The checks below walk fixed child indices under the first userShapes node, so
                ' any change in element order breaks them, and a missing node raises an exception
                ' that is recorded as False; sizes are in EMU at 360000 per centimetre, so 5.5 cm
                ' is 1980000 and 2 cm is 720000.
                Dim nodelist As Xml.XmlNodeList = xmlDoc.SelectNodes("//c:userShapes", manager)

                'xml確認Valueを参照して値を取得
                ' 下矢印の名前
                ret.AddResult(nodelist(0).ChildNodes(1).ChildNodes(2).ChildNodes(0).ChildNodes(0).Attributes(1).Value = "矢印: 下 2")
                ' 下矢印の文字列
                ret.AddResult(nodelist(0).ChildNodes(1).ChildNodes(2).InnerText = "売上1位")
                ' 図形の幅 5.5cm（EMU）
                ret.AddResult(nodelist(0).ChildNodes(1).ChildNodes(1).Attributes(0).Value = "1980000")
                ' 図形の高さ 2cm（EMU）
                ret.AddResult(nodelist(0).ChildNodes(1).ChildNodes(1).Attributes(1).Value = "720000")

            End If
        Catch ex As Exception
            logger.Warn("QE03")
            ret.AddResult(False)
        Finally
            clsPowerPointQuest.DeletePowerPointXML(temppath)
        End Try
        logger.Info("QE02")

        '結果を返す
        Return ret.IsRight


    End Function

End Class

' Grades whether the active presentation is set to be recommended read-only. It exports the
' presentation to a temporary folder of XML parts through clsPowerPointQuest, parses
' ppt\presProps.xml, and looks for a readonlyRecommended element whose second attribute is "1".
' The folder is deleted in Finally whether or not parsing succeeds.
Imports System.Xml

Public Class Q3_06
    Inherits Q3Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ306")

    'プレゼンテーションの管理
    Protected Overrides Function Mark() As Boolean
        Dim retResult As New clsResult
        ' The path is declared before Try so that Finally can pass it to the delete call even when
        ' the export throws.
        Dim strTempPath As String = ""
        '1.プレゼンテーション『100230A』を開き、次の条件を満たしているかを確認する。
        logger.Info("QE01")

        Try
            Dim work = _PowerPoint.App.ActivePresentation

            'XML書き込み
            Dim doc As New XmlDocument
            Dim list As XmlNodeList
            Dim nsmgr As XmlNamespaceManager = New XmlNamespaceManager(doc.NameTable)
            clsXml.AddNamespace(nsmgr)
            strTempPath = clsPowerPointQuest.WritePowerPointXML(_PowerPoint.App)
            Dim isReadonlyRecommended As Boolean = False
            doc.LoadXml(My.Computer.FileSystem.ReadAllText(IO.Path.Combine(strTempPath, "ppt\presProps.xml")))
            list = doc.SelectNodes("//p:extLst", nsmgr)
            For i As Integer = 0 To list.Count - 1
                ' Only the fourth child of each p:extLst is inspected, and within it only its
                ' first child, so a readonlyRecommended element in any other position is not
                ' found.
                If list(i).ChildNodes.Count >= 4 Then
                    If list(i).ChildNodes(3).ChildNodes(0).LocalName = "readonlyRecommended" Then
                        If list(i).ChildNodes(3).ChildNodes(0).Attributes(1).Value = "1" Then
                            isReadonlyRecommended = True
                        End If
                    End If
                End If
            Next
            '読み取り専用で表示：はい（既定の設定：いいえ）
            retResult.AddResult(isReadonlyRecommended)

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

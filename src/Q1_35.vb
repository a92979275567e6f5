' Marks a task by reading the saved theme XML. WritePowerPointXML writes the active presentation's
' parts to a cache folder. Mark then loads ppt\theme\theme1.xml, requires the color scheme's name
' attribute to be 「青」 and requires the presentation to be marked Final. The cache folder is passed
' to DeletePowerPointXML whether or not the checks succeed.
Imports Microsoft.Office.Interop

Public Class Q1_35
    Inherits Q1Base
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger("LQ135")

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult

        Dim xmlCacheFolder As String = ""
        Try
            'スライドマスタに適用するテーマが「青」であることを確認

            Dim document As New Xml.XmlDocument()
            Dim namespaceManager = New Xml.XmlNamespaceManager(document.NameTable)
            ' The a: prefix in the XPath below resolves only through the namespaces registered
            ' here.
            clsXml.AddNamespace(namespaceManager)

            xmlCacheFolder = clsPowerPointQuest.WritePowerPointXML(_PowerPoint.App)

            ' Only theme1.xml is read, so only the first theme part is checked.
            document.LoadXml(My.Computer.FileSystem.ReadAllText(IO.Path.Combine(xmlCacheFolder, "ppt\theme\theme1.xml")))
            'テーマのカラーを確認
            Dim color = document.SelectSingleNode("//a:theme", namespaceManager).SelectSingleNode("./a:themeElements/a:clrScheme", namespaceManager)
            result.AddResult(color.Attributes("name").Value = "青")

            result.AddResult(_PowerPoint.App.ActivePresentation.Final)
        Catch ex As Exception
            result.AddResult(False)
        Finally
            ' Runs on both success and failure, so cache output is handed off for removal even
            ' when loading or parsing throws.
            clsPowerPointQuest.DeletePowerPointXML(xmlCacheFolder)
        End Try

        Return result.IsRight
    End Function
End Class

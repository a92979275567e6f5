Imports System.Xml

Public Class clsXml

    ''' <summary>
    ''' Nothing for a missing or broken file; a new empty document instead when create is True.
    ''' </summary>
    Public Shared Function LoadXml(ByVal filePath As String, ByVal create As Boolean) As XmlDocument
        Dim document As New XmlDocument
        Try
            document.Load(filePath)
        Catch ex As Exception
            If create Then
                Return New XmlDocument
            End If
            Return Nothing
        End Try
        Return document
    End Function

    Public Shared Function GetRootNode(ByVal document As XmlDocument) As XmlNode
        If IsNothing(document) Then
            Return Nothing
        End If
        Return document.DocumentElement
    End Function

    Public Shared Sub AddNamespace(ByVal manager As XmlNamespaceManager)
        For Each item As String() In clsMos.XmlNamespaceList
            manager.AddNamespace(item(0), item(1))
        Next
    End Sub
End Class

Imports System.Xml

''' <summary>
''' One mock exam: its number and the list of its quests, read from the exam's text.xml and, for a
''' resumed exam, from the results written by GetResultXml.
''' </summary>
Public Class clsExam
    Public ExamNo As Short = 0
    Public IsRandom As Boolean = False
    Public QuestList As New List(Of clsExamQuest)

    ''' <summary>
    ''' Builds QuestList from the root of the exam's text.xml.
    ''' </summary>
    Public Function SetExamXml(ByVal rootNode As XmlNode) As Boolean
        If IsNothing(rootNode) Then
            Return False
        End If
        If Me.ExamNo = 0 Then
            Me.ExamNo = CShort(rootNode.Attributes("no").Value)
        End If
        ' A quest list read back from results is kept; only a new exam is built from the text.
        If Me.QuestList.Count > 0 Then
            Return True
        End If
        For Each node As XmlNode In rootNode.SelectNodes("quest")
            Dim quest As New clsExamQuest With {.ExamNo = Me.ExamNo, .IsRandom = Me.IsRandom}
            If Not quest.SetQuestXml(node, Nothing) Then
                Return False
            End If
            Me.QuestList.Add(quest)
        Next
        Return True
    End Function

    ''' <summary>
    ''' Reads the exam's number and kind from an "exam" element written by GetResultXml.
    ''' </summary>
    Public Function SetResultExamInfo(ByVal examNode As XmlNode) As Boolean
        Try
            Me.ExamNo = CShort(examNode.Attributes("examNo").Value)
            Me.IsRandom = CBool(examNode.Attributes("isRandom").Value)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Rebuilds each quest with its results from an "exam" element, finding its text in the
    ''' exam's text.xml (xmlDocList(examNo - 1)).
    ''' </summary>
    Public Function SetQuestXml(ByVal xmlDocList As List(Of XmlNode), ByVal examNode As XmlNode) As Boolean
        Me.QuestList.Clear()
        For Each resultNode As XmlNode In examNode.SelectNodes("quest")
            Dim quest As New clsExamQuest With {
                .ExamNo = CShort(resultNode.Attributes("examNo").Value),
                .QuestNo = CShort(resultNode.Attributes("questNo").Value),
                .IsRandom = Me.IsRandom}
            Dim questNode As XmlNode = xmlDocList(quest.ExamNo - 1).SelectSingleNode(String.Format("quest[@idx='{0}']", quest.QuestNo))
            If IsNothing(questNode) OrElse Not quest.SetQuestXml(questNode, resultNode) Then
                Return False
            End If
            Me.QuestList.Add(quest)
        Next
        Return True
    End Function

    Public Function GetResultXml(ByVal document As XmlDocument, ByVal isGetReview As Boolean) As XmlElement
        Dim examElement As XmlElement = document.CreateElement("exam")
        examElement.SetAttribute("examNo", Me.ExamNo)
        examElement.SetAttribute("isRandom", Me.IsRandom)
        For Each quest As clsExamQuest In Me.QuestList
            examElement.AppendChild(quest.GetResultXml(document, isGetReview))
        Next
        Return examElement
    End Function
End Class

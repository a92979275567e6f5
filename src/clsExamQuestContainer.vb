Imports System.Windows.Forms
Public Class clsExamQuestContainer
    ''' <summary>
    ''' Held 0-based: a questIndex attribute of "3" in the XML is stored as 2.
    ''' </summary>
    Public QuestIndex As Integer        '−1の値（先頭の問題は 0）
    Public ExamQuest As clsExamQuest = Nothing

    ''' <summary>
    ''' Returns True only when a quest in exam.QuestList matches both examNo and questNo. A missing
    ''' attribute or non-numeric value throws, which is logged and gives False.
    ''' </summary>
    Public Function SetQuestXml(ByRef exam As clsExam, ByVal questXml As Xml.XmlNode) As Boolean
        Dim logger As log4net.ILog = log4net.LogManager.GetLogger("L011")

        Try
            'XMLを読み込み、1つの問題を起動する場合の情報にする
            QuestIndex = CInt(questXml.Attributes("questIndex").Value) - 1
            Dim q = questXml.Item("quest")
            Dim examNo = CShort(q.Attributes("examNo").Value)
            Dim questNo = CShort(q.Attributes("questNo").Value)

            '問題のxmlから問題情報を取り出す
            For j As Integer = 0 To exam.QuestList.Count - 1
                ' Both numbers must match, and the first match in list order is kept.
                If exam.QuestList(j).ExamNo = examNo And
                        exam.QuestList(j).QuestNo = questNo Then
                    ExamQuest = exam.QuestList(j)
                    Exit For
                End If
            Next
        Catch ex As Exception
            logger.Error(ex.ToString)
            Return False
        End Try
        Return ExamQuest IsNot Nothing
    End Function

    ''' <summary>
    ''' Needs ExamQuest set, normally by a successful SetQuestXml. Writes a container element with a
    ''' nested quest element in the shape SetQuestXml reads.
    ''' </summary>
    Public Function GetResultXml(ByVal document As Xml.XmlDocument) As System.Xml.XmlElement
        Dim container = document.CreateElement("container")
        ' Converted back to 1-based, so the output reads back through SetQuestXml.
        container.SetAttribute("questIndex", CStr(QuestIndex + 1))

        Dim questNode = document.CreateElement("quest")
        questNode.SetAttribute("examNo", CStr(ExamQuest.ExamNo))
        questNode.SetAttribute("questNo", CStr(ExamQuest.QuestNo))
        container.AppendChild(questNode)

        Return container
    End Function
End Class

' Saves an exam session that is still in progress to one XML file in the history folder, and
' restores it later. The constructor loads that file once into xmlDoc, and every Read method and
' WriteBackupXml works on that shared document. If loading failed, each read returns Nothing,
' None, False or 0, and a write returns False. To restore, ReadBackupXml rebuilds the exam, which
' is then passed to ReadBackupContainerListXml. The review mode, random flag and container index
' come from attributes of the questContainer element that WriteBackupXml saves.
Option Explicit On

Imports System.Xml
Imports System.IO

Public Class clsBackup
  Private xmlDoc As XmlDocument = Nothing
  ''' <summary>
  ''' The path is Shared and computed once, on first use of the class, so IsExist and
  ''' DeleteBackupXml work without an instance.
  ''' </summary>
  Private Shared _FilePath As String = Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup.xml")
  Private logger As log4net.ILog = log4net.LogManager.GetLogger("LC06")

  Sub New()
    xmlDoc = clsXml.LoadXml(_FilePath, True)
  End Sub

  Public Shared Function IsExist() As Boolean
    Return File.Exists(_FilePath)
  End Function

  Public Shared Function DeleteBackupXml() As Boolean
    ' The method returns True once File.Delete returns, and any exception File.Delete raises
    ' reaches the caller.
    File.Delete(_FilePath)
    Return True
  End Function

  Public Function ReadBackupXml() As clsExam
    If IsNothing(xmlDoc) Then
      Return Nothing
    End If

    Dim exam As clsExam = Nothing
    Try
      Dim xmlDocList As List(Of XmlNode) = New List(Of XmlNode)
      ' Loads the root node of each exam text file, numbered 1 to ExamQty, so exam n sits at
      ' xmlDocList(n - 1); with ExamQty 3, exam 2 is at index 1.
      For i As Int16 = 1 To clsMosBase.ExamQty
        xmlDocList.Add(clsXml.GetRootNode(clsXml.LoadXml(clsMosBase.GetExamTextFilePath(i), False)))
      Next

      Dim rootNode As XmlNode = clsXml.GetRootNode(xmlDoc)
      ' Only the first exam element is used, because Exit For ends the scan. A failure in
      ' SetResultExamInfo or SetQuestXml makes the whole restore Nothing.
      For Each node As XmlNode In rootNode
        If node.Name = "exam" Then
          exam = New clsExam
          If Not exam.SetResultExamInfo(node) Then
            Return Nothing
          End If

          If Not exam.SetQuestXml(xmlDocList, node) Then
            Return Nothing
          End If

          Exit For
        End If
      Next

      If Not IsNothing(exam) Then
        ' For any exam number other than ExamRandomNo, the exam's own text file is applied through
        ' the one-based ExamNo, so ExamNo 3 reads xmlDocList(2). The random-exam number skips this
        ' step.
        If exam.ExamNo <> clsMosBase.ExamRandomNo Then
          If Not exam.SetExamXml(xmlDocList(exam.ExamNo - 1)) Then
            Return Nothing
          End If
        End If
      End If
    Catch ex As Exception
      logger.Error(ex.ToString)
      Return Nothing
    End Try

    Return exam
  End Function

  ''' <summary>
  ''' Builds one clsExamQuestContainer per container child of questContainer, in document order,
  ''' each set up against exam. One failing container returns Nothing rather than a partial list.
  ''' </summary>
  Public Function ReadBackupContainerListXml(ByRef exam As clsExam) As List(Of clsExamQuestContainer)
    Dim questContainerList As New List(Of clsExamQuestContainer)
    If IsNothing(xmlDoc) Then
      Return Nothing
    End If

    Try
      Dim conNode As XmlNode = clsXml.GetRootNode(xmlDoc)("questContainer")

      For Each node As XmlNode In conNode
        If node.Name = "container" Then
          Dim qCon As New clsExamQuestContainer
          If Not qCon.SetQuestXml(exam, node) Then
            Return Nothing
          End If

          questContainerList.Add(qCon)
        End If
      Next
    Catch ex As XmlException
      logger.Error(ex.ToString)
      Return Nothing
    End Try

    Return questContainerList
  End Function

  Public Function ReadBackupReviewModeXml() As fomExam.ReviewModes
    If IsNothing(xmlDoc) Then
      Return fomExam.ReviewModes.None
    End If

    Try
      ' The attribute holds the integer that WriteBackupXml wrote, for example "2", and CType
      ' turns it back into the enum member with that value.
      Return CType(clsXml.GetRootNode(xmlDoc)("questContainer").Attributes("reviewMode").Value, fomExam.ReviewModes)
    Catch ex As XmlException
      logger.Error(ex.ToString)
    End Try

    Return fomExam.ReviewModes.None
  End Function

  Public Function ReadBackupRandomModeXml() As Boolean
    If IsNothing(xmlDoc) Then
      Return False
    End If

    Try
      ' randomMode was written from exam.IsRandom, so its text is the Boolean's string form, which
      ' CType parses back.
      Return CType(clsXml.GetRootNode(xmlDoc)("questContainer").Attributes("randomMode").Value, Boolean)
    Catch ex As XmlException
      logger.Error(ex.ToString)
    End Try

    Return False
  End Function

  Public Function ReadBackupQuestContainerIndexXml() As Integer
    If IsNothing(xmlDoc) Then
      Return 0
    End If

    Try
      Return CType(clsXml.GetRootNode(xmlDoc)("questContainer").Attributes("questContainerIndex").Value, Integer)
    Catch ex As XmlException
      logger.Error(ex.ToString)
    End Try

    Return 0
  End Function

  Public Function WriteBackupXml(exam As clsExam, questContainerList As List(Of clsExamQuestContainer), reviewMode As fomExam.ReviewModes, questContainerIndex As Integer) As Boolean
    Dim blnRet As Boolean = True
    If IsNothing(xmlDoc) Then
      Return False
    End If

    Try
      ' The loaded document is reused. A missing root gets a new "root" element, and RemoveAll
      ' clears the previous backup's children and attributes, so each save replaces the whole
      ' content.
      Dim rootNode As XmlNode = clsXml.GetRootNode(xmlDoc)
      If IsNothing(rootNode) Then
        rootNode = xmlDoc.CreateElement("root")
        xmlDoc.AppendChild(rootNode)
      End If
      rootNode.RemoveAll()
      ' The exam result is appended before questContainer, and ReadBackupXml finds it by scanning
      ' root children for "exam".
      rootNode.AppendChild(exam.GetResultXml(xmlDoc, True))

      Dim containerListNode As XmlElement = xmlDoc.CreateElement("questContainer")
      containerListNode.SetAttribute("reviewMode", CType(reviewMode, Integer))
      containerListNode.SetAttribute("questContainerIndex", questContainerIndex)
      containerListNode.SetAttribute("randomMode", exam.IsRandom)

      For i As Int32 = 0 To questContainerList.Count - 1
        Dim containerNode As XmlElement = questContainerList(i).GetResultXml(xmlDoc)
        ' idx numbers containers from 1 in list order. ReadBackupContainerListXml rebuilds the
        ' list in document order.
        containerNode.SetAttribute("idx", i + 1)
        containerListNode.AppendChild(containerNode)
      Next
      rootNode.AppendChild(containerListNode)

      ' Save overwrites the backup file. Only XmlException is turned into a False result; other
      ' exceptions reach the caller.
      xmlDoc.Save(_FilePath)
    Catch ex As XmlException
      logger.Error(ex.ToString)
      blnRet = False
    End Try


    Return blnRet
  End Function

End Class

''' <summary>
''' Every exam's text builds its 35 quests, each with its grader, and each project's file opens.
''' </summary>
Public Class ExamDataTests
    <Fact>
    Public Sub AllFiveExamsBuildTheirQuestsAndOpenTheirProjects()
        For examNo As Short = 1 To clsMosBase.ExamQty
            Dim exam As clsExam = ExamRun.LoadExam(examNo)
            Assert.Equal(35, exam.QuestList.Count)
            For Each quest As clsExamQuest In exam.QuestList
                ' Each grader's class name is built from the exam and quest numbers, with the
                ' quest padded to two digits: exam 2, quest 7 gives Q2_07.
                Assert.Equal(String.Format("Q{0}_{1:00}", examNo, quest.QuestNo), quest.OfficeResult.GetType().Name)
                Assert.InRange(quest.Standard, 1, clsMos.StandardList.Length)
            Next
            ' Taking the first quest of each ProjectNo group opens every project file once. Each
            ' must load as exactly one presentation, and both file and application are closed
            ' before the next project opens.
            For Each first In exam.QuestList.GroupBy(Function(q) q.ProjectNo).Select(Function(g) g.First())
                Dim window As clsPowerPointWindow = ExamRun.OpenQuest(first)
                Assert.Equal(1, window.App.Presentations.Count)
                window.CloseFile()
                window.CloseOffice()
            Next
        Next
    End Sub
End Class

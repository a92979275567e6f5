Imports Microsoft.Office.Interop.PowerPoint
Imports Microsoft.Office.Core

''' <summary>
''' The exam screen: the run of an exam, its results, resuming it and reviewing it.
''' </summary>
Public Class ExamScreenTests
    ''' <summary>
    ''' Deletes any backup an earlier test left, so it cannot leak into this run. ExamForm is the
    ''' form's default instance, so every test reuses it until it is closed.
    ''' </summary>
    Private Shared Function _Start(exam As clsExam) As fomExam
        clsBackup.DeleteBackupXml()
        Dim form As fomExam = ExamRun.ExamForm
        form.Show()
        form.StartExam(exam)
        Return form
    End Function

    ''' <summary>
    ''' The cast fails if the exam's office window is not a PowerPoint one.
    ''' </summary>
    Private Shared Function _Presentation(form As fomExam) As Presentation
        Return CType(form.OfficeWindow, clsPowerPointWindow).App.ActivePresentation
    End Function

    ''' <summary>
    ''' What Q1_06 checks: two document properties.
    ''' </summary>
    Private Shared Sub _SetProperties(form As fomExam)
        ' Adds the two entries straight to the open presentation, standing in for the candidate's
        ' work on Q1_06.
        Dim properties = _Presentation(form).BuiltInDocumentProperties
        properties.Add(New DocumentProperty With {.Name = "Comments", .Value = "2023年度下期"})
        properties.Add(New DocumentProperty With {.Name = "Category", .Value = "コース案内"})
    End Sub

    ''' <summary>
    ''' Steps through the run to its end and lists the quests of each project or task it opened.
    ''' </summary>
    Private Shared Function _Walk(form As fomExam) As List(Of Short())
        ' Records the quest numbers of each unit shown, then presses Next while it is enabled and
        ' End on the last unit. The loop stops once the exam panel hides.
        Dim units As New List(Of Short())
        Do While form.pnlExam.Visible
            units.Add(form.ProjectQuests.Select(Function(q) q.QuestNo).ToArray())
            If form.btnNext.Enabled Then
                form.btnNext.PerformClick()
            Else
                form.btnEnd.PerformClick()
            End If
        Loop
        Return units
    End Function

    <Fact>
    Public Sub ExamGradesTheLaidOutTaskRightAndAnUntouchedOneWrong()
        Dim exam As clsExam = ExamRun.LoadExam(1)
        Dim form As fomExam = _Start(exam)
        ' The first project holds quests 1 to 6, so the run opens on it.
        Assert.Equal({1S, 2S, 3S, 4S, 5S, 6S}, form.ProjectQuests.Select(Function(q) q.QuestNo).ToArray())
        _SetProperties(form)

        ' Ends at once, with only Q1_06's properties done.
        form.btnEnd.PerformClick()

        Assert.True(form.ExamEnd)
        Assert.True(form.pnlResult.Visible)
        ' QuestList is zero-based. Index 5 (quest 6) was laid out and is Right. Index 4 (quest 5)
        ' was untouched and is Wrong. Index 6 (quest 7, in project 2, never opened) stays None.
        Assert.Equal(clsResult.ResultTypes.Right, exam.QuestList(5).Result)
        Assert.Equal(clsResult.ResultTypes.Wrong, exam.QuestList(4).Result)
        Assert.Equal(clsResult.ResultTypes.None, exam.QuestList(6).Result)
        ' Ending the exam removes the backup and lists one result row per quest, 35 in all.
        Assert.False(clsBackup.IsExist)
        Assert.NotNull(form.picChart.Image)
        Assert.Equal(35, form.lvwResult.Items.Count)
        form.Close()
    End Sub

    <Fact>
    Public Sub RatesPerSkillAreaCountTheRightTasksOfEachArea()
        Dim exam As clsExam = ExamRun.LoadExam(1)
        For Each quest As clsExamQuest In exam.QuestList
            ' Every area-1 task is Right and all others are Wrong.
            quest.Result = If(quest.Standard = 1, clsResult.ResultTypes.Right, clsResult.ResultTypes.Wrong)
        Next
        Dim area3 As List(Of clsExamQuest) = exam.QuestList.Where(Function(q) q.Standard = 3).ToList()
        ' This one area-3 task gets only a Right review result, which the rates below must count.
        area3(0).ReviewResult = clsResult.ResultTypes.Right

        Dim standards As List(Of clsStandard) = fomExam.GetStandardList(exam)

        Assert.Equal(clsMos.StandardList.Length, standards.Count)
        ' The case counts sum to 35, so each quest falls in exactly one area.
        Assert.Equal(exam.QuestList.Count, standards.Sum(Function(s) s.CaseCount))
        Assert.Equal(100, standards(0).GetRightRate())
        Assert.Equal(0, standards(1).GetRightRate())
        ' Area 3 has no Right Result, so this single right task comes from ReviewResult. With,
        ' say, 7 area-3 tasks, the rate is Round(100 / 7) = Round(14.29) = 14.
        Assert.Equal(1, standards(2).RightCount)
        Assert.Equal(CInt(Math.Round(100 / area3.Count, MidpointRounding.AwayFromZero)), standards(2).GetRightRate())
    End Sub

    <Fact>
    Public Sub TimeOutMarksTheOpenProjectsTasks()
        Dim exam As clsExam = ExamRun.LoadExam(1)
        Dim form As fomExam = _Start(exam)

        ' Calls TimeUp directly while project 1 is the open one. Only its quests are flagged as
        ' timed out, and later projects, never opened, are not.
        form.TimeUp()

        Assert.True(form.ExamEnd)
        Assert.All(exam.QuestList.Where(Function(q) q.ProjectNo = 1), Sub(q) Assert.True(q.IsTimeOut))
        Assert.All(exam.QuestList.Where(Function(q) q.ProjectNo > 1), Sub(q) Assert.False(q.IsTimeOut))
        form.Close()
    End Sub

    <Fact>
    Public Sub ExamLeftInTheMiddleIsBackedUpAndResumesWhereItStopped()
        Dim exam As clsExam = ExamRun.LoadExam(1)
        Dim form As fomExam = _Start(exam)
        exam.QuestList(1).Mark = True
        ' Marks quest 2, then moves on to project 2. The backup read below is written by the time
        ' this step returns.
        form.btnNext.PerformClick()

        Dim backup As New clsBackup
        Dim readBack As clsExam = backup.ReadBackupXml()
        Assert.Equal(1, readBack.ExamNo)
        Assert.Equal(exam.QuestList.Select(Function(q) q.Result), readBack.QuestList.Select(Function(q) q.Result))
        Assert.True(readBack.QuestList(1).Mark)
        Assert.Equal(exam.QuestList.Count, backup.ReadBackupContainerListXml(readBack).Count)
        Assert.Equal(fomExam.ReviewModes.None, backup.ReadBackupReviewModeXml())
        ' Quests 1 to 6 sit at indexes 0 to 5, so the saved position 6 is quest 7, the first quest
        ' of project 2.
        Assert.Equal(6, backup.ReadBackupQuestContainerIndexXml())

        ' Closing the form mid-exam leaves the backup in place, which enables Resume on the start
        ' menu. Resuming reopens at project 2 with quest 2's mark kept.
        form.Close()
        Dim menu As fomStartMenu = MOS365.My.MyProject.Forms.fomStartMenu
        Assert.True(menu.btnResume.Enabled)
        menu.btnResume.PerformClick()

        form = ExamRun.ExamForm
        Assert.False(form.ExamEnd)
        Assert.All(form.ProjectQuests, Sub(q) Assert.Equal(2, q.ProjectNo))
        Assert.True(menu.Exam.QuestList(1).Mark)
        form.btnEnd.PerformClick()
        ' Ending the resumed exam removes the backup.
        Assert.False(clsBackup.IsExist)
        form.Close()
    End Sub

    <Fact>
    Public Sub EachReviewModeRunsTheTasksItNames()
        Dim exam As clsExam = ExamRun.LoadExam(1)
        Dim form As fomExam = _Start(exam)
        form.btnEnd.PerformClick()
        For Each quest As clsExamQuest In exam.QuestList
            ' Overwrites the results so that only quests 3 and 20 are Wrong. Then quests 10 and 31
            ' are checked and quest 6 is marked, each at index one below its number.
            quest.Result = If(quest.QuestNo = 3 OrElse quest.QuestNo = 20, clsResult.ResultTypes.Wrong, clsResult.ResultTypes.Right)
        Next
        exam.QuestList(9).Check = True
        exam.QuestList(30).Check = True
        exam.QuestList(5).Mark = True

        form.StartReview(fomExam.ReviewModes.Normal)
        ' Normal review walks every project of exam 1, six units in all, and leaves the exam
        ' ended.
        Assert.Equal(6, _Walk(form).Count)
        Assert.True(form.ExamEnd)

        ' Selects result row 7, which is quest 8. Project review then runs quest 8's whole
        ' project, quests 7 to 12.
        form.lvwResult.Items(7).Selected = True
        form.StartReview(fomExam.ReviewModes.Project)
        Assert.Equal({New Short() {7, 8, 9, 10, 11, 12}}, _Walk(form))

        form.StartReview(fomExam.ReviewModes.Pertask)
        ' Per-task review runs each checked quest alone, one unit apiece.
        Assert.Equal({New Short() {10}, New Short() {31}}, _Walk(form))

        ' Clears the review results that the earlier walks may have set, so only the Result values
        ' above decide which quests count as missed.
        exam.QuestList.ForEach(Sub(q) q.ReviewResult = clsResult.ResultTypes.None)
        form.StartReview(fomExam.ReviewModes.Miss)
        Assert.Equal({New Short() {3}, New Short() {20}}, _Walk(form))

        form.StartReview(fomExam.ReviewModes.Mark)
        Assert.Equal({New Short() {6}}, _Walk(form))
        form.Close()
    End Sub

    <Fact>
    Public Sub ReviewGradingLandsInReviewResult()
        Dim exam As clsExam = ExamRun.LoadExam(1)
        Dim form As fomExam = _Start(exam)
        ' Quest 6 is marked, and the exam is ended with it untouched, so its first result is
        ' Wrong.
        exam.QuestList(5).Mark = True
        form.btnEnd.PerformClick()
        Assert.Equal(clsResult.ResultTypes.Wrong, exam.QuestList(5).Result)

        form.StartReview(fomExam.ReviewModes.Mark)
        ' Mark review reopens quest 6. Laying it out correctly now grades it again.
        _SetProperties(form)
        form.btnEnd.PerformClick()

        ' The review grade goes only to ReviewResult and leaves Result as it was. IsAllRight still
        ' reports True from the right review.
        Assert.Equal(clsResult.ResultTypes.Wrong, exam.QuestList(5).Result)
        Assert.Equal(clsResult.ResultTypes.Right, exam.QuestList(5).ReviewResult)
        Assert.True(exam.QuestList(5).IsAllRight)
        form.Close()
    End Sub
End Class

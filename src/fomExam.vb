Imports System.IO

''' <summary>
''' The exam screen: runs the exam one project at a time in the office window, grades each
''' project as it is left, shows the results and runs the reviews.
''' </summary>
Public Class fomExam
    Inherits Form

    Public Enum ReviewModes
        None = 0
        Normal
        Mark
        Miss
        Project
        Pertask
    End Enum

    Public Property ExamEnd As Boolean = False
    Public Property ReviewMode As ReviewModes = ReviewModes.None

    Public Shared ReadOnly ExamSeconds As Integer = 50 * 60

    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LF01")
    Private _Exam As clsExam
    Private _Containers As New List(Of clsExamQuestContainer)
    Private _Index As Integer = 0
    Private _Quests As New List(Of clsExamQuest)
    Private _Window As clsOfficeWindow
    Private _StudyFolder As clsMosBase.clsStudyFolder
    Private _IsRestore As Boolean = False
    Private _StartDate As String = ""
    Friend RemainSeconds As Integer = ExamSeconds

    Private WithEvents tmrExam As New Timer With {.Interval = 1000}
    Friend pnlExam As New Panel With {.Dock = DockStyle.Fill}
    Friend lblTime As New Label With {.Location = New Point(12, 12), .AutoSize = True}
    Friend lblProject As New Label With {.Location = New Point(200, 12), .AutoSize = True}
    Friend pnlTasks As New FlowLayoutPanel With {.Location = New Point(12, 40), .Size = New Size(760, 440), .FlowDirection = FlowDirection.TopDown, .WrapContents = False, .AutoScroll = True}
    Friend WithEvents btnNext As New Button With {.Text = "次のプロジェクト", .Location = New Point(532, 490), .Size = New Size(120, 30)}
    Friend WithEvents btnEnd As New Button With {.Text = "試験終了", .Location = New Point(658, 490), .Size = New Size(114, 30)}

    Friend pnlResult As New Panel With {.Dock = DockStyle.Fill, .Visible = False, .BackColor = Color.White}
    Friend WithEvents lvwResult As New ListView With {.Location = New Point(12, 12), .Size = New Size(480, 460), .View = View.Details, .CheckBoxes = True, .FullRowSelect = True, .MultiSelect = False}
    Friend picChart As New PictureBox With {.Location = New Point(500, 12), .Size = New Size(272, 272)}
    Friend lblRates As New Label With {.Location = New Point(500, 290), .Size = New Size(272, 140)}
    Friend lblTotal As New Label With {.Location = New Point(500, 440), .AutoSize = True}
    Friend WithEvents btnPrint As New Button With {.Text = "印刷", .Location = New Point(12, 480), .Size = New Size(70, 30)}
    Friend WithEvents btnMenu As New Button With {.Text = "メニューへ", .Location = New Point(88, 480), .Size = New Size(90, 30)}

    Public Sub New()
        Me.Text = clsMos.AppConstName
        Me.Icon = clsMosBase.GetMainIcon()
        Me.ClientSize = New Size(784, 530)
        Me.StartPosition = FormStartPosition.CenterScreen
        lvwResult.Columns.Add("見直し", 50)
        lvwResult.Columns.Add("課題", 60)
        lvwResult.Columns.Add("タイトル", 270)
        lvwResult.Columns.Add("結果", 80)
        pnlExam.Controls.AddRange(New Control() {lblTime, lblProject, pnlTasks, btnNext, btnEnd})
        pnlResult.Controls.AddRange(New Control() {lvwResult, picChart, lblRates, lblTotal, btnPrint, btnMenu})
        Dim reviewTexts As String() = {"すべて", "あとで見直す", "不正解", "プロジェクト", "見直し"}
        Dim modes As ReviewModes() = {ReviewModes.Normal, ReviewModes.Mark, ReviewModes.Miss, ReviewModes.Project, ReviewModes.Pertask}
        For ii As Integer = 0 To modes.Length - 1
            Dim mode As ReviewModes = modes(ii)
            Dim button As New Button With {.Text = reviewTexts(ii), .Location = New Point(184 + 84 * ii, 480), .Size = New Size(80, 30)}
            AddHandler button.Click, Sub() StartReview(mode)
            pnlResult.Controls.Add(button)
        Next
        Me.Controls.AddRange(New Control() {pnlExam, pnlResult})
    End Sub

    ''' <summary>
    ''' Starts a new exam from its first project.
    ''' </summary>
    Public Sub StartExam(exam As clsExam)
        ' A new exam leaves behind the one that was left in the middle, with its files and the
        ' settings the graders kept for it.
        clsBackup.DeleteBackupXml()
        Dim settingFolder As String = Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
        If Directory.Exists(settingFolder) Then
            clsMosBase.DeleteInnerFiles(settingFolder)
        End If
        _Run(exam, _MakeContainers(exam, exam.QuestList), ReviewModes.None, 0, False, False)
    End Sub

    ''' <summary>
    ''' The run of the given quests of the exam, each with its place in the exam's list.
    ''' </summary>
    Private Shared Function _MakeContainers(exam As clsExam, quests As IEnumerable(Of clsExamQuest)) As List(Of clsExamQuestContainer)
        Return quests.Select(Function(q) New clsExamQuestContainer With {.QuestIndex = exam.QuestList.IndexOf(q), .ExamQuest = q}).ToList()
    End Function

    ''' <summary>
    ''' Continues an exam read back from the backup at the project where it stopped.
    ''' </summary>
    Public Sub ResumeExam(exam As clsExam, containers As List(Of clsExamQuestContainer), mode As ReviewModes, index As Integer)
        _Run(exam, containers, mode, index, mode <> ReviewModes.None, True)
    End Sub

    Private Sub _Run(exam As clsExam, containers As List(Of clsExamQuestContainer), mode As ReviewModes, index As Integer, isEnd As Boolean, isRestore As Boolean)
        _Exam = exam
        _Containers = containers
        ReviewMode = mode
        ExamEnd = isEnd
        _Index = index
        _IsRestore = isRestore
        If _StartDate = "" OrElse Not isEnd Then
            _StartDate = Date.Now.ToString("yyyyMMddHHmmss")
        End If
        RemainSeconds = ExamSeconds
        pnlResult.Visible = False
        pnlExam.Visible = True
        _StudyFolder = New clsMosBase.clsStudyFolder
        _StudyFolder.Open()
        If Not isRestore Then
            _StudyFolder.Clear()
        End If
        If _Containers.Count = 0 Then
            _Finish()
            Return
        End If
        tmrExam.Enabled = Not ExamEnd
        _OpenProject()
    End Sub

    ''' <summary>
    ''' The tasks of the open project (or the one task of a task review), and the window it is open in.
    ''' </summary>
    Friend ReadOnly Property ProjectQuests As List(Of clsExamQuest)
        Get
            Return _Quests
        End Get
    End Property

    Friend ReadOnly Property OfficeWindow As clsOfficeWindow
        Get
            Return _Window
        End Get
    End Property

    Private ReadOnly Property _IsTask As Boolean
        Get
            Return ReviewMode = ReviewModes.Pertask OrElse ReviewMode = ReviewModes.Miss OrElse ReviewMode = ReviewModes.Mark
        End Get
    End Property

    Private Function _ExamFileName(quest As clsExamQuest) As String
        Return clsMosBase.ExamFileName(quest.FileName, quest.ExamNo, quest.ProjectNo)
    End Function

    ''' <summary>
    ''' Runs a lifecycle call on each quest's grader in turn; one that raises is logged and the run
    ''' goes on.
    ''' </summary>
    Private Sub _Call(name As String, quests As IEnumerable(Of clsExamQuest), action As Action(Of clsOfficeQuest))
        For Each quest As clsExamQuest In quests
            Try
                action(quest.OfficeResult)
            Catch ex As Exception
                logger.Warn(String.Format("{0} Q{1}_{2:00}: {3}", name, quest.ExamNo, quest.QuestNo, ex.Message))
            End Try
        Next
    End Sub

    Private Sub _OpenProject()
        ' The project is the run of containers that share the first one's ProjectNo, or that one
        ' task alone in a task review.
        _Quests.Clear()
        Dim first As clsExamQuest = _Containers(_Index).ExamQuest
        For ii As Integer = _Index To _Containers.Count - 1
            Dim quest As clsExamQuest = _Containers(ii).ExamQuest
            If quest.ProjectNo <> first.ProjectNo OrElse (_IsTask AndAlso ii > _Index) Then
                Exit For
            End If
            _Quests.Add(quest)
        Next

        Dim fileName As String = _ExamFileName(first)
        Dim filePath As String = Path.Combine(_StudyFolder.Path, fileName)
        If ExamEnd Then
            ' A review opens the user's own answer and the settings saved with it.
            Dim reviewPath As String = Path.Combine(clsMosBase.GetHistoryFolderPath(), clsMosBase.ExamReviewFileName(first.ExamNo, first.ProjectNo, _StartDate))
            If File.Exists(reviewPath) Then
                clsCommon.CopyFile(reviewPath, filePath)
            End If
            Dim settingPath As String = Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup", "settingBackup.xml")
            If File.Exists(settingPath) Then
                clsCommon.CopyFile(settingPath, Path.Combine(_StudyFolder.Path, "settingBackup.xml"))
            End If
        End If
        first.MakeTempFile(False, fileName)
        first.MakeExamFile(_StudyFolder.Path, fileName)

        _Window = CType(Activator.CreateInstance(clsMos.GetOfficeType()), clsOfficeWindow)
        Dim isRestore As Boolean = _IsRestore
        _IsRestore = False
        For Each quest As clsExamQuest In _Quests
            quest.OfficeResult.Initialise(quest, _Window)
        Next
        _Call("BeforeOpen", _Quests, Sub(grader) grader.BeforeOpen(isRestore))
        _Window.OpenOffice(isRestore)
        _Window.OpenFile(filePath)
        _Call("AfterLoad", _Quests, Sub(grader) grader.AfterLoad(isRestore))
        _Call("BeforeProject", _Quests, Sub(grader) grader.BeforeProject(_IsTask))
        _ShowProject()
    End Sub

    Private Sub _ShowProject()
        lblProject.Text = String.Format("プロジェクト {0}", _Quests(0).ProjectNo)
        pnlTasks.Controls.Clear()
        For Each quest As clsExamQuest In _Quests
            Dim item As clsExamQuest = quest
            Dim chkMark As New CheckBox With {.Text = "あとで見直す", .Checked = item.Mark, .AutoSize = True}
            Dim chkFin As New CheckBox With {.Text = "解答済み", .Checked = item.FinMark, .AutoSize = True}
            AddHandler chkMark.CheckedChanged, Sub() item.Mark = chkMark.Checked
            AddHandler chkFin.CheckedChanged, Sub() item.FinMark = chkFin.Checked
            pnlTasks.Controls.Add(New Label With {.Text = String.Format("タスク{0}  {1}", item.Task, item.Title), .Font = New Font(Control.DefaultFont, FontStyle.Bold), .AutoSize = True})
            pnlTasks.Controls.Add(New Label With {.Text = item.Text, .MaximumSize = New Size(720, 0), .AutoSize = True})
            Dim checks As New FlowLayoutPanel With {.AutoSize = True}
            checks.Controls.AddRange(New Control() {chkMark, chkFin})
            pnlTasks.Controls.Add(checks)
        Next
        btnNext.Enabled = _Index + _Quests.Count < _Containers.Count
        _ShowTime()
    End Sub

    Private Sub _ShowTime()
        lblTime.Text = If(ExamEnd, "見直し中", String.Format("残り時間 {0:00}:{1:00}", RemainSeconds \ 60, RemainSeconds Mod 60))
    End Sub

    ''' <summary>
    ''' Leaves the open project: saves the file, grades each task, lets each grader put its
    ''' settings aside (some close the office window there) and closes the window, undoing the
    ''' graders' escapes last in, first out.
    ''' </summary>
    Private Sub _CloseProject(isTimeOut As Boolean)
        _Window.SaveFile()
        _Call("SetMark", _Quests, Sub(grader) grader.SetMark(isTimeOut))
        _Call("AfterProject", _Quests, Sub(grader) grader.AfterProject(_IsTask))
        _CloseWindow()
        _Index += _Quests.Count
        If Not ExamEnd Then
            Dim backup As New clsBackup
            backup.WriteBackupXml(_Exam, _Containers, ReviewMode, _Index)
        End If
    End Sub

    ''' <summary>
    ''' Closes the file and the window; AfterClose runs in the reverse order of BeforeOpen.
    ''' </summary>
    Private Sub _CloseWindow()
        _Window.CloseFile()
        _Call("AfterClose", Enumerable.Reverse(_Quests), Sub(grader) grader.AfterClose())
        _Window.CloseOffice(False)
        _Window = Nothing
    End Sub

    Private Sub btnNext_Click(sender As Object, e As EventArgs) Handles btnNext.Click
        _CloseProject(False)
        If _Index < _Containers.Count Then
            _OpenProject()
        Else
            _Finish()
        End If
    End Sub

    Private Sub btnEnd_Click(sender As Object, e As EventArgs) Handles btnEnd.Click
        _CloseProject(False)
        _Finish()
    End Sub

    Private Sub tmrExam_Tick(sender As Object, e As EventArgs) Handles tmrExam.Tick
        RemainSeconds -= 1
        _ShowTime()
        If RemainSeconds <= 0 Then
            TimeUp()
        End If
    End Sub

    ''' <summary>
    ''' The time is up: the open project is graded as timed out and the exam ends.
    ''' </summary>
    Friend Sub TimeUp()
        tmrExam.Enabled = False
        _CloseProject(True)
        _Finish()
    End Sub

    ''' <summary>
    ''' Ends the exam or the review and shows the results. At the end of the exam each project's
    ''' file is kept in the history folder for the reviews.
    ''' </summary>
    Private Sub _Finish()
        tmrExam.Enabled = False
        If Not ExamEnd Then
            ExamEnd = True
            clsBackup.DeleteBackupXml()
            For Each quest As clsExamQuest In _Exam.QuestList.GroupBy(Function(q) q.ProjectNo).Select(Function(g) g.First())
                Dim filePath As String = Path.Combine(_StudyFolder.Path, _ExamFileName(quest))
                If File.Exists(filePath) Then
                    clsCommon.CopyFile(filePath, Path.Combine(clsMosBase.GetHistoryFolderPath(), clsMosBase.ExamReviewFileName(quest.ExamNo, quest.ProjectNo, _StartDate)))
                End If
            Next
        End If
        _StudyFolder.Close()
        ShowResult()
    End Sub

    Friend Sub ShowResult()
        pnlExam.Visible = False
        pnlResult.Visible = True
        lvwResult.Items.Clear()
        For Each quest As clsExamQuest In _Exam.QuestList
            Dim item As New ListViewItem(New String() {"", String.Format("{0}-{1}", quest.ProjectNo, quest.Task), quest.Title, If(quest.IsAllRight, "○", "×")}) With {.Checked = quest.Check, .Tag = quest}
            lvwResult.Items.Add(item)
        Next

        Dim standards As List(Of clsStandard) = GetStandardList(_Exam)
        Dim chart As New clsRadarChart(picChart)
        chart.WriteChart(standards.Select(Function(s) s.GetRightRate()).ToArray())
        lblRates.Text = String.Join(vbCrLf, standards.Select(Function(s) String.Format("{0} {1}: {2}%", s.No, s.Title, s.GetRightRate())))
        Dim total As New clsStandard With {.CaseCount = _Exam.QuestList.Count, .RightCount = _Exam.QuestList.Where(Function(q) q.IsAllRight).Count()}
        lblTotal.Text = String.Format("正答率 {0}%", total.GetRightRate())
        btnPrint.Enabled = clsPrint.IsSetPrinter
    End Sub

    ''' <summary>
    ''' For each skill area, the tasks of that area and the right ones.
    ''' </summary>
    Friend Shared Function GetStandardList(exam As clsExam) As List(Of clsStandard)
        Dim standards As New List(Of clsStandard)
        For ii As Integer = 0 To clsMos.StandardList.Length - 1
            Dim no As Integer = ii + 1
            Dim quests = exam.QuestList.Where(Function(q) q.Standard = no)
            standards.Add(New clsStandard With {.No = no, .Title = clsMos.StandardList(ii), .CaseCount = quests.Count, .RightCount = quests.Count(Function(q) q.IsAllRight)})
        Next
        Return standards
    End Function

    ''' <summary>
    ''' Closing the screen in the middle of the exam leaves the open project as it is saved, so that
    ''' the start menu can resume the exam from the backup; the study folder keeps its files.
    ''' </summary>
    Private Sub fomExam_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        tmrExam.Enabled = False
        If pnlExam.Visible AndAlso Not IsNothing(_Window) Then
            _Window.SaveFile()
            _CloseWindow()
            If ExamEnd Then
                _StudyFolder.Close()
            End If
        End If
        My.Forms.fomStartMenu.Show()
    End Sub

    Private Sub lvwResult_ItemChecked(sender As Object, e As ItemCheckedEventArgs) Handles lvwResult.ItemChecked
        CType(e.Item.Tag, clsExamQuest).Check = e.Item.Checked
    End Sub

    ''' <summary>
    ''' Runs a review of the ended exam over the tasks the mode names.
    ''' </summary>
    Public Sub StartReview(mode As ReviewModes)
        Dim quests As IEnumerable(Of clsExamQuest) = _Exam.QuestList
        Select Case mode
            Case ReviewModes.Project
                If lvwResult.SelectedItems.Count = 0 Then
                    Return
                End If
                Dim projectNo As Short = CType(lvwResult.SelectedItems(0).Tag, clsExamQuest).ProjectNo
                quests = quests.Where(Function(q) q.ProjectNo = projectNo)
            Case ReviewModes.Pertask
                quests = quests.Where(Function(q) q.Check)
            Case ReviewModes.Miss
                quests = quests.Where(Function(q) Not q.IsAllRight)
            Case ReviewModes.Mark
                quests = quests.Where(Function(q) q.Mark)
        End Select
        _Run(_Exam, _MakeContainers(_Exam, quests), mode, 0, True, False)
    End Sub

    Private Sub btnPrint_Click(sender As Object, e As EventArgs) Handles btnPrint.Click
        Dim print As New clsPrint
        print.PrintControl(pnlResult)
    End Sub

    Private Sub btnMenu_Click(sender As Object, e As EventArgs) Handles btnMenu.Click
        Me.Close()
    End Sub
End Class

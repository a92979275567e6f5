''' <summary>
''' The start menu: one picture button per mock exam, and a button that resumes an exam left in
''' the middle.
''' </summary>
Public Class fomStartMenu
    Inherits Form

    ''' <summary>
    ''' The exam being started.
    ''' </summary>
    Public Exam As clsExam = Nothing

    Friend ExamButtons As New List(Of ucPictureButtonPanel)
    ''' <summary>
    ''' The enabled state is set from the backup check in fomStartMenu_VisibleChanged, not here.
    ''' </summary>
    Friend WithEvents btnResume As New Button With {.Text = "中断した試験を再開", .Size = New Size(200, 36)}
    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LF02")

    Public Sub New()
        Me.Text = clsMos.AppConstName
        Me.Icon = clsMosBase.GetMainIcon()
        Me.StartPosition = FormStartPosition.CenterScreen
        ' The height grows by 60 for each exam so the resume button fits. With ExamQty 3 the
        ' client area is 300 high, the exam buttons sit at y 60, 120 and 180, and the resume
        ' button sits at 240 and ends at 276.
        Me.ClientSize = New Size(520, 120 + 60 * clsMosBase.ExamQty)
        Me.Controls.Add(New Label With {.Text = clsMos.AppConstName, .Font = New Font(Control.DefaultFont.FontFamily, 16), .Location = New Point(20, 16), .AutoSize = True})

        For examNo As Short = 1 To clsMosBase.ExamQty
            ' Tag carries the exam number, which btnExam_Click reads back with CShort.
            Dim button As New ucPictureButtonPanel With {.Location = New Point(20, 60 * examNo), .Size = New Size(200, 48), .Tag = examNo}
            button.SetImageFiles("btn_menu.png", "btn_menu_hover.png")
            button.pnlButton.Controls.Add(New Label With {.Text = String.Format("模擬試験 第{0}回", examNo), .BackColor = Color.Transparent, .Location = New Point(12, 14), .AutoSize = True})
            AddHandler button.Click, AddressOf btnExam_Click
            ' A click on a child control would arrive with that child as the sender, and its Tag
            ' is not the exam number. So each child present at this point forwards its click with
            ' the panel button as the sender.
            For Each child As Control In button.pnlButton.Controls
                AddHandler child.Click, Sub(s, ev) btnExam_Click(button, ev)
            Next
            ExamButtons.Add(button)
            Me.Controls.Add(button)
        Next
        btnResume.Location = New Point(20, 60 * (clsMosBase.ExamQty + 1))
        Me.Controls.Add(btnResume)
    End Sub

    Private Sub fomStartMenu_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        ' This is rechecked every time visibility changes, so the button follows the backup state
        ' when the menu is shown again after an exam.
        btnResume.Enabled = clsBackup.IsExist
    End Sub

    Private Sub btnExam_Click(sender As Object, e As EventArgs)
        Dim examNo As Short = CShort(CType(sender, Control).Tag)
        Dim newExam As New clsExam With {.ExamNo = examNo}
        ' Exam is set and the menu hidden only after the exam text loads. On failure the menu
        ' stays as it was.
        If Not newExam.SetExamXml(clsXml.GetRootNode(clsXml.LoadXml(clsMosBase.GetExamTextFilePath(examNo), False))) Then
            logger.Error("exam text " & examNo)
            MessageBox.Show("試験データを読み込めませんでした。", clsMos.AppConstName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
            Return
        End If
        Me.Exam = newExam
        Me.Hide()
        My.Forms.fomExam.Show()
        My.Forms.fomExam.StartExam(newExam)
    End Sub

    Private Sub btnResume_Click(sender As Object, e As EventArgs) Handles btnResume.Click
        Dim backup As New clsBackup
        Dim resumeExam As clsExam = backup.ReadBackupXml()
        Dim containers As List(Of clsExamQuestContainer) = Nothing
        ' containers stays Nothing both when the backed-up exam cannot be read and when its
        ' containers cannot, so one message covers both cases.
        If Not IsNothing(resumeExam) Then
            containers = backup.ReadBackupContainerListXml(resumeExam)
        End If
        If IsNothing(containers) Then
            MessageBox.Show("中断した試験を読み込めませんでした。", clsMos.AppConstName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
            Return
        End If
        Me.Exam = resumeExam
        Me.Hide()
        My.Forms.fomExam.Show()
        My.Forms.fomExam.ResumeExam(resumeExam, containers, backup.ReadBackupReviewModeXml(), backup.ReadBackupQuestContainerIndexXml())
    End Sub

    Private Sub fomStartMenu_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' The menu is hidden rather than closed while an exam runs, so closing it means leaving
        ' the program. Exit also closes any other open forms.
        Application.Exit()
    End Sub
End Class

Imports System.IO
Imports System.Security.Cryptography

''' <summary>
''' The ownership check: the fixed question, then one question drawn from clsAuthQuestion. Once
''' both are answered right, a record under the auth folder lets later starts skip the check.
''' </summary>
Public Class fomAuth
    Inherits Form

    Private Shared ReadOnly _RecordFileName As String = "auth.dat"

    Friend WithEvents lblQuestion As New Label With {.Location = New Point(12, 12), .Size = New Size(456, 60)}
    Friend WithEvents txtAnswer As New TextBox With {.Location = New Point(12, 80), .Size = New Size(456, 24)}
    Friend WithEvents lblMessage As New Label With {.Location = New Point(12, 110), .Size = New Size(456, 24), .ForeColor = Color.Red}
    Friend WithEvents btnOK As New Button With {.Text = "OK", .Location = New Point(292, 140), .Size = New Size(85, 28)}
    Friend WithEvents btnCancel As New Button With {.Text = "キャンセル", .Location = New Point(383, 140), .Size = New Size(85, 28), .DialogResult = DialogResult.Cancel}

    ''' <summary>
    ''' Each entry holds the question text at index 0 and the expected digest at index 1. The fixed
    ''' question comes first, then only the first question of the drawn list.
    ''' </summary>
    Private ReadOnly _Quests As New List(Of List(Of String))
    Private _QuestIndex As Integer = 0

    Public Sub New()
        Dim auth As New clsAuthQuestion
        _Quests.Add(auth.getFixedAuthQuest())
        _Quests.Add(auth.getAuthQuest()(0))

        Me.Text = clsMos.AppConstName
        Me.Icon = clsMosBase.GetMainIcon()
        Me.ClientSize = New Size(480, 180)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Controls.AddRange(New Control() {lblQuestion, txtAnswer, lblMessage, btnOK, btnCancel})
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
        lblQuestion.Text = _Quests(_QuestIndex)(0)
    End Sub

    Private Shared Function _GetRecordPath() As String
        Return Path.Combine(clsMosBase.GetAuthFolderPath(), _RecordFileName)
    End Function

    ''' <summary>
    ''' Only the record file's existence counts here; its contents are never read.
    ''' </summary>
    Public Shared Function IsAuthorized() As Boolean
        Return File.Exists(_GetRecordPath())
    End Function

    ''' <summary>
    ''' Right when the Base64 of the MD5 digest of the answer's UTF-8 text equals the stored one.
    ''' </summary>
    Private Shared Function _IsRightAnswer(answer As String, digest As String) As Boolean
        ' An empty answer fails at once, without hashing.
        If answer = "" Then
            Return False
        End If
        Using md5 As MD5 = MD5.Create()
            ' The Base64 strings are compared exactly, so the stored digest must match character
            ' for character.
            Return Convert.ToBase64String(md5.ComputeHash(System.Text.Encoding.UTF8.GetBytes(answer))) = digest
        End Using
    End Function

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' A wrong answer keeps the same question, and there is no limit on retries.
        If Not _IsRightAnswer(txtAnswer.Text, _Quests(_QuestIndex)(1)) Then
            lblMessage.Text = "入力された内容が正しくありません。もう一度入力してください。"
            txtAnswer.SelectAll()
            Return
        End If

        ' Moving on clears the message and the answer box so the next question starts fresh.
        _QuestIndex += 1
        If _QuestIndex < _Quests.Count Then
            lblQuestion.Text = _Quests(_QuestIndex)(0)
            lblMessage.Text = ""
            txtAnswer.Text = ""
            Return
        End If

        ' The record is written only after the last question is answered right, and from then on
        ' IsAuthorized returns True; the timestamp inside is informational only.
        File.WriteAllText(_GetRecordPath(), Date.Now.ToString("yyyy/MM/dd HH:mm:ss"))
        ' Setting DialogResult closes the form when it is shown as a dialog, and the caller sees
        ' OK.
        Me.DialogResult = DialogResult.OK
    End Sub
End Class

Imports System.IO

''' <summary>
''' The ownership check comes before everything else.
''' </summary>
Public Class AuthTests
    <Fact>
    Public Sub RefusesWrongAndEmptyAnswers()
        Using form As New fomAuth
            form.Show()
            Dim question As String = form.lblQuestion.Text
            ' Tries an empty answer and an eight-digit one. Each must keep the same question, show
            ' a message and leave the dialog without an OK result.
            For Each answer As String In {"", "12345678"}
                form.txtAnswer.Text = answer
                form.btnOK.PerformClick()
                Assert.Equal(question, form.lblQuestion.Text)
                Assert.NotEqual("", form.lblMessage.Text)
                Assert.NotEqual(DialogResult.OK, form.DialogResult)
            Next
        End Using
        ' After both refusals, authorization is still not granted.
        Assert.False(fomAuth.IsAuthorized())
    End Sub
End Class

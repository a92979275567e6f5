Imports System.Windows
Imports System.Windows.Forms
Imports Microsoft.Office.Interop

Public Class Q4Base
    Inherits clsPowerPointQuest

    Dim _fomStartMenu As fomStartMenu = My.Forms.fomStartMenu

    Public Overrides Sub AfterLoad(Optional isRestore As Boolean = False)
        MyBase.AfterLoad(isRestore)

    End Sub

    Public ReadOnly Q4TitleList As String() =
{
"Flower Wedding Plan", "はじめに", "Flower Wedding Planのコンセプト", "Flower Wedding Planの概要",
    "イメージ映像", "お問い合わせ先"
}


    ''' <summary>
    ''' Only switches to normal view, without calling MyBase.BeforeProject. Unlike Q5Base, there is
    ''' no wait and no guide or command-bar change.
    ''' </summary>
    Public Overrides Sub BeforeProject(isTask As Boolean)
        _PowerPoint.App.ActiveWindow.ViewType = PowerPoint.PpViewType.ppViewNormal
    End Sub

    Public Overrides Sub AfterClose()
        MyBase.AfterClose()
    End Sub

End Class

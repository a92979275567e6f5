' Base for the third question group. Its BeforeProject switches to normal view, pauses and pumps
' window messages, turns guides off when they are shown, and hides two command bars.
Option Strict Off

Imports System.Threading
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop


Public Class Q3Base
    Inherits clsPowerPointQuest

    Public Overrides Sub BeforeOpen(Optional ByVal isRestore As Boolean = False)

        MyBase.BeforeOpen(isRestore)

    End Sub

    Public Overrides Sub AfterLoad(Optional ByVal isRestore As Boolean = False)

        MyBase.AfterLoad(isRestore)

    End Sub

    Public Overrides Sub BeforeProject(ByVal isTask As Boolean)

        _PowerPoint.App.ActiveWindow.ViewType = Microsoft.Office.Interop.PowerPoint.PpViewType.ppViewNormal

        Thread.Sleep(1000)

        ' Pending window messages are processed after the one-second pause, so DisplayGuides is
        ' read after the view switch has been handled.
        System.Windows.Forms.Application.DoEvents()

        If _PowerPoint.App.DisplayGuides = Microsoft.Office.Core.MsoTriState.msoTrue Then
            _PowerPoint.App.DisplayGuides = Microsoft.Office.Core.MsoTriState.msoFalse

            ' The GuidesShowHide command runs only when guides were on, right after the property
            ' is cleared.
            _PowerPoint.App.CommandBars.ExecuteMso("GuidesShowHide")


        End If

        ' Hide the Comments and Custom Animation bars. (The base BeforeProject, clsOfficeQuest.vb:50, is empty.)
        _PowerPoint.App.CommandBars.Item("Comments").Visible = False
        _PowerPoint.App.CommandBars.Item("Custom Animation").Visible = False

    End Sub

    Public Overrides Sub AfterClose()
        MyBase.AfterClose()
    End Sub

End Class

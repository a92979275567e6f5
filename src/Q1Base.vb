Option Strict Off

Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop


Public Class Q1Base
    Inherits clsPowerPointQuest

    Public Overrides Sub AfterLoad(Optional ByVal isRestore As Boolean = False)

        MyBase.AfterLoad(isRestore)

    End Sub

    ''' <summary>
    ''' Q1_01, Q1_02, Q1_18, Q1_22, Q1_30 and Q1_33 override this without calling MyBase, so these
    ''' bars are not hidden here for them (Q1_22 and Q1_33 hide "Comments" themselves).
    ''' </summary>
    Public Overrides Sub BeforeProject(ByVal isTask As Boolean)

        _PowerPoint.App.ActiveWindow.ViewType = Microsoft.Office.Interop.PowerPoint.PpViewType.ppViewNormal

        _PowerPoint.App.CommandBars.Item("Format Object").Visible = False '[書式]メニュー
        _PowerPoint.App.CommandBars.Item("Comments").Visible = False

    End Sub

    Public Overrides Sub AfterClose()

        MyBase.AfterClose()

    End Sub

End Class

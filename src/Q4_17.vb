''' <summary>
''' Marks the alternative text of the picture named 図 4 on the slide titled 生涯学習講座, and after a task
''' run hides panes left open in PowerPoint. Mark adds one entry per shape with that exact name,
''' comparing its alternative text with ピアノ; a missing slide or an exception adds False.
''' AfterProject hides the Alt Text and Format Object command bars and one accessibility bar.
''' </summary>
Public Class Q4_17
    Inherits MOS365.Q4Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ417")

    ''' <summary>
    ''' PowerPoint終了後の処理 下記の終了後で対応する
    ''' </summary>
    ''' <param name="isTask">タスク用　true:タスク　false:クローズ</param>
    Public Overrides Sub AfterProject(ByVal isTask As Boolean)

        ' On the close path (isTask False) nothing is hidden.
        If isTask Then

            ' 代替テキストパネルの非表示
            ' Excel/PowerPoint/Word 2010 のリボンにないコマンドのコントロール
            _PowerPoint.App.CommandBars("Alt Text").Visible = False

            ' Only the first of the two accessibility bar names met while walking CommandBars is
            ' hidden, because Exit For ends the search there.
            For Each CmdBar As Microsoft.Office.Core.CommandBar In _PowerPoint.App.CommandBars
                If CmdBar.Name = "Accessibility" Then
                    _PowerPoint.App.CommandBars("Accessibility").Visible = False
                    Exit For
                End If
                If CmdBar.Name = "Accessibility Checker" Then
                    _PowerPoint.App.CommandBars("Accessibility Checker").Visible = False
                    Exit For
                End If
            Next CmdBar

            ' オブジェクトの書式設定の非表示
            _PowerPoint.App.CommandBars("Format Object").Visible = False

        End If


    End Sub

    ''' <summary>
    ''' 設問個別
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult

        logger.Info("QE01")
        Try
            Dim sindex As Integer = findSlideNumber("生涯学習講座")
            If sindex > 0 Then
                Dim oSlide As Microsoft.Office.Interop.PowerPoint.Slide =
                _PowerPoint.App.ActivePresentation.Slides(sindex)
                For Each Shp As Microsoft.Office.Interop.PowerPoint.Shape In oSlide.Shapes
                    ' The shape is matched by its exact name, so a renamed picture adds no entry
                    ' at all.
                    If Shp.Name = "図 4" Then
                        result.AddResult(Shp.AlternativeText.Equals("ピアノ"))
                    End If
                Next
            Else
                result.AddResult(False)
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try
        logger.Info("QE02")
        Return result.IsRight
    End Function
End Class

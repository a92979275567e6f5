' Grades a task that builds a two-content slide with a given title in the active presentation.
' Mark first requires that exactly one slide in the whole presentation carries that title. Only if
' that holds does it check the found slide's layout, the text of its second shape, and the text of
' its third or fifth shape. Each check is added to a clsResult, and any exception adds False.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core
Imports System.Runtime.InteropServices
Imports System.Security.Policy
Imports System.Reflection.Emit
Imports System.Web
Imports System.CodeDom
Imports System.Diagnostics.Eventing.Reader
Imports System.Windows.Forms

Public Class Q4_08
    Inherits Q4Base
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger("LQ408")

    Public Sub New()
    End Sub

    Protected Overrides Function Mark() As Boolean
        Dim objResult As New clsResult
        logger.Info("QE01")
        Try

            ' A result of zero or less means the title was not found and records a single False.
            Dim pageSlideNumber As Integer = findSlideNumber("情報資産")
            If 0 < pageSlideNumber Then
                '答えのスライド
                Dim objPres As PowerPoint.Presentation = _PowerPoint.App.ActivePresentation
                Dim objSlide As PowerPoint.Slide = objPres.Slides(pageSlideNumber)

                'スライドのタイトル（2ページあるので1つしかない）
                Dim titleCount As Integer = 0
                'すべてのスライドのチェック
                For Each obj As PowerPoint.Slide In objPres.Slides
                    ' Title is read only on slides that report a title placeholder, so untitled
                    ' slides are skipped rather than queried.
                    If obj.Shapes.HasTitle = MsoTriState.msoTrue Then
                        If obj.Shapes.Title.TextFrame.TextRange.Text = "情報資産" Then
                            titleCount += 1
                        End If
                    End If

                Next
                ' A copied slide that keeps the same title makes the count 2 and fails here.
                objResult.AddResult(titleCount = 1)

                ' At this point the title count is the only recorded result, so the content checks
                ' run only when exactly one slide matched.
                If objResult.IsRight Then
                    '2つのコンテンツ
                    objResult.AddResult(objSlide.Layout = PowerPoint.PpSlideLayout.ppLayoutTwoObjects)

                    ' The sentence is accepted with zero, one or two trailing vbCr paragraph
                    ' marks, so up to two empty trailing paragraphs still match.
                    objResult.AddResult(objSlide.Shapes(2).TextFrame.TextRange.Text = "情報資産とは、企業が保有する情報システムに関する守るべき価値のある資産のことです。" & vbCr & vbCr OrElse objSlide.Shapes(2).TextFrame.TextRange.Text = "情報資産とは、企業が保有する情報システムに関する守るべき価値のある資産のことです。" & vbCr OrElse objSlide.Shapes(2).TextFrame.TextRange.Text = "情報資産とは、企業が保有する情報システムに関する守るべき価値のある資産のことです。")
                    'テキストボックスが2つある
                    If objSlide.Shapes(3).HasTextFrame Then
                        objResult.AddResult(objSlide.Shapes(3).TextFrame.TextRange.Text = "情報資産は、有形資産と無形資産に分けられます。" & vbCr & vbCr OrElse objSlide.Shapes(3).TextFrame.TextRange.Text = "情報資産は、有形資産と無形資産に分けられます。" & vbCr OrElse objSlide.Shapes(3).TextFrame.TextRange.Text = "情報資産は、有形資産と無形資産に分けられます。")
                    ElseIf objSlide.Shapes(5).HasTextFrame Then
                        objResult.AddResult(objSlide.Shapes(5).TextFrame.TextRange.Text = "情報資産は、有形資産と無形資産に分けられます。" & vbCr & vbCr OrElse objSlide.Shapes(5).TextFrame.TextRange.Text = "情報資産は、有形資産と無形資産に分けられます。" & vbCr OrElse objSlide.Shapes(5).TextFrame.TextRange.Text = "情報資産は、有形資産と無形資産に分けられます。")
                    Else
                        objResult.AddResult(False)
                    End If
                End If

            Else
                objResult.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            objResult.AddResult(False)
        End Try
        logger.Info("QE02")

        Return objResult.IsRight
    End Function

End Class

Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core
Imports System.Runtime.InteropServices
Imports System.Security.Policy
Imports System.Reflection.Emit
Imports System.Web
Imports System.Drawing
Imports System.CodeDom
Imports System.Diagnostics.Eventing.Reader
Imports System.Windows.Forms

''' <summary>
''' Marks the slide titled 情報資産のライフサイクル by checking each SmartArt graphic's name, color, layout and
''' node texts.
''' </summary>
Public Class Q4_10
    Inherits Q4Base
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger("LQ410")

    Public Sub New()
    End Sub

    Protected Overrides Function Mark() As Boolean
        Dim objResult As New clsResult
        logger.Info("QE01")

        Try
            Dim objPres As PowerPoint.Presentation = _PowerPoint.App.ActivePresentation
            ' The returned number is used directly. Compare Q4_09 and Q4_11, which first test that
            ' it is positive.
            Dim pageSlideNumber As Integer = findSlideNumber("情報資産のライフサイクル")
            ' There is no zero test on the slide number here. An index that is not a slide raises,
            ' and the Catch records a failure.
            Dim objSlide As PowerPoint.Slide = objPres.Slides(pageSlideNumber)
            Dim smartArt As Boolean = False
            '図形名の末尾位置
            Dim lastSpaceIndex As Integer = 0
            Dim name As String = ""
            'スライドのタイトルチェック
            If objSlide.Shapes.Title.TextFrame2.TextRange.Text = "情報資産のライフサイクル" Then
                For Each shape As PowerPoint.Shape In objSlide.Shapes
                    If shape.HasSmartArt = MsoTriState.msoTrue Then
                        lastSpaceIndex = 0
                        name = shape.Name
                        '末尾のインデックスを抜く

                        lastSpaceIndex = name.LastIndexOf(" ")
                        name = name.Substring(0, lastSpaceIndex)
                        objResult.AddResult(name = "Content Placeholder")
                        smartArt = True
                    End If
                Next

            End If

            If smartArt Then
                For Each shape As PowerPoint.Shape In objSlide.Shapes
                    If shape.HasSmartArt = MsoTriState.msoTrue Then

                        ' Color and layout are compared as exact display-name strings.
                        With shape.SmartArt
                            objResult.AddResult(.Color.Name = "塗りつぶし - アクセント 1")
                            objResult.AddResult(.Layout.Name = "連続性強調循環")
                            ' AllNodes is 1-based. Exactly five nodes are required, holding these
                            ' texts in this order.
                            If .AllNodes.Count = 5 Then
                                objResult.AddResult(.AllNodes(1).TextFrame2.TextRange.Text = "調査・作成・受け入れ")
                                objResult.AddResult(.AllNodes(2).TextFrame2.TextRange.Text = "利用範囲の明確化")
                                objResult.AddResult(.AllNodes(3).TextFrame2.TextRange.Text = "保管・バックアップ")
                                objResult.AddResult(.AllNodes(4).TextFrame2.TextRange.Text = "利用")
                                objResult.AddResult(.AllNodes(5).TextFrame2.TextRange.Text = "廃棄・移転・返却")
                            Else
                                ' A wrong node count adds one False in place of the five text
                                ' checks.
                                objResult.AddResult(False)
                            End If
                        End With
                        smartArt = True
                    End If
                Next
            End If
            ' This fails when no SmartArt was found or the title did not match.
            objResult.AddResult(smartArt)
        Catch ex As Exception
            logger.Warn("QE03")
            ' Exceptions from a bad slide index or a missing title or text frame all end here as a
            ' single failure.
            objResult.AddResult(False)
        End Try
        logger.Info("QE02")

        Return objResult.IsRight
    End Function

End Class

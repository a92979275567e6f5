' Grades the slide master's custom layouts. When there are exactly 13, it finds the layout named
' 映画紹介 and checks each of its shapes against fixed positions, sizes and line formats. Every check
' feeds one clsResult, whose IsRight gives the mark. Any exception from the PowerPoint object
' model is logged and recorded as a failure rather than propagated.
Imports log4net
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint

Public Class Q5_20
    Inherits Q5Base
    ''' <summary>
    ''' Mark writes QE01 to this logger on entry, QE03 on an exception and QE02 before returning.
    ''' </summary>
    Dim logger As iLog = log4net.LogManager.GetLogger("LQ520")

    ''' <summary>
    ''' Layouts with any other name add no result, so only the 映画紹介 layout contributes shape checks.
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        Dim vRet As New clsResult()
        Dim iCustomCount As Integer
        logger.Info("QE01")
        Try
            Dim presentation As PowerPoint.Presentation = App.ActivePresentation
            iCustomCount = 0
            iCustomCount = presentation.SlideMaster.CustomLayouts.Count
            ' The layout count acts as a gate: any other count adds a single False and skips the
            ' shape checks entirely.
            If iCustomCount = 13 Then
                For i As Integer = 1 To iCustomCount
                    'レイアウト「映画紹介」があることを確認する。
                    If presentation.SlideMaster.CustomLayouts(i).Name = "映画紹介" Then
                        ' Expected geometry in points. Top and Left are matched within ±6 points
                        ' and Width and Height exactly; for example, defTop 155 accepts any Top
                        ' from 149 to 161.
                        Dim defTop As Single = 155
                        Dim defLeft As Single = 574.5
                        Dim defWidth As Single = 339.29456
                        Dim defHeight As Single = 335.75
                        Dim defTextTop As Single = 155
                        Dim defTextLeft As Single = 94.62504
                        Dim defTextWidth As Single = 469.63583
                        Dim defTextHeight As Single = 335.75
                        Dim defTitleTop As Single = 22.376062
                        Dim defTitleLeft As Single = 94.71803
                        Dim defTitleWidth As Single = 770.4
                        Dim defTitleHeight As Single = 118.8
                        Dim defFooterTop As Single = 505.73654
                        Dim defFooterLeft As Single = 440.66702
                        Dim defFooterWidth As Single = 397.2
                        Dim defFooterHeight As Single = 28.75
                        Dim defSlideNumberTop As Single = 505.73654
                        Dim defSlideNumberLeft As Single = 839.2856
                        Dim defSlideNumberWidth As Single = 74.50898
                        Dim defSlideNumberHeight As Single = 28.75
                        Dim defDateTop As Single = 505.73654
                        Dim defDateLeft As Single = 94.66661
                        Dim defDateWidth As Single = 236.29086
                        Dim defDateHeight As Single = 28.75

                        ' The count is checked on its own, so extra or missing shapes fail even
                        ' when every remaining shape matches.
                        'プレースホルダー数を確認する。
                        vRet.AddResult(presentation.SlideMaster.CustomLayouts(i).Shapes.Count = 6)
                        'プレースホルダーたちが期待される位置とサイズと色であることを確認する。
                        For Each shp As PowerPoint.Shape In presentation.SlideMaster.CustomLayouts(i).Shapes
                            ' Shape names end in a space and an index, so cutting at the last
                            ' space leaves the kind, e.g. "Slide Number Placeholder 5" becomes
                            ' "Slide Number Placeholder". For a name with no space, LastIndexOf
                            ' returns -1, Substring throws, and the Catch records False.
                            Dim shapeName As String = shp.Name
                            shapeName = shapeName.Substring(0, shapeName.LastIndexOf(" "))

                            If shapeName = "Title" Then
                                ' Title Top 22.376062 passes anywhere from 16.376062 to 28.376062.
                                vRet.AddResult(shp.Top >= defTitleTop - 6 AndAlso
                                   shp.Top <= defTitleTop + 6)
                                vRet.AddResult(shp.Left >= defTitleLeft - 6 AndAlso
                                   shp.Left <= defTitleLeft + 6)
                                ' Width and Height are Single values compared with =, so any drift
                                ' from the stored figures fails, unlike the ±6 window used for
                                ' position.
                                vRet.AddResult(shp.Width = defTitleWidth)
                                vRet.AddResult(shp.Height = defTitleHeight)
                                ' The line colour is compared as a packed RGB value; &HFFFFFF is
                                ' white.
                                vRet.AddResult(shp.Line.ForeColor.RGB = &HFFFFFF)
                            ElseIf shapeName = "Text Placeholder" Then
                                vRet.AddResult(shp.Top >= defTextTop - 6 AndAlso
                                   shp.Top <= defTextTop + 6)
                                vRet.AddResult(shp.Left >= defTextLeft - 6 AndAlso
                                   shp.Left <= defTextLeft + 6)
                                vRet.AddResult(shp.Width = defTextWidth)
                                vRet.AddResult(shp.Height = defTextHeight)
                                ' The text placeholder is the only shape with a different line
                                ' colour and the only one whose line weight is also checked, at
                                ' exactly 4.5 points.
                                vRet.AddResult(shp.Line.ForeColor.RGB = &HC0FF)
                                vRet.AddResult(shp.Line.Weight = 4.5)
                            ElseIf shapeName = "Content Placeholder" Then
                                vRet.AddResult(shp.Top >= defTop - 6 AndAlso
                                   shp.Top <= defTop + 6)
                                vRet.AddResult(shp.Left >= defLeft - 6 AndAlso
                                   shp.Left <= defLeft + 6)
                                vRet.AddResult(shp.Width = defWidth)
                                vRet.AddResult(shp.Height = defHeight)
                                vRet.AddResult(shp.Line.ForeColor.RGB = &HFFFFFF)
                            ElseIf shapeName = "Date Placeholder" Then
                                vRet.AddResult(shp.Top >= defDateTop - 6 AndAlso
                                    shp.Top <= defDateTop + 6)
                                vRet.AddResult(shp.Left >= defDateLeft - 6 AndAlso
                                    shp.Left <= defDateLeft + 6)
                                vRet.AddResult(shp.Width = defDateWidth)
                                vRet.AddResult(shp.Height = defDateHeight)
                                vRet.AddResult(shp.Line.ForeColor.RGB = &HFFFFFF)
                            ElseIf shapeName = "Slide Number Placeholder" Then
                                vRet.AddResult(shp.Top >= defSlideNumberTop - 6 AndAlso
                                         shp.Top <= defSlideNumberTop + 6)
                                vRet.AddResult(shp.Left >= defSlideNumberLeft - 6 AndAlso
                                         shp.Left <= defSlideNumberLeft + 6)
                                vRet.AddResult(shp.Width = defSlideNumberWidth)
                                vRet.AddResult(shp.Height = defSlideNumberHeight)
                                vRet.AddResult(shp.Line.ForeColor.RGB = &HFFFFFF)
                            ElseIf shapeName = "Footer Placeholder" Then
                                vRet.AddResult(shp.Top >= defFooterTop - 6 AndAlso
                                         shp.Top <= defFooterTop + 6)
                                vRet.AddResult(shp.Left >= defFooterLeft - 6 AndAlso
                                         shp.Left <= defFooterLeft + 6)
                                vRet.AddResult(shp.Width = defFooterWidth)
                                vRet.AddResult(shp.Height = defFooterHeight)
                                vRet.AddResult(shp.Line.ForeColor.RGB = &HFFFFFF)
                            Else
                                ' A shape whose name prefix matches none of the six kinds adds a
                                ' failure on its own, e.g. a renamed placeholder.
                                vRet.AddResult(False)
                            End If
                        Next shp
                    End If
                Next i
            Else
                ' Reached only when the master does not hold exactly 13 custom layouts.
                vRet.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            ' Any COM or string error during inspection counts as a failed check; the log entry
            ' carries only a code, not the exception.
            vRet.AddResult(False)
        End Try
        logger.Info("QE02")
        Return vRet.IsRight()
    End Function
End Class

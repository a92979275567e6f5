' Grades date and time footer settings slide by slide. Mark requires exactly nine slides; slides 4
' to 6 must show a date that follows a format, and that format must not be one of four time-only
' formats. Every other slide must hide the date. For nine slides this records three results on
' each of three slides and one on each of six, fifteen in all.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core
Imports System.Security.Policy
Imports System.Reflection.Emit
Imports System.Web
Imports System.CodeDom
Imports System.Diagnostics.Eventing.Reader
Imports System.Windows.Forms

Public Class Q4_13
    Inherits Q4Base

    Dim logger As log4net.ILog = log4net.LogManager.GetLogger("LQ413")
    Public Sub New()
    End Sub

    Protected Overrides Function Mark() As Boolean
        Dim objResult As New clsResult
        logger.Info("QE01")

        Try
            Dim objPres As PowerPoint.Presentation = _PowerPoint.App.ActivePresentation
            Dim objSlide As PowerPoint.Slide = Nothing

            ' Any other slide count records a single False and checks no footer.
            If objPres.Slides.Count = 9 Then
                For No = 1 To objPres.Slides.Count
                    objSlide = objPres.Slides(No)
                    '４～６ページはTrue
                    '他ページをFalse
                    If (4 <= No AndAlso No <= 6) Then
                        objResult.AddResult(objSlide.HeadersFooters.DateAndTime.Visible = MsoTriState.msoTrue)
                        ' UseFormat true means the date is drawn from a format rather than shown
                        ' as fixed text.
                        objResult.AddResult(objSlide.HeadersFooters.DateAndTime.UseFormat = MsoTriState.msoTrue)
                        ' The four excluded formats show only a time, with or without seconds and
                        ' AM/PM, so any format other than these passes.
                        objResult.AddResult(
                            Not (objSlide.HeadersFooters.DateAndTime.Format = PowerPoint.PpDateTimeFormat.ppDateTimeHmm OrElse
                                 objSlide.HeadersFooters.DateAndTime.Format = PowerPoint.PpDateTimeFormat.ppDateTimeHmmss OrElse
                                 objSlide.HeadersFooters.DateAndTime.Format = PowerPoint.PpDateTimeFormat.ppDateTimehmmAMPM OrElse
                                 objSlide.HeadersFooters.DateAndTime.Format = PowerPoint.PpDateTimeFormat.ppDateTimehmmssAMPM))
                    Else
                        objResult.AddResult(objSlide.HeadersFooters.DateAndTime.Visible = MsoTriState.msoFalse)
                    End If
                Next
            Else
                objResult.AddResult(False)
            End If
        Catch ex As Exception
            ' An exception from any footer access records False.
            logger.Warn("QE03")
            objResult.AddResult(False)
        End Try
        logger.Info("QE02")

        Return objResult.IsRight
    End Function

End Class

' Grades the notes master of the active presentation: the date placeholder must be bold, and the
' header, notes body, footer and slide number placeholders must not be.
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

Public Class Q4_07
    Inherits Q4Base
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger("LQ407")


    Public Sub New()
    End Sub


    Protected Overrides Function Mark() As Boolean
        Dim objResult As New clsResult
        logger.Info("QE01")
        Try
            Dim obj As PowerPoint.Presentation = _PowerPoint.App.ActivePresentation
            '発表者ノートマスター
            For Each objShape As PowerPoint.Shape In obj.NotesMaster.Shapes
                ' Shapes are matched by their exact English names, so a notes master whose
                ' placeholders carry other names adds no results from this loop.
                If objShape.Name = "Date Placeholder 2" Then
                    ' Font.Bold is an MsoTriState; Visual Basic's True converts to -1, the value
                    ' of msoTrue, so a partly bold range (msoMixed) fails.
                    objResult.AddResult(objShape.TextFrame.TextRange.Font.Bold = True)

                ElseIf objShape.Name = "Header Placeholder 1" OrElse
                        objShape.Name = "Notes Placeholder 4" OrElse
                        objShape.Name = "Footer Placeholder 5" OrElse
                        objShape.Name = "Slide Number Placeholder 6" Then
                    objResult.AddResult(objShape.TextFrame.TextRange.Font.Bold = MsoTriState.msoFalse)
                End If
            Next

        Catch ex As Exception
            ' An exception from any shape access records False.
            logger.Warn("QE03")
            objResult.AddResult(False)
        End Try
        logger.Info("QE02")

        Return objResult.IsRight
    End Function

End Class

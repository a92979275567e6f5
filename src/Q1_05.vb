' Scores the handout master. It must exist and contain a shape whose name, cut at its last space,
' is Date Placeholder. Its date-and-time header and footer must also be set to use a format. A
' presentation without a handout master adds False and skips both checks.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint

Public Class Q1_05
    Inherits Q1Base
    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ105")

    Protected Overrides Function Mark() As Boolean

        Dim gret As New clsResult

        logger.Info("QE01")
        Try
            Dim ppp = App.ActivePresentation
            Dim IsFind As Boolean = False
            If ppp.HasHandoutMaster Then
                For Each shp As Shape In ppp.HandoutMaster.Shapes
                    Dim nLastSpacePos As Integer = 0
                    Dim sName As String = shp.Name
                    nLastSpacePos = sName.LastIndexOf(" ")  ' 最後のスペースの位置
                    ' For example, Date Placeholder 3 matches. A shape name without a space makes
                    ' Substring throw, which scores False through the Catch.
                    If sName.Substring(0, nLastSpacePos) = "Date Placeholder" Then
                        IsFind = True
                    End If
                Next
                ' Checked once after the loop, whether or not the placeholder was found. IsFind is
                ' added separately below.
                gret.AddResult(ppp.HandoutMaster.HeadersFooters.DateAndTime.UseFormat = MsoTriState.msoTrue)

            Else
                gret.AddResult(False)
            End If

            gret.AddResult(IsFind)
        Catch ex As Exception

            logger.Warn("QE03")
            gret.AddResult(False)
        End Try

        logger.Info("QE02")
        Return gret.IsRight
    End Function

End Class

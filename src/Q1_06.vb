' Scores two built-in document properties of the active presentation: Comments and Category must
' each equal a fixed expected string. GetDocumentPropertyValue does the lookup. Any exception on
' the way adds False through the Catch.
Imports Microsoft.Office.Interop
Public Class Q1_06
    Inherits Q1Base
    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ106")

    Protected Overrides Function Mark() As Boolean

        Dim gret As New clsResult

        logger.Info("QE01")
        Try

            Dim ppp = App.ActivePresentation
            gret.AddResult(GetDocumentPropertyValue(ppp.BuiltInDocumentProperties, "Comments") = "2023年度下期")

            gret.AddResult(GetDocumentPropertyValue(ppp.BuiltInDocumentProperties, "Category") = "コース案内")

        Catch ex As Exception

            logger.Warn("QE03")
            gret.AddResult(False)
        End Try

        logger.Info("QE02")
        Return gret.IsRight
    End Function

End Class

' Marks the section setup. The presentation must have exactly three sections with the given names
' in order, and each comparison is fed to one clsResult whose IsRight is returned.
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint

Public Class Q1_13
Inherits Q1Base
  Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ113")

  Protected Overrides Function Mark() As Boolean
    Dim rt As New clsResult '結果返却用
    logger.Info("QE01")
    Try
      Dim pre As PowerPoint.Presentation = App.ActivePresentation

      Dim hasThreeSections As Boolean = False
      ' Exactly three sections are required. Any other count skips the name checks, and
      ' hasThreeSections records the failure.
      If pre.SectionProperties.Count = 3 Then
        ' Only the first name is widened with StrConv, so half-width characters in it compare as
        ' their full-width forms. The other two names are compared as typed.
        rt.AddResult(StrConv(pre.SectionProperties.Name(1), VbStrConv.Wide) = "表題")
        rt.AddResult(pre.SectionProperties.Name(2) = "SWOT分析")
        rt.AddResult(pre.SectionProperties.Name(3) = "ABC分析")
        hasThreeSections = True
      End If
      rt.AddResult(hasThreeSections)
    Catch ex As Exception
      logger.Warn("QE03")
      rt.AddResult(False)
    End Try
    logger.Info("QE02")
    Return rt.IsRight
  End Function
End Class

' Marks the slide master's custom layouts. There must be 15 of them, and a layout named 事例 adds a
' True only when it is the last one. Each layout for which rt reports right has its placeholders
' classified by name, and the content placeholder must end at or left of where the SmartArt
' placeholder begins. All checks go into one clsResult, and any exception is recorded as False.
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint

Public Class Q1_11
Inherits Q1Base
  Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ111")

  Protected Overrides Function Mark() As Boolean
    Dim rt As New clsResult '結果返却用
    logger.Info("QE01")
    Try
      Dim pre As PowerPoint.Presentation = App.ActivePresentation
      Dim master As PowerPoint.Master = pre.SlideMaster
      Dim matchedShapeCount As Integer = 0
      Dim layoutCount As Integer = 0
      Dim shapeCount As Integer = 0
      Dim baseName As String
      Dim spaceIndex As Integer

      layoutCount = pre.SlideMaster.CustomLayouts.Count
      ' Any other layout count records one False and inspects nothing.
      If layoutCount = 15 Then
        For i = 1 To layoutCount Step 1
          If pre.SlideMaster.CustomLayouts.Item(i).Name = "事例" Then
            If i = layoutCount Then
              rt.AddResult(True)
            End If
          End If

          If rt.IsRight = True Then
            Dim smartArtLeft As Single = 0
            Dim contentRight As Single = 0

            shapeCount = pre.SlideMaster.CustomLayouts.Item(i).Shapes.Count
            For Each shape As PowerPoint.Shape In pre.SlideMaster.CustomLayouts.Item(i).Shapes
              spaceIndex = 0

              baseName = shape.Name
              ' This strips the trailing index, so Content Placeholder 2 becomes Content
              ' Placeholder. A name with no space gives -1, Substring throws, and the Catch
              ' records False.
              spaceIndex = baseName.LastIndexOf(" ")
              baseName = baseName.Substring(0, spaceIndex)

              If baseName = "SmartArt Placeholder" Then 'SmartArt
                smartArtLeft = shape.Left
                Dim topFirst As Single = shape.Top
                Dim leftFirst As Single = shape.Left
                Dim widthFirst As Single = shape.Width
                Dim topEnd As Single = shape.Top
                Dim heightEnd As Single = shape.Height
                ' matchedShapeCount is not reset for each layout, so it totals the matches over every
                ' layout checked.
                matchedShapeCount += 1
              Else
                If baseName = "Content Placeholder" Then 'コンテンツ
                  Dim leftFirst As Single = shape.Left
                  Dim topFirst As Single = shape.Top
                  ' smartArtLeft and contentRight restart at 0 for each layout, so a layout that
                  ' lacks one of the two shapes compares against 0.
                  contentRight = shape.Left + shape.Width
                  Dim topEnd As Single = shape.Top
                  Dim heightEnd As Single = shape.Height
                  matchedShapeCount += 1
                End If
              End If
            Next

            If matchedShapeCount = 2 Then
              ' For example, content at Left 40 with Width 400 ends at 440, so a SmartArt Left of
              ' 450 passes and 430 fails.
              If contentRight <= smartArtLeft Then
                rt.AddResult(True)
              Else
                rt.AddResult(False)
              End If
            Else
              rt.AddResult(False)
            End If

          End If
        Next
      Else
        rt.AddResult(False)
      End If

    Catch ex As Exception
      logger.Warn("QE03")
      rt.AddResult(False)
    End Try
    logger.Info("QE02")
    Return rt.IsRight
  End Function
End Class

''' <summary>
''' A picture button made from one inner panel, whose background image is swapped between normal,
''' hover and disabled images as the pointer moves and the Enabled state changes. SetImageFiles must
''' be called first: it loads the images and, at common DPI scales, sizes the control to the normal
''' image. Mouse and click events on the inner panel are passed on through the control's own On
''' methods. As a result, code that handles the control's events, or MouseEnterEvent and
''' MouseLeaveEvent, sees activity over the panel.
''' </summary>
Public Class ucPictureButtonPanel
    Private _imgNormal As Image = Nothing
    Private _imgHover As Image = Nothing
    Private _imgClick As Image = Nothing
    Private _imgDisable As Image = Nothing

    Public Event MouseEnterEvent As EventHandler
    Public Event MouseLeaveEvent As EventHandler

    Public Sub SetImageFiles(ByRef imageFileName As String, Optional ByVal isTransparent As Boolean = False)
        SetImageFiles(imageFileName, Nothing, isTransparent)
    End Sub

    Public Sub SetImageFiles(ByRef imageFileName As String, ByRef hoverImageFileName As String, Optional ByVal isTransparent As Boolean = False)
        ' The normal image is also used for the click and disabled states, so a button set up this
        ' way looks the same when disabled.
        SetImageFiles(imageFileName, hoverImageFileName, imageFileName, imageFileName, isTransparent)
    End Sub

    Public Sub SetImageFiles(ByRef imageFileName As String, ByRef hoverImageFileName As String, ByRef clickImageFileName As String, ByRef disableImageFileName As String, Optional ByVal isTransparent As Boolean = False)
        Try
            _imgNormal = clsCommon.GetImageFromFile(imageFileName)
            _imgHover = clsCommon.GetImageFromFile(hoverImageFileName)
            _imgClick = clsCommon.GetImageFromFile(clickImageFileName)
            _imgDisable = clsCommon.GetImageFromFile(disableImageFileName)
        Catch ex As Exception
            _imgNormal = Nothing
            _imgHover = Nothing
            _imgClick = Nothing
            _imgDisable = Nothing
        End Try

        ' With no normal image, neither the size nor the background is changed, but transparency
        ' is still applied below.
        If Not IsNothing(_imgNormal) Then
            Dim dpiScale As Double = (clsCommon.GetDpi.x / 96)
            ' The scale is horizontal DPI divided by 96, so 96, 120 and 144 DPI give 1, 1.25 and
            ' 1.5 and resize the control to the image. At 192 DPI the scale is 2, the designed
            ' size is kept, and a Tile layout becomes Stretch so that one copy of the image fills
            ' the panel.
            If dpiScale = 1.5 OrElse dpiScale = 1.25 OrElse dpiScale = 1 Then
                Me.Width = _imgNormal.Width
                Me.Height = _imgNormal.Height
                Me.pnlButton.BackgroundImage = _imgNormal
                ' The panel copies the layout set on the control itself, so that layout should be
                ' set before this call.
                Me.pnlButton.BackgroundImageLayout = Me.BackgroundImageLayout
            Else
                If Me.BackgroundImageLayout = ImageLayout.Tile Then
                    pnlButton.BackgroundImageLayout = ImageLayout.Stretch
                Else
                    pnlButton.BackgroundImageLayout = Me.BackgroundImageLayout
                End If
                Me.pnlButton.BackgroundImage = _imgNormal
            End If
        End If

        If isTransparent = True Then
            Me.BackColor = Color.Transparent
        End If
    End Sub

    Public Sub ChangeNormal()
        Me.pnlButton.BackgroundImage = _imgNormal
    End Sub

    Public Sub ChangeHover()
        Me.pnlButton.BackgroundImage = _imgHover
    End Sub

    Private Sub pnlButton_MouseHover(sender As Object, e As EventArgs) Handles pnlButton.MouseHover
        ' Forwarding makes hovering over the inner panel raise the control's own MouseHover event.
        MyBase.OnMouseHover(e)
    End Sub

    Private Sub pnlButton_MouseEnter(sender As Object, e As EventArgs) Handles pnlButton.MouseEnter
        ' A disabled button keeps its disabled image while the pointer passes over it.
        If Me.Enabled Then
            If Not IsNothing(_imgHover) Then
                Me.pnlButton.BackgroundImage = _imgHover
            End If
        End If
        ' The control's own MouseEnter handler raises MouseEnterEvent, with the control as sender.
        MyBase.OnMouseEnter(e)
    End Sub

    Private Sub pnlButton_MouseLeave(sender As Object, e As EventArgs) Handles pnlButton.MouseLeave
        If Me.Enabled Then
            If Not IsNothing(_imgNormal) Then
                Me.pnlButton.BackgroundImage = _imgNormal
            End If
        End If
        MyBase.OnMouseLeave(e)
    End Sub

    Private Sub pnlButton_Click(sender As Object, e As EventArgs) Handles pnlButton.Click
        ' A click shows the hover image, whether or not a click image was loaded.
        If Not IsNothing(_imgHover) Then
            Me.pnlButton.BackgroundImage = _imgHover
        End If
        MyBase.OnClick(e)
    End Sub

    Private Sub ucPictureButtonPanel_EnabledChanged(sender As Object, e As EventArgs) Handles MyBase.EnabledChanged
        ' Enabling restores the normal image and disabling shows the disabled image; if the needed
        ' image was never loaded, the current image stays.
        If Me.Enabled Then
            If Not IsNothing(_imgNormal) Then
                Me.pnlButton.BackgroundImage = _imgNormal
            End If
        Else
            If Not IsNothing(_imgDisable) Then
                Me.pnlButton.BackgroundImage = _imgDisable
            End If
        End If
    End Sub

    Private Sub ucPictureButtonPanel_MouseEnter(sender As Object, e As EventArgs) Handles MyBase.MouseEnter
        RaiseEvent MouseEnterEvent(sender, e)
    End Sub

    Private Sub ucPictureButtonPanel_MouseLeave(sender As Object, e As EventArgs) Handles MyBase.MouseLeave
        RaiseEvent MouseLeaveEvent(sender, e)
    End Sub
End Class

' Shows a modal message box with Japanese-captioned buttons, a system icon and text drawn in WPF.
' Each public ShowDialog overload suspends layout, builds a fresh array of fixed-size footer
' buttons and replaces the footer panel's controls, then hands off to _ShowDialog. _ShowDialog
' sets the message and icon, centers the buttons, resumes layout and shows the form top-most.
' Setting lblMessage.Text raises lblMessage_TextChanged, which rebuilds the text as a WPF
' TextBlock inside ElementHost1. The DialogResult of the clicked button is logged and returned.
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Windows.Documents
Imports System.Windows.Media

Public Class dlgMessage
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger("LD01")

    Public Sub New()
        InitializeComponent()
        Me.Icon = clsMosBase.GetMainIcon()
    End Sub

    Private Sub dlgMessage_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.Text = clsMos.AppConstName

        ' StretchImage scales whichever SystemIcons bitmap _ShowDialog assigns to fill the
        ' PictureBox.
        picIcon.SizeMode = PictureBoxSizeMode.StretchImage
    End Sub

    ''' <summary>
    ''' ダイアログを表示（OKボタンのみにする）
    ''' </summary>
    ''' <param name="text">文言</param>
    ''' <param name="buttonText">ボタンの文字列</param>
    ''' <param name="icon">表示アイコン</param>
    ''' <returns></returns>
    Public Overloads Function ShowDialog(ByVal text As String,
                                         ByVal buttonText As String,
                                         ByVal icon As MessageBoxIcon) As DialogResult

        ' These suspends are paired with the ResumeLayout calls in _ShowDialog, so every overload
        ' has to end by calling _ShowDialog.
        pnlFooter.SuspendLayout()
        Me.SuspendLayout()

        Dim buttons(0) As Button
        buttons(0) = _GetNewButton(buttonText, DialogResult.OK)

        pnlFooter.Controls.Clear()
        ' Array order is left-to-right order: _CenterFooterButtons places buttons by their index
        ' in pnlFooter.Controls.
        pnlFooter.Controls.AddRange(buttons)

        Return _ShowDialog(text, icon)
    End Function

    ''' <summary>
    ''' ダイアログを表示（MessageBox系と同じ）
    ''' </summary>
    ''' <param name="text">文言</param>
    ''' <param name="buttons">外観を指定する 列挙値</param>
    ''' <param name="icon">表示するアイコン</param>
    ''' <returns></returns>
    Public Overloads Function ShowDialog(ByVal text As String,
                                          ByVal buttons As System.Windows.Forms.MessageBoxButtons,
                                          ByVal icon As MessageBoxIcon) As DialogResult

        ' The buttons enum picks the set of buttons and their DialogResult values. Unlisted values
        ' such as OK fall to a single OK button.
        pnlFooter.SuspendLayout()
        Me.SuspendLayout()

        Dim btn() As System.Windows.Forms.Button
        Select Case buttons
            Case MessageBoxButtons.AbortRetryIgnore
                ReDim btn(2)
                btn(0) = _GetNewButton("中止(&A)", DialogResult.Abort)
                btn(1) = _GetNewButton("再試行(&R)", DialogResult.Retry)
                btn(2) = _GetNewButton("無視(&I)", DialogResult.Ignore)
                ' clsCommon.DisableCloseButton runs for AbortRetryIgnore, OKCancel and YesNo, and
                ' not for RetryCancel or YesNoCancel.
                clsCommon.DisableCloseButton(Me.Handle)
            Case MessageBoxButtons.OKCancel
                ReDim btn(1)
                btn(0) = _GetNewButton("OK", DialogResult.OK)
                btn(1) = _GetNewButton("キャンセル", DialogResult.Cancel)
                clsCommon.DisableCloseButton(Me.Handle)
            Case MessageBoxButtons.RetryCancel
                ReDim btn(1)
                btn(0) = _GetNewButton("再試行(&R)", DialogResult.Retry)
                btn(1) = _GetNewButton("キャンセル", DialogResult.Cancel)
            Case MessageBoxButtons.YesNo
                ReDim btn(1)
                btn(0) = _GetNewButton("はい(&Y)", DialogResult.Yes)
                btn(1) = _GetNewButton("いいえ(&N)", DialogResult.No)
                clsCommon.DisableCloseButton(Me.Handle)
            Case MessageBoxButtons.YesNoCancel
                ReDim btn(2)
                btn(0) = _GetNewButton("はい(&Y)", DialogResult.Yes)
                btn(1) = _GetNewButton("いいえ(&N)", DialogResult.No)
                btn(2) = _GetNewButton("キャンセル", DialogResult.Cancel)
            Case Else
                ReDim btn(0)
                btn(0) = _GetNewButton("OK", DialogResult.OK)
        End Select

        ' The old buttons are copied into an array before disposal, because disposing a control
        ' can remove it from the collection being walked.
        For Each oldButton As Control In pnlFooter.Controls.OfType(Of Control).ToArray()
            oldButton.Dispose()
        Next
        pnlFooter.Controls.Clear()
        pnlFooter.Controls.AddRange(btn)

        Return _ShowDialog(text, icon)
    End Function

    ''' <summary>
    ''' ダイアログを表示
    ''' </summary>
    ''' <param name="text">文言</param>
    ''' <param name="buttonText">先頭ボタンの文字列</param>
    ''' <param name="buttons">外観を指定する 列挙値</param>
    ''' <param name="icon">表示するアイコン</param>
    ''' <returns></returns>
    Public Overloads Function ShowDialog(ByVal text As String,
                                         ByVal buttonText As String,
                                         ByVal buttons As System.Windows.Forms.MessageBoxButtons,
                                         ByVal icon As MessageBoxIcon) As DialogResult

        pnlFooter.SuspendLayout()
        Me.SuspendLayout()

        Dim btn() As System.Windows.Forms.Button
        ' Only the first button takes the caller's caption; the others keep their fixed captions
        ' and results. Here DisableCloseButton is called for AbortRetryIgnore and YesNo only.
        Select Case buttons
            Case MessageBoxButtons.AbortRetryIgnore
                ReDim btn(2)
                btn(0) = _GetNewButton(buttonText, DialogResult.Abort)
                btn(1) = _GetNewButton("再試行(&R)", DialogResult.Retry)
                btn(2) = _GetNewButton("無視(&I)", DialogResult.Ignore)
                clsCommon.DisableCloseButton(Me.Handle)
            Case MessageBoxButtons.OKCancel
                ReDim btn(1)
                btn(0) = _GetNewButton(buttonText, DialogResult.OK)
                btn(1) = _GetNewButton("キャンセル", DialogResult.Cancel)
            Case MessageBoxButtons.RetryCancel
                ReDim btn(1)
                btn(0) = _GetNewButton(buttonText, DialogResult.Retry)
                btn(1) = _GetNewButton("キャンセル", DialogResult.Cancel)
            Case MessageBoxButtons.YesNo
                ReDim btn(1)
                btn(0) = _GetNewButton(buttonText, DialogResult.Yes)
                btn(1) = _GetNewButton("いいえ(&N)", DialogResult.No)
                clsCommon.DisableCloseButton(Me.Handle)
            Case MessageBoxButtons.YesNoCancel
                ReDim btn(2)
                btn(0) = _GetNewButton(buttonText, DialogResult.Yes)
                btn(1) = _GetNewButton("いいえ(&N)", DialogResult.No)
                btn(2) = _GetNewButton("キャンセル", DialogResult.Cancel)
            Case Else
                ReDim btn(0)
                btn(0) = _GetNewButton(buttonText, DialogResult.OK)
        End Select

        For Each oldButton As Control In pnlFooter.Controls.OfType(Of Control).ToArray()
            oldButton.Dispose()
        Next
        pnlFooter.Controls.Clear()
        pnlFooter.Controls.AddRange(btn)

        Return _ShowDialog(text, icon)
    End Function

    ''' <summary>
    ''' Shared tail of the overloads: it expects layout to be suspended and the footer to hold only
    ''' the new buttons.
    ''' </summary>
    Private Function _ShowDialog(ByVal text As String,
                                  ByVal icon As MessageBoxIcon) As DialogResult
        ' CRLFs become spaces so a multi-line message is logged as a single entry.
        logger.Info("msg: " & text.Replace(vbCrLf, " "))

        ' Assigning Text fires lblMessage_TextChanged, which is what draws the message in
        ' ElementHost1.
        lblMessage.Text = text

        Select Case icon
            Case MessageBoxIcon.Information
                picIcon.Image = System.Drawing.SystemIcons.Asterisk.ToBitmap
            Case MessageBoxIcon.Error
                picIcon.Image = System.Drawing.SystemIcons.Error.ToBitmap
            Case MessageBoxIcon.Warning
                picIcon.Image = System.Drawing.SystemIcons.Exclamation.ToBitmap
            Case MessageBoxIcon.Question
                picIcon.Image = System.Drawing.SystemIcons.Question.ToBitmap
            ' Icons without a case here, including None, leave the PictureBox empty.
            Case Else
                picIcon.Image = Nothing
        End Select

        ' Centering runs while layout is still suspended, so the positions are set before the
        ' single resume below.
        _CenterFooterButtons()

        pnlFooter.ResumeLayout(False)
        Me.ResumeLayout(False)

        ' TopMost is on only while the modal loop runs and is turned off once it returns.
        TopMost = True
        Dim ret = MyBase.ShowDialog()
        logger.Info("btn: " & ret.ToString())
        TopMost = False
        Return ret
    End Function

    ''' <summary>
    ''' Every button gets the same 86 by 30 size, which _CenterFooterButtons relies on when it adds
    ''' up widths.
    ''' </summary>
    Private Shared Function _GetNewButton(text As String, dialogResult As System.Windows.Forms.DialogResult) As System.Windows.Forms.Button
        ' The margin has no effect on layout inside the Panel. Only _CenterFooterButtons reads it,
        ' for the gaps between buttons and the top offset.
        Return New System.Windows.Forms.Button With {.Text = text, .DialogResult = dialogResult,
            .Width = 86, .Height = 30, .Margin = New System.Windows.Forms.Padding(10, 10, 10, 10)}
    End Function

    ''' <summary>
    ''' Lays the footer buttons out left to right in collection order. Each gap is the larger of the
    ''' left button's right margin and the next button's left margin. For example, two 86-wide
    ''' buttons with 10-pixel margins need 86 + 10 + 86 = 182 pixels. In a 400-wide panel they start
    ''' at 109, so the second button sits at 205. With no controls the loops do not run.
    ''' </summary>
    Private Sub _CenterFooterButtons()
        'ボタンを中心に寄せる
        Dim totalWidth As Integer = 0
        Dim controlCount = pnlFooter.Controls.Count - 1
        For i As Integer = 0 To controlCount
            totalWidth += pnlFooter.Controls(i).Width
            If controlCount > i Then
                'マージンが広い方を採用
                If pnlFooter.Controls(i).Margin.Right > pnlFooter.Controls(i + 1).Margin.Left Then
                    totalWidth += pnlFooter.Controls(i).Margin.Right
                Else
                    totalWidth += pnlFooter.Controls(i + 1).Margin.Left
                End If
            End If
        Next
        ' If the buttons are wider than the panel, startLeft goes negative and the row overflows
        ' evenly on both sides.
        Dim startLeft = CInt((pnlFooter.Width - totalWidth) / 2)
        For i As Integer = 0 To controlCount
            pnlFooter.Controls(i).Left = startLeft
            ' Top comes from the button's own top margin, 10 for buttons made by _GetNewButton.
            pnlFooter.Controls(i).Top = pnlFooter.Controls(i).Margin.Top
            startLeft += pnlFooter.Controls(i).Width
            If controlCount > i Then
                'マージンが広い方を採用
                If pnlFooter.Controls(i).Margin.Right > pnlFooter.Controls(i + 1).Margin.Left Then
                    startLeft += pnlFooter.Controls(i).Margin.Right
                Else
                    startLeft += pnlFooter.Controls(i + 1).Margin.Left
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Renders the label's text as a wrapping WPF TextBlock in ElementHost1 and replaces any
    ''' previous content. Tabs are removed first, then each CRLF is turned into a tab marker. A tab
    ''' that is already in the text therefore cannot be taken for a line break.
    ''' </summary>
    Private Sub lblMessage_TextChanged(sender As Object, e As EventArgs) Handles lblMessage.TextChanged
        Dim msg As String = ""

        msg = lblMessage.Text.Replace(vbTab, "").Replace(vbCrLf, vbTab)

        Dim border As New System.Windows.Controls.Border
        Dim node As System.Windows.Controls.TextBlock = createTextBlock()

        ' One Run is added per character, and each tab marker becomes a CRLF Run. A lone CR or LF
        ' is kept as an ordinary character.
        For i = 0 To msg.Length - 1
            Dim c As String = msg.Substring(i, 1)

            If c = vbTab Then
                node.Inlines.Add(New Run(vbCrLf))
            Else
                node.Inlines.Add(New Run(c))
            End If
        Next

        border.BorderThickness = New System.Windows.Thickness(0)
        border.Child = node

        ' Assigning a new Border drops the previously shown TextBlock.
        ElementHost1.Child = border
    End Sub

    ''' <summary>
    ''' Builds the black, left-aligned, wrapping TextBlock that holds the message, with a fixed line
    ''' height of 15 and the メイリオ font.
    ''' </summary>
    Private Function createTextBlock() As System.Windows.Controls.TextBlock
        Dim textBlock As New System.Windows.Controls.TextBlock With {
            .Foreground = New SolidColorBrush(System.Windows.Media.Colors.Black),
            .Cursor = System.Windows.Input.Cursors.Arrow,
            .ForceCursor = True,
            .TextWrapping = System.Windows.TextWrapping.Wrap,
            .LineHeight = 15,
            .TextAlignment = System.Windows.TextAlignment.Left,
            .VerticalAlignment = System.Windows.VerticalAlignment.Center,
            .HorizontalAlignment = System.Windows.HorizontalAlignment.Left,
            .UseLayoutRounding = False,
            .FontFamily = New System.Windows.Media.FontFamily("メイリオ")
            }

        ' The 13.5 base size is divided by the DPI scale from clsCommon.GetDpi().x and truncated
        ' to one decimal. At 96 DPI the size is 13.5. At 120 DPI the scale is 1.25, giving 10.8.
        ' At 144 DPI the scale is 1.5, giving 9.0.
        Dim scale = clsCommon.GetDpi().x / 96
        textBlock.FontSize = Math.Truncate((13.5 / scale) * 10) / 10
        ' ClearType rendering, Display formatting, aliased edges and nearest-neighbor scaling keep
        ' the glyphs snapped to device pixels.
        textBlock.SetValue(System.Windows.Media.TextOptions.TextRenderingModeProperty, System.Windows.Media.TextRenderingMode.ClearType)
        textBlock.SetValue(System.Windows.Media.TextOptions.TextFormattingModeProperty, System.Windows.Media.TextFormattingMode.Display)
        textBlock.SetValue(System.Windows.Media.RenderOptions.EdgeModeProperty, System.Windows.Media.EdgeMode.Aliased)
        textBlock.SetValue(RenderOptions.BitmapScalingModeProperty, BitmapScalingMode.NearestNeighbor)

        Return textBlock
    End Function

    ''' <summary>
    ''' Returns the TextBlock whether it is passed in directly or as a ScrollViewer's content, and
    ''' Nothing for any other object or content.
    ''' </summary>
    Private Function getTextBlock(obj As Object) As System.Windows.Controls.TextBlock
        If TypeOf (obj) Is System.Windows.Controls.ScrollViewer Then
            Dim viewer = DirectCast(obj, System.Windows.Controls.ScrollViewer)
            If TypeOf (viewer.Content) Is System.Windows.Controls.TextBlock Then
                Return DirectCast(viewer.Content, System.Windows.Controls.TextBlock)
            End If
        ElseIf TypeOf (obj) Is System.Windows.Controls.TextBlock Then
            Return DirectCast(obj, System.Windows.Controls.TextBlock)
        End If

        Return Nothing
    End Function
End Class

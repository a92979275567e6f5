' Prints a snapshot of a Windows Forms control on A4 portrait paper. PrintControl picks A4 from
' the printer's paper sizes and captures the control's client area into _MemoryImage. Once the
' user confirms the print dialog, the PrintPage handler draws that bitmap scaled by _Scale. The
' bitmap is disposed once the dialog is done.
Imports System.Drawing.Printing
Imports System.Windows.Forms

Public Class clsPrint

    Private _MemoryImage As Bitmap
    Private Shared ReadOnly _PaperKind As PaperKind = Drawing.Printing.PaperKind.A4
    Private Shared ReadOnly _Scale As Single = 0.8

    Public Sub New()
    End Sub

    Public Shared ReadOnly Property IsSetPrinter As Boolean
        Get
            Return Drawing.Printing.PrinterSettings.InstalledPrinters.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' コントロールの印刷
    ''' </summary>
    ''' <param name="printControl">印刷コントロール</param>
    Public Sub PrintControl(ByVal printControl As Control)

        Dim prdCtrl As New PrintDocument
        Dim findSize As Boolean = False

        '用紙確認
        For Each item As PaperSize In prdCtrl.PrinterSettings.PaperSizes
            ' The loop does not stop at the first match, so the last A4 entry listed is used.
            ' Margins are left 20, right 0, top 10 and bottom 0 in hundredths of an inch, and
            ' OriginAtMargins makes drawing coordinates start at the margins.
            If item.Kind = _PaperKind Then
                prdCtrl.DefaultPageSettings.PaperSize = item
                prdCtrl.DefaultPageSettings.Landscape = False
                prdCtrl.DefaultPageSettings.Margins = New Drawing.Printing.Margins(20, 0, 10, 0)
                prdCtrl.OriginAtMargins = True
                findSize = True
            End If
        Next

        If findSize Then
            _MemoryImage = _CaptureControl(printControl)
            AddHandler prdCtrl.PrintPage, AddressOf prdCtrl_PrintPage
            Using dlgPrint As New PrintDialog() With {.UseEXDialog = True, .Document = prdCtrl}
                Try
                    If dlgPrint.ShowDialog() = DialogResult.OK Then
                        prdCtrl.Print()
                    End If
                Finally
                    ' Disposed whether or not the user confirmed printing, and when printing fails.
                    _MemoryImage.Dispose()
                End Try
            End Using

        Else
            dlgMessage.ShowDialog("用紙のサイズにA4が指定できませんでした。", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        End If

        prdCtrl.Dispose()

    End Sub

    ''' <summary>
    ''' コントロールの画像化
    ''' </summary>
    ''' <param name="ctrl">画像化するコントロール</param>
    ''' <returns>コントロールの描画イメージ</returns>
    Private Function _CaptureControl(ByVal ctrl As Control) As Bitmap

        Dim g As Graphics = ctrl.CreateGraphics()
        ' The bitmap takes its resolution from the control's Graphics, and DrawToBitmap then
        ' renders the client-sized area into it.
        Dim bmp As New Bitmap(ctrl.ClientRectangle.Width, ctrl.ClientRectangle.Height, g)
        ctrl.DrawToBitmap(bmp, New Rectangle(0, 0, ctrl.ClientRectangle.Width, ctrl.ClientRectangle.Height))
        g.Dispose()
        Return bmp

    End Function

    ''' <summary>
    ''' 印刷処理
    ''' </summary>
    ''' <param name="sender">イベント元</param>
    ''' <param name="e">印刷ドキュメントイベントデータ</param>
    Private Sub prdCtrl_PrintPage(sender As Object, e As PrintPageEventArgs)

        ' Drawn at (20, 20) from the margin origin and scaled to 80 %, so a 500 × 300 control
        ' prints as 400 × 240.
        e.Graphics.DrawImage(_MemoryImage, 20, 20, CInt(_MemoryImage.Width * _Scale), CInt(_MemoryImage.Height * _Scale))

    End Sub

End Class

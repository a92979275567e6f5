' Drives a PowerPoint instance through COM for the clsOfficeWindow base. _OpenOffice starts a
' visible application and takes its window handle, OpenFile opens presentations and remembers the
' first presentation window as the main one, and CloseFile closes every other window before that
' main one. _EscapePropertiesBeforeOpen saves PowerPoint's window-placement registry values and
' overwrites them to fit the primary screen's working area, and it also calls Escape on a
' typed-URL list and a task-pane MRU list. _RestorePropertiesAfterClose calls Restore on every one
' of these. _MainPresentationHwnd is shared by OpenFile and CloseFile and is cleared after each
' close.
Imports System.Collections.Generic
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Win32

Public Class clsPowerPointWindow
    Inherits MOS365.clsOfficeWindow

    Private _PowerPoint As PowerPoint.Application

    Public ReadOnly Property App As PowerPoint.Application
        Get
            Return _PowerPoint
        End Get
    End Property

    Private _Hwnd As IntPtr = IntPtr.Zero
    Public Overrides ReadOnly Property Hwnd As IntPtr
        Get
            Return _Hwnd
        End Get
    End Property

    ''' <summary>
    ''' Handle of the window of the first presentation opened with a window since the last
    ''' CloseFile; CloseFile closes that window last.
    ''' </summary>
    Private _MainPresentationHwnd As IntPtr = IntPtr.Zero

    Protected Overrides Sub _Quit()
        _Hwnd = IntPtr.Zero
        With _PowerPoint
            ' Closing from the highest index down keeps the remaining 1-based indexes valid as the
            ' collection shrinks.
            For ii As Integer = .Presentations.Count To 1 Step -1
                .Presentations(ii).Close()
            Next ii
            .Quit()
        End With
    End Sub

    Protected Overrides Function _Release() As Integer
        ' The returned count comes from the base overload; the field is cleared afterwards so no
        ' later call touches the released object.
        Dim referenceCount As Integer = _Release(_PowerPoint)
        _PowerPoint = Nothing

        Return referenceCount
    End Function


    ''' <summary>
    ''' Each of these holds one registry value saved before PowerPoint opens, so
    ''' _RestorePropertiesAfterClose can write it back.
    ''' </summary>
    Private ReadOnly _EscAppMaximized As New clsCommon.EscapeRegValue
    Private ReadOnly _EscTop As New clsCommon.EscapeRegValue
    Private ReadOnly _EscBottom As New clsCommon.EscapeRegValue
    Private ReadOnly _EscLeft As New clsCommon.EscapeRegValue
    Private ReadOnly _EscRight As New clsCommon.EscapeRegValue
    Private _TmpInternetExplorerTypedUrls As New clsOfficeQuest.InternetExplorerTypedURLs
    Private _TaskpaneMRUs As New clsOfficeQuest.EscapeRegValues("Software\Microsoft\Office\16.0\PowerPoint\Slide Libraries\Taskpane MRU")

    Public Sub New()
    End Sub

    Protected Overrides Function _OpenOffice() As Boolean
        Try
            ' If no window handle is collected, Hwnd stays Zero. Any COM failure here returns
            ' False.
            _PowerPoint = CreateObject("PowerPoint.Application")
            _PowerPoint.Visible = MsoTriState.msoTrue
            Dim winds As New List(Of IntPtr)
            _RefreshWindowHandleList(winds, clsMos.WindowClassName, clsMos.InnerWindowTitle)
            If winds.Count > 0 Then
                _Hwnd = winds(0)
            End If
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    Public Overrides Function OpenFile(fileName As String) As Boolean
        Dim _ReturnValue As Boolean = True
        If IO.File.Exists(fileName) Then

            Try

                Enabled = True
                ' The arguments to Open turn read-only off, untitled off and with-window on, so
                ' the presentation gets a window whose handle can be recorded.
                Dim presentation As PowerPoint.Presentation _
                    = _PowerPoint.Presentations.Open(fileName, MsoTriState.msoFalse, MsoTriState.msoFalse, MsoTriState.msoTrue)
                ' Only the first presentation with a window sets the main handle; later opens
                ' leave it alone until CloseFile clears it. And evaluates both sides.
                If presentation.Windows.Count > 0 And _MainPresentationHwnd = IntPtr.Zero Then
                    _MainPresentationHwnd = CType(presentation.Windows(1).HWND, IntPtr)
                End If
                Enabled = False
            Catch ex As Exception
                _ReturnValue = False
            End Try
        Else
            _ReturnValue = False
        End If

        Return _ReturnValue
    End Function

    Public Overrides Function SaveFile(fileName As String) As Boolean
        Dim _ReturnValue As Boolean = True

        Try
            If IO.File.Exists(fileName) Then

                ' Any existing file is deleted first, so SaveAs never meets a file already at the
                ' target path; the format is ppSaveAsDefault, PowerPoint's default save format.
                IO.File.Delete(fileName)
            End If
            ' The active presentation is closed right after SaveAs, and a failure in either step
            ' returns False.
            _PowerPoint.ActivePresentation.SaveAs(fileName, PowerPoint.PpSaveAsFileType.ppSaveAsDefault)
            _PowerPoint.ActivePresentation.Close()
        Catch ex As Exception
            _ReturnValue = False
        End Try

        Return _ReturnValue
    End Function

    ''' <summary>
    ''' PowerPointの終了時に上書きを行う
    ''' </summary>
    Public Overrides Function SaveFile() As Boolean
        Dim _ReturnValue As Boolean = True

        Try
            ' A presentation marked as final is not saved, yet the result stays True.
            If Not _PowerPoint.ActivePresentation.Final Then
                _PowerPoint.ActivePresentation.Save()
            End If
        Catch ex As Exception
            _ReturnValue = False
        End Try

        Return _ReturnValue
    End Function

    ''' <summary>
    ''' ファイルを閉じる
    ''' </summary>
    Public Overrides Function CloseFile() As Boolean
        Dim _ReturnValue As Boolean = True
        Try

            '終了前の操作内容(途中で終わったマクロ等)をキャンセルする場所（_EndMacro は現在空）。
            _EndMacro()

            'クリップボードをクリアする
            clsCommon.ClipboardClear()

            Visible = False
            ' With no PowerPoint instance, the method returns True once the clipboard is cleared
            ' and Visible is set to False.
            If _PowerPoint Is Nothing Then

                Return True
            Else
                ' Presentations without slides are skipped, because Slides(1) would not exist.
                For Each presentation As PowerPoint.Presentation In _PowerPoint.Presentations
                    If presentation.Slides.Count >= 1 Then
                        presentation.Slides(1).Select()
                    End If
                Next

                '前処理
                System.Threading.Thread.Sleep(100)

                Dim mainDocWin As PowerPoint.DocumentWindow = Nothing
                With _PowerPoint
                    ' Each pass takes the last presentation and then its last window, because
                    ' closing a window removes it and shifts the 1-based collection; the loop
                    ' counts are fixed when each loop starts. The window matching
                    ' _MainPresentationHwnd is held back and closed after all the others.
                    For ii As Integer = 1 To .Presentations.Count
                        With .Presentations(.Presentations.Count)
                            '從ウインドウを閉じる
                            For jj As Integer = 1 To .Windows.Count
                                Dim win As PowerPoint.DocumentWindow = .Windows(.Windows.Count)

                                If _MainPresentationHwnd = CType(win.HWND, IntPtr) Then
                                    mainDocWin = win
                                Else
                                    _ClosePresentationWindow(win)
                                End If
                                win = Nothing
                            Next jj
                        End With
                    Next ii
                End With

                '主ウインドウを閉じる
                If Not IsNothing(mainDocWin) Then
                    _ClosePresentationWindow(mainDocWin)
                    mainDocWin = Nothing
                End If

                ' Cleared so the next OpenFile records a new main window.
                _MainPresentationHwnd = IntPtr.Zero

                ' Collecting twice with WaitForPendingFinalizers gives the runtime wrappers of the
                ' COM objects dropped above a chance to be finalized, which releases their
                ' references to PowerPoint.
                GC.Collect()
                GC.WaitForPendingFinalizers()
                GC.Collect()
                GC.WaitForPendingFinalizers()
            End If
        Catch ex As Exception
            _ReturnValue = False
        End Try

        Return _ReturnValue
    End Function

    Private Sub _ClosePresentationWindow(ByVal closeWindow As PowerPoint.DocumentWindow)
        _CanClose = True
        ' Clearing Final and marking the presentation as saved lets Close proceed without a save
        ' prompt, and unsaved changes are discarded.
        closeWindow.Presentation.Final = False
        closeWindow.Presentation.Saved = MsoTriState.msoTrue

        closeWindow.Close()

        _Release(closeWindow)
    End Sub


    ''' <summary>実行中のマクロ競合を避けるための処理</summary>
    Private Sub _EndMacro()
    End Sub

    Protected Overrides Sub _EscapePropertiesBeforeOpen(isRestore As Boolean)
        ' Each window-placement value under clsMos.OfficeOptionsKey is saved before it is
        ' overwritten. AppMaximized is then set to 0, and the bounds come from the primary
        ' screen's working area less TileWindowMargin: with a working-area Bottom of 1040 and a
        ' margin Vertical of 20, Bottom is written as 1020.
        _EscAppMaximized.Escape(clsMos.OfficeOptionsKey, "AppMaximized", Microsoft.Win32.RegistryValueKind.DWord)
        _EscTop.Escape(clsMos.OfficeOptionsKey, "Top", Microsoft.Win32.RegistryValueKind.DWord)
        _EscBottom.Escape(clsMos.OfficeOptionsKey, "Bottom", Microsoft.Win32.RegistryValueKind.DWord)
        _EscLeft.Escape(clsMos.OfficeOptionsKey, "Left", Microsoft.Win32.RegistryValueKind.DWord)
        _EscRight.Escape(clsMos.OfficeOptionsKey, "Right", Microsoft.Win32.RegistryValueKind.DWord)

        Dim rect As Rectangle = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea
        clsCommon.SetRegValue(_EscAppMaximized.EscapeKey, _EscAppMaximized.EscapeName, 0, _EscAppMaximized.EscapeValueKind)
        clsCommon.SetRegValue(_EscTop.EscapeKey, _EscTop.EscapeName, rect.Top - TileWindowMargin.Top, _EscTop.EscapeValueKind)
        clsCommon.SetRegValue(_EscBottom.EscapeKey, _EscBottom.EscapeName, rect.Bottom - TileWindowMargin.Vertical, _EscBottom.EscapeValueKind)
        clsCommon.SetRegValue(_EscLeft.EscapeKey, _EscLeft.EscapeName, rect.Left - TileWindowMargin.Left, _EscLeft.EscapeValueKind)
        clsCommon.SetRegValue(_EscRight.EscapeKey, _EscRight.EscapeName, rect.Right - TileWindowMargin.Horizontal, _EscRight.EscapeValueKind)

        _TmpInternetExplorerTypedUrls.Escape(True)
        _TaskpaneMRUs.Escape(True)
    End Sub

    Protected Overrides Sub _EscapePropertiesAfterOpen(isRestore As Boolean)
        If IsNothing(_PowerPoint) Then
            Exit Sub
        End If
    End Sub

    Protected Overrides Sub _RestorePropertiesBeforeClose()
    End Sub

    Protected Overrides Sub _RestorePropertiesAfterClose()
        ' Writes back every value saved by _EscapePropertiesBeforeOpen, including both lists.
        _EscAppMaximized.Restore()
        _EscLeft.Restore()
        _EscRight.Restore()
        _EscTop.Restore()
        _EscBottom.Restore()
        _TmpInternetExplorerTypedUrls.Restore()
        _TaskpaneMRUs.Restore()
    End Sub

    Public Overrides Function GetDialogBox() As IntPtr
        Dim _ReturnValue As IntPtr = MyBase.GetDialogBox

        ' Not binds more loosely than =, so this reads Not (IsWindow(...) = 0), and the base
        ' class's dialog handle is returned whenever it is still a window.
        If Not NativeMethods.IsWindow(_ReturnValue) = 0 Then
            Return _ReturnValue
        End If

        If NativeMethods.IsWindow(Hwnd) Then
            Try
                Dim processId As Integer
                ' The search is limited to the process that owns the PowerPoint window and uses
                ' the class name "bosa_sdm_Mso96"; exceptions are swallowed and Zero is returned.
                NativeMethods.GetWindowThreadProcessId(Hwnd, processId)
                _ReturnValue = _GetDialogBox("bosa_sdm_Mso96", Nothing, processId)
                If Not NativeMethods.IsWindow(_ReturnValue) = 0 Then
                    Return _ReturnValue
                End If
            Catch ex As Exception
            End Try
        End If

        Return IntPtr.Zero
    End Function
End Class

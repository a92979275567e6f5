Imports System.Runtime.InteropServices

''' <summary>
''' Windows API and the vendor's utility DLL. Where Windows is not there, every call raises.
''' </summary>
Friend NotInheritable Class NativeMethods
    ''' <summary>
    ''' Message number for WM_CLOSE, passed as PostMessage's Msg to ask a window to close.
    ''' </summary>
    Public Const WM_CLOSE As Integer = &H10
    Public Const SC_CLOSE As Integer = &HF060
    ''' <summary>
    ''' MF_BYCOMMAND is zero, so RemoveMenu reads uPosition as a command id such as SC_CLOSE rather
    ''' than a menu position.
    ''' </summary>
    Public Const MF_BYCOMMAND As Integer = &H0

    ''' <summary>
    ''' Returns nonzero for a live window handle, so callers test against 0 rather than True.
    ''' </summary>
    <DllImport("user32.dll")>
    Public Shared Function IsWindow(ByVal hWnd As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' Passing IntPtr.Zero as hwndChildAfter starts at the first child; IntPtr.Zero comes back when
    ''' nothing matches.
    ''' </summary>
    <DllImport("user32.dll", CharSet:=CharSet.Auto)>
    Public Shared Function FindWindowEx(ByVal hwndParent As IntPtr, ByVal hwndChildAfter As IntPtr, ByVal lpszClass As String, ByVal lpszWindow As String) As IntPtr
    End Function

    ''' <summary>
    ''' PostMessage queues the message and returns without waiting for the window to handle it.
    ''' </summary>
    <DllImport("user32.dll", CharSet:=CharSet.Auto)>
    Public Shared Function PostMessage(ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Boolean
    End Function

    ''' <summary>
    ''' VBByRefStr lets the API write into the VB string, so the caller must pre-size it to
    ''' nMaxCount characters.
    ''' </summary>
    <DllImport("user32.dll", CharSet:=CharSet.Auto)>
    Public Shared Function GetWindowText(ByVal hWnd As IntPtr, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpString As String, ByVal nMaxCount As Integer) As Integer
    End Function

    <DllImport("user32.dll")>
    Public Shared Function GetWindowThreadProcessId(ByVal hWnd As IntPtr, ByRef lpdwProcessId As Integer) As Integer
    End Function

    <DllImport("user32.dll")>
    Public Shared Function EnableWindow(ByVal hWnd As IntPtr, ByVal bEnable As Boolean) As Boolean
    End Function

    <DllImport("user32.dll")>
    Public Shared Function ShowWindow(ByVal hWnd As IntPtr, ByVal nCmdShow As Integer) As Boolean
    End Function

    <DllImport("user32.dll")>
    Public Shared Function SetForegroundWindow(ByVal hWnd As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' With bRevert False, the handle returned is the menu copy that RemoveMenu can edit.
    ''' </summary>
    <DllImport("user32.dll")>
    Public Shared Function GetSystemMenu(ByVal hWnd As IntPtr, ByVal bRevert As Boolean) As IntPtr
    End Function

    <DllImport("user32.dll")>
    Public Shared Function RemoveMenu(ByVal hMenu As IntPtr, ByVal uPosition As Integer, ByVal uFlags As Integer) As Boolean
    End Function

    <DllImport("VALVITIXUtil.dll", CharSet:=CharSet.Unicode)>
    Public Shared Sub VALVITIXUtilSendEsc(ByVal hWnd As Integer)
    End Sub

    <DllImport("ECISKUtil.dll", CharSet:=CharSet.Unicode)>
    Public Shared Sub ECISKUtilKillProcess(ByVal processName As String)
    End Sub
End Class

Imports System.Runtime.InteropServices

''' <summary>
''' Base of the window of one Office application: OpenOffice escapes the application's settings
''' and starts it, CloseOffice quits it and puts the settings back. Window searches and focus go
''' through user32 and are best effort.
''' </summary>
Public MustInherit Class clsOfficeWindow

    Public MustOverride ReadOnly Property Hwnd As IntPtr

    Protected _CanClose As Boolean = False
    Public TileWindowMargin As New Padding(0)

    Private _IsOpen As Boolean = False
    Private _Enabled As Boolean = True
    Private _Visible As Boolean = True

    Protected MustOverride Function _OpenOffice() As Boolean
    Protected MustOverride Sub _Quit()
    Protected MustOverride Function _Release() As Integer
    Protected MustOverride Sub _EscapePropertiesBeforeOpen(isRestore As Boolean)
    Protected MustOverride Sub _EscapePropertiesAfterOpen(isRestore As Boolean)
    Protected MustOverride Sub _RestorePropertiesBeforeClose()
    Protected MustOverride Sub _RestorePropertiesAfterClose()

    Public MustOverride Function OpenFile(fileName As String) As Boolean
    Public MustOverride Function SaveFile(fileName As String) As Boolean
    Public MustOverride Function SaveFile() As Boolean
    Public MustOverride Function CloseFile() As Boolean

    Public Function OpenOffice(Optional isRestore As Boolean = False) As Boolean
        _EscapePropertiesBeforeOpen(isRestore)
        _IsOpen = True
        If Not _OpenOffice() Then
            Return False
        End If
        _EscapePropertiesAfterOpen(isRestore)
        Return True
    End Function

    ''' <summary>
    ''' Quits the application and puts back what OpenOffice escaped; a second call does nothing.
    ''' isForce lets the window close without asking.
    ''' </summary>
    Public Sub CloseOffice(Optional isForce As Boolean = False)
        If Not _IsOpen Then
            Return
        End If
        _IsOpen = False
        If isForce Then
            _CanClose = True
        End If

        _RestorePropertiesBeforeClose()
        Try
            _Quit()
        Catch ex As Exception
        End Try
        _Release()
        _RestorePropertiesAfterClose()
    End Sub

    Public Property Enabled As Boolean
        Get
            Return _Enabled
        End Get
        Set(value As Boolean)
            _Enabled = value
            Try
                If Hwnd <> IntPtr.Zero Then
                    NativeMethods.EnableWindow(Hwnd, value)
                End If
            Catch ex As Exception
            End Try
        End Set
    End Property

    Public Property Visible As Boolean
        Get
            Return _Visible
        End Get
        Set(value As Boolean)
            _Visible = value
            Try
                If Hwnd <> IntPtr.Zero Then
                    NativeMethods.ShowWindow(Hwnd, If(value, 5, 0))
                End If
            Catch ex As Exception
            End Try
        End Set
    End Property

    Public Sub SetForeground()
        Try
            NativeMethods.SetForegroundWindow(Hwnd)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Lists the top-level windows of the class whose title holds innerTitle; best effort.
    ''' </summary>
    Protected Sub _RefreshWindowHandleList(windowList As List(Of IntPtr), className As String, innerTitle As String)
        windowList.Clear()
        Try
            Dim target As IntPtr = IntPtr.Zero
            Do
                target = NativeMethods.FindWindowEx(IntPtr.Zero, target, className, Nothing)
                If target = IntPtr.Zero Then
                    Exit Do
                End If
                Dim title As String = Space(256)
                NativeMethods.GetWindowText(target, title, Len(title))
                If title.IndexOf(innerTitle) >= 0 Then
                    windowList.Add(target)
                End If
            Loop
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The first top-level window of the class (and title, when given) owned by the process.
    ''' </summary>
    Protected Function _GetDialogBox(className As String, title As String, processId As Integer) As IntPtr
        Dim target As IntPtr = IntPtr.Zero
        Do
            target = NativeMethods.FindWindowEx(IntPtr.Zero, target, className, title)
            If target = IntPtr.Zero Then
                Return IntPtr.Zero
            End If
            Dim windowProcessId As Integer
            NativeMethods.GetWindowThreadProcessId(target, windowProcessId)
            If windowProcessId = processId Then
                Return target
            End If
        Loop
    End Function

    ''' <summary>
    ''' A standard dialog box of the application's process, or IntPtr.Zero.
    ''' </summary>
    Public Overridable Function GetDialogBox() As IntPtr
        Try
            Dim processId As Integer
            NativeMethods.GetWindowThreadProcessId(Hwnd, processId)
            Return _GetDialogBox("#32770", Nothing, processId)
        Catch ex As Exception
            Return IntPtr.Zero
        End Try
    End Function

    Protected Shared Function _Release(target As Object) As Integer
        If Not IsNothing(target) AndAlso Marshal.IsComObject(target) Then
            Return Marshal.ReleaseComObject(target)
        End If
        Return 0
    End Function
End Class

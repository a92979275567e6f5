Imports System.IO
Imports Microsoft.Win32

''' <summary>
''' Shared helpers: registry values under HKEY_CURRENT_USER, files, images, DPI and rounding.
''' </summary>
Public Class clsCommon

    ''' <summary>
    ''' CreateSubKey opens the key, or creates it if it is missing, so the write does not fail on a
    ''' missing path.
    ''' </summary>
    Public Shared Sub SetRegValue(ByVal key As String, ByVal name As String, ByVal value As Object, ByVal kind As RegistryValueKind)
        Using regKey As RegistryKey = Registry.CurrentUser.CreateSubKey(key)
            regKey.SetValue(name, value, kind)
        End Using
    End Sub

    Public Shared Sub DeleteRegValue(ByVal key As String, ByVal name As String)
        ' The key is opened writable and a missing key is skipped; passing False to DeleteValue
        ' means a missing value raises no error, so repeated deletes are harmless.
        Using regKey As RegistryKey = Registry.CurrentUser.OpenSubKey(key, True)
            If Not IsNothing(regKey) Then
                regKey.DeleteValue(name, False)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Remembers one registry value, or its absence, so that Restore can put it back.
    ''' </summary>
    Public Class EscapeRegValue
        Public EscapeKey As String = Nothing
        Public EscapeName As String = Nothing
        Public EscapeValue As Object = Nothing
        Public EscapeValueKind As RegistryValueKind = RegistryValueKind.Unknown
        ''' <summary>
        ''' This flag lets Restore act only after an Escape, and only once for each Escape.
        ''' </summary>
        Private _IsEscaped As Boolean = False

        Public Sub Escape(ByVal key As String, ByVal name As String, ByVal kind As RegistryValueKind)
            EscapeKey = key
            EscapeName = name
            EscapeValueKind = kind
            ' The key is opened read-only, and a missing key or a missing value both leave
            ' EscapeValue as Nothing, which Restore takes to mean the value must be deleted.
            Using regKey As RegistryKey = Registry.CurrentUser.OpenSubKey(key)
                If IsNothing(regKey) Then
                    EscapeValue = Nothing
                Else
                    ' DoNotExpandEnvironmentNames keeps the raw text of an expandable string, so
                    ' Restore writes back exactly what was stored.
                    EscapeValue = regKey.GetValue(name, Nothing, RegistryValueOptions.DoNotExpandEnvironmentNames)
                End If
            End Using
            _IsEscaped = True
        End Sub

        Public Sub Restore()
            If Not _IsEscaped Then
                Return
            End If
            ' Nothing means there was no value at Escape time, so any value written since is
            ' removed.
            If IsNothing(EscapeValue) Then
                DeleteRegValue(EscapeKey, EscapeName)
            Else
                SetRegValue(EscapeKey, EscapeName, EscapeValue, EscapeValueKind)
            End If
            ' With the flag cleared, a second Restore does nothing until Escape is called again.
            _IsEscaped = False
        End Sub
    End Class

    Public Shared Sub CopyFile(ByVal sourceFileName As String, ByVal destFileName As String)
        ' Overwrite is on, so an existing destination file is replaced.
        File.Copy(sourceFileName, destFileName, True)
    End Sub

    ''' <summary>
    ''' Deletes a file, trying again up to retryCount more times after a short wait.
    ''' </summary>
    Public Shared Function DeleteFile(ByVal filePath As String, ByVal retryCount As Integer) As Boolean
        ' The loop makes retryCount + 1 attempts; with 2 that is three tries and 100 ms waits, and
        ' there is a wait even after the last failure.
        For ii As Integer = 0 To retryCount
            Try
                If File.Exists(filePath) Then
                    ' Resetting the attributes first lets a read-only file be deleted, and a file
                    ' that is already absent counts as success.
                    File.SetAttributes(filePath, FileAttributes.Normal)
                    File.Delete(filePath)
                End If
                Return True
            Catch ex As Exception
                Threading.Thread.Sleep(100)
            End Try
        Next
        Return False
    End Function

    ''' <summary>
    ''' An image from the program's image folder; Nothing for a Nothing name.
    ''' </summary>
    Public Shared Function GetImageFromFile(ByVal fileName As String) As Image
        If IsNothing(fileName) Then
            Return Nothing
        End If
        Dim filePath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "image", fileName)
        ' The image is copied into a new Bitmap, so the result does not depend on the stream and
        ' the file is closed and unlocked on return.
        Using stream As New FileStream(filePath, FileMode.Open, FileAccess.Read), loaded As Image = Image.FromStream(stream)
            Return New Bitmap(loaded)
        End Using
    End Function

    Public Structure Dpi
        Public x As Single
        Public y As Single
    End Structure

    Public Shared Function GetDpi() As Dpi
        ' Handle zero gives a Graphics for the whole screen, so these are screen DPI values.
        Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
            Return New Dpi With {.x = g.DpiX, .y = g.DpiY}
        End Using
    End Function

    ''' <summary>
    ''' Rounds half away from zero to the given number of digits.
    ''' </summary>
    Public Shared Function ToHalfAdjust(ByVal value As Double, ByVal digits As Integer) As Double
        ' For example, 2.5 with 0 digits gives 3 and -2.5 gives -3, where the default banker's
        ' rounding would give 2 and -2.
        Return Math.Round(value, digits, MidpointRounding.AwayFromZero)
    End Function

    Public Shared Sub DisableCloseButton(ByVal handle As IntPtr)
        ' False asks for the window's own system menu, not a reset copy, so removing the entry
        ' changes that menu.
        Dim menu As IntPtr = NativeMethods.GetSystemMenu(handle, False)
        NativeMethods.RemoveMenu(menu, NativeMethods.SC_CLOSE, NativeMethods.MF_BYCOMMAND)
    End Sub

    Public Shared Sub ClipboardClear()
        Try
            ' Any exception, such as another process holding the clipboard, is swallowed.
            Clipboard.Clear()
        Catch ex As Exception
        End Try
    End Sub
End Class

''' <summary>
''' The result of one check: right only when at least one result was added and all were right.
''' </summary>
Public Class clsResult
    Public Enum ResultTypes As Short
        None = 0
        Right = 1
        Wrong = 2
    End Enum

    ''' <summary>
    ''' With a count of zero, IsRight reports False even though _IsAllRight is still True.
    ''' </summary>
    Private _Count As Integer = 0
    Private _IsAllRight As Boolean = True

    Public Sub AddResult(ByVal result As Boolean)
        _Count += 1
        ' AndAlso latches False: after one False result, later True results cannot bring it back.
        _IsAllRight = _IsAllRight AndAlso result
    End Sub

    Public ReadOnly Property IsRight As Boolean
        Get
            ' For example: no results give False, True and True give True, and True, False, True
            ' give False.
            Return _Count > 0 AndAlso _IsAllRight
        End Get
    End Property
End Class

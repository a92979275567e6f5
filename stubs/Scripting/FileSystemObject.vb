' Stand-in for the Scripting runtime (scrrun.dll), which is COM and not to be had here. It holds
' only what the program calls: FileSystemObjectClass.CopyFolder, doing the real copy.
Imports System.IO

Namespace Scripting
    Public Class FileSystemObjectClass
        ''' <summary>
        ''' Copies the folder's contents into destination, merging with what is there. A file that
        ''' already exists is replaced when overWriteFiles is True and raises otherwise.
        ''' </summary>
        Public Sub CopyFolder(source As String, destination As String, Optional overWriteFiles As Boolean = True)
            If Not Directory.Exists(source) Then
                Throw New DirectoryNotFoundException(source)
            End If
            Directory.CreateDirectory(destination)
            For Each file As String In Directory.GetFiles(source)
                Dim target As String = Path.Combine(destination, Path.GetFileName(file))
                If IO.File.Exists(target) AndAlso Not overWriteFiles Then
                    Throw New IOException("File already exists: " & target)
                End If
                IO.File.Copy(file, target, True)
            Next
            For Each folder As String In Directory.GetDirectories(source)
                CopyFolder(folder, Path.Combine(destination, Path.GetFileName(folder)), overWriteFiles)
            Next
        End Sub
    End Class
End Namespace

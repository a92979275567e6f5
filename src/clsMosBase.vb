' Shared helpers that build paths to the history and shared work folders, creating them on demand,
' and to per-exam data under the application's data folder. They also format exam and review file
' names, and delete, copy and move folder trees, reporting failure as False instead of throwing.
' The nested clsStudyFolder uses these to prepare a desktop study folder, moving an existing
' documents folder aside, and later empties and removes it and moves the backup back. Its Open
' must run first, because Clear and Close work from the paths it stores.
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Security.AccessControl
Imports System.Xml.Serialization
Imports Scripting

Imports Microsoft.Win32
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core

Imports System.IO


Public MustInherit Class clsMosBase

    Public Shared ReadOnly ExamQty As Short = 5
    Public Shared ReadOnly HistoryMaxQuestQty As Integer = 10
    Public Shared ReadOnly ExamRandomNo As Short = 99
    Public Shared ReadOnly MinScreenWidth As Integer = 1280
    Public Shared ReadOnly MinScreenHeight As Integer = 768
    Public Shared ReadOnly RequirementDpi As Short = 96
    Public Shared ReadOnly InternetExplorerKey As String = "Software\Microsoft\Internet Explorer"

    Shared Function GetMainIcon() As Icon
        ' The icon must be embedded under clsMos._IconName; otherwise no stream is found and the
        ' Icon cannot be built.
        Return New Icon(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(clsMos._IconName))
    End Function

    Shared Function GetHistoryFolderPath() As String
        Dim _path As String
        _path = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), clsMos.HistoryFolderName)

        ' Created on demand, so every caller gets an existing folder; ExamTempFolderPath relies on
        ' this only for the parent, not for its own subfolder.
        If Directory.Exists(_path) = False Then
            Directory.CreateDirectory(_path)
        End If

        Return _path
    End Function

    ''' <summary>
    ''' 非表示の作業用ファイル
    ''' </summary>
    Shared Function GetAuthFolderPath() As String
        Dim _path As String
        _path = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), clsMos.AuthFolderName)

        If Directory.Exists(_path) = False Then
            Directory.CreateDirectory(_path)
        End If

        Return _path
    End Function

    ''' <summary>
    ''' 試験用ファイル名を取得する
    ''' </summary>
    ''' <param name="sourceFileName">元のファイル名</param>
    ''' <param name="examNo">試験番号</param>
    ''' <returns>試験用ファイル名を返します</returns>
    Shared Function ExamFileName(ByVal sourceFileName As String, ByVal examNo As Short) As String
        ' For example ("a.pptx", 3) gives "mogi3.pptx"; GetExtension keeps the dot and gives
        ' nothing for a name without an extension, which yields "mogi3".
        Return String.Format("mogi{0}{1}", examNo, Path.GetExtension(sourceFileName))
    End Function

    Shared Function ExamFileName(ByVal sourceFileName As String, ByVal examNo As Short, ByVal categoryNo As Short) As String

        Dim questNo = My.Forms.fomStartMenu.Exam
        Dim categoryName As String

        categoryName = String.Format("{0}-{0:D2}", examNo, categoryNo)

        ' For example exam 2, category 5 and "a.pptx" give "mogi2-05.pptx", with the category
        ' padded to two digits.
        Return String.Format("mogi{0}-{1:D2}{2}", examNo, categoryNo, Path.GetExtension(sourceFileName))
    End Function

    Shared Function ExamFileNameNew(ByVal sourceFileName As String, ByVal examNo As Short, ByVal categoryNo As Short) As String
        Dim questNo = My.Forms.fomStartMenu.Exam
        Dim categoryName As String

        categoryName = String.Format("{0}-{0:D2}", examNo, categoryNo)

        ' For example exam 2 and category 5 give "mogi2-project5.pptx", with no padding of the
        ' category.
        Return String.Format("mogi{0}-project{1}{2}", examNo, categoryNo, Path.GetExtension(sourceFileName))
    End Function

    ''' <summary>
    ''' レビュー用ファイル名を取得する
    ''' </summary>
    ''' <returns>レビュー用ファイル名を返します</returns>
    Shared Function ExamReviewFileName(ByVal examNo As Short, ByVal categoryNo As Short, ByVal startDateStr As String) As String
        ' For example start text S, exam 2 and category 5 give "S-2-5.bk".
        Return String.Format("{0}-{1}-{2}.bk", startDateStr, examNo, categoryNo)
    End Function

    Shared Function ExamTempFolderPath(ByVal examNo As Short, ByVal questNo As Short) As String


        ' For example exam 2 and question 5 give <history>\temp\2-05; only the history folder is
        ' created here.
        Return System.IO.Path.Combine(System.IO.Path.Combine(GetHistoryFolderPath(), "temp"), String.Format("{0}-{1:D2}", examNo, questNo))


    End Function

    Shared Function GetExamCategoryFilePath(ByVal ExamNo As Short) As String
        ' Resolves to <app base>\data\<exam number>\category.xml; text.xml and the image files sit
        ' in the same folder.
        Return System.IO.Path.Combine(System.IO.Path.Combine(System.IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "data"), ExamNo), "category.xml")
    End Function

    Shared Function GetExamTextFilePath(ByVal ExamNo As Short) As String
        Return System.IO.Path.Combine(System.IO.Path.Combine(System.IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "data"), ExamNo), "text.xml")
    End Function

    Shared Function GetExamImageFilePath(ByVal ExamNo As Short, ByVal fileName As String) As String
        Return System.IO.Path.Combine(System.IO.Path.Combine(System.IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "data"), ExamNo), fileName)
    End Function

    Shared Function GetExamFilePath(ByVal ExamNo As Short, ByVal fileName As String) As String
        Dim filePath As String

        filePath = System.IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "data")
        filePath = System.IO.Path.Combine(filePath, ExamNo)
        filePath = System.IO.Path.Combine(filePath, "examfile")
        ' With Nothing as the file name, the examfile folder itself is returned.
        If IsNothing(fileName) = False Then
            filePath = System.IO.Path.Combine(filePath, fileName)
        End If

        Return filePath
    End Function

    Shared Function GetResourcesFolderPath(ByVal ExamNo As Short) As String
        ' This is the examfile\resources subfolder of the exam's data folder; Q1_01 reads the one
        ' for exam 1.
        Return System.IO.Path.Combine(System.IO.Path.Combine(System.IO.Path.Combine(System.IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "data"), ExamNo), "examfile"), "resources")
    End Function

    ''' <summary>
    ''' フォルダ内の全てのファイルとフォルダを削除
    ''' </summary>
    Shared Function DeleteInnerFiles(ByVal path As String) As Boolean

        Dim _result As Boolean = True
        ' Waits half a second before starting, then deletes the folder's contents but never the
        ' folder passed in.
        Threading.Thread.Sleep(500)
        Try
            Dim files As String()
            Dim dirs As String()

            ' Only the root is queued, and each subfolder is removed whole by _DeleteDirectory, so
            ' the loop body runs once per call.
            Dim dirQueue As New System.Collections.Queue()
            dirQueue.Enqueue(path)

            While (dirQueue.Count > 0)
                Dim workDir As String = dirQueue.Dequeue
                files = System.IO.Directory.GetFiles(workDir)

                For i As Integer = 0 To files.Length - 1
                    Try
                        IO.File.Delete(files(i))
                    Catch ex As System.Exception
                        ' A failed item marks the result False, but the loop moves on to the rest.
                        _result = False
                    End Try
                Next

                dirs = IO.Directory.GetDirectories(workDir)
                For i As Integer = 0 To dirs.Length - 1
                    Try
                        _DeleteDirectory(dirs(i))
                    Catch ex As System.Exception
                        _result = False
                    End Try
                Next

                Threading.Thread.Sleep(100)
                ' After a 100 ms pause the folder is listed again; anything left, including items
                ' that reappeared, makes the result False even when no delete threw.
                If (IO.Directory.GetFiles(workDir).Length + IO.Directory.GetDirectories(workDir).Length) > 0 Then
                    _result = False
                End If

            End While
        Catch ex As System.Exception
            ' A missing or unreadable path fails the first listing and lands here, returning
            ' False; an empty existing folder returns True.
            _result = False
        End Try

        Return _result
    End Function

    Private Shared Sub _DeleteDirectory(ByVal dir As String)

        Dim dirInfo As New DirectoryInfo(dir)

        ' Read-only flags are cleared through the whole tree first, since a recursive delete fails
        ' on read-only entries.
        _RemoveReadonlyAttribute(dirInfo)

        dirInfo.Delete(True)

    End Sub

    Private Shared Sub _RemoveReadonlyAttribute(ByVal dirInfo As DirectoryInfo)

        ' Any read-only entry is reset to Normal, which also drops its other attributes such as
        ' Hidden.
        If dirInfo.Attributes And FileAttributes.ReadOnly Then
            dirInfo.Attributes = FileAttributes.Normal
        End If

        Dim fi As FileInfo
        For Each fi In dirInfo.GetFiles()
            If fi.Attributes And FileAttributes.ReadOnly Then
                fi.Attributes = FileAttributes.Normal
            End If
        Next

        Dim di As DirectoryInfo
        For Each di In dirInfo.GetDirectories()
            _RemoveReadonlyAttribute(di)
        Next

    End Sub

    Shared Function CopyDirectory(ByVal sourceDirectory As String, ByVal destDirectory As String) As Boolean
        Dim _result As Boolean = False

        Try
            ' The Scripting FileSystemObject copies the tree with overwrite on, and the
            ' destination is created beforehand when missing.
            Dim fs As New Scripting.FileSystemObjectClass()

            If Directory.Exists(destDirectory) = False Then
                Directory.CreateDirectory(destDirectory)
            End If

            fs.CopyFolder(sourceDirectory.TrimEnd("\"c), destDirectory, True)
            ' Reached only when CopyFolder did not throw; any exception leaves False, and files
            ' copied before the error stay in place.
            _result = True
        Catch ex As Exception
        End Try

        Return _result
    End Function

    Shared Function MoveDirectory(ByVal sourceDirectory As String, ByVal destDirectory As String) As Boolean
        Dim _result As Boolean = False

        Try
            ' The source is deleted only after a full copy succeeded; if that delete throws, False
            ' is returned while both trees may exist.
            If CopyDirectory(sourceDirectory, destDirectory) Then
                Directory.Delete(sourceDirectory, True)
                _result = True
            End If
        Catch ex As Exception
            _result = False
        End Try

        Return _result
    End Function

    ''' <summary>
    ''' Owns the desktop study folder: Open stores the documents, study and backup paths, Clear
    ''' empties the study folder, and Close removes the documents folder and restores the backup.
    ''' </summary>
    Public Class clsStudyFolder
        Private _DocumentPath As String = ""
        Private _Path As String = ""
        Private _BackupPath As String = ""

        ReadOnly Property Path As String
            Get
                Return _Path
            End Get
        End Property

        Public Function Open() As Boolean
            Dim _result As Boolean
            Dim documentPath As String = ""
            Dim studyPath As String = ""
            Dim backupPath As String = ""
            ''デスクトップフォルダの取得
            documentPath = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
            ' GetFolderPath returns an empty string when the desktop folder cannot be resolved.
            If documentPath = "" Then
                MessageBox.Show("「デスクトップ」の取得に失敗しました。", clsMos.AppConstName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
                Return False
            End If

            Try
                documentPath = System.IO.Path.Combine(documentPath, clsMos._StudyDocumentsFolderName)
                studyPath = System.IO.Path.Combine(documentPath, clsMos._StudyFolderName)
                ' The backup is a sibling of the documents folder, with _BACKUP appended to its
                ' name.
                backupPath = documentPath & "_BACKUP"

                ' When clsBackup.IsExist is True, nothing is moved or created, but the paths are
                ' still stored below.
                If clsBackup.IsExist = False Then
                    If Directory.Exists(documentPath) = True Then
                        ' An existing backup is never overwritten; in that case the current
                        ' documents folder stays and the study folder is not created here.
                        If Directory.Exists(backupPath) = False Then
                            Directory.Move(documentPath, backupPath)
                            Directory.CreateDirectory(studyPath)
                        End If
                    Else
                        Directory.CreateDirectory(studyPath)
                    End If
                End If

                ''クラス変数に格納
                _DocumentPath = documentPath
                ' These fields are set only when no exception occurred; until then, Clear and
                ' Close see empty paths and do nothing to the folders.
                _Path = studyPath
                _BackupPath = backupPath

            Catch ex As Exception
                MessageBox.Show(ex.Message, clsMos.AppConstName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
                Return False
            End Try

            Return True

        End Function

        Public Function Clear() As Boolean
            If _Path <> "" And Directory.Exists(_Path) = True Then
                Return clsMosBase.DeleteInnerFiles(_Path)
            End If
            Return True
        End Function

        Public Function Close() As Boolean
            Dim ps() As Process

            Try
                ' Any process named glcnd is passed to NativeMethods.ECISKUtilKillProcess and
                ' given a second before the folder is deleted.
                ps = Process.GetProcessesByName("glcnd")
                If ps.Length > 0 Then
                    Dim appFileName As String = "glcnd.exe"
                    NativeMethods.ECISKUtilKillProcess(appFileName)
                    Threading.Thread.Sleep(1000)
                End If

                If Directory.Exists(_DocumentPath) Then
                    ' Clear's result is ignored; the recursive delete that follows is tried twice,
                    ' and a second failure goes to the outer handler.
                    Me.Clear()

                    Try
                        Directory.Delete(_DocumentPath, True)
                    Catch ex As Exception
                        Directory.Delete(_DocumentPath, True)
                    End Try
                End If

                If _BackupPath <> "" Then
                    If Directory.Exists(_BackupPath) Then

                        Try
                            ' Moving the backup back is also tried twice before the outer handler
                            ' takes over.
                            Directory.Move(_BackupPath, _DocumentPath)
                        Catch ex As Exception
                            Directory.Move(_BackupPath, _DocumentPath)
                        End Try

                    End If
                End If
            Catch ex As Exception
                ' A failure returns False while the documents folder still exists, or while the
                ' backup is still waiting to be moved back.
                If Directory.Exists(_DocumentPath) OrElse Directory.Exists(_BackupPath) Then
                    Return False
                End If
            End Try
            Return True
        End Function

    End Class

End Class

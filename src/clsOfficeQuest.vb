Imports System.Text.RegularExpressions
Imports Microsoft.Win32

''' <summary>
''' Base of every grader: the program hands it its quest and the office window (Initialise), runs
''' its lifecycle around the project, and SetMark stores what Mark decides.
''' </summary>
Public MustInherit Class clsOfficeQuest
    Inherits clsMos

    Protected _ExamQuest As clsExamQuest
    Protected _App As clsOfficeWindow

    ''' <summary>
    ''' Hands the grader its quest and the window the project is opened in.
    ''' </summary>
    Public Sub Initialise(examQuest As clsExamQuest, app As clsOfficeWindow)
        _ExamQuest = examQuest
        _App = app
        _Initialise()
    End Sub

    Protected Overridable Sub _Initialise()
    End Sub

    ''' <summary>
    ''' The running PowerPoint.
    ''' </summary>
    Protected ReadOnly Property App As Microsoft.Office.Interop.PowerPoint.Application
        Get
            Return CType(_App, clsPowerPointWindow).App
        End Get
    End Property

    ''' <summary>
    ''' The study folder the project's file is opened from.
    ''' </summary>
    Protected ReadOnly Property StudyCurrentFolderPath As String
        Get
            Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
        End Get
    End Property

    Public Overridable Sub BeforeOpen(Optional isRestore As Boolean = False)
    End Sub

    Public Overridable Sub AfterLoad(Optional isRestore As Boolean = False)
    End Sub

    Public Overridable Sub BeforeProject(isTask As Boolean)
    End Sub

    Public Overridable Sub AfterProject(isTask As Boolean)
    End Sub

    Public Overridable Sub AfterClose()
        _App.CloseOffice(False)
    End Sub

    ''' <summary>
    ''' True when the task is done as asked; each grader checks its own task.
    ''' </summary>
    Protected Overridable Function Mark() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Grades the task: the result goes to Result during the exam and to ReviewResult in a review.
    ''' </summary>
    Public Overridable Sub SetMark(isTimeOut As Boolean)
        Dim result As clsResult.ResultTypes = If(Mark(), clsResult.ResultTypes.Right, clsResult.ResultTypes.Wrong)
        If My.Forms.fomExam.ReviewMode = fomExam.ReviewModes.None Then
            _ExamQuest.Result = result
            _ExamQuest.IsTimeOut = isTimeOut
        Else
            _ExamQuest.ReviewResult = result
        End If
    End Sub

    Public Shared Function BeginWith(text As String, prefix As String) As Boolean
        Return Not IsNothing(text) AndAlso text.StartsWith(prefix, StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' True when both strings are the same once half-width katakana are widened.
    ''' </summary>
    Protected Shared Function CompStr(value1 As String, value2 As String) As Boolean
        Return _ToWideKana(If(value1, "")) = _ToWideKana(If(value2, ""))
    End Function

    ''' <summary>
    ''' Half-width katakana to full width; everything else is left as it is.
    ''' </summary>
    Protected Shared Function _ToWideKana(value As String) As String
        Return Regex.Replace(value, "[\uFF61-\uFF9F]+", Function(m) m.Value.Normalize(Text.NormalizationForm.FormKC))
    End Function

    ''' <summary>
    ''' Remembers every value of a registry key under HKEY_CURRENT_USER so that Restore can put
    ''' the key back as it was.
    ''' </summary>
    Public Class EscapeRegValues
        Private ReadOnly _Key As String
        Private ReadOnly _Values As New List(Of Tuple(Of String, Object, RegistryValueKind))
        Private _IsEscaped As Boolean = False

        Public Sub New(key As String)
            _Key = key
        End Sub

        ''' <summary>
        ''' Remembers the values; isClear deletes them from the key as well.
        ''' </summary>
        Public Sub Escape(isClear As Boolean)
            _Values.Clear()
            Using regKey As RegistryKey = Registry.CurrentUser.OpenSubKey(_Key, isClear)
                If Not IsNothing(regKey) Then
                    For Each name As String In regKey.GetValueNames()
                        _Values.Add(Tuple.Create(name, regKey.GetValue(name, Nothing, RegistryValueOptions.DoNotExpandEnvironmentNames), regKey.GetValueKind(name)))
                        If isClear Then
                            regKey.DeleteValue(name, False)
                        End If
                    Next
                End If
            End Using
            _IsEscaped = True
        End Sub

        Public Sub Restore()
            If Not _IsEscaped Then
                Return
            End If
            Using regKey As RegistryKey = Registry.CurrentUser.OpenSubKey(_Key, True)
                If Not IsNothing(regKey) Then
                    For Each name As String In regKey.GetValueNames()
                        regKey.DeleteValue(name, False)
                    Next
                End If
            End Using
            For Each value In _Values
                clsCommon.SetRegValue(_Key, value.Item1, value.Item2, value.Item3)
            Next
            _IsEscaped = False
        End Sub
    End Class

    Public Class InternetExplorerTypedURLs
        Inherits EscapeRegValues

        Public Sub New()
            MyBase.New(clsMosBase.InternetExplorerKey & "\TypedURLs")
        End Sub
    End Class
End Class

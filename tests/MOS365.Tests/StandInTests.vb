Imports System.IO

''' <summary>
''' The stand-ins as the program drives them.
''' </summary>
Public Class StandInTests
    <Fact>
    Public Sub PowerPointWindowOpensSavesAndClosesAFile()
        Dim quest As clsExamQuest = ExamRun.LoadExam(1).QuestList(0)
        Dim window As clsPowerPointWindow = ExamRun.OpenQuest(quest)
        Dim presentation = window.App.ActivePresentation
        ' The saved copy goes into the folder of the open presentation.
        Dim savedPath As String = Path.Combine(presentation.Path, "saved.pptx")

        Assert.Equal(Path.GetFileName(presentation.FullName), presentation.Name)
        ' SaveFile writes the exam's source file byte for byte and leaves no presentation open in
        ' the application.
        Assert.True(window.SaveFile(savedPath))
        Assert.True(File.Exists(savedPath))
        Assert.Equal(File.ReadAllBytes(clsMosBase.GetExamFilePath(1, quest.FileName)), File.ReadAllBytes(savedPath))
        Assert.Equal(0, window.App.Presentations.Count)

        ' Reopening the saved copy and closing it again also ends with no presentation open;
        ' CloseOffice then leaves App as Nothing.
        Assert.True(window.OpenFile(savedPath))
        Assert.True(window.CloseFile())
        Assert.Equal(0, window.App.Presentations.Count)
        window.CloseOffice()
        Assert.Null(window.App)
    End Sub

    <Fact>
    Public Sub CopyDirectoryCopiesATreeAndMerges()
        ' A fresh GUID folder under the temp path keeps each run's files apart.
        Dim root As String = Path.Combine(Path.GetTempPath(), "MOS365Tests", Guid.NewGuid().ToString("N"))
        Dim source As String = Path.Combine(root, "source")
        Dim dest As String = Path.Combine(root, "dest")
        Directory.CreateDirectory(Path.Combine(source, "sub"))
        File.WriteAllText(Path.Combine(source, "a.txt"), "new")
        File.WriteAllText(Path.Combine(source, "sub", "b.txt"), "b")
        Directory.CreateDirectory(dest)
        File.WriteAllText(Path.Combine(dest, "a.txt"), "old")
        File.WriteAllText(Path.Combine(dest, "kept.txt"), "kept")

        ' The copy merges: a.txt is overwritten with "new", the subfolder is copied, and kept.txt,
        ' found only in dest, stays.
        Assert.True(clsMosBase.CopyDirectory(source, dest))

        Assert.Equal("new", File.ReadAllText(Path.Combine(dest, "a.txt")))
        Assert.Equal("b", File.ReadAllText(Path.Combine(dest, "sub", "b.txt")))
        Assert.True(File.Exists(Path.Combine(dest, "kept.txt")))
        ' A missing source gives False rather than an exception.
        Assert.False(clsMosBase.CopyDirectory(Path.Combine(root, "missing"), dest))
    End Sub
End Class

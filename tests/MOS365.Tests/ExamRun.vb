Imports System.IO
Imports Ionic.Zip
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs graders the way the program does: the exam's text.xml, its quest, the grader, and the
''' PowerPoint window made through CreateObject.
''' </summary>
Public Module ExamRun
    Public ReadOnly Property ExamForm As fomExam
        Get
            Return MOS365.My.MyProject.Forms.fomExam
        End Get
    End Property

    Public Function LoadExam(examNo As Short) As clsExam
        Dim exam As New clsExam With {.ExamNo = examNo}
        Assert.True(exam.SetExamXml(clsXml.GetRootNode(clsXml.LoadXml(clsMosBase.GetExamTextFilePath(examNo), False))))
        Return exam
    End Function

    ''' <summary>
    ''' Opens a copy of the quest's project file and hands the grader its quest and the window.
    ''' </summary>
    Public Function OpenQuest(quest As clsExamQuest) As clsPowerPointWindow
        Dim folder As String = Path.Combine(Path.GetTempPath(), "MOS365Tests", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim filePath As String = Path.Combine(folder, clsMosBase.ExamFileName(quest.FileName, quest.ExamNo, quest.ProjectNo))
        File.Copy(clsMosBase.GetExamFilePath(quest.ExamNo, quest.FileName), filePath)
        Dim window As New clsPowerPointWindow
        quest.OfficeResult.Initialise(quest, window)
        Assert.True(window.OpenOffice())
        Assert.True(window.OpenFile(filePath))
        Return window
    End Function

    ''' <summary>
    ''' Lays out the open presentation, saves it and grades the quest; True when it is right.
    ''' </summary>
    Public Function Grade(examNo As Short, questNo As Short, layout As Action(Of Presentation)) As Boolean
        ExamForm.ReviewMode = fomExam.ReviewModes.None
        Dim quest As clsExamQuest = LoadExam(examNo).QuestList(questNo - 1)
        Dim window As clsPowerPointWindow = OpenQuest(quest)
        layout(window.App.ActivePresentation)
        Assert.True(window.SaveFile())
        quest.OfficeResult.SetMark(False)
        window.CloseFile()
        window.CloseOffice()
        Return quest.IsAllRight
    End Function

    ''' <summary>
    ''' Writes the saved file as a package of the given parts (name, XML).
    ''' </summary>
    Public Sub WritePackage(presentation As Presentation, ParamArray parts As String())
        Using zip As New ZipFile
            For ii As Integer = 0 To parts.Length - 1 Step 2
                zip.AddEntry(parts(ii), parts(ii + 1), Text.Encoding.UTF8)
            Next
            zip.Save(presentation.FullName)
        End Using
    End Sub

    Public Function AddSlide(presentation As Presentation, title As String) As Slide
        Dim slide As Slide = presentation.Slides.Add(New Slide)
        Dim titleShape As Shape = slide.Shapes.Add(New Shape With {.Name = "Title 1", .Type = MsoShapeType.msoPlaceholder})
        titleShape.PlaceholderFormat.Type = PpPlaceholderType.ppPlaceholderTitle
        titleShape.TextFrame.TextRange.Text = title
        Return slide
    End Function
End Module

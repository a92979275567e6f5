Imports System.Xml
Imports Microsoft.Win32

''' <summary>
''' The rules the jobs rest on: results, registry escapes and the result XML.
''' </summary>
Public Class RuleTests
    <Fact>
    Public Sub ResultIsRightOnlyWhenSomethingWasAddedAndAllWereRight()
        ' A fresh result has nothing added, so it is not right yet; one True added then makes it
        ' right.
        Dim result As New clsResult
        Assert.False(result.IsRight)
        result.AddResult(True)
        Assert.True(result.IsRight)
        ' A single False among Trues makes the result wrong, and a later True does not undo it.
        result.AddResult(False)
        result.AddResult(True)
        Assert.False(result.IsRight)
    End Sub

    <Fact>
    Public Sub EscapeRestoresAValueOrDeletesOneThatWasNotThere()
        ' The key lives under HKEY_CURRENT_USER, where the assertions reopen it.
        Dim key As String = "Software\MOS365Tests\Escape"
        ' Kept starts at 7 and Absent is deleted first, so the two escapes see one existing value
        ' and one missing one.
        clsCommon.SetRegValue(key, "Kept", 7, RegistryValueKind.DWord)
        clsCommon.DeleteRegValue(key, "Absent")
        Dim kept As New clsCommon.EscapeRegValue
        Dim absent As New clsCommon.EscapeRegValue
        ' Escape records each value's state before the next two lines overwrite Kept with 9 and
        ' create Absent.
        kept.Escape(key, "Kept", RegistryValueKind.DWord)
        absent.Escape(key, "Absent", RegistryValueKind.String)
        clsCommon.SetRegValue(key, "Kept", 9, RegistryValueKind.DWord)
        clsCommon.SetRegValue(key, "Absent", "x", RegistryValueKind.String)

        ' Restore writes 7 back to Kept and removes Absent, because it had no value when escaped.
        kept.Restore()
        absent.Restore()

        Using regKey As RegistryKey = Registry.CurrentUser.OpenSubKey(key)
            Assert.Equal(7, regKey.GetValue("Kept"))
            Assert.Null(regKey.GetValue("Absent"))
        End Using
    End Sub

    <Fact>
    Public Sub EscapeRegValuesPutsBackTheWholeKey()
        Dim key As String = "Software\MOS365Tests\Values"
        clsCommon.SetRegValue(key, "url1", "a", RegistryValueKind.String)
        Dim values As New clsOfficeQuest.EscapeRegValues(key)
        ' Escape(True) leaves the key with no values at all, as the next check shows.
        values.Escape(True)
        Using regKey As RegistryKey = Registry.CurrentUser.OpenSubKey(key)
            Assert.Empty(regKey.GetValueNames())
        End Using
        ' A value added after the escape is gone after Restore, which leaves url1 alone with its
        ' saved "a".
        clsCommon.SetRegValue(key, "url2", "b", RegistryValueKind.String)

        values.Restore()

        Using regKey As RegistryKey = Registry.CurrentUser.OpenSubKey(key)
            Assert.Equal({"url1"}, regKey.GetValueNames())
            Assert.Equal("a", regKey.GetValue("url1"))
        End Using
    End Sub

    <Fact>
    Public Sub ExamResultXmlReadsBack()
        ' QuestList is 0-based, so indexes 4, 5 and 6 are questions 5, 6 and 7; index 6 reads back
        ' as Q3_07.
        Dim exam As clsExam = ExamRun.LoadExam(3)
        exam.QuestList(4).Result = clsResult.ResultTypes.Right
        exam.QuestList(5).Result = clsResult.ResultTypes.Wrong
        ' A wrong first result with a right review result reads back as all right.
        exam.QuestList(5).ReviewResult = clsResult.ResultTypes.Right
        exam.QuestList(6).Mark = True
        exam.QuestList(6).IsTimeOut = True

        Dim document As New XmlDocument
        Dim examNode As XmlElement = exam.GetResultXml(document, True)
        Dim texts As New List(Of XmlNode)
        ' The question text of every exam, 1 to ExamQty, is loaded, and SetQuestXml takes the
        ' whole list together with the result node.
        For examNo As Short = 1 To clsMosBase.ExamQty
            texts.Add(clsXml.GetRootNode(clsXml.LoadXml(clsMosBase.GetExamTextFilePath(examNo), False)))
        Next
        ' A blank clsExam gets its exam number, 3, and all 35 questions only from the exam node
        ' and the text list, exam info first.
        Dim readBack As New clsExam
        Assert.True(readBack.SetResultExamInfo(examNode))
        Assert.True(readBack.SetQuestXml(texts, examNode))

        Assert.Equal(3, readBack.ExamNo)
        Assert.Equal(35, readBack.QuestList.Count)
        Assert.Equal(clsResult.ResultTypes.Right, readBack.QuestList(4).Result)
        Assert.True(readBack.QuestList(5).IsAllRight)
        Assert.True(readBack.QuestList(6).Mark AndAlso readBack.QuestList(6).IsTimeOut)
        Assert.Equal(exam.QuestList(6).Title, readBack.QuestList(6).Title)
        Assert.IsType(Of Q3_07)(readBack.QuestList(6).OfficeResult)
    End Sub
End Class

''' <summary>
''' Finding slides by title and checking their order, through the stand-in.
''' </summary>
Public Class SlideOrderTests
    <Fact>
    Public Sub SlidePositionFollowsTheTitleList()
        Dim quest As clsExamQuest = ExamRun.LoadExam(2).QuestList(0)
        Dim window As clsPowerPointWindow = ExamRun.OpenQuest(quest)
        Dim grader As clsPowerPointQuest = quest.OfficeResult
        ' Slides are added as abc, x3, x2, x4, so x3 is slide 2 and x2 slide 3, swapped against
        ' the expected title list.
        For Each title As String In {"abc", "x3", "x2", "x4"}
            ExamRun.AddSlide(window.App.ActivePresentation, title)
        Next
        Dim titles As String() = {"abc", "x2", "x3", "x4"}

        ' Lookup ignores case, since "ABC" finds slide "abc" at 1; numbers are 1-based and an
        ' unknown title gives -1.
        Assert.Equal(1, grader.findSlideNumber("ABC"))
        Assert.Equal(3, grader.findSlideNumber("x2"))
        Assert.Equal(-1, grader.findSlideNumber("none"))
        ' abc and x4 sit at positions 1 and 4 in both lists and pass; x2 and x3 are swapped and
        ' fail.
        Assert.True(grader.IsRightSlidePosition("abc", titles))
        Assert.True(grader.IsRightSlidePosition("x4", titles))
        Assert.False(grader.IsRightSlidePosition("x2", titles))
        Assert.False(grader.IsRightSlidePosition("x3", titles))
        window.CloseFile()
        window.CloseOffice()
    End Sub
End Class

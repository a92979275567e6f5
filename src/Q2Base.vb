' Base for the second question group. Before opening, it writes a PowerPoint spelling-options
' DWORD derived from the escaped original value, using one bit mask for question 35 and below and
' another for later questions. After loading, it activates a slide chosen by the question number.
Imports Microsoft.Win32

Public Class Q2Base

    Inherits clsPowerPointQuest

    Public ReadOnly Q2TitleList As String() = {"歯の健康について", _
        "歯ぐきの健康", _
        "歯周病について", _
        "歯周病とは", _
        "歯周病の原因", _
        "歯ぐきのチェック", _
        "参考資料", _
        "歯周病を予防するには"}


    Public Overrides Sub BeforeOpen(Optional ByVal isRestore As Boolean = False)

        MyBase.BeforeOpen(isRestore)

        If _ExamQuest.QuestNo <= 35 Then
            Dim spellingOptions As Integer = CInt(_EscPowerPointSpellingOptions.EscapeValue)
            ' Keeps only the 1 and 4 bits of the escaped value and forces the 1 bit on; for
            ' example 6 becomes (6 And 5) Or 1 = 5.
            spellingOptions = (spellingOptions And 5) Or 1
            clsCommon.SetRegValue(_EscPowerPointSpellingOptions.EscapeKey, _EscPowerPointSpellingOptions.EscapeName, _
                spellingOptions, RegistryValueKind.DWord)
        Else
            ' Keeps every escaped bit and forces the 1 and 2 bits on; for example 4 becomes 7.
            clsCommon.SetRegValue(_EscPowerPointSpellingOptions.EscapeKey, _EscPowerPointSpellingOptions.EscapeName, _
                CInt(_EscPowerPointSpellingOptions.EscapeValue) Or 3, RegistryValueKind.DWord)
        End If

        Return

    End Sub

    Public Overrides Sub AfterLoad(Optional ByVal isRestore As Boolean = False)

        MyBase.AfterLoad(isRestore)

        ' Question 4, numbers below 4 and numbers above 36 leave the slide selection unchanged.
        If _ExamQuest.QuestNo = 4 Then
            '問題は改行されるから
        ElseIf (_ExamQuest.QuestNo >= 5) And (_ExamQuest.QuestNo <= 6) Then
            _ActiveSlide(1)
        ElseIf (_ExamQuest.QuestNo >= 7) And (_ExamQuest.QuestNo <= 9) Then
            _ActiveSlide(2)
        ElseIf (_ExamQuest.QuestNo >= 10) And (_ExamQuest.QuestNo <= 11) Then
            _ActiveSlide(3)
        ElseIf (_ExamQuest.QuestNo >= 12) And (_ExamQuest.QuestNo <= 17) Then
            _ActiveSlide(4)
        ElseIf (_ExamQuest.QuestNo >= 18) And (_ExamQuest.QuestNo <= 20) Then
            _ActiveSlide(5)
        ElseIf (_ExamQuest.QuestNo >= 21) And (_ExamQuest.QuestNo <= 25) Then
            _ActiveSlide(6)
        ElseIf (_ExamQuest.QuestNo >= 26) And (_ExamQuest.QuestNo <= 29) Then
            _ActiveSlide(7)
        ElseIf (_ExamQuest.QuestNo >= 30) And (_ExamQuest.QuestNo <= 31) Then
            _ActiveSlide(8)
        ElseIf (_ExamQuest.QuestNo >= 32) And (_ExamQuest.QuestNo <= 36) Then
            ' Questions 32 to 36 go back to slide 3 instead of continuing the ascending sequence.
            _ActiveSlide(3)
        End If

    End Sub

    Public Overrides Sub AfterClose()

        MyBase.AfterClose()

    End Sub

End Class

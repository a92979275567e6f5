' Holds one exam question's settings and the candidate's answer state, loads them from XML, writes
' them back to XML, and copies the question's file between the exam, temporary and study folders.
' SetQuestXml fills the fields from a question node and, when given, a result node, then creates
' the per-question checker object from a type name. GetResultXml writes the answer state with the
' attribute and element names that SetQuestXml reads back. MakeExamFile copies only from the
' temporary folder that MakeTempFile fills, so without that earlier copy it does nothing.
' RectangleD and clsStandard are small holders: a rectangle with Double coordinates and a
' per-standard tally with a rounded right-answer percentage.
Imports System.Xml

Public Class clsExamQuest

    '試験No
    Public ExamNo As Short
    '問題No
    Public QuestNo As Short
    '課題No
    Public ProjectNo As Short

    Public IsRandom As Boolean = False

    'ファイル名
    Public FileName As String
    'タイトル
    Public Title As String = ""
    '本文
    Public Text As String = ""
    '標準
    Public Standard As Short = 0
    'キーワード
    Public Keyword As String = ""
    '結果
    Public Result As clsResult.ResultTypes = clsResult.ResultTypes.None
    'レビュー結果
    Public ReviewResult As clsResult.ResultTypes = clsResult.ResultTypes.None
    'チェック
    Public Check As Boolean = False
    'Time Out
    Public IsTimeOut As Boolean = False
    'Not Answered
    Public IsNotAnswered As Boolean = True
    'Mark
    Public Mark As Boolean = False
    Public FinMark As Boolean = False
    'Task
    Public Task As Short

    'Office本体の操作
    Public ProjectIndex As Integer = 0
    Public OfficeResult As clsOfficeQuest

    ''' <summary>
    ''' A nonzero ReviewResult takes precedence over Result; exactly one comparison with Right is
    ''' added to a fresh clsResult, and that object's IsRight is returned.
    ''' </summary>
    Public ReadOnly Property IsAllRight As Boolean
        Get
            Dim allResult As New clsResult()
            If Me.ReviewResult Then
                allResult.AddResult(Me.ReviewResult = clsResult.ResultTypes.Right)

            Else
                allResult.AddResult(Me.Result = clsResult.ResultTypes.Right)

            End If

            Return allResult.IsRight
        End Get
    End Property

    ''' <summary>
    ''' 問題設定をXmlNodeから読み込む
    ''' </summary>
    ''' <param name="questXml">問題のXmlNode</param>
    ''' <param name="resultXml">回答のXmlNode</param>
    Public Function SetQuestXml(ByVal questXml As XmlNode, ByVal resultXml As XmlNode) As Boolean
        ' ExamNo must be set before the call, since it is never read from XML but names the
        ' checker type. QuestNo is read from the "idx" attribute only when resultXml is Nothing,
        ' so it must already be set when an answer is restored. A missing required node or
        ' attribute, a failed conversion or an unknown type throws, is logged and yields False,
        ' and the fields assigned so far keep their new values.
        Dim log As log4net.ILog = log4net.LogManager.GetLogger("LC09")

        Try

            ' Result values are text such as "True" or "False" that is converted implicitly to
            ' Boolean; "check" is optional, while "mark", "finmark" and "ProjectIndex" must be
            ' present.
            If Not IsNothing(resultXml) Then

                '結果
                Me.IsTimeOut = resultXml("isTimeOut").InnerText
                If Not IsNothing(resultXml.Attributes("check")) Then
                    Me.Check = resultXml.Attributes("check").Value
                End If
                Me.Mark = resultXml.Attributes("mark").Value
                Me.FinMark = resultXml.Attributes("finmark").Value
                Me.ProjectIndex = resultXml.Attributes("ProjectIndex").Value

            Else

                '試験設定
                Me.QuestNo = questXml.Attributes("idx").Value
            End If

            If Not IsNothing(questXml("fname")) Then

                'ファイル名
                Me.FileName = questXml("fname").InnerText
            End If

            'テキスト
            Me.Title = questXml("title").InnerText
            Me.Text = _ReplaceString(questXml("text").InnerText)
            Me.Standard = questXml.Attributes("standard").Value
            Me.Task = questXml.Attributes("task").Value
            Me.Keyword = questXml.Attributes("keyword").Value
            'projectNo
            Me.ProjectNo = questXml.Attributes("project").Value

            If Not IsNothing(resultXml) Then

                '結果
                If Not IsNothing(resultXml("result")) Then
                    ' CShort parses the numeric text that GetResultXml writes; a missing element
                    ' resets the value to None rather than keeping an earlier one.
                    Me.Result = CShort(resultXml("result").InnerText)

                Else
                    Me.Result = clsResult.ResultTypes.None

                End If

                If Not IsNothing(resultXml("reviewResult")) Then
                    Me.ReviewResult = CShort(resultXml("reviewResult").InnerText)

                Else
                    Me.ReviewResult = clsResult.ResultTypes.None

                End If
            End If


            ' The type name is the namespace, "Q", the exam number and the question number padded
            ' to two digits, so ExamNo 3 and QuestNo 7 give "<namespace>.Q3_07". If no such type
            ' exists, GetType returns Nothing and CreateInstance throws, so the method returns
            ' False.
            Dim questType As Type = Type.GetType(String.Format("{0}.Q{1}_{2:00}", Me.GetType().Namespace, Me.ExamNo, Me.QuestNo))
            Me.OfficeResult = Activator.CreateInstance(questType)


        Catch ex As Exception
            log.Error(ex.ToString())
            Return False
        End Try

        Return True
    End Function

    ''' <summary>全角文字の変換処理</summary>
    ''' <param name="value">置き換える文字</param>
    ''' <returns>置換結果</returns>
    ''' <remarks>全角文字列をXMLに記載する事ができないため置き換える</remarks>
    Private Function _ReplaceString(value As String) As String
        ' Every occurrence of "(G)" becomes Ⓖ and every "(R)" becomes ®, so "A(R)" turns into
        ' "A®".
        Return value.Replace("(G)", "Ⓖ").Replace("(R)", "®")
    End Function

    ''' <summary>結果一覧を戻す</summary>
    Public Function GetResultXml(document As XmlDocument, isGetReview As Boolean) As XmlElement
        ' The element is created in document but not appended; the caller places it. Booleans and
        ' numbers are written through implicit string conversion, which SetQuestXml converts back.
        Dim quest As XmlElement = document.CreateElement("quest")

        'examNo
        quest.SetAttribute("examNo", Me.ExamNo)
        'questNo
        quest.SetAttribute("questNo", Me.QuestNo)
        'projectNo
        quest.SetAttribute("projectNo", Me.ProjectNo)


        quest.SetAttribute("check", Me.Check)
        quest.SetAttribute("mark", Me.Mark)
        quest.SetAttribute("finmark", Me.FinMark)
        quest.SetAttribute("ProjectIndex", Me.ProjectIndex)

        'isTimeOut
        Dim element As XmlElement = document.CreateElement("isTimeOut")
        element.InnerText = Me.IsTimeOut
        quest.AppendChild(element)

        '結果
        If Me.Result Then

            Dim resultElement As XmlElement = document.CreateElement("result")
            resultElement.InnerText = Me.Result
            quest.AppendChild(resultElement)
        End If

        ' The review result is included only when the caller asks for it through isGetReview.
        If Me.ReviewResult AndAlso isGetReview Then

            Dim reviewResultElement As XmlElement = document.CreateElement("reviewResult")
            reviewResultElement.InnerText = Me.ReviewResult
            quest.AppendChild(reviewResultElement)
        End If

        Return quest
    End Function

    ''' <summary>
    ''' テンポラリーにファイルを作成する
    ''' </summary>
    ''' <param name="isForce">作成済ファイルを再作成する場合True</param>
    Public Function MakeTempFile(Optional ByVal isForce As Boolean = False, Optional makeFileName As String = Nothing) As Boolean

        ' Nothing is copied when FileName was never set or the source file is missing, yet True is
        ' still returned; file system errors are not caught here.
        Dim examFileName As String = Me.FileName

        'ファイル名が設定されていない場合は終了
        If Not IsNothing(examFileName) Then

            Dim srcFilePath As String = clsMosBase.GetExamFilePath(Me.ExamNo, examFileName)
            ' The temporary copy is named by makeFileName, or by FileName when none is given.
            Dim dstFilePath As String = IO.Path.Combine(clsMosBase.ExamTempFolderPath(Me.ExamNo, Me.QuestNo), If(makeFileName, examFileName))

            If IO.File.Exists(srcFilePath) Then
                '存在しない場合のみ
                IO.Directory.CreateDirectory(clsMosBase.ExamTempFolderPath(Me.ExamNo, Me.QuestNo))

                ' Without isForce an existing temporary copy is left as it is; with isForce it is
                ' overwritten from the exam folder.
                If Not IO.File.Exists(dstFilePath) Or isForce Then

                    IO.File.Copy(srcFilePath, dstFilePath, True)
                End If
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' テンポラリーから課題ファイルを作成する
    ''' </summary>
    Public Function MakeExamFile(ByVal studyFolderPath As String, ByVal makeFileName As String) As Boolean

        ' Copies the temporary file named makeFileName into studyFolderPath only when the
        ' destination does not exist yet, so it never overwrites an existing file; FileName serves
        ' only as a guard here.
        Dim examFileName As String = Me.FileName

        '課題ファイル名が設定されていない場合は終了
        If Not IsNothing(examFileName) Then

            Dim srcFilePath As String = IO.Path.Combine(clsMosBase.ExamTempFolderPath(Me.ExamNo, Me.QuestNo), makeFileName)
            Dim dstFilePath As String = IO.Path.Combine(studyFolderPath, makeFileName)

            If IO.File.Exists(srcFilePath) AndAlso Not IO.File.Exists(dstFilePath) Then
                IO.File.Copy(srcFilePath, dstFilePath, True)
                ' File.Copy keeps the source's time stamp, so the copy's last-write time is set to
                ' the current time.
                IO.File.SetLastWriteTime(dstFilePath, Date.Now)
            End If

        End If

        Return True
    End Function
End Class

''' <summary>
''' Left and Top are aliases that read and write X and Y.
''' </summary>
Class RectangleD
    Public X As Double
    Public Y As Double
    Public Width As Double
    Public Height As Double

    Public Property Left As Double
        Get
            Return X
        End Get
        Set
            X = Value
        End Set
    End Property

    Public Property Top As Double
        Get
            Return Y
        End Get
        Set
            Y = Value
        End Set
    End Property

    Public Sub New(ByVal xValue As Double, ByVal yValue As Double, ByVal widthValue As Double, ByVal heightValue As Double)
        Me.X = xValue
        Me.Y = yValue
        Me.Width = widthValue
        Me.Height = heightValue
    End Sub
End Class

Public Class clsStandard

    Public No As Integer = 0
    Public Title As String = ""
    Public CaseCount As Integer = 0
    Public RightCount As Integer = 0

    ''' <summary>
    ''' Percentage of right answers, rounded to a whole number by clsCommon.ToHalfAdjust: 2 right
    ''' out of 3 cases gives 66.67, so 67. A CaseCount of zero returns 0 instead of dividing by
    ''' zero.
    ''' </summary>
    Public Function GetRightRate() As Integer

        Dim rate As Integer = 0

        If Me.CaseCount > 0 Then

            rate = clsCommon.ToHalfAdjust(Me.RightCount * 100 / Me.CaseCount, 0)
        End If

        Return rate
    End Function


End Class

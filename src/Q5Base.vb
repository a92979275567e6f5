' Shared base for the Q5 questions, which mark a PowerPoint task through the question classes'
' Mark overrides. On load it activates a slide chosen from the question number. Before a project
' it prepares the PowerPoint window, and after close it shuts Office down. It holds the slide
' titles that subclasses pass to findSlideNumber, and it offers a theme check that reads theme XML
' from an unpacked presentation folder. Subclasses may replace BeforeProject or AfterClose, as
' Q5_01 does.
Imports System.Threading
Imports System.Windows.Forms
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports System.Xml

Public Class Q5Base
    Inherits clsPowerPointQuest

    ''' <summary>
    ''' Zero-based titles used to locate slides by title; Q5_03 looks up index 1, the second entry.
    ''' </summary>
    Public ReadOnly Q5TitleList As String() =
        {"生徒募集のご案内", "太平ゼミナール　人気の理由", "コース紹介", "コース案内", "通塾者内訳（小学6年生）",
         "お申し込みから授業までの流れ", "お問い合わせ先一覧"}

    ''' <summary>
    ''' The base AfterLoad runs first, then the question number picks the slide handed to
    ''' _ActiveSlide.
    ''' </summary>
    Public Overrides Sub AfterLoad(Optional isRestore As Boolean = False)
        MyBase.AfterLoad(isRestore)


        ' Example: QuestNo 12 falls in 11 to 14 and activates slide 2, while 33 goes back to slide
        ' 3. Numbers 4 to 7, and any number outside 3 to 36, leave the current slide as it is.
        If _ExamQuest.QuestNo = 3 Then
            _ActiveSlide(1)
        ElseIf _ExamQuest.QuestNo >= 4 And _ExamQuest.QuestNo <= 7 Then
            'なにもなし
        ElseIf _ExamQuest.QuestNo >= 8 And _ExamQuest.QuestNo <= 10 Then
            _ActiveSlide(1)
        ElseIf _ExamQuest.QuestNo >= 11 And _ExamQuest.QuestNo <= 14 Then
            _ActiveSlide(2)
        ElseIf _ExamQuest.QuestNo >= 15 And _ExamQuest.QuestNo <= 17 Then
            _ActiveSlide(3)
        ElseIf _ExamQuest.QuestNo >= 18 And _ExamQuest.QuestNo <= 21 Then
            _ActiveSlide(4)
        ElseIf _ExamQuest.QuestNo >= 22 And _ExamQuest.QuestNo <= 25 Then
            _ActiveSlide(5)
        ElseIf _ExamQuest.QuestNo >= 26 And _ExamQuest.QuestNo <= 28 Then
            _ActiveSlide(6)
        ElseIf _ExamQuest.QuestNo >= 29 And _ExamQuest.QuestNo <= 32 Then
            _ActiveSlide(7)
        ElseIf _ExamQuest.QuestNo = 33 Then
            _ActiveSlide(3)
        ElseIf _ExamQuest.QuestNo >= 34 And _ExamQuest.QuestNo <= 36 Then
            _ActiveSlide(1)
        End If
    End Sub

    ''' <summary>
    ''' A presentation with more than one design fails at once. Otherwise ppt\theme\theme1.xml under
    ''' strXmlPath is loaded into xDoc, and the theme name and each color-scheme entry are compared
    ''' with fixed values. xnsm must map the prefix "a" to the namespace used in that file. Every
    ''' comparison adds one result, and the function returns retResult.IsRight.
    ''' </summary>
    Protected Function _IsRightTheme(xDoc As Xml.XmlDocument, xnsm As Xml.XmlNamespaceManager, strXmlPath As String) As Boolean

        If _PowerPoint.App.ActivePresentation.Designs.Count > 1 Then
            Return False
        End If

        Dim retResult As New clsResult

        xDoc.LoadXml(My.Computer.FileSystem.ReadAllText(IO.Path.Combine(strXmlPath, "ppt\theme\theme1.xml")))

        'Default レトロスペクト
        Dim objTheme As XmlNode = xDoc.SelectSingleNode("//a:theme", xnsm)
        ' The theme name is matched through IsInnerInputStr, but the color scheme name on the next
        ' check must be exactly equal.
        retResult.AddResult(IsInnerInputStr(objTheme.Attributes("name").Value, "レトロスペクト"))

        Dim objThemeElement As XmlNode = objTheme.SelectSingleNode("./a:themeElements/a:clrScheme", xnsm)
        retResult.AddResult(objThemeElement.Attributes("name").Value = "レトロスペクト")
        'dk1 
        'SysClr Val='windowText' LastClr='000000'
        objThemeElement = objTheme.SelectSingleNode("./a:themeElements/a:clrScheme/a:dk1/a:sysClr", xnsm)
        ' A dk1 entry without sysClr counts as a failure instead of raising an exception. The
        ' later lookups are not guarded, so a missing node raises an exception to the caller.
        If Not IsNothing(objThemeElement) Then
            retResult.AddResult(objThemeElement.Attributes("val").Value = "windowText")
            retResult.AddResult(objThemeElement.Attributes("lastClr").Value = "000000")
        Else
            retResult.AddResult(False)
        End If
        'lt1 Default
        'SysClr Val='window' LastClr='FFFFFF'
        objThemeElement = objTheme.SelectSingleNode("./a:themeElements/a:clrScheme/a:lt1/a:sysClr", xnsm)
        retResult.AddResult(objThemeElement.Attributes("val").Value = "window")
        retResult.AddResult(objThemeElement.Attributes("lastClr").Value = "FFFFFF")
        'lt2 Default
        'SRGBClr Val='D9E0E6'
        'dk2 
        'SRGBClr Val='344068'
        objThemeElement = objTheme.SelectSingleNode("./a:themeElements/a:clrScheme/a:dk2/a:srgbClr", xnsm)
        retResult.AddResult(objThemeElement.Attributes("val").Value = "344068")
        objThemeElement = objTheme.SelectSingleNode("./a:themeElements/a:clrScheme/a:lt2/a:srgbClr", xnsm)
        retResult.AddResult(objThemeElement.Attributes("val").Value = "D9E0E6")
        'accent1 Default
        'SRGBClr Val='1CADE4'
        'accent2 Default
        'SRGBClr Val='2683C6'
        'accent3 Default
        'SRGBClr Val='28C4CC'
        'accent4 Default
        'SRGBClr Val='42BA97'
        'accent5 Default
        'SRGBClr Val='3E8853'
        'accent6 Default
        'SRGBClr Val='62A39F'
        objThemeElement = objTheme.SelectSingleNode("./a:themeElements/a:clrScheme/a:accent1/a:srgbClr", xnsm)
        retResult.AddResult(objThemeElement.Attributes("val").Value = "1CADE4")
        objThemeElement = objTheme.SelectSingleNode("./a:themeElements/a:clrScheme/a:accent2/a:srgbClr", xnsm)
        retResult.AddResult(objThemeElement.Attributes("val").Value = "2683C6")
        objThemeElement = objTheme.SelectSingleNode("./a:themeElements/a:clrScheme/a:accent3/a:srgbClr", xnsm)
        retResult.AddResult(objThemeElement.Attributes("val").Value = "28C4CC")
        objThemeElement = objTheme.SelectSingleNode("./a:themeElements/a:clrScheme/a:accent4/a:srgbClr", xnsm)
        retResult.AddResult(objThemeElement.Attributes("val").Value = "42BA97")
        objThemeElement = objTheme.SelectSingleNode("./a:themeElements/a:clrScheme/a:accent5/a:srgbClr", xnsm)
        retResult.AddResult(objThemeElement.Attributes("val").Value = "3E8853")
        objThemeElement = objTheme.SelectSingleNode("./a:themeElements/a:clrScheme/a:accent6/a:srgbClr", xnsm)
        retResult.AddResult(objThemeElement.Attributes("val").Value = "62A39F")
        'hlink Default
        'SRGBClr Val='6EAC1C' 
        objThemeElement = objTheme.SelectSingleNode("./a:themeElements/a:clrScheme/a:hlink/a:srgbClr", xnsm)
        retResult.AddResult(objThemeElement.Attributes("val").Value = "6EAC1C")
        'folHlink Default
        'SRGBClr Val='B26B02'
        objThemeElement = objTheme.SelectSingleNode("./a:themeElements/a:clrScheme/a:folHlink/a:srgbClr", xnsm)
        retResult.AddResult(objThemeElement.Attributes("val").Value = "B26B02")


        Return retResult.IsRight
    End Function

    ''' <summary>
    ''' Runs without calling MyBase.BeforeProject. The one-second sleep and DoEvents let the switch
    ''' to normal view be processed before the guide and command-bar calls below.
    ''' </summary>
    Public Overrides Sub BeforeProject(isTask As Boolean)
        _PowerPoint.App.ActiveWindow.ViewType = PowerPoint.PpViewType.ppViewNormal
        Thread.Sleep(1000)
        Application.DoEvents()

        ' Guides are changed only when they are on. Both the property and the GuidesShowHide
        ' command are used to turn them off.
        If _PowerPoint.App.DisplayGuides = MsoTriState.msoTrue Then
            _PowerPoint.App.DisplayGuides = MsoTriState.msoFalse
            _PowerPoint.App.CommandBars.ExecuteMso("GuidesShowHide")
        End If
        ' The Comments and Custom Animation command bars are hidden whatever their state was.
        _PowerPoint.App.CommandBars("Comments").Visible = False
        _PowerPoint.App.CommandBars("Custom Animation").Visible = False

    End Sub

    ''' <summary>
    ''' Closes Office without calling MyBase.AfterClose. Q5_01 calls this after its own cleanup, so
    ''' it runs for that question as well.
    ''' </summary>
    Public Overrides Sub AfterClose()

        Dim folderName As String

        folderName = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
        _App.CloseOffice(False)

    End Sub

End Class

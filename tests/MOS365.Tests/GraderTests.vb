Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint

''' <summary>
''' For each exam, a grader that reads the object model and one that reads the saved file's XML:
''' right when the presentation is laid out to its check, wrong with one thing off.
''' </summary>
Public Class GraderTests
    ''' <summary>
    ''' Namespace declarations for the a, r and p prefixes, spliced into the root element of every
    ''' hand-written part below so the prefixes used inside each part resolve when the saved XML is
    ''' read.
    ''' </summary>
    Private Const NsP As String = "xmlns:a=""http://schemas.openxmlformats.org/drawingml/2006/main"" xmlns:r=""http://schemas.openxmlformats.org/officeDocument/2006/relationships"" xmlns:p=""http://schemas.openxmlformats.org/presentationml/2006/main"""

    ''' <summary>
    ''' Adds one slide per title in argument order, so slide n carries titles(n - 1); tests that
    ''' later reach slides by index, such as p.Slides(1), rely on that order.
    ''' </summary>
    Private Shared Sub _AddSlides(presentation As Presentation, ParamArray titles As String())
        For Each title As String In titles
            ExamRun.AddSlide(presentation, title)
        Next
    End Sub

    ''' <summary>
    ''' Builds a theme part whose theme and color scheme both carry schemeName, passed through {1}
    ''' twice; the theme tests change nothing else, so only this name separates their passing and
    ''' failing layouts.
    ''' </summary>
    Private Shared Function _Theme(schemeName As String) As String
        Return String.Format("<a:theme {0} name=""{1}""><a:themeElements><a:clrScheme name=""{1}""/></a:themeElements></a:theme>", NsP, schemeName)
    End Function

    ''' <summary>
    ''' Tasks that keep print or media settings in the settings backup, set up and closed before
    ''' any backup is written: nothing fails, and the print options keep valid values.
    ''' </summary>
    <Fact>
    Public Sub SettingsTasksRunWithNoSettingsBackupWritten()
        ' The backup path is built once and the file is deleted before each task, so every task
        ' starts with no settings backup on disk.
        Dim backupFile As String = IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup", "settingBackup.xml")
        ' Set before the loop and never reset inside it, so every task below loads under the same
        ' review mode.
        ExamRun.ExamForm.ReviewMode = fomExam.ReviewModes.None
        ' Each pair is an exam number and a 1-based task number; task(1) - 1 turns the second into
        ' a QuestList index, so {2, 12} reads QuestList(11) of exam 2.
        For Each task As Short() In {New Short() {1, 18}, New Short() {2, 3}, New Short() {5, 1}, New Short() {2, 12}, New Short() {5, 31}}
            If IO.File.Exists(backupFile) Then IO.File.Delete(backupFile)
            Dim quest As clsExamQuest = ExamRun.LoadExam(task(0)).QuestList(task(1) - 1)
            Dim window As clsPowerPointWindow = ExamRun.OpenQuest(quest)
            ' The order is set up, check, close: BeforeProject runs on the freshly opened window,
            ' the print output type is read while the presentation is still open, and AfterClose
            ' ends the task before the next one opens its own window.
            quest.OfficeResult.BeforeProject(False)
            Assert.Equal(PpPrintOutputType.ppPrintOutputSlides, window.App.ActivePresentation.PrintOptions.OutputType)
            quest.OfficeResult.AfterClose()
        Next
    End Sub

    Public Class Exam1
        ''' <summary>
        ''' Builds eleven slides whose ninth and tenth titles start with カスタマイズ, so those two are
        ''' always hidden; hiddenTitle can hide one more slide, such as "11", the last.
        ''' </summary>
        Private Shared Sub _HideSlides(presentation As Presentation, hiddenTitle As String)
            _AddSlides(presentation, "1", "2", "3", "4", "5", "6", "7", "8", "カスタマイズ事例①：語学専門派遣会社", "カスタマイズ事例②：銀行系派遣会社", "11")
            For Each slide As Slide In presentation.Slides
                Dim title As String = slide.Shapes.Title.TextFrame.TextRange.Text
                ' Hidden is written for every slide, not only the hidden ones, so each slide ends
                ' with an explicit true or false.
                slide.SlideShowTransition.Hidden = If(title.StartsWith("カスタマイズ") OrElse title = hiddenTitle, MsoTriState.msoTrue, MsoTriState.msoFalse)
            Next
        End Sub

        <Fact>
        Public Sub Q1_07SectionZoomsFromTheSavedXml()
            ' Each zoom is saved as its frame (section id, shape id) and its picture (link).
            Dim zoom As String = "<p:graphicFrame><p:nvGraphicFramePr><p:cNvPr id=""{0}"" name=""z""/></p:nvGraphicFramePr><a:graphic><a:graphicData><psez:sectionZm><psez:sectionZmObj sectionId=""{{{1}}}""/></psez:sectionZm></a:graphicData></a:graphic></p:graphicFrame>" &
                "<p:pic><p:nvPicPr><p:cNvPr id=""{0}"" name=""セクション ズーム {0}""><a:hlinkClick r:id=""rId{2}""/></p:cNvPr></p:nvPicPr></p:pic>"
            ' Each layout puts two 200 by 120 zoom shapes at top 150; the first spans left 100 to
            ' 300, so secondLeft 400 places the second at 400 to 600, clear of it, while 200
            ' places it at 200 to 400, sharing the 100-point strip from 200 to 300.
            Dim layout = Function(secondLeft As Single) New Action(Of Presentation)(
                Sub(p)
                    Dim slide As Slide = ExamRun.AddSlide(p, "語学")
                    slide.Shapes.Title.Height = 100
                    ' Shapes.Add hands back the added shape, and its Id is the one written into
                    ' the saved frame and picture, which ties each object-model shape to its XML.
                    Dim first As Shape = slide.Shapes.Add(New Shape With {.Type = MsoShapeType.msoShapeTypeMixed, .Left = 100, .Top = 150, .Width = 200, .Height = 120})
                    Dim second As Shape = slide.Shapes.Add(New Shape With {.Type = MsoShapeType.msoShapeTypeMixed, .Left = secondLeft, .Top = 150, .Width = 200, .Height = 120})
                    ' The doubled braces around {1} in the zoom template emit literal braces
                    ' around each section id; rId2 and rId3 link the first zoom's picture to
                    ' slide2.xml and the second's to slide6.xml.
                    ExamRun.WritePackage(p,
                        "ppt/slides/slide1.xml", String.Format("<p:sld {0} xmlns:psez=""http://schemas.microsoft.com/office/powerpoint/2016/sectionzoom""><p:cSld><p:spTree>{1}{2}</p:spTree></p:cSld></p:sld>", NsP,
                            String.Format(zoom, first.Id, "0E67A39C-ABB0-4088-9442-4578F6CC6D88", 2), String.Format(zoom, second.Id, "B175BA06-021C-4DE8-82EB-D4FCE5C2BE76", 3)),
                        "ppt/slides/_rels/slide1.xml.rels", "<Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships""><Relationship Id=""rId2"" Target=""slide2.xml""/><Relationship Id=""rId3"" Target=""slide6.xml""/></Relationships>")
                End Sub)
            ' Section ids, shape ids and link targets are the same in both calls; only the second
            ' zoom's left edge changes.
            Assert.True(ExamRun.Grade(1, 7, layout(400)))
            ' The second zoom overlaps the first.
            Assert.False(ExamRun.Grade(1, 7, layout(200)))
        End Sub

        <Fact>
        Public Sub Q1_09HiddenSlidesFromTheObjectModel()
            ' The passing call names no slide title, so only slides 9 and 10 are hidden; the
            ' failing one also hides slide 11.
            Assert.True(ExamRun.Grade(1, 9, Sub(p) _HideSlides(p, "")))
            Assert.False(ExamRun.Grade(1, 9, Sub(p) _HideSlides(p, "11")))
        End Sub

        <Fact>
        Public Sub Q1_17CustomShowCountsEveryOneOfItsSlides()
            ' The show holds four slide IDs, slides 1 to 3 and then lastSlide, so layout(4) lists
            ' slides 1, 2, 3, 4 and layout(5) lists 1, 2, 3, 5, differing only in the last member.
            Dim layout = Function(lastSlide As Integer) New Action(Of Presentation)(
                Sub(p)
                    _AddSlides(p, "1", "2", "3", "4", "5")
                    ' PowerPoint hands SlideIDs back as an array that starts at 1.
                    Dim ids As Array = Array.CreateInstance(GetType(Integer), {4}, {1})
                    For ii As Integer = 1 To 4
                        ' SlideID is read from slides already added, so every ID in the array
                        ' names a slide that exists in the presentation; for ii = 4 the index
                        ' switches to lastSlide.
                        ids.SetValue(p.Slides(If(ii = 4, lastSlide, ii)).SlideID, ii)
                    Next
                    ' The same show name is used in both calls, so the show is found either way
                    ' and only its contents decide the result.
                    p.SlideShowSettings.NamedSlideShows.Add(New NamedSlideShow With {.Name = "SWOT分析", .SlideIDs = ids})
                End Sub)
            Assert.True(ExamRun.Grade(1, 17, layout(4)))
            Assert.False(ExamRun.Grade(1, 17, layout(5)))
        End Sub

        <Fact>
        Public Sub Q1_19ChartDataFromThePlaceholdersOwnPartInTheSavedXml()
            ' The graded chart's data sits in chart2.xml; chart1.xml holds another chart.
            Dim points As String = "<c:pt><c:v>{0}</c:v></c:pt>"
            ' One bar series named 人数 with four categories 2019年 to 2022年 and values 690, 451, 574
            ' and 748 paired in order; each ptCount matches its number of c:pt items, 1, 4 and 4.
            Dim data As String = String.Format("<c:chartSpace xmlns:c=""http://schemas.openxmlformats.org/drawingml/2006/chart""><c:chart><c:plotArea><c:barChart><c:ser>" &
                "<c:tx><c:strRef><c:strCache><c:ptCount val=""1""/>{0}</c:strCache></c:strRef></c:tx><c:cat><c:strRef><c:strCache><c:ptCount val=""4""/>{1}</c:strCache></c:strRef></c:cat>" &
                "<c:val><c:numRef><c:numCache><c:formatCode>General</c:formatCode><c:ptCount val=""4""/>{2}</c:numCache></c:numRef></c:val></c:ser></c:barChart></c:plotArea></c:chart></c:chartSpace>",
                String.Format(points, "人数"), String.Concat({"2019年", "2020年", "2021年", "2022年"}.Select(Function(v) String.Format(points, v))),
                String.Concat({"690", "451", "574", "748"}.Select(Function(v) String.Format(points, v))))
            ' Both chart parts are always written; linkedPart only picks which one the slide's
            ' rId2 relationship targets, so the graded data has to be reached through the frame's
            ' r:id rather than by part name.
            Dim layout = Function(linkedPart As String) New Action(Of Presentation)(
                Sub(p)
                    ' The object-model chart gets the same type, axis positions and gridlines in
                    ' both calls, so the failing call differs only in the saved link.
                    Dim chart As New Chart With {.ChartType = XlChartType.xlColumnClustered}
                    chart.Axes(XlAxisType.xlValue).Top = 8
                    chart.Axes(XlAxisType.xlValue).HasMajorGridlines = True
                    chart.Axes(XlAxisType.xlCategory).Left = 33
                    chart.HasAxis(XlAxisType.xlCategory, XlAxisGroup.xlPrimary) = True
                    chart.HasAxis(XlAxisType.xlValue, XlAxisGroup.xlPrimary) = True
                    ' The shape's name, Content Placeholder 3, equals the cNvPr name of the saved
                    ' frame, which lets the object-model shape and its XML frame be matched.
                    ExamRun.AddSlide(p, "香港ツアー参加者の推移").Shapes.Add(New Shape With {.Name = "Content Placeholder 3", .Type = MsoShapeType.msoPlaceholder, .Chart = chart})
                    ExamRun.WritePackage(p,
                        "ppt/slides/slide1.xml", String.Format("<p:sld {0} xmlns:c=""http://schemas.openxmlformats.org/drawingml/2006/chart""><p:cSld><p:spTree><p:graphicFrame><p:nvGraphicFramePr><p:cNvPr id=""4"" name=""Content Placeholder 3""/></p:nvGraphicFramePr><a:graphic><a:graphicData><c:chart r:id=""rId2""/></a:graphicData></a:graphic></p:graphicFrame></p:spTree></p:cSld></p:sld>", NsP),
                        "ppt/slides/_rels/slide1.xml.rels", String.Format("<Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships""><Relationship Id=""rId2"" Target=""../charts/{0}""/></Relationships>", linkedPart),
                        "ppt/charts/chart1.xml", "<c:chartSpace xmlns:c=""http://schemas.openxmlformats.org/drawingml/2006/chart""/>",
                        "ppt/charts/chart2.xml", data)
                End Sub)
            Assert.True(ExamRun.Grade(1, 19, layout("chart2.xml")))
            ' Here rId2 resolves to chart1.xml, an empty chartSpace with no series, categories or
            ' values.
            Assert.False(ExamRun.Grade(1, 19, layout("chart1.xml")))
        End Sub

        <Fact>
        Public Sub Q1_35ThemeColorsFromTheSavedXml()
            Dim layout = Function(scheme As String) New Action(Of Presentation)(
                Sub(p)
                    ' Final is set in both calls, so marking the presentation final does not
                    ' decide the result; only the scheme name does.
                    ExamRun.WritePackage(p, "ppt/theme/theme1.xml", _Theme(scheme))
                    p.Final = True
                End Sub)
            Assert.True(ExamRun.Grade(1, 35, layout("青")))
            Assert.False(ExamRun.Grade(1, 35, layout("緑")))
        End Sub
    End Class

    Public Class Exam2
        <Fact>
        Public Sub Q2_11SlideShowSettingsFromTheObjectModel()
            ' Show type, animation and narration are fixed; only LoopUntilStopped varies, and
            ' looping makes the task wrong.
            Dim layout = Function(loopShow As MsoTriState) New Action(Of Presentation)(
                Sub(p)
                    p.SlideShowSettings.ShowType = PpSlideShowType.ppShowTypeWindow2
                    p.SlideShowSettings.ShowWithAnimation = MsoTriState.msoFalse
                    p.SlideShowSettings.ShowWithNarration = MsoTriState.msoTrue
                    p.SlideShowSettings.LoopUntilStopped = loopShow
                End Sub)
            Assert.True(ExamRun.Grade(2, 11, layout(MsoTriState.msoFalse)))
            Assert.False(ExamRun.Grade(2, 11, layout(MsoTriState.msoTrue)))
        End Sub

        <Fact>
        Public Sub Q2_14UnderlinedLinesFromTheSavedXml()
            ' Each line is one run; the placeholder carries the same name in the object model and
            ' in the file, Japanese or English.
            Dim layout = Function(name As String, underline As String) New Action(Of Presentation)(
                Sub(p)
                    ' The shape name is written both to the object model and to the saved cNvPr,
                    ' so the two views agree on which placeholder holds the lines.
                    Dim body As Shape = ExamRun.AddSlide(p, "アクセス ").Shapes.Add(New Shape With {.Name = name, .Type = MsoShapeType.msoPlaceholder})
                    ' vbCr splits the text into two paragraphs, matching the two a:p elements
                    ' written into the saved slide.
                    body.TextFrame.TextRange.Text = "山王線：西赤沢駅から徒歩5分" & vbCr & "地下鉄みなと線：赤沢駅から徒歩9分"
                    body.TextFrame.TextRange.Font.Color.RGB = 2500134
                    ' {0} lands inside the a:rPr start tag, so an underline value must begin with
                    ' a space: " u=""sng""" gives <a:rPr u="sng">.
                    Dim line As String = "<a:p><a:r><a:rPr{0}><a:uFill><a:solidFill><a:schemeClr val=""accent2""/></a:solidFill></a:uFill></a:rPr><a:t>{1}</a:t></a:r></a:p>"
                    ' The second line gets spc="-80" after its underline attribute, so one of the
                    ' two runs carries an extra attribute beside the underline.
                    ExamRun.WritePackage(p, "ppt/slides/slide1.xml", String.Format("<p:sld {0}><p:cSld><p:spTree><p:sp><p:nvSpPr><p:cNvPr id=""3"" name=""{1}""/></p:nvSpPr><p:txBody>{2}{3}</p:txBody></p:sp></p:spTree></p:cSld></p:sld>",
                        NsP, name, String.Format(line, underline, "山王線：西赤沢駅から徒歩5分"), String.Format(line, underline & " spc=""-80""", "地下鉄みなと線：赤沢駅から徒歩9分")))
                End Sub)
            ' The same underlined XML passes under the Japanese and the English placeholder name.
            Assert.True(ExamRun.Grade(2, 14, layout("コンテンツ プレースホルダー 2", " u=""sng""")))
            Assert.True(ExamRun.Grade(2, 14, layout("Content Placeholder 2", " u=""sng""")))
            ' Without u the runs keep their accent2 underline fill, so a fill with no underline
            ' style is not taken as underlined.
            Assert.False(ExamRun.Grade(2, 14, layout("Content Placeholder 2", "")))
        End Sub

        <Fact>
        Public Sub Q2_35PatternOnTheTitledSlideFromTheObjectModel()
            ' Two slides are added with the given title first; the 50 percent pattern goes on
            ' slide 1 only when that title is 楓が丘地区防災訓練.
            Dim layout = Function(title As String) New Action(Of Presentation)(
                Sub(p)
                    _AddSlides(p, title, "2")
                    If title = "楓が丘地区防災訓練" Then p.Slides(1).Background.Fill.Pattern = MsoPatternType.msoPattern50Percent
                End Sub)
            Assert.True(ExamRun.Grade(2, 35, layout("楓が丘地区防災訓練")))
            ' With the titled slide gone, no slide carrying the pattern is no pass.
            Assert.False(ExamRun.Grade(2, 35, layout("防災訓練")))
        End Sub

        <Fact>
        Public Sub Q2_17SummaryZoomLinksFromTheSavedXml()
            ' Sections 概要 and サマリー セクション start before slides 1 and 2, and slide2.xml holds two
            ' zoom pictures: rId2 always targets slide3.xml and rId3 targets secondTarget.
            Dim layout = Function(secondTarget As String) New Action(Of Presentation)(
                Sub(p)
                    _AddSlides(p, "歯の健康について", "コース紹介", "3")
                    p.SectionProperties.AddBeforeSlide(1, "概要")
                    p.SectionProperties.AddBeforeSlide(2, "サマリー セクション")
                    ' {0} fills the shape id, the name suffix and the relationship number alike,
                    ' so picture 2 links through rId2 and picture 3 through rId3.
                    Dim picture As String = "<p:pic><p:nvPicPr><p:cNvPr id=""{0}"" name=""z{0}""><a:hlinkClick r:id=""rId{0}""/></p:cNvPr></p:nvPicPr></p:pic>"
                    ExamRun.WritePackage(p,
                        "ppt/slides/slide2.xml", String.Format("<p:sld {0}><p:cSld><p:spTree>{1}{2}</p:spTree></p:cSld></p:sld>", NsP, String.Format(picture, 2), String.Format(picture, 3)),
                        "ppt/slides/_rels/slide2.xml.rels", String.Format("<Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships""><Relationship Id=""rId2"" Target=""slide3.xml""/><Relationship Id=""rId3"" Target=""{0}""/></Relationships>", secondTarget))
                End Sub)
            ' Only the second picture's target differs: slide7.xml passes, slide5.xml fails.
            Assert.True(ExamRun.Grade(2, 17, layout("slide7.xml")))
            Assert.False(ExamRun.Grade(2, 17, layout("slide5.xml")))
        End Sub
    End Class

    Public Class Exam3
        <Fact>
        Public Sub Q3_05KioskShowFromTheObjectModel()
            ' A kiosk show starting on slide 2; ending on slide 7 passes and ending on slide 8
            ' fails.
            Dim layout = Function(endingSlide As Integer) New Action(Of Presentation)(
                Sub(p)
                    p.SlideShowSettings.ShowType = PpSlideShowType.ppShowTypeKiosk
                    p.SlideShowSettings.StartingSlide = 2
                    p.SlideShowSettings.EndingSlide = endingSlide
                End Sub)
            Assert.True(ExamRun.Grade(3, 5, layout(7)))
            Assert.False(ExamRun.Grade(3, 5, layout(8)))
        End Sub

        <Fact>
        Public Sub Q3_06ReadOnlyRecommendedFromTheSavedXml()
            ' The flag sits in the fourth of four extensions, so the passing call shows it is
            ' found past the first entries of the list; the value compared is its val attribute.
            Dim layout = Function(value As String) New Action(Of Presentation)(
                Sub(p) ExamRun.WritePackage(p, "ppt/presProps.xml", String.Format(
                    "<p:presentationPr {0}><p:extLst><p:ext uri=""1""/><p:ext uri=""2""/><p:ext uri=""3""/><p:ext uri=""4""><p1710:readonlyRecommended xmlns:p1710=""http://schemas.microsoft.com/office/powerpoint/2017/10/main"" val=""{1}""/></p:ext></p:extLst></p:presentationPr>", NsP, value)))
            Assert.True(ExamRun.Grade(3, 6, layout("1")))
            Assert.False(ExamRun.Grade(3, 6, layout("0")))
        End Sub

        <Fact>
        Public Sub Q3_16PrintRangesFromTheObjectModel()
            Dim layout = Function(ranges As Integer) New Action(Of Presentation)(
                Sub(p)
                    ' Three copies and a slide-range print type are set in both calls; only the
                    ' number of ranges varies.
                    p.PrintOptions.NumberOfCopies = 3
                    p.PrintOptions.RangeType = PpPrintRangeType.ppPrintSlideRange
                    ' Each pass adds the same range, slides 1 to 11, so ranges = 12 yields twelve
                    ' identical entries.
                    For ii As Integer = 1 To ranges
                        p.PrintOptions.Ranges.Add(1, 11)
                    Next
                End Sub)
            Assert.True(ExamRun.Grade(3, 16, layout(1)))
            ' Twelve ranges are neither of the two accepted forms.
            Assert.False(ExamRun.Grade(3, 16, layout(12)))
        End Sub

        <Fact>
        Public Sub Q3_19IconInFrontFromTheObjectModel()
            ' With withShapes the rectangle is added first and the graphic second, the graphic
            ' square at 170.07874 points with left 681.966 and top 331.69473; without it the slide
            ' holds only its title.
            Dim layout = Function(withShapes As Boolean) New Action(Of Presentation)(
                Sub(p)
                    Dim slide As Slide = ExamRun.AddSlide(p, "事前課題について")
                    If withShapes Then
                        slide.Shapes.Add(New Shape With {.Name = "正方形/長方形 4"})
                        slide.Shapes.Add(New Shape With {.Name = "グラフィックス 6", .Width = 170.07874F, .Height = 170.07874F, .Top = 331.69473F, .Left = 681.966F})
                    End If
                End Sub)
            Assert.True(ExamRun.Grade(3, 19, layout(True)))
            ' Neither the icon nor the rectangle is on the slide.
            Assert.False(ExamRun.Grade(3, 19, layout(False)))
        End Sub
    End Class

    Public Class Exam4
        <Fact>
        Public Sub Q4_34SlideOrderFromTheObjectModel()
            ' Chr(11) is the line break PowerPoint keeps inside a paragraph, so the fourth title's
            ' two lines stay in one title string.
            Dim titles As String() = {"グループ概要", "事業紹介", "グループコンセプト", "グループ会社一覧" & Chr(11) & "-Food-", "レストラン", "カフェ", "ケータリング"}
            Assert.True(ExamRun.Grade(4, 34, Sub(p) _AddSlides(p, titles)))
            ' The same seven titles in reverse order fail, so the order and not only the set of
            ' titles is checked.
            Assert.False(ExamRun.Grade(4, 34, Sub(p) _AddSlides(p, titles.Reverse().ToArray())))
        End Sub

        <Fact>
        Public Sub Q4_18ThemeAndSlideSizeFromTheSavedXml()
            Dim layout = Function(scheme As String) New Action(Of Presentation)(
                Sub(p)
                    ' 720 by 450 points is a 1.6 ratio, matching the 16:10 size type; both are
                    ' fixed, so only the scheme name decides the result.
                    p.PageSetup.SlideSize = PpSlideSizeType.ppSlideSizeOnScreen16x10
                    p.PageSetup.SlideWidth = 720
                    p.PageSetup.SlideHeight = 450
                    ExamRun.WritePackage(p, "ppt/theme/theme1.xml", _Theme(scheme))
                End Sub)
            Assert.True(ExamRun.Grade(4, 18, layout("イオン")))
            Assert.False(ExamRun.Grade(4, 18, layout("Office")))
        End Sub

        <Fact>
        Public Sub Q4_20ModelRotationFromTheSavedXml()
            ' A table frame comes before the model's frame in the slide.
            Dim layout = Function(rotation As String) New Action(Of Presentation)(
                Sub(p)
                    ' The model shape gets one main-sequence effect whose type is given as the
                    ' number 151 cast to MsoAnimEffect, the same in both calls.
                    Dim model As Shape = ExamRun.AddSlide(p, "春の植物満喫 フリーウォーキング").Shapes.Add(New Shape With {.Name = "3D モデル 4"})
                    p.Slides(1).TimeLine.MainSequence.Add(New Effect With {.Shape = model, .EffectType = CType(151, MsoAnimEffect)})
                    ' The table frame comes first and the model frame second, whose trans element
                    ' lists meterPerModelUnit, preTrans and scale before rot; the rotation is read
                    ' from rot's ay attribute.
                    ExamRun.WritePackage(p, "ppt/slides/slide1.xml", String.Format(
                        "<p:sld {0} xmlns:am3d=""http://schemas.microsoft.com/office/drawing/2017/model3d""><p:cSld><p:spTree><p:graphicFrame><a:graphic><a:graphicData><a:tbl/></a:graphicData></a:graphic></p:graphicFrame>" &
                        "<p:graphicFrame><a:graphic><a:graphicData><am3d:model3d><am3d:trans><am3d:meterPerModelUnit/><am3d:preTrans/><am3d:scale/><am3d:rot ay=""{1}""/></am3d:trans></am3d:model3d></a:graphicData></a:graphic></p:graphicFrame></p:spTree></p:cSld></p:sld>", NsP, rotation))
                End Sub)
            ' Only ay differs between the two calls.
            Assert.True(ExamRun.Grade(4, 20, layout("16200000")))
            Assert.False(ExamRun.Grade(4, 20, layout("5400000")))
        End Sub
    End Class

    Public Class Exam5
        <Fact>
        Public Sub Q5_05ResolvedCommentFromTheSavedXml()
            Dim layout = Function(status As String) New Action(Of Presentation)(
                Sub(p)
                    _AddSlides(p, "校舎一覧")
                    ' The comment text in the object model matches the text in the saved comment
                    ' part.
                    p.Slides(1).Comments.Add(New Comment With {.Text = "確認して修正しました。電話番号を確認してください。"})
                    ' In String.Format the doubled braces in id="{{1}}" emit a literal {1}, so the
                    ' id attribute never takes the status; only status="{1}" receives the
                    ' argument.
                    ExamRun.WritePackage(p, "ppt/comments/modernComment_106_1CDEBEA4.xml", String.Format(
                        "<?xml version=""1.0"" encoding=""UTF-8"" standalone=""yes""?><p188:cmLst {0} xmlns:p188=""http://schemas.microsoft.com/office/powerpoint/2018/8/main""><p188:cm id=""{{1}}"" status=""{1}""><p188:txBody><a:p><a:r><a:t>確認して修正しました。電話番号を確認してください。</a:t></a:r></a:p></p188:txBody></p188:cm></p188:cmLst>", NsP, status))
                End Sub)
            Assert.True(ExamRun.Grade(5, 5, layout("resolved")))
            Assert.False(ExamRun.Grade(5, 5, layout("active")))
        End Sub
        <Fact>
        Public Sub Q5_23CoverTransitionFromTheObjectModel()
            Dim layout = Function(lastEffect As PpEntryEffect) New Action(Of Presentation)(
                Sub(p)
                    _AddSlides(p, "生徒募集のご案内", "コース紹介")
                    ' Slide 1 always has Cover Left-Up and slide 2 gets lastEffect, so the layout
                    ' passes only when both slides carry that cover effect.
                    p.Slides(1).SlideShowTransition.EntryEffect = PpEntryEffect.ppEffectCoverLeftUp
                    p.Slides(2).SlideShowTransition.EntryEffect = lastEffect
                End Sub)
            Assert.True(ExamRun.Grade(5, 23, layout(PpEntryEffect.ppEffectCoverLeftUp)))
            Assert.False(ExamRun.Grade(5, 23, layout(PpEntryEffect.ppEffectNone)))
        End Sub

        <Fact>
        Public Sub Q5_16ExitOnTheIconFromTheObjectModel()
            ' One exit Fly effect moving right is added to the single shape; only the shape's type
            ' changes between the calls.
            Dim layout = Function(shapeType As MsoShapeType) New Action(Of Presentation)(
                Sub(p)
                    Dim icon As Shape = ExamRun.AddSlide(p, "交通のご案内").Shapes.Add(New Shape With {.Name = "icon", .Type = shapeType})
                    Dim fly As New Effect With {.Shape = icon, .Exit = MsoTriState.msoTrue, .EffectType = MsoAnimEffect.msoAnimEffectFly}
                    fly.EffectParameters.Direction = MsoAnimDirection.msoAnimDirectionRight
                    p.Slides(1).TimeLine.MainSequence.Add(fly)
                End Sub)
            Assert.True(ExamRun.Grade(5, 16, layout(MsoShapeType.msoGraphic)))
            ' The one animation sits on a text box, not on the icon.
            Assert.False(ExamRun.Grade(5, 16, layout(MsoShapeType.msoTextBox)))
        End Sub

        <Fact>
        Public Sub Q5_35EmbeddedFontsFromTheSavedXml()
            ' The presentation part always has embedTrueTypeFonts set to 1; only saveSubsetFonts
            ' varies, and "1" passes while "0" fails.
            Dim layout = Function(subset As String) New Action(Of Presentation)(
                Sub(p) ExamRun.WritePackage(p, "ppt/presentation.xml", String.Format("<p:presentation {0} embedTrueTypeFonts=""1"" saveSubsetFonts=""{1}""/>", NsP, subset)))
            Assert.True(ExamRun.Grade(5, 35, layout("1")))
            Assert.False(ExamRun.Grade(5, 35, layout("0")))
        End Sub
    End Class
End Class

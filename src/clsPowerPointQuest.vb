' Base class for PowerPoint exam tasks, built on clsOfficeQuest. BeforeOpen hands the
' spelling-options registry entry to an EscapeRegValue. AfterLoad escapes the recent-folder
' "OutlineDir" entry and then points it at My Documents. AfterClose restores both entries before
' the base close runs. Grading helpers read the running presentation through _PowerPoint: they
' find slides by title and check slide order. WritePowerPointXML unpacks the saved file into a
' folder so that the slide XML and relationship files can be read to locate chart and ink parts,
' and DeletePowerPointXML removes that folder.
Imports Microsoft.Office.Interop

Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Xml
Imports Ionic.Zip

Public MustInherit Class clsPowerPointQuest
    Inherits clsOfficeQuest

    'PowerPoint スペル設定 -------------------------------------------------------------------------
    Protected _EscPowerPointSpellingOptions As New clsCommon.EscapeRegValue

    'レイアウト
    Protected Enum ArrangeStyle
        Horizontal = 2
        Vertical = 3
        Cascade = 4
    End Enum


    ' PowerPoint最近使用したファイル（最近使用したドキュメント）
    Private _EscRecentFolderList As New clsCommon.EscapeRegValue

    Protected _Arrange As ArrangeStyle

    Protected Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' 問題画面起動前処理
    ''' </summary>
    ''' <param name="isRestore"></param>
    Public Overrides Sub BeforeOpen(Optional isRestore As Boolean = False)
        ' Base preparation runs first; the PowerPoint-specific spelling-options value is escaped
        ' afterwards.
        MyBase.BeforeOpen(isRestore)


        Call Me._EscPowerPointSpellingOptions.Escape(
            clsMos.PowerPointSpellingOptionsPath,
            "PowerPointSpellingOptions",
            Microsoft.Win32.RegistryValueKind.DWord)
    End Sub

    ''' <summary>
    ''' アプリケーション開始
    ''' </summary>
    ''' <param name="isRestore">リストア有無</param>
    Public Overrides Sub AfterLoad(Optional isRestore As Boolean = False)
        MyBase.AfterLoad(isRestore)

        'PowerPoint最近使用したファイル（最近使用したドキュメント）--------------------------------------------------
        Call Me._EscRecentFolderList.Escape(
            clsMos.OfficeRecentFolderListKey,
            "OutlineDir",
            Microsoft.Win32.RegistryValueKind.ExpandString)

        ' The key, name and kind are reused from the escape object, so the new value (the user's
        ' My Documents path) is written to exactly the entry that was escaped above.
        Call clsCommon.SetRegValue(_EscRecentFolderList.EscapeKey, _EscRecentFolderList.EscapeName, Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), _EscRecentFolderList.EscapeValueKind)

    End Sub

    Public Overrides Sub AfterClose()

        ' レジストリ復元 → アプリケーション終了
        Me._EscRecentFolderList.Restore()

        Me._EscPowerPointSpellingOptions.Restore()

        MyBase.AfterClose()
    End Sub

    ''' <summary>
    ''' 採点する（結果は MyBase.SetMark が記録する）
    ''' </summary>
    ''' <param name="isTimeOut"></param>
    Public Overrides Sub SetMark(isTimeOut As Boolean)
        MyBase.SetMark(isTimeOut)
    End Sub

    ''' <summary>
    ''' ESC押下（ボタンにフォーカスが移動してしまった場合への対応）
    ''' </summary>
    Public Sub SendEsc()


        ' Any failure here, including a PowerPoint instance that can no longer be reached, is
        ' swallowed, so sending ESC never interrupts the task.
        Try
            'イメージダイアログにフォーカスが移っている場合のダイアログ閉じる動作
            If _PowerPoint.App.HWND <> 0 Then
                ' An HWND of 0 means no window handle is available, so nothing is sent.
                NativeMethods.VALVITIXUtilSendEsc(_PowerPoint.App.HWND)
            End If


        Catch ex As Exception
        End Try


    End Sub


    ''' <summary>
    ''' 外部起動対象アプリケーションのカスタム化定義ファイル（officeUI）のパス取得
    ''' </summary>
    ''' <returns>ファイルパス</returns>
    Public Shared Function GetCustomUiFileName() As String
        ' Builds the path LocalApplicationData\Microsoft\Office\PowerPoint.officeUI. It only
        ' computes the path and does not check that the file exists.
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Microsoft", "Office", "PowerPoint.officeUI")
    End Function

    Protected ReadOnly Property _PowerPoint As clsPowerPointWindow
        Get
            ' Exposes the base _App typed as clsPowerPointWindow, so derived code can reach
            ' PowerPoint-specific members such as App.
            Return Me._App
        End Get
    End Property

    Protected Overrides Sub _Initialise()
        ' The default layout is set before the base _Initialise runs, so it is already in place
        ' during base initialisation.
        Me._Arrange = ArrangeStyle.Cascade

        MyBase._Initialise()
    End Sub

    ''' <summary>
    ''' 文字列を含むかの確認（半角カナは全角にそろえる）
    ''' </summary>
    ''' <param name="baseString">基準文字列</param>
    ''' <param name="innerString">含まれているか確認する文字列</param>
    ''' <returns>含まれている場合、True</returns>
    Public Shared Function IsInnerInputStr(baseString As String, innerString As String) As Boolean
        ' Both strings pass through the same normalisation, so half-width katakana on either side
        ' matches full-width on the other. An empty innerString returns True, because IndexOf of
        ' an empty string is 0.
        Return _NormalizeInputStr(baseString).IndexOf(_NormalizeInputStr(innerString)) >= 0
    End Function

    ''' <summary>
    ''' 文字列の前準備
    ''' </summary>
    ''' <param name="value">対象文字列</param>
    ''' <returns>整形された文字列</returns>
    Private Shared Function _NormalizeInputStr(value As String) As String
        ' Whatever this function changes applies to both sides of the IsInnerInputStr comparison.
        Return _ToWideKana(value)
    End Function

    Protected Sub _ActiveSlide(slideIndex As Integer)
        Try
            Dim objPresentation As PowerPoint.Presentation = _PowerPoint.App.ActivePresentation

            ' Slides are numbered from 1. An index above Count is skipped silently, while 0 or a
            ' negative index passes this check and the resulting COM error is swallowed by the
            ' Catch.
            If objPresentation.Slides.Count >= slideIndex Then
                objPresentation.Slides(slideIndex).Select()
            End If

        Catch ex As Exception
        End Try
    End Sub

    Protected Sub _ActiveSlideMaster(layoutName As String)
        Try
            Dim objPresentation As PowerPoint.Presentation = _PowerPoint.App.ActivePresentation

            ' Matches the layout by exact Name. The first match is selected, and nothing is
            ' selected if no layout matches.
            For Each objCustomLayout As PowerPoint.CustomLayout In objPresentation.SlideMaster.CustomLayouts
                If objCustomLayout.Name = layoutName Then
                    objCustomLayout.Select()
                    Exit For
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' openxmlとしてファイルを圧縮ファイル→フォルダに展開
    ''' </summary>
    ''' <param name="app"></param>
    ''' <returns></returns>
    Public Shared Function WritePowerPointXML(ByRef app As Microsoft.Office.Interop.PowerPoint.Application) As String

        Dim strRet As String = ""

        Dim boolFinal As Boolean = False


        Try

            ''プロパティの最終版の設定
            boolFinal = app.ActivePresentation.Final
            ' The original Final flag is held in boolFinal and written back in the Finally block,
            ' whether extraction succeeds or fails.
            app.ActivePresentation.Final = False


            Dim saveDisplayAlerts = app.DisplayAlerts
            app.DisplayAlerts = PowerPoint.PpAlertLevel.ppAlertsNone

            app.DisplayAlerts = saveDisplayAlerts


            ' The folder sits beside the presentation and is named "__" plus the file name. For
            ' example, C:\Work\Deck.pptx extracts to C:\Work\__Deck.pptx.
            Dim strFolderPath As String = System.IO.Path.Combine(app.ActivePresentation.Path, "__" & app.ActivePresentation.Name)

            Dim strZipPath As String = System.IO.Path.Combine(strFolderPath, "temp.zip")

            My.Computer.FileSystem.CreateDirectory(strFolderPath)

            'zipコピー
            My.Computer.FileSystem.CopyFile(app.ActivePresentation.FullName, strZipPath, True)


            Using zip = ZipFile.Read(strZipPath)
                ' Overwriting lets a repeated extraction into an existing folder succeed instead
                ' of failing on files that are already there.
                zip.ExtractExistingFile = ExtractExistingFileAction.OverwriteSilently
                zip.ExtractAll(strFolderPath)
            End Using

            strRet = strFolderPath


        Catch ex As Exception
            ' The result is the folder path on success and "" on any failure, so callers detect
            ' failure by an empty result.
            strRet = ""
        Finally
            app.ActivePresentation.Final = boolFinal
        End Try

        Return strRet

    End Function

    Public Shared Function DeletePowerPointXML(filePath As String) As Boolean

        Try

            ' An empty path (the failure result of WritePowerPointXML) or a missing folder counts
            ' as success and returns True. A Nothing path throws inside the Try and returns False.
            If filePath.Length > 0 AndAlso System.IO.Directory.Exists(filePath) Then

                MOS365.clsMosBase.DeleteInnerFiles(filePath)
                System.IO.Directory.Delete(filePath, True)

            End If
        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' OpenXMLでドキュメントプロパティの値を取得する
    ''' </summary>
    ''' <param name="oDocProps">・.Propertiesの親オブジェクト</param>
    ''' <param name="propertyName">・プロパティ名</param>
    ''' <returns>・指定されたプロパティの値</returns>
    Public Shared Function GetDocumentPropertyValue(ByVal oDocProps As Object, ByVal propertyName As String) As String

        Dim strRet As String = Nothing
        Try
            ' Late binding through reflection lets any COM property collection that exposes
            ' Item(name) and Value be passed in. A missing property throws and is caught, so the
            ' result is Nothing.
            Dim o1 = oDocProps.GetType().InvokeMember("Item", Reflection.BindingFlags.GetProperty, Nothing, oDocProps, New Object() {propertyName})

            Dim o2 = o1.GetType.InvokeMember("Value", Reflection.BindingFlags.GetProperty, Nothing, o1, New Object() {})

            If o2 Is Nothing Then
                ' Nothing is therefore returned for a missing property, an unset value, or any
                ' failure; callers cannot tell these cases apart.
                Return strRet
            End If

            strRet = o2.ToString()

        Catch ex As Exception
            strRet = Nothing
        End Try

        Return strRet
    End Function

    ' ドキュメントプロパティに影響する不具合への対応
    Public Shared Sub CloseFolderWindow(innerTitle As String)

        Dim target As IntPtr = Nothing
        ' GetWindowText fills this 256-character buffer, and the title check below is a substring
        ' match.
        Dim sTitle As String = Space(256)

        Try

            Do While True
                ' Passing the previous handle as the child-after argument walks through every
                ' top-level Explorer folder window (class CabinetWClass) until IntPtr.Zero ends
                ' the loop.
                target = NativeMethods.FindWindowEx(IntPtr.Zero, target, "CabinetWClass", Nothing)

                If target = IntPtr.Zero Then
                    Exit Do
                End If

                ' A Nothing innerTitle closes every Explorer folder window; otherwise only windows
                ' whose title contains innerTitle are closed. PostMessage does not wait for the
                ' windows to close.
                If IsNothing(innerTitle) Then
                    NativeMethods.PostMessage(target, NativeMethods.WM_CLOSE, 0, 0)
                Else
                    NativeMethods.GetWindowText(target, sTitle, Len(sTitle))

                    If sTitle.IndexOf(innerTitle) >= 0 Then
                        NativeMethods.PostMessage(target, NativeMethods.WM_CLOSE, 0, 0)
                    End If
                End If
            Loop

        Catch ex As Exception

        End Try
    End Sub

    Public Function findSlideNumber(findTitle As String) As Integer

        Try
            Dim slideNumber As Integer = -1

            For idxNumber As Integer = 1 To _PowerPoint.App.ActivePresentation.Slides.Count

                Dim pptSlide = _PowerPoint.App.ActivePresentation.Slides(idxNumber)

                If pptSlide.Shapes.HasTitle = Microsoft.Office.Core.MsoTriState.msoTrue Then

                    ' A slide title matches if it is equal after widening both strings, or equal
                    ' after uppercasing both. So "Summary" matches "SUMMARY", but "summary"
                    ' matches neither form of "ＳＵＭＭＡＲＹ", because neither conversion folds both
                    ' width and case.
                    If StrConv(pptSlide.Shapes.Title.TextFrame.TextRange.Text, VbStrConv.Wide) = StrConv(findTitle, VbStrConv.Wide) OrElse
                       StrConv(pptSlide.Shapes.Title.TextFrame.TextRange.Text, VbStrConv.Uppercase) = StrConv(findTitle, VbStrConv.Uppercase) Then

                        slideNumber = idxNumber
                        Exit For

                    End If

                End If

            Next

            ' Returns the 1-based number of the first matching slide. Slides without a title
            ' placeholder are skipped, and -1 means no match or a COM error.
            Return slideNumber
        Catch ex As Exception
        End Try

        Return -1
    End Function

    Public Function IsRightSlidePosition(findTitle As String, titleList As String()) As Boolean

        ' タイトルが見つからないスライドの場合、-1
        Dim targetIdx As Integer = Array.IndexOf(titleList, findTitle)

        Dim targetslideNo As Integer = findSlideNumber(findTitle)

        ' The first expected title must sit on slide 1 and the last on the final slide. These
        ' checks return directly and skip the neighbour comparisons below.
        If targetIdx = 0 Then

            ' 最初のスライドの場合
            If targetslideNo = 1 Then

                ' 一致した場合は問題なし
                Return True
            Else
                Return False
            End If
        ElseIf targetIdx = titleList.Length - 1 Then

            ' 最後のスライドの場合

            ' 一致した場合は問題なし
            If targetslideNo = _PowerPoint.App.ActivePresentation.Slides.Count Then
                Return True
            Else
                Return False
            End If
        End If

        ' 前にあるべきタイトルと比較（直前から先頭へ）
        For idx As Integer = targetIdx - 1 To 0 Step -1

            Dim slideNumber As Integer = findSlideNumber(titleList(idx))

            If slideNumber > 0 AndAlso targetslideNo < slideNumber Then

                ' 並び順がおかしい
                Return False
            End If

        Next

        ' Each later title that is found must sit after the target. Each findSlideNumber call
        ' rescans all slides, so the cost grows with titles × slides.
        For idx As Integer = targetIdx + 1 To titleList.Length - 1

            Dim slideNumber As Integer = findSlideNumber(titleList(idx))

            If slideNumber > 0 AndAlso targetslideNo > slideNumber Then

                ' 並び順がおかしい

                Return False
            End If

        Next

        Return True
    End Function

    ''' <summary>
    ''' Scans the top-level Relationships element for the Relationship whose Id equals embed.
    ''' Returns its Target, or "" when there is no match.
    ''' </summary>
    Protected Shared Function _GetXmlTargetValue(xmlDoc As XmlDocument, embed As String) As String
        Dim strVal As String = ""

        For Each childNode As System.Xml.XmlNode In xmlDoc.ChildNodes
            If childNode.Name = "Relationships" Then
                For Each relationshipNode As System.Xml.XmlNode In childNode.ChildNodes
                    If relationshipNode.Name = "Relationship" Then
                        Dim idAttribute As XmlAttribute = relationshipNode.Attributes("Id")
                        Dim targetAttribute As XmlAttribute = relationshipNode.Attributes("Target")

                        If Not IsNothing(idAttribute) And idAttribute.Value = embed And Not IsNothing(targetAttribute) Then
                            strVal = targetAttribute.Value
                            Exit For
                        End If
                    End If
                Next
                ' Stops at the first Relationships element that yields a target.
                If strVal.Length > 0 Then
                    Exit For
                End If
            End If
        Next

        Return strVal
    End Function
    ''' <summary>
    ''' The path of the chart part that the named shape's frame on slide targetSlide links to
    ''' through the slide's relationships.
    ''' </summary>
    Protected Shared Function GetChartFile(xmlPath As String, targetSlide As Integer, shapeName As String, manager As XmlNamespaceManager) As String
        Dim slideDoc As New XmlDocument
        Dim relsDoc As New XmlDocument
        ' targetSlide selects both slide{targetSlide}.xml and its matching _rels file.
        slideDoc.LoadXml(My.Computer.FileSystem.ReadAllText(Path.Combine(xmlPath, $"ppt\slides\slide{targetSlide}.xml")))
        relsDoc.LoadXml(My.Computer.FileSystem.ReadAllText(Path.Combine(xmlPath, $"ppt\slides\_rels\slide{targetSlide}.xml.rels")))
        ' The XPath takes the chart r:id from the graphicFrame whose cNvPr name equals shapeName,
        ' so manager must map the p, c and r prefixes. If no frame matches, .Value throws, and
        ' there is no Catch here, so the exception reaches the caller.
        Dim chartId As String = slideDoc.SelectSingleNode("//p:graphicFrame[p:nvGraphicFramePr/p:cNvPr/@name='" & shapeName & "']//c:chart/@r:id", manager).Value
        ' The relationship Target is relative to ppt\slides. For example, "../charts/chart1.xml"
        ' yields ppt\slides\../charts/chart1.xml, which file APIs resolve to
        ' ppt\charts\chart1.xml.
        Return Path.Combine(xmlPath, "ppt\slides", _GetXmlTargetValue(relsDoc, chartId))
    End Function
    Protected Shared Function GetInkFile(xmlPath As String, targetSlide As Integer, targetId As String) As String
        Try
            Dim xmlDoc As New XmlDocument
            xmlDoc.LoadXml(My.Computer.FileSystem.ReadAllText(Path.Combine(xmlPath, $"ppt\slides\slide{targetSlide}.xml")))

            Dim xmlRel As New XmlDocument
            xmlRel.LoadXml(My.Computer.FileSystem.ReadAllText(Path.Combine(xmlPath, $"ppt\slides\_rels\slide{targetSlide}.xml.rels")))

            ' GetElementsByTagName matches by qualified name, so the prefixes must appear in the
            ' file exactly as "mc" and "p". When no element matches, the loop finds nothing and
            ' the method returns String.Empty.
            Dim nodes = xmlDoc.GetElementsByTagName("mc:AlternateContent")

            If nodes Is Nothing Then
                Return String.Empty
            Else


                For Each node As XmlNode In nodes
                    Dim xElement02 As XmlElement = node.Item("mc:Choice")
                    If Not xElement02 Is Nothing Then

                        ' The Requires value is reused as the element prefix below. For example,
                        ' Requires="p14" leads to p14:nvContentPartPr/p14:cNvPr.
                        Dim strRequires As String = xElement02.GetAttribute("Requires")

                        Dim xElement03 As XmlElement = xElement02.Item("p:contentPart")

                        If Not xElement03 Is Nothing Then
                            Dim strTargetEmbed As String = xElement03.GetAttribute("r:id")
                            Dim xElement04 As XmlElement = xElement03.Item($"{strRequires}:nvContentPartPr")
                            If Not xElement04 Is Nothing Then
                                Dim xElement05 As XmlElement = xElement04.Item($"{strRequires}:cNvPr")
                                If Not xElement05 Is Nothing Then
                                    Dim xAttr01 As XmlAttribute = xElement05.Attributes("id")
                                    If Not xAttr01 Is Nothing Then
                                        ' targetId is compared as a string with the cNvPr id; on a
                                        ' match, the content part's r:id is looked up in the
                                        ' slide's rels.
                                        If targetId = xAttr01.Value Then
                                            For Each chdNode As System.Xml.XmlNode In xmlRel.GetElementsByTagName("Relationship")
                                                Dim xAttr02 As XmlAttribute = chdNode.Attributes("Id")
                                                If Not xAttr02 Is Nothing Then

                                                    If xAttr02.Value = strTargetEmbed Then
                                                        Dim xAttr03 As XmlAttribute = chdNode.Attributes("Target")
                                                        If Not xAttr03 Is Nothing Then
                                                            Dim fInfo As New FileInfo(xAttr03.Value)

                                                            ' Only the file name is returned ("../ink/ink1.xml"
                                                            ' gives "ink1.xml"), not a full path as in
                                                            ' GetChartFile. Errors and misses both yield
                                                            ' String.Empty.
                                                            Return fInfo.Name
                                                        End If
                                                    End If
                                                End If
                                            Next
                                        End If
                                    End If
                                End If
                            End If
                        End If

                    End If
                Next

                Return String.Empty
            End If
        Catch ex As Exception
            Return String.Empty
        End Try

    End Function
End Class

''' <summary>
''' Grades the section and slide layout of the active presentation. It requires exactly five
''' sections with fixed names in order and nine slides whose titles match a fixed list. Each slide
''' must also belong to its expected section. The checks run in order, and grading stops early with
''' False once the accumulated result is not right, so later steps never index past a list that is
''' too short. Exceptions are logged and recorded as a failure.
''' </summary>
Public Class Q3_02
    Inherits Q3Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ302")

    'スライドの管理
    'プレゼンテーション内のスライドの構成を変更する 
    Protected Overrides Function Mark() As Boolean
        Dim retResult As New clsResult
        '１．プレゼンテーション『230110A』を開き、スライドを確認する。
        'スライド
        '1. タイトル
        '2. 青島駅 1 LDK 2 階
        '3. 青島駅 2 LDK 1 階
        '4. 東浜崎駅 1 LDK 2 階
        '5. 東浜崎駅 3 DK 4 階
        '6. 河口駅 3 DK 3 階
        '7 .河口駅 1 LDK 1 階
        '8. 家具・家電 サブスクプラン「クラシスタイル」
        '9. 2 か月家賃無料キャンペーン実施中
        'セクション名
        '1．タイトル
        '2．物件情報（青島駅）
        '3．物件情報（東浜崎駅）
        '4．物件情報（河口駅）
        '5．キャンペーン
        logger.Info("QE01")
        Try
            Dim work = _PowerPoint.App.ActivePresentation
            'セクションが5つか確認
            Dim sectionNames As String() = {
                "賃貸物件のご案内",
                "青島駅　1LDK　2階",
                "青島駅　2LDK　1階",
                "東浜崎駅　1LDK　2階",
                "東浜崎駅　3DK　4階",
                "河口駅　3DK　3階",
                "河口駅　1LDK　1階",
                "家具・家電 サブスクプラン" & vbVerticalTab & "「クラシスタイル」",
                "2か月家賃無料キャンペーン実施中"}
            Dim sections As New List(Of String)
            Dim idx As Integer = 0
            ' The count is checked and failed early because sections(0) through sections(4) below
            ' would throw if there were fewer than five sections.
            retResult.AddResult(work.SectionProperties.Count = 5)
            If retResult.IsRight = False Then
                Return False
            End If
            ' SectionProperties is 1-based but the sections list is 0-based, so section 1 is
            ' stored at sections(0).
            For idx = 1 To work.SectionProperties.Count
                sections.Add(work.SectionProperties.Name(idx))
            Next


            'セクションにスライドが適切に設定されているか（名前はセクションタイトルの設定のセクションに記載）
            retResult.AddResult(sections(0) = "タイトル")
            retResult.AddResult(sections(1) = "物件情報（青島駅）")
            retResult.AddResult(sections(2) = "物件情報（東浜崎駅）")
            retResult.AddResult(sections(3) = "物件情報（河口駅）")
            retResult.AddResult(sections(4) = "キャンペーン")

            '■スライド数と、ランダムな数枚のスライドのテキスト、セクション所属確認
            retResult.AddResult(work.Slides.Count = sectionNames.Length)
            For idx = 1 To work.Slides.Count
                ' Slide idx is compared with sectionNames(idx - 1); the eighth expected title
                ' contains a vertical tab between its two lines, so the match must include that
                ' character.
                retResult.AddResult(work.Slides(idx).Shapes.Title.TextFrame.TextRange.Text = sectionNames(idx - 1))
                ' After the title slide, slides map to sections two at a time: slides 2–3 go to
                ' section 2, 4–5 to 3, 6–7 to 4 and 8–9 to 5.
                Select Case idx
                    Case 1
                        retResult.AddResult(work.Slides(idx).sectionIndex = 1)
                    Case 2, 3
                        retResult.AddResult(work.Slides(idx).sectionIndex = 2)
                    Case 4, 5
                        retResult.AddResult(work.Slides(idx).sectionIndex = 3)
                    Case 6, 7
                        retResult.AddResult(work.Slides(idx).sectionIndex = 4)
                    Case 8, 9
                        retResult.AddResult(work.Slides(idx).sectionIndex = 5)
                End Select
                If retResult.IsRight = False Then
                    Return False
                End If
            Next

        Catch ex As Exception
            logger.Warn("QE03")
            retResult.AddResult(False)
        End Try
        logger.Info("QE02")
        Return retResult.IsRight
    End Function

End Class

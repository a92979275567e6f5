''' <summary>
''' Grades the active PowerPoint presentation's built-in document properties: Title and Company must
''' equal the expected strings, and Subject, Author, Manager, Category, KeyWords, Comments and
''' Hyperlink base must all be empty. Each check is added as a boolean to a clsResult, and Mark
''' returns whatever IsRight reports over the collected checks. Any exception while reading the
''' properties is logged and recorded as a False check.
''' </summary>
Public Class Q3_04
    Inherits Q3Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LQ304")

    'プレゼンテーションの管理
    Protected Overrides Function Mark() As Boolean
        Dim retResult As New clsResult
        '1.プレゼンテーション『540130A』を開き、[プレゼンテーションのプロパティ]に説明されている次の条件を満たしているかを確認する。
        'タイトル：賃貸物件のご案内
        '会社：緑山不動産
        '上記以外のフィールドには、値が含まれていないこと。
        logger.Info("QE01")

        Try
            ' The seven empty-field tests are joined with AndAlso into one check, so the first
            ' non-empty property stops the remaining reads and the whole group counts as a single
            ' result.
            Dim work = _PowerPoint.App.ActivePresentation

            'タイトル
            retResult.AddResult(clsPowerPointQuest.GetDocumentPropertyValue(work.BuiltInDocumentProperties, "Title") = "賃貸物件のご案内")
            '会社
            retResult.AddResult(clsPowerPointQuest.GetDocumentPropertyValue(work.BuiltInDocumentProperties, "Company") = "緑山不動産")
            '標準以外の設定なし
            retResult.AddResult(clsPowerPointQuest.GetDocumentPropertyValue(work.BuiltInDocumentProperties, "Subject") = "" _
                              AndAlso clsPowerPointQuest.GetDocumentPropertyValue(work.BuiltInDocumentProperties, "Author") = "" _
                              AndAlso clsPowerPointQuest.GetDocumentPropertyValue(work.BuiltInDocumentProperties, "Manager") = "" _
                              AndAlso clsPowerPointQuest.GetDocumentPropertyValue(work.BuiltInDocumentProperties, "Category") = "" _
                              AndAlso clsPowerPointQuest.GetDocumentPropertyValue(work.BuiltInDocumentProperties, "KeyWords") = "" _
                              AndAlso clsPowerPointQuest.GetDocumentPropertyValue(work.BuiltInDocumentProperties, "Comments") = "" _
                              AndAlso clsPowerPointQuest.GetDocumentPropertyValue(work.BuiltInDocumentProperties, "Hyperlink base") = "" _
                              )

        Catch ex As Exception
            logger.Warn("QE03")
            ' Adds a False beside any checks already recorded before the exception, so a failed
            ' read is never silently skipped.
            retResult.AddResult(False)
        End Try
        logger.Info("QE02")
        Return retResult.IsRight
    End Function

End Class

''' <summary>
''' Supplies the question and answer pairs for a verification prompt based on the pages of a book.
''' getQuestion and getAnswer hold two parallel lists, and entries are matched purely by position.
''' getAuthQuest zips the first 30 entries of each list into [question, answer] pairs and returns
''' them in a random order. getFixedAuthQuest returns one separate pair in the same two-element
''' layout. The answer strings are opaque stored values, returned exactly as written.
''' </summary>
Public Class clsAuthQuestion

    ''' <summary>
    ''' The order of these prompts must match getAnswer entry for entry, because getAuthQuest pairs
    ''' them only by index. Inserting or removing one prompt without the matching answer shifts
    ''' every later pairing.
    ''' </summary>
    Private Function getQuestion() As List(Of String)
        Dim lstQuestion As New List(Of String) From {
        "18ページの1つ目のPointのタイトルの先頭4文字を入力してください。カタカナは全角で入力します。",
        "18ページの2つ目のPointのタイトルの先頭5文字を入力してください。カタカナは全角で入力します。",
        "26ページのその他の方法のタイトル（2文字）を入力してください。",
        "27ページのPointのタイトルの先頭4文字を入力してください。カタカナは全角で入力します。",
        "28ページの解説のタイトルの先頭4文字を入力してください。",
        "42ページのその他の方法のタイトル（2文字）を入力してください。カタカナは全角で入力します。",
        "66ページの解説のタイトルの先頭3文字を入力してください。",
        "81ページの解説のタイトルの先頭3文字を入力してください。",
        "90ページの2つ目のPointのタイトルの先頭2文字を入力してください。",
        "92ページのPointのタイトルの先頭4文字を入力してください。カタカナは全角で入力します。",
        "94ページの2つ目のPointのタイトル（3文字）を入力してください。カタカナは全角で入力します。",
        "95ページのPointのタイトルの先頭3文字を入力してください。カタカナは全角で入力します。",
        "96ページの1つ目のPointのタイトルの先頭5文字を入力してください。カタカナは全角で入力します。",
        "111ページのその他の方法のタイトルの先頭1文字を入力してください。英字は半角で入力します。",
        "116ページのPointのタイトルの先頭3文字を入力してください。",
        "131ページのPointのタイトルの先頭2文字を入力してください。",
        "134ページのPointのタイトルの先頭3文字を入力してください。",
        "137ページのPointのタイトルの先頭4文字を入力してください。",
        "138ページの2つ目のPointのタイトルの先頭4文字を入力してください。",
        "147ページのPointのタイトルの先頭1文字を入力してください。",
        "157ページのPointのタイトルの先頭4文字を入力してください。カタカナは全角で入力します。",
        "161ページのPointのタイトルの先頭4文字を入力してください。カタカナは全角で入力します。",
        "180ページのその他の方法のタイトルの先頭3文字を入力してください。カタカナは全角で入力します。",
        "188ページのPointのタイトルの先頭3文字を入力してください。カタカナは全角で入力します。",
        "198ページのその他の方法のタイトルの先頭1文字を入力してください。英字は半角で入力します。",
        "206ページのPointのタイトルの先頭1文字を入力してください。英字は半角で入力します。",
        "214ページの1つ目のPointのタイトルの先頭1文字を入力してください。",
        "216ページの1つ目のPointのタイトルの先頭2文字を入力してください。英数字は半角で入力します。",
        "221ページのPointのタイトルの先頭3文字を入力してください。カタカナは全角で入力します。",
        "251ページのPointのタイトルの先頭3文字を入力してください。カタカナは全角で入力します。"
    }
        Return lstQuestion
    End Function

    ''' <summary>
    ''' These are opaque values matched to getQuestion by position. Some of them repeat (the 11th,
    ''' 12th and 29th are identical), so different questions may share the same stored answer.
    ''' </summary>
    Private Function getAnswer() As List(Of String)
        Dim lstAnswer As New List(Of String) From {
        "vQSk0D5gZth0HGAg7MenbA==",
        "ucsipBIRdWmqDpwbclQs1w==",
        "yL8D4DWfWjecsmI1LtrapQ==",
        "BfnpmoAjmVoH3VgAoYHCSw==",
        "E6VRsVSIeVAHQkaXzZmV9A==",
        "UK5i6aAcNYSYNG327UIH8w==",
        "xvs4r6qJP0hRCtWXar4d5A==",
        "hQ+zl1T4QwTBertct4hPQg==",
        "tXyqa+CbZZHMqC19Y5zY+Q==",
        "nZE6DyPDUfeHEQlltXbL8Q==",
        "XRbuWZfaGOvDjzyfhr4JHA==",
        "XRbuWZfaGOvDjzyfhr4JHA==",
        "QwMBv8/1acDnzsO/AkW/cg==",
        "7zO044YBEFfmww2F4EMCvw==",
        "b/ZYUbAPBME8/svbHbxAZg==",
        "+Q7NScKbq/zwFOd2XqqivA==",
        "WNAxxwXsyfNrzCa86f+Lxg==",
        "SAJsM9GZpN9NO6eV62txdg==",
        "xD+iesfU5H8LghXgfbhAaQ==",
        "N9YtlC8fh9WwDBqqy2bqpw==",
        "yRsaVir/cLwW00O9d38krg==",
        "Z06lorLHoIEhWMkYuiFGbw==",
        "mavqEB5/9iaTjxqxoD+QLQ==",
        "apfmlgxnaft6Sp9YC4jzcg==",
        "Z1K0MYsAxEOXXroNqSg+VA==",
        "3jaFMjLb4AMP8RMW73wI6Q==",
        "a+5ZgLaJ9jIP5JHwK+cJmg==",
        "9HjOrnwTeWpOU9JZUIvZ/g==",
        "XRbuWZfaGOvDjzyfhr4JHA==",
        "IE8mdU1jLwYLd63GYL7mxQ=="
    }
        Return lstAnswer
    End Function
    ''' <summary>
    ''' Returns an array of two-element lists, with the question at index 0 and the answer at index
    ''' 1.
    ''' </summary>
    Public Function getAuthQuest() As List(Of String)()
        Dim lstRet As New List(Of List(Of String))
        Dim lstQuest = getQuestion()
        Dim lstAns = getAnswer()

        ' The bound 29 is fixed. Both lists must hold at least 30 items, or the indexing throws
        ' ArgumentOutOfRangeException, and any items past the 30th are ignored.
        For intCnt = 0 To 29
            lstRet.Add(New List(Of String) From {
                lstQuest(intCnt),
                lstAns(intCnt)
            })
        Next
        ' Ordering by a fresh Guid for each element shuffles the pairs, so the order changes from
        ' call to call.
        Return lstRet.OrderBy(Function(i) System.Guid.NewGuid()).ToArray
    End Function

    ''' <summary>
    ''' Uses the same [question, answer] layout as one entry from getAuthQuest, but this pair is
    ''' never part of the shuffled set.
    ''' </summary>
    Public Function getFixedAuthQuest() As List(Of String)
        Return New List(Of String) From {
            "奥付（最後のページ）の左下に記載されている8桁のコードを、半角で入力してください。",
            "isIBZWaEwEqZsui4pPs3cg=="
        }
    End Function
End Class

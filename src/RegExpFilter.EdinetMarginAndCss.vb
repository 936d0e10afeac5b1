' Each public method rewrites one HTML file in place. It reads the text through ReadTextFromHtml,
' edits it with regular expressions on the shared VBScript RegExp object RE, and writes it back
' through WriteTextToHtml. RE keeps its Pattern, Global and IgnoreCase settings between calls, so
' every method sets them before use. A failed write is retried while the user picks Retry, and
' Cancel throws an IOException. The edits drop embedded or interactive elements and unwrap forms
' and external links, insert body margins into the first style block, and prune or rename CSS
' class rules in the head.
Imports System.IO
Imports VBScript_RegExp_55

Partial Friend Class RegExpFilter

    '///////////////////////////////////////////////////////////////////////////
    '  名前: EdinetOptions
    '  機能: Edione用オプション
    '    　  Style,Form,Aタグの中身を消す。(不可視な装飾等を除去)
    '  引数: FilePath  編集するHTMLファイルのパス
    '        Tags 	Style,Formタグの中身を消すか
    '		  Links	Aタグの中身を消すか
    '  戻値: 正常終了の場合は1、エラーの場合は0を戻す。
    '///////////////////////////////////////////////////////////////////////////
    Public Function EdinetOptions(ByVal FilePath As String, ByVal Tags As Boolean, _
                                                            ByVal Links As Boolean)
        Dim ret As Integer

        'HTMLファイル読込み
        Dim html As String = ReadTextFromHtml(FilePath)
        ' A String compared with Nothing is treated as empty, so an empty file also ends here
        ' without writing; with no As clause the function then returns Nothing.
        If html = Nothing Then Exit Function

        RE.IgnoreCase = True
        RE.Global = True
        If Tags = True Then
            'applet,frameset,script,frame,input,object,iframe,textarea,embed,pre,select 消去
            RE.Pattern = "<(applet|frameset|script|frame|input|object|iframe|textarea|embed|pre|select)[^>]*>(.*?</\1>)?\s*"
            ' In VBScript patterns "." does not match a line break, so an element whose closing
            ' tag sits on a later line loses only its opening tag. \1 ties the closing tag to the
            ' same element name.
            html = RE.Replace(html, "")
            'formの内部は残す
            RE.Pattern = "<form\s*[^>]*>(.*?)</form\s*>\s*"
            ' Only the form tags go, e.g. "<form action=x>Go</form> " becomes "Go".
            html = RE.Replace(html, "$1")
        End If
        If Links = True Then 'aの内部を消去
            RE.Pattern = "<a\s[^>]*http://[^>]*>(.*?)</a>\s*"
            html = RE.Replace(html, "$1")
        End If

        'HTMLファイル書込み
        Do
            ' The loop ends only on a write result of 1 or an exception, so reaching Return 1
            ' means the file was written.
            ret = WriteTextToHtml(FilePath, html)
            If ret = 1 Then
                Exit Do
            Else
                If MessageBox.Show(IOERROR_MESSAGE, ERROR_TITLE, MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) _
                                                                                = Windows.Forms.DialogResult.Cancel Then
                    Throw New System.IO.IOException()
                End If
            End If
        Loop
        Return 1
    End Function

    '///////////////////////////////////////////////////////////////////////////
    '  名前: InsertBodyMargin
    '  機能: Style要素の先頭にBody要素のマージン指定を挿入する
    '  引数: FilePath 編集するHTMLファイルのパス
    '        MLeft マージン左
    '        MRight マージン右
    '        MTop マージン上
    '        MBottom マージン下
    '  戻値: 正常終了の場合は1、エラーの場合は0を戻す。
    '///////////////////////////////////////////////////////////////////////////
    Public Function InsertBodyMargin(ByVal FilePath As String, ByVal MLeft As Integer, ByVal MRight As Integer, _
                                     ByVal MTop As Integer, ByVal MBottom As Integer) As Integer
        Dim ret As Integer

        Dim html As String = ReadTextFromHtml(FilePath) 'HTMLファイル読込み
        'Body要素に指定するマージンのスタイル定義(今回はbody要素はすべての子要素を持つため設定する)
        Dim Margin As String = "body {" & _
                               "margin-left: " & MLeft.ToString() & ";" & _
                               "margin-right: " & MRight.ToString() & ";" & _
                               "margin-top: " & MTop.ToString & ";" & _
                               "margin-bottom: " & MBottom.ToString & ";" & _
                               "}"

        'Style要素の開始直後に挿入
        RE.Pattern = "(<style>\s*<!--)"
        RE.IgnoreCase = True
        RE.Global = False

        ' Return False in this Integer function yields 0, and the file is not written.
        Try
            ' With MLeft 10 and the rest 0, the text "<!--" gains a tab, then "body {margin-left:
            ' 10;margin-right: 0;margin-top: 0;margin-bottom: 0;}", then another tab; the values
            ' carry no unit. Global is False, so only the first style block changes. Without a
            ' match the text is written back unchanged.
            html = RE.Replace(html, "$1" & vbTab & Margin & vbTab)
        Catch ex As Exception
            'エラーなら処理中断
            Return False
        End Try

        'HTMLファイル書込み
        Do
            ret = WriteTextToHtml(FilePath, html)
            If ret = 1 Then
                Exit Do
            Else
                If MessageBox.Show(IOERROR_MESSAGE, ERROR_TITLE, MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) _
                                                                                = Windows.Forms.DialogResult.Cancel Then
                    Throw New System.IO.IOException()
                End If
            End If
        Loop
        Return 1
    End Function

    '///////////////////////////////////////////////////////////////////////////
    '  名前: CssFilter
    '  機能: クラス分けによる虚偽装飾を検知して消去する。(スタイルタグの内です)
    '  引数: FilePath 編集するHTMLファイルのパス
    '  戻値： 0 書きこめなかった場合
    '         1 書けた場合
    '///////////////////////////////////////////////////////////////////////////
    Public Function CssFilter(ByVal FilePath As String) As Integer
        Dim ret As Integer
        Dim pre_char_a, pre_char_b As String
        Dim Matches As MatchCollection
        Dim i, class_max As Integer
        Dim class_str As String
        Dim match_class() As String
        Dim link_char As String

        Dim html As String = ReadTextFromHtml(FilePath) 'HTMLファイル読込み
        ' A missing or empty file returns the Integer default 0 without writing.
        If html = Nothing Then Exit Function
        RE.Global = True : RE.IgnoreCase = True

        Try

            '<HEAD> ～ </HEAD> を分離する
            RE.Global = False
            RE.Pattern = "<html[^<>]*>.*?</head>"
            Matches = RE.Execute(html)
            ' With no <html ...>...</head> block, the file is left unwritten and 1 is still
            ' returned. Text before it, such as a doctype, stays in front of the head part.
            If Matches.Count = 0 Then Return 1
            ' pre_char_a runs through the end of the first "</head>" and pre_char_b holds
            ' everything after it; later passes test usage in pre_char_b and edit rules in
            ' pre_char_a.
            pre_char_a = html.Substring(0, Matches.Item(0).FirstIndex + Matches.Item(0).Value.Length)
            pre_char_b = html.Substring(pre_char_a.Length)   ' <HEAD> ～ </HEAD> 以降

            '<HEAD>内 a:link と a:visited の虚偽装飾を消す
            RE.Global = True : RE.Pattern = "a:link([^\{]*)(\{[^\}]*\})"
            ' Every a:link rule is removed, but only the first match's text is kept in link_char.
            ' It is set aside so the unused-rule passes below cannot drop it, and it is put back
            ' near the end.
            If RE.Test(pre_char_a) = True Then
                Matches = RE.Execute(pre_char_a)
                link_char = Matches.Item(0).Value  ' <HEAD>内のa:link定義部分
                pre_char_a = RE.Replace(pre_char_a, "") ' a:linkの定義部分削除
            End If
            RE.Pattern = "a:visited([^\{]*)(\{[^\}]*\})" ' a:visited の虚偽装飾を消す
            If RE.Test(pre_char_a) = True Then
                Matches = RE.Execute(pre_char_a)
                link_char = link_char & Matches.Item(0).Value ' <HEAD>内のa:visited定義部分
                pre_char_a = RE.Replace(pre_char_a, "") ' a:visited の定義部分削除
            End If

            '<HEAD>内 class*** の虚偽装飾を消す
            RE.Global = True
            RE.Pattern = "[a-z]+\.([-_0-9a-z]+)\s*(,\s*[a-z]+\.\1\s*)*\{[^\}]*\}"
            Matches = RE.Execute(pre_char_a) ' html内のcrass class=*** を捜す
            class_max = Matches.Count
            ' ReDim(n) makes n+1 slots; with no matches, one slot stays empty and the loops do not
            ' run.
            ReDim match_class(class_max)
            For i = 0 To class_max - 1
                match_class(i) = Matches.Item(i).SubMatches(0) '*** をmatch_class()に格納
            Next i

            RE.Global = False
            For i = 0 To class_max - 1
                RE.Pattern = "class=" + match_class(i) '使用されているか
                ' The class name goes into the pattern raw, and the test is case-insensitive. Rule
                ' "nav" is kept if the body has "class=navbar", since that text starts with
                ' "class=nav".
                If RE.Test(pre_char_b) = False Then

                    '<HEAD>内の該当クラス定義を削除
                    RE.Pattern = "[a-z]+\.(" + match_class(i) + ")\s*(,\s*[a-z]+\.\1\s*)*\{[^\}]*\}\s*"
                    ' Global is False, so only the first matching rule for this name is removed on
                    ' each pass.
                    pre_char_a = RE.Replace(pre_char_a, "")

                End If
            Next i

            'href-hoge が定義されていても使用していない場合は定義削除
            RE.Global = True
            ' Takes the word right before "{", e.g. "hover" from "a:hover {...}", and drops the
            ' whole rule, selector included, when that word appears nowhere in the body part.
            RE.Pattern = "([0-9a-z]+)\s*\{[^\}]*\}"
            Matches = RE.Execute(pre_char_a) ' <HEAD>内をhref-hoge {の書式で捜す
            class_max = Matches.Count
            ReDim match_class(class_max)
            For i = 0 To class_max - 1
                match_class(i) = Matches.Item(i).SubMatches(0)
            Next i

            RE.Global = False
            For i = 0 To class_max - 1
                RE.Pattern = match_class(i)
                ' This searches all of the body text, not just attributes, so "p.note {...}"
                ' survives if the word "note" appears anywhere after the head.
                If RE.Test(pre_char_b) = False Then

                    '<HEAD>内の該当クラス定義を削除
                    RE.Pattern = "([0-9a-z][-_.:#0-9a-z]*)?" + match_class(i) + "\s*\{[^\}]*\}\s*"
                    ' The optional prefix takes in the selector before the word, e.g. "p." before
                    ' "note", so the whole rule is removed.
                    pre_char_a = RE.Replace(pre_char_a, "")

                End If
            Next i

            RE.Global = True
            RE.Pattern = "[a-z]+\.([-_0-9a-z]+)\s*(,\s*[a-z]+\.\1\s*)*\{[^\}]*\}"
            Matches = RE.Execute(pre_char_a)
            class_max = Matches.Count
            ReDim match_class(class_max)
            For i = 0 To class_max - 1
                match_class(i) = Matches.Item(i).SubMatches(0)
            Next i

            For i = 0 To class_max - 1
                If InStr(match_class(i), "-", CompareMethod.Text) > 0 Then
                    ' For example, "big-red" becomes "bigrecsred" in both ".big-red" selectors and
                    ' class=big-red attributes. This pass runs first because the digit pattern
                    ' below does not allow "-".
                    class_str = Replace(match_class(i), "-", "recs")

                    RE.Pattern = "(\.)" + match_class(i)
                    pre_char_a = RE.Replace(pre_char_a, "$1" + class_str)

                    RE.Pattern = "(<[a-z]+\s[^>]*\s*class=)" + match_class(i) + "([^>]*>)"
                    pre_char_b = RE.Replace(pre_char_b, "$1" + class_str + "$2")
                End If
            Next i

            RE.Global = True
            RE.Pattern = "[a-z]+\.([0-9][_0-9a-z]*)\s*(,\s*[a-z]+\.\1\s*)*\{[^\}]*\}"
            Matches = RE.Execute(pre_char_a)
            class_max = Matches.Count
            ReDim match_class(class_max)
            For i = 0 To class_max - 1
                match_class(i) = Matches.Item(i).SubMatches(0)
            Next i


            For i = 0 To class_max - 1
                ' For example, "1col" becomes "ys1col"; in CSS an unescaped class selector may not
                ' begin with a digit.
                class_str = "ys" & match_class(i)
                RE.Pattern = "(\.)" + match_class(i)
                pre_char_a = RE.Replace(pre_char_a, "$1" + class_str)

                RE.Pattern = "(<[a-z]+\s[^>]*\s*class=)" + match_class(i) + "([^>]*>)"
                pre_char_b = RE.Replace(pre_char_b, "$1" + class_str + "$2")
            Next i

            '削除したa:link,a:visitedの定義が有れば復元
            If link_char <> Nothing Then
                ' Global is still True from the digit pass, so the saved rules go before every
                ' "--></style>". If that text is absent, they are not restored.
                RE.Pattern = "(--></style>)"
                pre_char_a = RE.Replace(pre_char_a, link_char + "$1")
            End If

            html = pre_char_a + pre_char_b '<HEAD> ～ </HEAD> と 残りを合体

        Catch ex As Exception
            ' Any exception yields 0 and leaves the file unwritten.
            Return False
        End Try

        'HTMLファイル書込み
        Do
            ' This is the same retry loop as the other methods; Cancel throws instead of returning
            ' 0.
            ret = WriteTextToHtml(FilePath, html)
            If ret = 1 Then
                Exit Do
            Else
                If MessageBox.Show(IOERROR_MESSAGE, ERROR_TITLE, MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) _
                                                                                = Windows.Forms.DialogResult.Cancel Then
                    Throw New System.IO.IOException()
                End If
            End If
        Loop
        Return 1

    End Function

End Class

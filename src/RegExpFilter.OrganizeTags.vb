' Rewrites an HTML file's text in place through an ordered series of regular-expression
' substitutions on one shared RE object, then writes the result back. Each step works on the
' output of the step before, and several steps only match inside tags by looking ahead for a
' closing ">". Because Global is switched between steps, the order of pattern assignments and flag
' changes matters.
Option Strict Off
Option Explicit On

Partial Friend Class RegExpFilter

    ''' <summary>
    ''' Returns 1 after a successful write and 0 if any substitution throws. If the file text is
    ''' empty, no branch runs and the Integer default 0 comes back. IsWebSpacing = True skips every
    ''' letter-spacing step.
    ''' </summary>
    Public Function OrganizeTags(ByVal FilePath As String, ByVal IsWebSpacing As Boolean) As Integer
        Dim Html As String
        Dim WriteResult As Integer
        Dim MatchRE As VBScript_RegExp_55.MatchCollection
        Dim I As Integer
        Dim LetterSpacing As Single

        Html = ReadTextFromHtml(FilePath)
        If Html <> "" Then
            ' RE is a class-level object, so its flags are set here rather than relying on
            ' whatever an earlier call left behind.
            RE.Global = True
            RE.IgnoreCase = True

            Try
                If IsWebSpacing = False Then
                    RE.Pattern = "(letter-spacing:\s*)([\.0-9]+)(?=[^<>]*>)"
                    MatchRE = RE.Execute(Html)
                    ' Each match is put back at its own place, from the last to the first so that
                    ' earlier places stay valid, so each is doubled once; e.g.
                    ' "letter-spacing: 1.5" becomes "letter-spacing: 3". Global is off for the
                    ' rule below.
                    RE.Global = False
                    For I = MatchRE.Count To 1 Step -1
                        ' With Option Strict Off, the captured text such as "1.5" converts
                        ' implicitly to Single.
                        LetterSpacing = MatchRE.Item(I - 1).SubMatches(1)
                        ' FirstIndex is zero-based, hence the +1; the captured prefix keeps any
                        ' whitespace that followed the colon.
                        Html = ReplaceText(Html, MatchRE.Item(I - 1).SubMatches(0) & LetterSpacing * 2, _
                                           MatchRE.Item(I - 1).FirstIndex + 1, Len(MatchRE.Item(I - 1).Value))
                    Next
                    ' Global is still False here, so only the first "p, li, div {" rule is
                    ' examined, and Replace edits only that first occurrence.
                    RE.Pattern = "(p,\s+li,\s+div\s+\{[^\{\}<>]*)"
                    MatchRE = RE.Execute(Html)
                    If MatchRE.Count > 0 Then
                        RE.Pattern = "letter-spacing"
                        If Not RE.Test(MatchRE.Item(0).Value) Then
                            RE.Pattern = "(p,\s+li,\s+div\s+\{[^\{\}<>]*)"
                            Html = RE.Replace(Html, "$1;letter-spacing:0;")
                        End If
                    End If
                    'ｈｔｍｌ遍集デラックス 3.00a文字重ね対応
                    RE.Global = True
                    ' Moves span tags that sit right after letter-spaced text past the next
                    ' character. For example, "letter-spacing:3'>ab</span>c" becomes
                    ' "letter-spacing:3'>abc</span>".
                    RE.Pattern = "(letter-spacing:[^<>]*>[^<>]+)(</?span[^<>]*>)+([^<&])"
                    If RE.Test(Html) Then
                        Html = RE.Replace(Html, "$1$3$2")
                    End If
                End If

                '文字幅調整を削除
                RE.Global = True
                ' The lookahead limits removal to text inside a tag, for example "text-fit: 12pt"
                ' in a style attribute.
                RE.Pattern = "text-fit:\s*[\.0-9]+\s*pt(?=[^<>]*>)"
                If RE.Test(Html) Then
                    Html = RE.Replace(Html, "")
                End If

                '空白の要素を削除
                RE.Pattern = "<(u|s|b|i)>(\s*)</\1>"
                If RE.Test(Html) Then
                    Html = RE.Replace(Html, "$2")
                End If

                'ワードのコードを軽々htmlで表示できるように書き換える(styleが複数でない場合)
                RE.Pattern = "(<[^<>]*style='[^<>']*)('[^<>]*)style='([^<>']*)'([^<>]*>)"
                If RE.Test(Html) Then
                    Html = RE.Replace(Html, "$1;$3$2$4")
                End If

                RE.Pattern = "(<[a-z][^<>]*>)"
                Html = RE.Replace(Html, vbCrLf & "$1")
                RE.Pattern = "(\{[^\{]*\})"
                Html = RE.Replace(Html, "$1" & vbCrLf)

                'タブ書式の処理
                RE.Pattern = "([^" & vbTab & "])(" & vbTab & ")"
                Html = RE.Replace(Html, "$1" & vbCrLf & "$2")
                ' Inside a tag, a run such as "; ;" collapses to a single ";".
                RE.Pattern = "(;)[\s;]+(?=[^<>]*>)"
                If RE.Test(Html) Then
                    Html = RE.Replace(Html, "$1")
                End If
                '最後の要素に';'を含むお馬鹿なソースがあったので
                RE.Pattern = "(style='[\s;]*')([^>]*>)"
                If RE.Test(Html) Then
                    Html = RE.Replace(Html, "$2")
                End If


                'WORD2000用にソースを書き換える
                RE.Pattern = "\s+(>)"
                If RE.Test(Html) Then
                    Html = RE.Replace(Html, "$1")
                End If

                '連続する空白をスペース一つに置換
                RE.Pattern = "(\s)\s+(?=[^<>]*>)"
                If RE.Test(Html) Then
                    Html = RE.Replace(Html, "$1")
                End If

                'fontタグ内の"<"で文字列がぶつ切りになってしまうのを修正
                RE.Pattern = "(<[^<>]*)(<)"
                If RE.Test(Html) Then
                    Html = RE.Replace(Html, "$1>$2")
                End If
                'fontタグ内の"★"で文字列がぶつ切りになってしまうのを修正
                RE.Pattern = "(<[^<>]*)★(?=[^<>]*>)"
                If RE.Test(Html) Then
                    Html = RE.Replace(Html, "$1")
                End If

                '終了タグが連続している時は改行しない
                '終了タグ直前のspace, fontタグの終了タグは無視
                RE.Pattern = vbCrLf & "(<(span|u|s|i|b|sup|sub|a)[^<>]*>)"
                If RE.Test(Html) Then
                    Html = RE.Replace(Html, "$1")
                End If

                '全角空白の直後に終了タグが来た場合は自動的にスペースを入れる
                '全角空白が二つありblink-space対応タグが追加されるまでの暫定的な方法
                RE.Pattern = "　(?=(</span>\s*)*</u>)"
                If RE.Test(Html) Then
                    Html = RE.Replace(Html, "&nbsp;&nbsp;")
                End If

                RE.Pattern = ">\s+" & vbCrLf
                Html = RE.Replace(Html, ">" & vbCrLf)

                '終了タグが連続している時は改行しない(word向けのコードを見やすくする)
                'Word2002の対応
                RE.Pattern = "(</[a-z]+>)\s+(?=</[a-z]+>)"
                Html = RE.Replace(Html, "$1")

            Catch ex As Exception
                Return 0
            End Try


            Do
                ' A result of 1 counts as success. Otherwise the user can retry, and choosing
                ' Cancel raises an IOException to the caller.
                WriteResult = WriteTextToHtml(FilePath, Html)
                If WriteResult = 1 Then Exit Do
                If MessageBox.Show(IOERROR_MESSAGE, ERROR_TITLE, MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = DialogResult.Cancel Then
                    Throw New System.IO.IOException
                End If
            Loop

            Return 1
        End If
    End Function

End Class

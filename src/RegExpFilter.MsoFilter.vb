' Turns an HTML file exported from Word or Excel into plainer HTML and writes it back to the same
' path, using a long, ordered chain of substitutions on the one shared RegExp object Me.RE. The
' text is joined onto one line, style attributes are requoted, and Office XML blocks, style rules,
' conditional comments, mso properties and prefixed tags are removed. AllowVML decides whether v:
' prefixed VML markup and its conditional blocks are kept or replaced by their fallback content.
' Later patterns rely on earlier ones, for example on single-quoted style values, so the order of
' steps matters.
Option Strict Off
Option Explicit On 
Imports Microsoft.VisualBasic
Partial Friend Class RegExpFilter

    ''' <summary>
    ''' Returns 1 after the file is written. If the text read is empty it exits early, returns the
    ''' default 0 and leaves the file as it is.
    ''' </summary>
    Function MsoFilter(ByVal FilePath As String, ByVal AllowVML As Boolean) As Long
        Dim lo_Match As VBScript_RegExp_55.Match
        Dim li_Rtn As Integer

        Dim ls_Input As String = ReadTextFromHtml(FilePath)
        If ls_Input = "" Then Exit Function

        Dim lo_Mats1 As VBScript_RegExp_55.MatchCollection
        Dim lo_Mats2 As VBScript_RegExp_55.MatchCollection
        Dim ld_Top1 As Double, ld_Right1 As Double, ld_Bottom1 As Double, ld_Left1 As Double
        Dim ls_NewPage As String
        Dim ls_NewPadding As String

        ' IgnoreCase and Global stay set on the shared RE across every pattern. Global is switched
        ' off only for the @page loop and switched back on after it.
        With Me.RE
            .IgnoreCase = True
            .Global = True
            ' Joining the lines lets '.' in patterns such as <xml>.*?</xml> span what were CRLF
            ' line breaks. Lone LF characters are left as they are.
            ls_Input = ls_Input.Replace(vbCrLf, " ")
            'Word2007转换
            .Pattern = "(style=)("")(([^<>:;'""]*:[^>;]*;)*[^<>:;'""]*:[^>]*)("")(\s|>)"
            ' Example: style="margin:0pt;color:red" becomes style='margin:0pt;color:red'. Many
            ' later property patterns stop at a single quote, so this must run first.
            ls_Input = .Replace(ls_Input, "$1'$3'$6")

            .Pattern = "<html[^>]*>"

            If AllowVML = False Then
                ls_Input = .Replace(ls_Input, "<html>")
            Else
                ' The v namespace declaration survives the later removal of prefixed attributes
                ' because those patterns skip the letter v.
                ls_Input = .Replace(ls_Input, "<html xmlns:v=""urn:schemas-microsoft-com:vml"">")
            End If


            .Pattern = "<xml>.*?</xml>"
            ls_Input = .Replace(ls_Input, "")

            If AllowVML = False Then
                ' The class [v|o|w] matches a single v, o, w or '|' character, so rules like v\:*
                ' {behavior:...} are dropped. In VML mode only the o and w rules go.
                .Pattern = "[v|o|w]\\:\* \{[^\{\}]*\}"
                ls_Input = .Replace(ls_Input, "")
                .Pattern = "\.shape \{behavior:url\(#default#VML\);\}"
                ls_Input = .Replace(ls_Input, "")
            Else
                .Pattern = "[o|w]\\:\* \{[^\{\}]*\}"
                ls_Input = .Replace(ls_Input, "")
            End If


            .Pattern = "@font-face\s*\{[^<>\{\}]*\}\s*"
            ' Running Test before Replace only skips needless work. Replace alone would give the
            ' same text.
            If .Test(ls_Input) Then ls_Input = .Replace(ls_Input, "")

            .Pattern = "@list[^<>\{\}]*\{[^<>\{\}]*\}\s*"
            If .Test(ls_Input) Then ls_Input = .Replace(ls_Input, "")

            .Pattern = "@page\s*\{[^<>\{\}]*\}\s*"
            If .Test(ls_Input) Then ls_Input = .Replace(ls_Input, "")

            ' Named sections such as "@page Section1 {...}" are collected before Global is turned
            ' off, so that every section is visited.
            .Pattern = "@page\s[0-9a-z]+\s*\{[^<>\{\}]*\}"
            Dim lo_Pages As VBScript_RegExp_55.MatchCollection
            lo_Pages = .Execute(ls_Input)
            ' With Global off, each Replace in the loop changes only the first match. That means
            ' only the first padding inside a rule is rewritten, and only the first copy of that
            ' rule in the document.
            .Global = False
            For Each lo_Match In lo_Pages
                .Pattern = "border"
                If .Test(lo_Match.Value) Then
                    .Pattern = "mso-page-border-offset-from:\s*text"
                    If .Test(lo_Match.Value) = False Then
                        Try
                            .Pattern = "margin:\s*([\.0-9]+)pt ([\.0-9]+)pt ([\.0-9]+)pt ([\.0-9]+)pt"
                            lo_Mats1 = .Execute(lo_Match.Value)
                            .Pattern = "padding:\s*([\.0-9]+)pt ([\.0-9]+)pt ([\.0-9]+)pt ([\.0-9]+)pt"
                            lo_Mats2 = .Execute(lo_Match.Value)
                            ' Each side becomes margin minus padding. Example: margin 72pt 90pt
                            ' 72pt 90pt with padding 24pt 4pt 1pt 4pt gives padding 48pt 86pt 71pt
                            ' 86pt. If either declaration is absent, indexing item 0 throws, and
                            ' Catch leaves the rule unchanged.
                            ld_Top1 = Val(lo_Mats1(0).SubMatches(0)) - Val(lo_Mats2(0).SubMatches(0))
                            ld_Right1 = Val(lo_Mats1(0).SubMatches(1)) - Val(lo_Mats2(0).SubMatches(1))
                            ld_Bottom1 = Val(lo_Mats1(0).SubMatches(2)) - Val(lo_Mats2(0).SubMatches(2))
                            ld_Left1 = Val(lo_Mats1(0).SubMatches(3)) - Val(lo_Mats2(0).SubMatches(3))

                            ls_NewPadding = "padding:" + ld_Top1.ToString + "pt " + ld_Right1.ToString + "pt " + _
                                                        ld_Bottom1.ToString + "pt " + ld_Left1.ToString + "pt"
                            ' RE still holds the padding pattern here, so this swaps the rule's
                            ' padding declaration for the computed one.
                            ls_NewPage = Me.RE.Replace(lo_Match.Value, ls_NewPadding)
                            ' The rule text is escaped so that its braces, dots and other
                            ' characters match literally.
                            .Pattern = System.Text.RegularExpressions.Regex.Escape(lo_Match.Value)
                            ls_Input = .Replace(ls_Input, ls_NewPage)

                        Catch
                        End Try
                    End If
                End If
            Next

            .Global = True
            .Pattern = "/\*.*?\*/"
            ls_Input = .Replace(ls_Input, "")
            '显示Word分页标记隐藏域'2009/6/19[if supportFields]
            .Pattern = "<[^<>\[]*\[if supportFields\]>[^\[]*mso-element:field-(begin|end)[^>\[]*>[^\[]*<[^>\[]*\[endif\][^>\[]*>"
            ' Removes the hidden field begin and end markers that Word wraps in [if supportFields]
            ' spans.
            If .Test(ls_Input) Then ls_Input = .Replace(ls_Input, "")

            If AllowVML = True Then
                ' In VML mode, only the opening "<!--[if gte vml n]>" marker goes, so the VML
                ' stays visible. The next pattern then drops the non-VML fallback that follows its
                ' close.
                .Pattern = "<\!--\[if gte vml [0-9]+\]>"
                If .Test(ls_Input) Then ls_Input = .Replace(ls_Input, "")

                '支持VML对象
                .Pattern = "<\!\[endif\]--><\!\[if \!vml\]>.*?<\!\[endif\]>"
                If .Test(ls_Input) Then ls_Input = .Replace(ls_Input, "")
            Else
                '不支持VML对象
                .Pattern = "<\!\[endif\]>\s*<\!\[if \!RotText\]>(.*?)<\!\[endif\]>\s*<\!\[if \!vml\]>"
                ' Without VML, the fallback content of rotated text is kept and its markers are
                ' dropped.
                If .Test(ls_Input) Then ls_Input = .Replace(ls_Input, "$1")

                ' Removes whole VML blocks together with their contents.
                .Pattern = "<\!--\[if gte vml [0-9]+\]>.*?<\!\[endif\]-->"
                If .Test(ls_Input) Then ls_Input = .Replace(ls_Input, "")
                '相对定位
                .Pattern = "<\!\[if \!vml\]>\s*(<span[^<>]*relative[^<>]*>)(.*?)<\!\[endif\]>"
                ' The patterns from here to the general one below go from most to least specific.
                ' Each turns a "<![if !vml]>" fallback span into plain spans, wrapping positioned
                ' ones in an absolute span. Reordering them would let the general unwrap consume
                ' cases meant for the specific ones.
                If .Test(ls_Input) Then ls_Input = .Replace(ls_Input, "<span style='position:absolute'>$1$2</span>")

                .Pattern = "<\!\[if \!vml\]>\s*<span[^<>]*absolute\s*;\s*(z-index:\s*[0-9]+\s*;)\s*left:\s*0(px)*;\s*margin-left:([\.0-9]+px)([^<>]*>)(.*?)<\!\[endif\]>"
                ' Example: "<![if !vml]><span
                ' style='position:absolute;z-index:2;left:0px;margin-left:30px;top:5px'>X<![endif]>"
                ' becomes "<span style='position:absolute'><span
                ' style='position:relative;z-index:2;left:30px;top:5px'>X</span>".
                If .Test(ls_Input) Then ls_Input = .Replace(ls_Input, "<span style='position:absolute'><span style='position:relative;$1left:$3$4$5</span>")

                .Pattern = "<\!\[if \!vml\]>\s*<span[^<>]*absolute\s*;\s*(z-index:\s*[0-9]+[^<>]*>)(.*?)<\!\[endif\]>"
                If .Test(ls_Input) Then ls_Input = .Replace(ls_Input, "<span style='position:absolute'><span style='position:relative;$1$2</span>")

                .Pattern = "<\!\[if \!vml\]>\s*(<span[^<>]*absolute[^<>]*>)(.*?)<\!\[endif\]>"
                If .Test(ls_Input) Then ls_Input = .Replace(ls_Input, "$1$2")

                .Pattern = "<\!\[if\s\!vml\]>\s*(<span[^<>]*>\s*<table[^<>]*>.*?</table>\s*</span>)\s*<\!\[endif\]>"
                If .Test(ls_Input) Then ls_Input = .Replace(ls_Input, "<span style='position:absolute'>$1</span>")

                .Pattern = "<\!\[if\s\!vml\]>(.*?)<\!\[endif\]>"
                ' Any fallback left over is unwrapped and its content kept.
                If .Test(ls_Input) Then ls_Input = .Replace(ls_Input, "$1")
            End If

            '当行跨页属性
            .Pattern = "<\!\[if \!supportMisalignedRows\]>.*?<\!\[endif\]>"
            ' Row fallbacks and annotation blocks are dropped, while column fallbacks keep their
            ' content.
            If .Test(ls_Input) Then ls_Input = .Replace(ls_Input, "")
            '当列跨页属性
            .Pattern = "<\!\[if \!supportMisalignedColumns\]>(.*?)<\!\[endif\]>"
            If .Test(ls_Input) Then ls_Input = .Replace(ls_Input, "$1")
            '批注属性
            .Pattern = "<\!\[if \!supportAnnotations\]>.*?<\!\[endif\]>"
            If .Test(ls_Input) Then ls_Input = .Replace(ls_Input, "")
            '删除
            .Pattern = "<[^<\[]*\[if[^>\]]*\]>"
            ' Opening and closing conditional markers that are still left are removed only after
            ' the specific blocks above were handled.
            If .Test(ls_Input) Then ls_Input = .Replace(ls_Input, "")

            .Pattern = "<[^<\[]*\[endif\][^>]*>"
            If .Test(ls_Input) Then ls_Input = .Replace(ls_Input, "")

            '删除
            .Pattern = "table\.Mso[0-9a-z]+\s*\{[^<>\{\}]*\}"
            If .Test(ls_Input) Then ls_Input = .Replace(ls_Input, "")

            ' The lookahead requires a '>' or '}' before any '<', so only properties inside tags
            ' or CSS blocks are removed, never body text. Example:
            ' style='mso-bidi-font-size:10pt;color:red' becomes style='color:red'.
            .Pattern = "mso[^:<>\s]*:[^<>;'\}]*;?\s*(?=[^<>\}]*(>|\}))"
            ls_Input = .Replace(ls_Input, "")

            '删除多余的属性值
            .Pattern = "text-(underline|effect|line-through):[^<>;'\}]*;?\s*(?=[^<>\}]*(>|\}))"
            If .Test(ls_Input) Then ls_Input = .Replace(ls_Input, "")

            .Pattern = "tab-stops:[^<>;'\}]*;?\s*(?=[^<>\}]*(>|\}))"
            If .Test(ls_Input) Then ls_Input = .Replace(ls_Input, "")

            .Pattern = "tab-interval:[^<>;'\}]*;?\s*(?=[^<>\}]*(>|\}))"
            If .Test(ls_Input) Then ls_Input = .Replace(ls_Input, "")


            .Pattern = "(horiz|vert)-align:[^<>;'\}]*;(?=[^<>\}]*(>|\}))"
            If .Test(ls_Input) Then ls_Input = .Replace(ls_Input, "")

            .Pattern = "table-border-color-(dark|light):[^<>;'\}]*;(?=[^<>\}]*(>|\}))"
            If .Test(ls_Input) Then ls_Input = .Replace(ls_Input, "")

            .Pattern = "language:[^<>;'\}]*;(?=[^<>\}]*(>|\}))"
            If .Test(ls_Input) Then ls_Input = .Replace(ls_Input, "")

            .Pattern = "font-color:[^<>;'\}]*;(?=[^<>\}]*(>|\}))"
            If .Test(ls_Input) Then ls_Input = .Replace(ls_Input, "")

            .Pattern = "vnd\.ms-excel\.numberformat:[^<>;'\}]*;(?=[^<>\}]*(>|\}))"
            If .Test(ls_Input) Then ls_Input = .Replace(ls_Input, "")

            .Pattern = "punctuation-wrap:[^<>;'\}]*;(?=[^<>\}]*(>|\}))"
            If .Test(ls_Input) Then ls_Input = .Replace(ls_Input, "")

            ' Drops lang attributes, only inside tags.
            .Pattern = "lang=[^<>\s]+(?=(\s[^<>]*)*>)"
            ls_Input = .Replace(ls_Input, "")


            .Pattern = "</?t(head|body)>"
            If .Test(ls_Input) Then ls_Input = .Replace(ls_Input, "")

            .Pattern = "<link\srel=(file-list|edit-time-data|ole-object-data|original-file|preview)[^>]*>"
            If .Test(ls_Input) Then ls_Input = .Replace(ls_Input, "")

            If AllowVML = False Then
                ' Without VML, every prefixed element such as o:p or v:shape is removed, while its
                ' inner text stays.
                .Pattern = "</?[a-z]+:[^>]*>"
                If .Test(ls_Input) Then ls_Input = .Replace(ls_Input, "")

                ' $1 keeps the tag up to the whitespace before the attribute, and $3 keeps the
                ' following space or '>'.
                .Pattern = "(<[^>]*\s)[a-z]+:[a-z]+=(""[^""]*""|'[^']*')(\s|>)"
                If .Test(ls_Input) Then ls_Input = .Replace(ls_Input, "$1$3")
            Else
                ' The a-u and w-z ranges skip the v: prefix, so VML elements and attributes
                ' survive when allowed, and so does the xmlns:v declaration.
                .Pattern = "</?[a-uw-z]+:[^>]*>"
                If .Test(ls_Input) Then ls_Input = .Replace(ls_Input, "")

                .Pattern = "(<[^>]*\s)[a-uw-z]+:[a-uw-z]+=(""[^""]*""|'[^']*')(\s|>)"
                If .Test(ls_Input) Then ls_Input = .Replace(ls_Input, "$1$3")
            End If

            .Pattern = "text-autospace:[^';<>]*;(?=[^<>]*>)"
            If .Test(ls_Input) Then ls_Input = .Replace(ls_Input, "")

            .Pattern = "punctuation-trim:[^';<>\}]*;?"
            If .Test(ls_Input) Then ls_Input = .Replace(ls_Input, "")

            .Pattern = "(<div[^<>]*)layout-grid\s*:\s*[\.0-9]+pt\s*(;|')"
            ' A single grid value, as in "layout-grid:15.6pt'", becomes "layout-grid-mode: none'".
            If .Test(ls_Input) Then ls_Input = .Replace(ls_Input, "$1layout-grid-mode: none$2")
            .Pattern = "(<div[^<>]*layout-grid\s*:\s*[\.0-9]+pt\s*)([\.0-9]+pt)"
            ' The two-value form "layout-grid:15.6pt 1pt" becomes "layout-grid:15.6pt ;
            ' layout-grid-line: none; layout-grid-char: 1pt".
            If .Test(ls_Input) Then ls_Input = .Replace(ls_Input, "$1; layout-grid-line: none; layout-grid-char: $2")

            .Pattern = "layout-grid-mode:\s*char;?(?=[^<>]*>)"
            If .Test(ls_Input) Then ls_Input = .Replace(ls_Input, "")


            .Pattern = "<del\s*[^>]*>.*?</del>"
            ' Deleted revisions are removed together with their text, while inserted revisions
            ' keep their text and lose only the ins tags.
            If .Test(ls_Input) Then ls_Input = .Replace(ls_Input, "")

            .Pattern = "</?ins\s*[^>]*>"
            If .Test(ls_Input) Then ls_Input = .Replace(ls_Input, "")

            .Pattern = "vertical-align:\s*middle\s*;?(?=[^<>]*>)"
            If .Test(ls_Input) Then ls_Input = .Replace(ls_Input, "")

            .Pattern = "(<div\salign=(center|right)>\s*<table)"
            ' Copies the wrapping div's center or right alignment onto the table itself.
            If .Test(ls_Input) Then ls_Input = .Replace(ls_Input, "$1 align=$2")

            .Pattern = "style='\s*'(?=[^<>]*>)"
            ' Clears style attributes left empty by the property removals above.
            ls_Input = .Replace(ls_Input, "")


            .Pattern = "(\s+)(>)"
            ' Trimming the space before '>' lets the empty-element patterns below match tags like
            ' "<b >".
            ls_Input = .Replace(ls_Input, "$2")

            ' The \1 backreference makes the closing tag name match the opening one.
            .Pattern = "<(font|em|strong|samp|acronym|cite|code|dfn|b|i|u|s|sup|sub|var)\s*[^>]*></\1>\s*"
            ls_Input = .Replace(ls_Input, "")

            .Pattern = "<span\s*[^>]*></span>\s*"
            ls_Input = .Replace(ls_Input, "")

            .Pattern = "<span\s*>([^<>]*)</span>"
            ' The second pass unwraps an attribute-less span that the first pass exposed by
            ' unwrapping the one inside it.
            If .Test(ls_Input) Then ls_Input = .Replace(ls_Input, "$1")
            If .Test(ls_Input) Then ls_Input = .Replace(ls_Input, "$1")

            .Pattern = "<style\s*[^>]*></style>\s*"
            ls_Input = .Replace(ls_Input, "")

        End With
        ' A return of 1 from WriteTextToHtml ends the loop. On any other result the user may
        ' retry, and Cancel throws an IOException, so the function never returns without writing.
        Do While True
            li_Rtn = WriteTextToHtml(FilePath, ls_Input)
            If li_Rtn = 1 Then Exit Do
            If MessageBox.Show(IOERROR_MESSAGE, ERROR_TITLE, MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = DialogResult.Cancel Then
                Throw New System.IO.IOException
            End If
        Loop
        Return 1
    End Function

End Class

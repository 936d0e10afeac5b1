' Rewrites an HTML file in place through a fixed sequence of regular-expression replacements on
' the shared RE object, whose Global, IgnoreCase and Pattern settings carry from step to step and
' so are reset where a step needs different ones. Span styles are lifted onto their enclosing
' paragraph or heading, MsoNormal class usage is simplified, listed point font sizes become
' pixels, and point line-heights become pixels. If any step throws, the function returns 0 without
' writing. Otherwise it writes the file back, retrying while the user asks to, and returns 1.
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Runtime.InteropServices

Partial Class RegExpFilter

    ''' <summary>
    ''' Caption for the write-failure retry dialog.
    ''' </summary>
    Private Const ERROR_TITLE As String = "軽々HTML"

    Public Function MergeStyle(ByVal FilePath As String) As Integer
        Dim bufHTML As String

        Dim ioRet As Integer
        bufHTML = ReadTextFromHtml(FilePath)

        RE.Global = True
        RE.IgnoreCase = True

        ' Matches a p or hN start tag followed directly by a span carrying a single-quoted style,
        ' but only when that span closes right before the matching end tag (\2). The replacement
        ' moves the style into the outer tag, e.g. <p><span style='font-size:10.0pt'>x</span></p>
        ' becomes <p style='font-size:10.0pt'><span >x</span></p>.
        RE.Pattern = "(<)(p|h[0-9])([^<>]*)(><span[^<>]*)(style='[^<>]+')([^<>]*>)(?=[^<>]*</span></\2>)"
        Try
            If RE.Test(bufHTML) Then
                bufHTML = RE.Replace(bufHTML, "$1$2$3 $5$4$6")

                ' Unwraps spans left with no attributes and no nested tags, so the example above
                ' ends as <p style='font-size:10.0pt'>x</p>.
                RE.Pattern = "<span\s*>([^<>]*)</span>"
                If RE.Test(bufHTML) Then
                    bufHTML = RE.Replace(bufHTML, "$1")
                End If
            End If

            ' The lookahead needs a > before any < or }, so only declarations inside a tag are
            ' removed.
            RE.Pattern = "margin-bottom:\s*\.0001\s*pt\s*;?(?=[^<>\}]*>)"
            If RE.Test(bufHTML) Then
                bufHTML = RE.Replace(bufHTML, "")
            End If

            ' A plain "p {" rule decides the branch: if it exists, MsoNormal in tags is renamed to
            ' nml; otherwise the class is dropped from tags and the stylesheet selector is
            ' rewritten to match plain elements.
            RE.Pattern = "p\s+\{[^<>\{\}]*\}"
            If RE.Test(bufHTML) Then
                RE.Pattern = "MsoNormal(?=[^<>]*>)"
                bufHTML = RE.Replace(bufHTML, "nml")
            Else
                RE.Pattern = "class=MsoNormal(?=[^<>]*>)"
                bufHTML = RE.Replace(bufHTML, "")

                ' Non-global so only the first selector list is rewritten; Global is restored
                ' right after.
                RE.Global = False
                RE.Pattern = "p\.MsoNormal,\s+li\.MsoNormal,\s+div\.MsoNormal"
                bufHTML = RE.Replace(bufHTML, "p, li, div")
                RE.Global = True
            End If


            '----------------------------------------
            'Fontのビュー カスタマイズ
            '----------------------------------------
            'font-sizeが5.0,5.5,6.0,6.5,7.0,7.5,8.0,8.5,9.0,9.5,10.0
            'ならそれぞれ6px,7px,8px,8px,9px,10px,10px,11px,12px,12px,13px
            'にする

            '5ptを6pxに
            RE.Pattern = "font-size:\s*5.0\s*pt(?=[^<>]*>)"
            If RE.Test(bufHTML) Then
                bufHTML = RE.Replace(bufHTML, "font-size:6px")
            End If

            '5.5ptを7pxに
            RE.Pattern = "font-size:\s*5.5\s*pt(?=[^<>]*>)"
            If RE.Test(bufHTML) Then
                bufHTML = RE.Replace(bufHTML, "font-size:7px")
            End If

            '6ptを8pxに
            RE.Pattern = "font-size:\s*6.0\s*pt(?=[^<>]*>)"
            If RE.Test(bufHTML) Then
                bufHTML = RE.Replace(bufHTML, "font-size:8px")
            End If

            '6.5ptを8pxに
            RE.Pattern = "font-size:\s*6.5\s*pt(?=[^<>]*>)"
            If RE.Test(bufHTML) Then
                bufHTML = RE.Replace(bufHTML, "font-size:8px")
            End If

            '7ptを9pxに
            RE.Pattern = "font-size:\s*7.0\s*pt(?=[^<>]*>)"
            If RE.Test(bufHTML) Then
                bufHTML = RE.Replace(bufHTML, "font-size:9px")
            End If

            '7.5ptを10pxに
            RE.Pattern = "font-size:\s*7.5\s*pt(?=[^<>]*>)"
            If RE.Test(bufHTML) Then
                bufHTML = RE.Replace(bufHTML, "font-size:10px")
            End If

            '8ptを10pxに
            RE.Pattern = "font-size:\s*8.0\s*pt(?=[^<>]*>)"
            If RE.Test(bufHTML) Then
                bufHTML = RE.Replace(bufHTML, "font-size:10px")
            End If

            '8.5ptを11pxに
            RE.Pattern = "font-size:\s*8.5\s*pt(?=[^<>]*>)"
            If RE.Test(bufHTML) Then
                bufHTML = RE.Replace(bufHTML, "font-size:11px")
            End If

            '9ptを12pxに
            RE.Pattern = "font-size:\s*9.0\s*pt(?=[^<>]*>)"
            If RE.Test(bufHTML) Then
                bufHTML = RE.Replace(bufHTML, "font-size:12px")
            End If

            '9.5ptを12pxに
            RE.Pattern = "font-size:\s*9.5\s*pt(?=[^<>]*>)"
            If RE.Test(bufHTML) Then
                bufHTML = RE.Replace(bufHTML, "font-size:12px")
            End If

            '10ptを13pxに
            RE.Pattern = "font-size:\s*10.0\s*pt(?=[^<>]*>)"
            If RE.Test(bufHTML) Then
                bufHTML = RE.Replace(bufHTML, "font-size:13px")
            End If

            '10.5ptを14pxに
            RE.Pattern = "font-size:\s*10.5\s*pt(?=[^<>]*>)"
            If RE.Test(bufHTML) Then
                bufHTML = RE.Replace(bufHTML, "font-size:14px")
            End If

            '14ptを18pxに
            RE.Pattern = "font-size:\s*14.0\s*pt(?=[^<>]*>)"
            ' Sizes not listed here stay in pt, so their blocks never match the line-height loop
            ' below.
            If RE.Test(bufHTML) Then
                bufHTML = RE.Replace(bufHTML, "font-size:18px")
            End If


            ' line-height(pt)をpxに換算し、font-size(px)以下の場合
            '　line-height(px)を1px増やす
            Dim mc As VBScript_RegExp_55.MatchCollection
            Dim lh_pt As Single
            Dim fs_px As Integer
            Dim lh_px As Integer

            ' Each pass rewrites only the first match; the rewritten value ends in px, so it no
            ' longer matches and the loop ends when no block is left.
            RE.Global = False
            RE.Pattern = "(\{[^<>\{\}]*line-height:\s*)([\.0-9]+)\s*pt([^<>\{\}]*font-size:([0-9]+)px[^<>\{\}]*\})"
            Do While RE.Test(bufHTML)
                mc = RE.Execute(bufHTML)
                ' Submatch 1 is the line-height number and 3 the pixel font size, both converted
                ' implicitly from strings.
                lh_pt = mc(0).SubMatches(1)
                fs_px = mc(0).SubMatches(3)
                ' 96 px per 72 pt, rounded by CInt. Example: 9pt with font-size 12px gives 12,
                ' which is not above 12, so it becomes 13px; 12pt with 13px gives 16 and stays.
                lh_px = CInt(lh_pt * 96 / 72)
                If lh_px <= fs_px AndAlso lh_px > 1 Then
                    lh_px += 1
                End If
                bufHTML = RE.Replace(bufHTML, "$1" & lh_px.ToString & "px$3")
            Loop

        Catch e As Exception
            ' Any failure returns 0 before writing, leaving the file as it was.
            Return 0
        End Try

        ' A return of 1 from WriteTextToHtml ends the loop; otherwise the user picks Retry or
        ' Cancel, and Cancel throws IOException to the caller.
        Do
            ioRet = WriteTextToHtml(FilePath, bufHTML)
            If ioRet = 1 Then Exit Do
            If MessageBox.Show(IOERROR_MESSAGE, _
                   ERROR_TITLE, MessageBoxButtons.RetryCancel, _
                   MessageBoxIcon.Error) = _
                   DialogResult.Cancel Then
                Throw New System.IO.IOException
            End If
        Loop
        Return 1

    End Function


End Class

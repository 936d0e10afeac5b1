' These methods edit a saved HTML file in place. Each reads the whole text with ReadTextFromHtml,
' rewrites it through the shared RE regular-expression object, and writes it back with
' WriteTextToHtml. A failed write shows a Retry/Cancel prompt and repeats until the write returns
' 1; Cancel throws IOException. Because RE is shared, each method sets its Pattern, and most set
' Global and IgnoreCase, right before use. The edits pad and size page sections, center the body,
' wrap absolutely positioned tables, and replace the meta tags; IsImageRequired only reads.
Imports System.Text
Imports System.Text.RegularExpressions

Partial Friend Class RegExpFilter

    ''' <summary>
    ''' PageWidth is a comma list of widths in points, one per section in order. The function
    ''' returns 0 if any step throws, leaving the file unwritten, and returns 1 after a successful
    ''' write.
    ''' </summary>
    Public Function InsertPadding(ByVal FilePath As String, ByVal PLeft As Single, ByVal PageWidth As String, ByVal IsFixWidth As Boolean) As Integer
        Dim iBuf As Integer
        Dim Width1 As Double
        Dim dPTop, dPRight, dPBottom, dPLeft As Double
        Dim mCol1, mCol2, mCol3 As VBScript_RegExp_55.MatchCollection
        Dim mcBase As VBScript_RegExp_55.MatchCollection
        Dim Str1 As String
        Dim FStr As String = ReadTextFromHtml(FilePath)
        Dim Pages() As String = Split(PageWidth, ",")

        ' The padding used is one point more than passed, and it is also added to every width. For
        ' example, PLeft 10 becomes 11, and a width of "500" becomes 511.
        PLeft += 1
        RE.IgnoreCase = True
        RE.Global = True

        '// 初期設定
        Try
            With Pages
                Dim I As Integer
                For I = 0 To .Length - 1
                    ' Empty entries stay empty, and Val reads them as 0 later.
                    If Pages(I) <> "" Then Pages(I) = CSng(Pages(I)) + PLeft
                Next
            End With

            '// padding設定
            With Pages
                Dim I As Integer
                For I = 0 To .Length - 1
                    ' Sections are numbered from 1. If there is no @page rule for this index,
                    ' mcBase(0) throws and the whole call returns 0.
                    RE.Pattern = "@page Section" & (I + 1).ToString() & "\s*\{[^\{\}<>]*\}"
                    mcBase = RE.Execute(FStr)
                    RE.Pattern = "(border[a-z\-]*:.*?;)+"
                    ' When the page rule declares borders, the div gets the border and padding
                    ' declarations and the page margin reduced by that padding.
                    If RE.Test(mcBase(0).Value) Then
                        mCol1 = RE.Execute(mcBase(0).Value)
                        'Span段落スタイル設定
                        RE.Pattern = "padding:\s*([\.0-9]+)pt\s+([\.0-9]+)pt\s+([\.0-9]+)pt\s+([\.0-9]+)pt"
                        mCol2 = RE.Execute(mcBase(0).Value)
                        ' The padding order is top, right, bottom, left, so this adds the right
                        ' and left padding. For example, a width of 511 with padding 1pt 4pt 1pt
                        ' 4pt gives 519.
                        Width1 = Val(Pages(I)) + Val(mCol2(0).SubMatches(1)) + Val(mCol2(0).SubMatches(3))
                        'マージン設定
                        RE.Pattern = "margin:\s*([\.0-9]+)pt\s+([\.0-9]+)pt\s+([\.0-9]+)pt\s+([\.0-9]+)pt"
                        mCol3 = RE.Execute(mcBase(0).Value)
                        ' Each side's margin has the matching padding taken off. For example,
                        ' margin 72 90 72 90 with padding 1 4 1 4 gives 71 86 71 86.
                        dPTop = Val(mCol3(0).SubMatches(0)) - Val(mCol2(0).SubMatches(0))
                        dPRight = Val(mCol3(0).SubMatches(1)) - Val(mCol2(0).SubMatches(1))
                        dPBottom = Val(mCol3(0).SubMatches(2)) - Val(mCol2(0).SubMatches(2))
                        dPLeft = Val(mCol3(0).SubMatches(3)) - Val(mCol2(0).SubMatches(3))

                        Str1 = "margin: " & dPTop.ToString & "pt " & dPRight.ToString & _
                         "pt " & dPBottom.ToString & "pt " & dPLeft.ToString & "pt;"

                        ' The character class keeps the match inside one rule body. The closing
                        ' brace is captured separately so the new declarations land just before
                        ' it.
                        RE.Pattern = "(div\.Section" & (I + 1).ToString() & "\s*\{[^\{\}<>]*)(\})"
                        If IsFixWidth Then
                            ' The padding match carries no semicolon, so one is appended after it.
                            FStr = RE.Replace(FStr, "$1 " & Str1 & mCol1(0).Value & mCol2(0).Value & _
                            ";width: " & Width1.ToString & "pt;" & "$2")
                        Else
                            FStr = RE.Replace(FStr, "$1 " & Str1 & mCol1(0).Value & mCol2(0).Value & _
                            ";" & "$2")
                        End If
                    Else
                        ' Without borders, only the left padding and, if fixed, the raw section
                        ' width are added.
                        RE.Pattern = "(div\.Section" & (I + 1).ToString() & "\s*\{[^\{\}<>]*)(\})"
                        If IsFixWidth Then
                            FStr = RE.Replace(FStr, "$1 padding-left: " & PLeft.ToString() & "pt;width: " & Pages(I) & "pt;" & "$2")
                        Else
                            FStr = RE.Replace(FStr, "$1 padding-left: " & PLeft.ToString() & "pt;" & "$2")
                        End If
                    End If
                Next
            End With
        Catch ex As Exception
            Return 0
        End Try

        Do
            iBuf = WriteTextToHtml(FilePath, FStr)
            If iBuf = 1 Then Exit Do
            If MessageBox.Show(IOERROR_MESSAGE, ERROR_TITLE, MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = vbCancel Then
                Throw New IO.IOException
            End If
        Loop

        Return 1
    End Function

    ''' <summary>
    ''' Only the first body tag and the first closing body tag are matched, because Global is off.
    ''' Regex errors are ignored and the text is still written.
    ''' </summary>
    Public Function InsertContentsAlignment(ByVal FilePath As String, ByVal Align As String) As Integer
        Dim FStr As String = ReadTextFromHtml(FilePath)
        Dim iBuf As Integer

        RE.Global = False
        RE.IgnoreCase = True
        Try
            RE.Pattern = "(<body[^<>]*>)"
            FStr = RE.Replace(FStr, "$1<center>")
            RE.Pattern = "(</body>)"
            FStr = RE.Replace(FStr, "</center>$1")
        Catch ex As Exception
        End Try

        Do
            iBuf = WriteTextToHtml(FilePath, FStr)
            If iBuf = 1 Then Exit Do
            If MessageBox.Show(IOERROR_MESSAGE, ERROR_TITLE, MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = vbCancel Then
                Throw New IO.IOException
            End If
        Loop

        Return 1
    End Function

    ''' <summary>
    ''' Each absolutely positioned span that holds a table gets a relatively positioned wrapper, so
    ''' its offsets are measured from the wrapper. The function returns 1 without writing when there
    ''' is no such span.
    ''' </summary>
    Public Function TextBoxPosition(ByVal FilePath As String) As Integer
        Dim FStr As String = ReadTextFromHtml(FilePath)
        Dim iBuf As Integer

        RE.Global = True
        RE.IgnoreCase = True
        Try
            ' In this regex engine "." does not cross line breaks, so the span and its table must
            ' sit on one line to match.
            RE.Pattern = "(<span\sstyle='position:\s*absolute[^<>]*>\s*<table.*?</table>\s*</span>)"
            If RE.Test(FStr) Then
                FStr = RE.Replace(FStr, "<span style='position:relative;'>$1</span>")
            Else
                Return 1
            End If
        Catch ex As Exception
        End Try

        Do
            iBuf = WriteTextToHtml(FilePath, FStr)
            If iBuf = 1 Then Exit Do
            If MessageBox.Show(IOERROR_MESSAGE, ERROR_TITLE, MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = vbCancel Then
                Throw New IO.IOException
            End If
        Loop

        Return 1
    End Function

    Public Function IsImageRequired(ByVal FilePath As String, ByVal ImageFileName As String) As Boolean
        Dim FStr As String = ReadTextFromHtml(FilePath)

        ' ImageFileName is used as a pattern unescaped. The lookahead only accepts it where a ">"
        ' follows without an intervening "<", that is, inside a tag such as a src attribute.
        RE.Pattern = ImageFileName & "(?=[^<>]*>)"
        Return RE.Test(FStr)
    End Function

    ''' <summary>
    ''' Holds a cell width and a table width as strings.
    ''' </summary>
    Public Structure TCellWidthInfo
        Dim CellWidth As String
        Dim TableWidth As String
    End Structure

    ''' <summary>
    ''' Builds a new meta block, removes every existing meta tag, and puts the block in place of the
    ''' first head tag. The function returns 1 or throws.
    ''' </summary>
    Public Function InsertMETA(ByVal CharsetUTF As Boolean, ByVal Author As String, _
        ByVal Keywords As String, ByVal Description As String, _
        ByVal Refreshing As String, ByVal Robot As String, ByVal noCache As Boolean, _
        ByVal noImgbar As Boolean, ByVal FilePath As String) As Long
        Dim BStr As String = ReadTextFromHtml(FilePath)
        Dim iBuf As Integer
        Dim MetaBuf As New System.Text.StringBuilder("<head>")
        ' The texts go between double quotes, so the characters that would end the value or the
        ' tag are written as references.
        Dim HtmlText = Function(Text As String) Text.Replace("&", "&amp;").Replace("""", "&quot;").Replace("<", "&lt;").Replace(">", "&gt;")

        If CharsetUTF Then _
            MetaBuf.Append(vbCrLf & "<meta http-equiv=""Content-Type"" content=""text/html; charset=UTF-8"">")
        If Author <> "" Then MetaBuf.Append(vbCrLf & "<meta name=""Author"" content=""" & HtmlText(Author) & """>")
        If Keywords <> "" Then MetaBuf.Append(vbCrLf & "<meta name=""Keywords"" content=""" & HtmlText(Keywords) & """>")
        If Description <> "" Then MetaBuf.Append(vbCrLf & "<meta name=""Description"" content=""" & HtmlText(Description) & """>")
        If Refreshing <> "" Then MetaBuf.Append(vbCrLf & "<meta http-equiv=""Refresh"" content=""" & HtmlText(Refreshing) & """>")
        If Robot <> "" Then MetaBuf.Append(vbCrLf & "<meta name=""robots"" content=""" & HtmlText(Robot) & """>")
        If noCache = True Then MetaBuf.Append(vbCrLf & "<meta http-equiv=""Pragma"" content=""no-cache"">")
        If noImgbar = True Then MetaBuf.Append(vbCrLf & "<meta http-equiv=""imagetoolbar"" content=""no"">")
        RE.IgnoreCase = True

        Try
            RE.Global = True
            ' Existing charset and other meta tags are all dropped, so only the ones built here
            ' remain.
            RE.Pattern = "<meta[^<>]*>\s*"
            BStr = RE.Replace(BStr, "")

            RE.Global = False
            ' Only a bare head tag matches; a head tag with attributes gets no meta tags, although
            ' the old ones are already removed.
            RE.Pattern = "<head>" 'Regex.Escapeで＜と＞が使われてるときはrep.replaceで注意
            BStr = RE.Replace(BStr, MetaBuf.ToString)
        Catch ex As Exception
        End Try

        Do
            iBuf = WriteTextToHtml(FilePath, BStr)
            If iBuf = 1 Then Exit Do
            If MessageBox.Show(IOERROR_MESSAGE, ERROR_TITLE, MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = vbCancel Then
                Throw New IO.IOException
            End If
        Loop

        Return 1
    End Function

End Class

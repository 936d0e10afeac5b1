' Moves column widths out of the cells of each table in an HTML file and into a colgroup placed
' right after the table's opening tag, scaling the widths to the table's own width attribute. The
' file is read, GetTable supplies the table texts, and each table is rebuilt: nested tables are
' masked with same-length placeholders, a reference row whose cell count matches the column count
' is chosen, and col elements are built from that row's width attributes and width styles. Width
' settings are then removed from the cells, the placeholders restored, and changed tables spliced
' back into the file text in order before it is written with a retry prompt.
Imports VBScript_RegExp_55

Partial Friend Class RegExpFilter
    '	外枠に合わせた罫線属性解決
    '	戻り値	1	成功
    '			0	失敗
    Public Function ColGroupingOuter(ByVal FilePath As String) As Integer

        Dim tWidth As String
        Dim MatchColLine As Match
        Dim MatchColGroup As MatchCollection
        Dim MatchColGroup2 As MatchCollection
        Dim MatchColTR As MatchCollection
        Dim SingleLine As String
        Dim InnerString As String
        Dim InnerTable() As String
        Dim TargetTable() As String
        Dim ReplacedTable() As String
        Dim OutTable As String
        Dim OutMatch As String
        Dim OutTmp() As String
        Dim ColGroupCount As Integer
        Dim CommonSingleFlg As Boolean
        Dim ColsCount As Integer
        Dim ErrFlg As Boolean
        Dim ColumnWidthTmp() As String
        Dim ColumnWidth() As Integer
        Dim CorrectValue As Single
        Dim TotalWidth As Integer
        Dim OutWidth As String = ""
        Dim FindPos As Integer
        Dim A, i, j, r, C, ret As Integer
        Dim ErMessage As Exception
        ' The whole file is read before any parsing, and the second loop edits this string in
        ' place before it is written back.
        Dim HtmlStream As String = ReadTextFromHtml(FilePath)
        Dim TmpMatchString As String
        Dim tmpMatch As String
        Dim col, tmpLen As Integer


        ' 1-based search position in HtmlStream for the splicing loop, which moves forward one
        ' table at a time.
        FindPos = 1

        ' RE keeps its settings between uses, so each step below sets Pattern before running it.
        RE.IgnoreCase = True
        RE.Global = True

        Try
            '２段組みの段組み解析
            TargetTable = GetTable(FilePath)
            ' With no tables the method reports success without rewriting the file.
            If (TargetTable Is Nothing) Then
                Return 1
            End If

            A = TargetTable.Length
            ReDim OutTmp(A)
            ReDim ReplacedTable(A)  '置換後テーブル

            For i = 0 To A - 1
                ' Tables whose content already begins with a colgroup are copied unchanged.
                RE.Pattern = "^<table[^<>]*>\s*<colgroup>"
                If RE.Test(TargetTable(i)) Then
                    ReplacedTable(i) = TargetTable(i)
                    Continue For
                End If
                CommonSingleFlg = False
                ErrFlg = False

                RE.Global = True
                RE.Pattern = "(<table[^<>]*>)(.*)</table>"
                MatchColGroup = RE.Execute(TargetTable(i))
                ' A table text with no closing tag makes MatchColGroup(0) raise, and the Catch
                ' turns that into a return of 0.
                OutTable = MatchColGroup(0).submatches(0)   'OutTable：テーブル開始タグ
                InnerString = MatchColGroup(0).SubMatches(1)

                ReplacedTable(i) = TargetTable(i)

                '内部テーブルのカット（ひとまずは単表）
                '内部の表があればその表のタグの位置情報を分析
                InnerTable = GetInnerTable(TargetTable(i))
                OutMatch = InnerString
                If (InnerTable Is Nothing) = False Then
                    '内部テーブルの＜table＞を置換して位置が揃うようにする
                    For j = 0 To InnerTable.Length - 1
                        ' Each placeholder is as long as InnerTable(j), so the masked text keeps
                        ' its length. With a length of 20, j=3 gives "<3", 17 stars and ">" (20
                        ' characters), and j=12 gives "<12", 16 stars and ">" (also 20).
                        If j >= 10 Then
                            TmpMatchString = "<" + j.ToString
                            For tmpLen = 1 To InnerTable(j).Length - 4
                                TmpMatchString = TmpMatchString + "★"
                            Next
                        Else
                            TmpMatchString = "<" + j.ToString
                            For tmpLen = 1 To InnerTable(j).Length - 3
                                TmpMatchString = TmpMatchString + "★"
                            Next

                        End If
                        ' The placeholders contain no "<table", so each pass finds the next
                        ' unmasked nested table. FirstIndex is 0-based, hence the +1 passed to
                        ' ReplaceText.
                        RE.Pattern = "<table"
                        MatchColGroup = RE.Execute(OutMatch)
                        TmpMatchString = TmpMatchString + ">"
                        OutMatch = ReplaceText(OutMatch, TmpMatchString, MatchColGroup(0).FirstIndex + 1, Len(TmpMatchString))
                    Next
                End If

                '行に分割し、一行目分のみ抽出
                RE.Global = True
                RE.Pattern = "<tr[^<>]*>.*?</tr>"
                MatchColTR = RE.Execute(OutMatch)
                ' Only the first row sets the column count.
                SingleLine = MatchColTR(0).Value

                '単一行に分割し、一行目分のカラム数を抽出
                RE.Pattern = "<table>.*?</table>"
                ' Removes nested tables written as a bare "<table>" from the row before its cells
                ' are counted.
                SingleLine = RE.Replace(SingleLine, "")
                RE.Pattern = "<td[^<>]*>.*?</td>"
                MatchColGroup2 = RE.Execute(SingleLine)
                ColGroupCount = 0

                For Each MatchColLine In MatchColGroup2
                    RE.Pattern = "colspan=\s*([0-9]+)[^<>]*>"
                    MatchColGroup = RE.Execute(MatchColLine.Value)
                    If MatchColGroup.Count > 0 Then
                        ' A cell with colspan=3 counts as three columns. Cells without colspan
                        ' count as one.
                        ColGroupCount = ColGroupCount + CLng(MatchColGroup(0).SubMatches(0))
                    Else
                        ColGroupCount += 1
                    End If
                Next

                '段組みの数が一致している場合
                If ColGroupCount = MatchColGroup2.Count Then
                    ReDim ColumnWidthTmp(ColGroupCount - 1)
                    ReDim ColumnWidth(ColGroupCount - 1)
                    RE.Pattern = "<td\s[^<>]*width:\s*([\.0-9]+\s*(pt|%));?"
                    For C = 0 To ColGroupCount - 1
                        MatchColGroup = RE.Execute(MatchColGroup2(C).Value)
                        If MatchColGroup.Count > 0 Then
                            ' Keeps the style width with its unit, such as "12.5pt" or "30%", for
                            ' the style attribute of the matching col.
                            ColumnWidthTmp(C) = MatchColGroup(0).SubMatches(0)
                        Else
                            ColumnWidthTmp(C) = ""
                        End If
                    Next

                    '段組みの幅を抽出する
                    For C = 0 To ColGroupCount - 1
                        RE.Pattern = "<td\s[^<>]*width=\s*([0-9]+)"
                        MatchColGroup = RE.Execute(MatchColGroup2(C).Value)
                        If MatchColGroup.Count > 0 Then
                            ColumnWidth(C) = CLng(MatchColGroup(0).SubMatches(0))
                        Else
                            ' A cell without a numeric width attribute leaves its entry at 0. The
                            ' rescaling below is skipped, but the colgroup is still built.
                            ErrFlg = True
                        End If
                    Next

                    CommonSingleFlg = True

                Else
                    ' ColsCount holds the number of rows. The search starts at the second row and
                    ' stops at the first row with exactly ColGroupCount cells. If no row
                    ' qualifies, CommonSingleFlg stays False and the table is rebuilt without a
                    ' colgroup.
                    ColsCount = MatchColTR.Count
                    For col = 1 To ColsCount - 1
                        tmpMatch = MatchColTR(col).Value
                        RE.Pattern = "<td[^<>]*>.*?</td>"
                        MatchColGroup2 = RE.Execute(tmpMatch)
                        If MatchColGroup2.Count = ColGroupCount Then
                            ReDim ColumnWidthTmp(ColGroupCount - 1)
                            ReDim ColumnWidth(ColGroupCount - 1)
                            RE.Pattern = "<td\s[^<>]*width:\s*([\.0-9]+\s*(pt|%));?"
                            For C = 0 To ColGroupCount - 1
                                MatchColGroup = RE.Execute(MatchColGroup2(C).Value)
                                If MatchColGroup.Count > 0 Then
                                    ColumnWidthTmp(C) = MatchColGroup(0).SubMatches(0)
                                Else
                                    ColumnWidthTmp(C) = ""
                                End If
                            Next

                            '段組みの幅を抽出する
                            RE.Pattern = "<td\s[^<>]*width=\s*([0-9]+)"
                            For C = 0 To ColGroupCount - 1
                                MatchColGroup = RE.Execute(MatchColGroup2(C).Value)
                                If MatchColGroup.Count > 0 Then
                                    ColumnWidth(C) = CLng(MatchColGroup(0).SubMatches(0))
                                Else
                                    ErrFlg = True
                                End If
                            Next
                            CommonSingleFlg = True
                            Exit For
                        End If

                    Next
                End If


                '２段組みの段組み解析
                If CommonSingleFlg = True Then

                    '[table]の幅を取得する
                    RE.Pattern = "width=([0-9]+)"
                    ' Only an unquoted numeric width on the table tag is picked up here.
                    MatchColGroup = RE.Execute(OutTable)
                    If MatchColGroup.Count > 0 Then
                        OutWidth = MatchColGroup(0).SubMatches(0)
                    Else
                        OutWidth = ""
                    End If

                    '内部構成が把握できた場合の処理
                    If ErrFlg = False Then

                        CorrectValue = 1
                        If OutWidth <> "" And OutWidth <> "0" Then
                            TotalWidth = 0
                            For r = 0 To ColumnWidth.Length - 1
                                TotalWidth = TotalWidth + ColumnWidth(r)
                            Next
                            If CInt(OutWidth) <> TotalWidth Then
                                ' Scales the columns so that they add up to the table width. For
                                ' example, table width 600 with columns 100 and 200 gives a total
                                ' of 300, a factor of 2, and columns 200 and 400. Results are
                                ' stored back as Integer.
                                CorrectValue = CInt(OutWidth) / TotalWidth
                                For r = 0 To ColumnWidth.Length - 1
                                    ColumnWidth(r) = ColumnWidth(r) * CorrectValue
                                Next
                            End If
                        End If
                    End If

                    OutTmp(i) = "<colgroup>"

                    TotalWidth = 0
                    For r = 0 To ColGroupCount - 1
                        ' Columns with no usable width get a bare col, with only the style width
                        ' if there is one.
                        If ColumnWidth(r) > 0 Then
                            OutTmp(i) = OutTmp(i) & "<col width=" & ColumnWidth(r)
                        Else
                            OutTmp(i) = OutTmp(i) + "<col"
                        End If
                        If ColumnWidthTmp(r) <> "" Then
                            OutTmp(i) = OutTmp(i) + " style='width:" + ColumnWidthTmp(r) + "'"

                        End If
                        OutTmp(i) = OutTmp(i) + ">"
                        TotalWidth = TotalWidth + ColumnWidth(r)
                    Next
                    ' The table width written is the column sum plus 2. With columns 200 and 400,
                    ' the result is width=602.
                    TotalWidth = TotalWidth + 2

                    OutTmp(i) = OutTmp(i) + "</colgroup>"
                    RE.Pattern = "width=\s*[0-9]+"
                    ' Removes numeric width attributes from the table tag before the new one is
                    ' inserted. A quoted width such as width="50%" is left alone, because the
                    ' pattern needs digits right after the "=" and spaces.
                    OutTable = RE.Replace(OutTable, "")
                    RE.Pattern = "(<table)([^<>]*)(width:\s*[\.0-9]+pt\s*;)([^<>]*>)"
                    If RE.Test(OutTable) Then
                        ' When the tag carries a pt width style, that style is dropped and the
                        ' computed width attribute takes its place.
                        tWidth = RE.Replace(OutTable, "$1 width=" + TotalWidth.ToString + "$2$4")
                    Else
                        RE.Pattern = "(<table)([^<>]*>)"
                        tWidth = RE.Replace(OutTable, "$1 width=" + TotalWidth.ToString + "$2")

                    End If
                    RE.Pattern = "width=""[\.0-9]+%"""
                    If RE.Test(OutTable) Then
                        ' A quoted percentage width keeps the tag as it was after removing numeric
                        ' widths, so no computed width is added.
                        tWidth = OutTable
                    End If

                    OutTmp(i) = tWidth + OutTmp(i)


                    RE.Global = True
                    RE.Pattern = "(<td\s[^<>]*)width=[0-9]+([^<>]*>)"
                    ReplacedTable(i) = RE.Replace(OutMatch, "$1$2")
                    ' The [^-] stops properties whose names end in "-width" from being removed
                    ' along with the plain width.
                    RE.Pattern = "(<td\s[^<>]*[^-])width:\s*[\.0-9]+pt;?([^<>]*>)"
                    ReplacedTable(i) = RE.Replace(ReplacedTable(i), "$1$2")
                    ReplacedTable(i) = OutTmp(i) + ReplacedTable(i) + "</table>"

                Else
                    OutTmp(i) = OutTable
                    ' OutMatch still holds the placeholders here, and the loop below restores
                    ' them.
                    ReplacedTable(i) = OutTmp(i) + OutMatch + "</table>"
                End If

                '内部テーブルの＜table＞を置換
                If InnerTable Is Nothing = False Then
                    For j = 0 To InnerTable.Length - 1
                        ' The digit must be followed directly by a star, so "<1★+>" cannot match
                        ' the placeholder "<10★…>".
                        RE.Pattern = "<" + j.ToString + "★+>"
                        ReplacedTable(i) = RE.Replace(ReplacedTable(i), InnerTable(j))
                    Next
                End If
            Next

            For i = 0 To A - 1

                ' Case-insensitive search for the next table start. This loop assumes TargetTable
                ' lists the tables in the order they appear in the file.
                FindPos = InStr(FindPos, HtmlStream, "<table", CompareMethod.Text)  '対象文字列を検索

                If TargetTable(i) <> ReplacedTable(i) Then
                    HtmlStream = ReplaceText(HtmlStream, ReplacedTable(i), FindPos, TargetTable(i).Length)     '精査後のテーブルに置換
                End If
                ' Moving past the replaced length skips the rewritten table, including any nested
                ' "<table" inside it.
                FindPos = FindPos + ReplacedTable(i).Length     '置換したテーブルの終端をサーチ開始位置に設定

            Next

        Catch ErMessage

            ' Any failure while rebuilding the tables returns 0 and leaves the file unwritten.
            Return 0

        End Try

WriteHtml:
        ' WriteTextToHtml returns 1 on success. Any other result shows a retry prompt. Cancel
        ' throws an IOException, which the Try above does not catch, and Retry writes again.
        ret = WriteTextToHtml(FilePath, HtmlStream)

        If ret <> 1 Then

            If MessageBox.Show(IOERROR_MESSAGE, ERROR_TITLE, MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = DialogResult.Cancel Then
                Throw New System.IO.IOException
            End If
            GoTo WriteHtml

        End If

        Return 1

    End Function

End Class

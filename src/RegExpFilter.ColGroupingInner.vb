' Rewrites an HTML file so that each table made only of tr rows, whose cells carry width=
' attributes, gets an explicit colgroup of col widths while those widths are stripped from its
' cells. ColGroupingInner reads the file and matches every such table. It picks a row whose cell
' count equals the column count and scales that row's widths to the table's width. It then builds
' each new table's text, splices the results back from the last match to the first, and writes the
' file, prompting to retry if the write fails.
Imports VBScript_RegExp_55

Friend Partial Class RegExpFilter
    ''' <summary>
    ''' Returns 1 after a successful write, when the file text is empty, or when no table matches.
    ''' It returns 0 and writes nothing if any exception occurs; if a failed write is cancelled by
    ''' the user, an IOException is thrown instead.
    ''' </summary>
    Public Function ColGroupingInner(ByVal FilePath As String) As Integer
        Dim html As String
        Dim Matches As MatchCollection
        Dim MC As Match
        Dim trMatches, tdMatches, m As MatchCollection
        Dim i, j, k, tableCount, DataCol, firstRowWidth, RowNo As Integer
        Dim tableWidth As String
        Dim tableTag, strTemp, rowHtml, trHtml, newTableTag As String
        Dim styleWidths() As String
        Dim tableHeads(), newTables() As String
        Dim resultWidth() As Integer
        Dim result As Integer
        'False-通常テーブル True-入れ子テーブル
        Dim tateTable As Boolean
        html = ReadTextFromHtml(FilePath) '再帰の都度読み込み
        Dim colgroupWidth As Integer
        tableWidth = ""
        ' Empty text returns 1 without touching the file.
        If html = "" Then Return 1
        RE.IgnoreCase = True
        RE.Global = True
        Try
            ' Group 1 is the opening table tag and group 2 the run of tr rows, so a table matches
            ' only when its body is rows alone, with optional whitespace. In VBScript regex "."
            ' does not match a newline, so a row that spans lines breaks the match.
            RE.Pattern = "(<table[^<>]*>)\s*((?:<tr[^<>]*>.*?</tr>)+)\s*</table>"
            Matches = RE.Execute(html)
            tableCount = Matches.Count
            ' With no matching table the file is left as it is and 1 is returned.
            If tableCount = 0 Then
                ColGroupingInner = 1
                GoTo SkipWrite
            End If
            ReDim tableHeads(tableCount), newTables(tableCount)
            For i = 0 To tableCount - 1
                ' Reset for each table so that widths found in an earlier table never cause this
                ' one to be rewritten.
                tateTable = False
                tableTag = Matches(i).SubMatches(0)
                trHtml = Matches(i).SubMatches(1)
                newTables(i) = Matches(i).Value
                RE.Pattern = "<table[^<>]*>"
                ' Only rows containing no table tag are analysed; other tables keep tateTable
                ' False and are rebuilt unchanged below.
                If RE.Test(trHtml) = False Then
                    RE.Global = True
                    RE.Pattern = "<tr[^<>]*>.*?</tr>"
                    trMatches = RE.Execute(trHtml)
                    ' The first row sets the column count: each td adds its colspan or 1, so cells
                    ' colspan=2 and a plain td give DataCol 3. firstRowWidth sums every width=N in
                    ' that row.
                    strTemp = trMatches(0).Value
                    RE.Pattern = "<table>.*?</table>"
                    strTemp = RE.Replace(strTemp, "")
                    RE.Pattern = "<td[^<>]*>.*?</td>"
                    tdMatches = RE.Execute(strTemp)
                    DataCol = 0
                    firstRowWidth = 0
                    For Each MC In tdMatches
                        RE.Pattern = "colspan=\s*([0-9]+)"
                        m = RE.Execute(MC.Value)
                        If m.Count > 0 Then
                            DataCol += CLng(m(0).SubMatches(0))
                        Else
                            DataCol += 1
                        End If
                        RE.Pattern = "width=([0-9]+)"
                        m = RE.Execute(MC.Value)
                        If m.Count > 0 Then
                            firstRowWidth += CLng(m(0).SubMatches(0))
                        End If
                    Next 'MC
                    ' Equal counts mean the first row has no spanning cells, so its own cells give
                    ' the widths; otherwise a later row with exactly DataCol cells is searched
                    ' for.
                    If DataCol = tdMatches.Count Then 'td段組みチェック
                        ReDim styleWidths(DataCol - 1)
                        ReDim resultWidth(DataCol - 1)
                        ' Captures a CSS width with its unit, e.g. width:45.5pt yields "45.5pt"; a
                        ' cell without one gets "", which later produces a col with no style.
                        RE.Pattern = "<td\s[^<>]*width:\s*([\.0-9]+\s*(pt|%));?"
                        For j = 0 To DataCol - 1
                            m = RE.Execute(tdMatches(j).Value)
                            If m.Count > 0 Then
                                styleWidths(j) = m(0).SubMatches(0)
                            Else
                                styleWidths(j) = ""
                            End If
                        Next
                        For j = 0 To DataCol - 1
                            ' Cells lacking width= keep 0 in resultWidth, and a single width= is
                            ' enough to mark the table.
                            RE.Pattern = "<td\s[^<>]*width=\s*([0-9]+)"
                            m = RE.Execute(tdMatches(j).Value)
                            If m.Count > 0 Then
                                resultWidth(j) = CLng(m(0).SubMatches(0))
                                tateTable = True
                            End If
                        Next
                    Else 'tr段組みチェック
                        RowNo = trMatches.Count
                        ' Rows from the second onward are tried in order; the first with DataCol
                        ' cells supplies the widths and ends the search, and if none fits,
                        ' tateTable stays False.
                        For k = 1 To RowNo - 1
                            rowHtml = trMatches(k).Value
                            '入れ子部テーブル抽出
                            RE.Pattern = "<td[^<>]*>.*?</td>"
                            tdMatches = RE.Execute(rowHtml)
                            If tdMatches.Count = DataCol Then
                                ReDim styleWidths(DataCol - 1)
                                ReDim resultWidth(DataCol - 1)
                                RE.Pattern = "<td\s[^<>]*width:\s*([\.0-9]+\s*(pt|%));?"
                                For j = 0 To DataCol - 1
                                    m = RE.Execute(tdMatches(j).Value)
                                    If m.Count > 0 Then
                                        styleWidths(j) = m(0).SubMatches(0)
                                    Else
                                        styleWidths(j) = ""
                                    End If
                                Next
                                RE.Pattern = "<td\s[^<>]*width=\s*([0-9]+)"
                                For j = 0 To DataCol - 1
                                    m = RE.Execute(tdMatches(j).Value)
                                    If m.Count > 0 Then
                                        resultWidth(j) = CLng(m(0).SubMatches(0))
                                        tateTable = True
                                    End If
                                Next
                                Exit For
                            End If
                        Next
                    End If 'tateデータ抽出
                End If
                If tateTable = True Then
                    '入れ子テーブル のチェック
                    'td段組みがある
                    RE.Pattern = "width=([0-9]+)"
                    ' The table's own width= takes priority over firstRowWidth as the scaling
                    ' target.
                    m = RE.Execute(tableTag)
                    If m.Count > 0 Then
                        tableWidth = m(0).SubMatches(0)
                    Else
                        tableWidth = ""
                    End If
                    Dim widthScale As Single
                    Dim totalWidth As Integer
                    widthScale = 1
                    totalWidth = 0
                    For j = 0 To resultWidth.Length - 1
                        totalWidth += resultWidth(j)
                    Next
                    ' Cell widths are scaled to the table's width= value, or else to firstRowWidth
                    ' when the first row gave widths. For example, table width=600 with cells 100
                    ' and 200 gives a factor of 2 and columns 200 and 400. Each product is rounded
                    ' back to Integer.
                    If tableWidth <> "" Then
                        If CInt(tableWidth) <> totalWidth Then
                            widthScale = CInt(tableWidth) / totalWidth
                            For j = 0 To resultWidth.Length - 1
                                resultWidth(j) = resultWidth(j) * widthScale
                            Next
                        End If
                    ElseIf firstRowWidth <> 0 And firstRowWidth <> totalWidth Then
                        widthScale = firstRowWidth / totalWidth
                        For j = 0 To resultWidth.Length - 1
                            resultWidth(j) = resultWidth(j) * widthScale
                        Next
                    End If
                    ' Produces text like <colgroup><col width=150><col width=150
                    ' style='width:45.5pt'></colgroup>. colgroupWidth sums the rounded widths, so
                    ' it can differ slightly from the table's original width.
                    tableHeads(i) = "<colgroup>"
                    colgroupWidth = 0
                    For j = 0 To DataCol - 1
                        If styleWidths(j) = "" Then
                            tableHeads(i) &= "<col width=" & resultWidth(j) & ">"
                        Else
                            tableHeads(i) &= "<col width=" & resultWidth(j) & " style='width:" & styleWidths(j) & "'>"
                        End If
                        colgroupWidth += resultWidth(j)
                    Next
                    tableHeads(i) &= "</colgroup>"
                    ' Any width= is removed from the table tag, and width= is reinserted as
                    ' colgroupWidth right after "<table".
                    RE.Pattern = "width=\s*[0-9]+"
                    tableTag = RE.Replace(tableTag, "")
                    RE.Pattern = "(<table)([^<>]*)(width:\s*[\.0-9]+pt\s*;)([^<>]*>)"
                    If (RE.Test(tableTag)) Then
                        ' Group 3, a pt width declaration in the tag, is left out of the
                        ' replacement, so only a pt style width is dropped; a % width stays.
                        newTableTag = RE.Replace(tableTag, "$1 width=" & colgroupWidth & "$2$4")
                    Else
                        RE.Pattern = "(<table)([^<>]*>)"
                        newTableTag = RE.Replace(tableTag, "$1 width=" & colgroupWidth & "$2")
                    End If
                    tableHeads(i) = newTableTag & tableHeads(i)
                    RE.Global = True
                    ' One width= per td tag is removed, the last one in the tag because of the
                    ' greedy prefix, across all rows.
                    RE.Pattern = "(<td\s[^<>]*)width=[0-9]+([^<>]*>)"
                    newTables(i) = RE.Replace(trHtml, "$1$2")
                    ' The [^-] before width keeps properties whose names end in -width untouched;
                    ' only pt widths are removed, and % widths remain.
                    RE.Pattern = "(<td\s[^<>]*[^-])width:\s*[\.0-9]+pt;?([^<>]*>)"
                    newTables(i) = RE.Replace(newTables(i), "$1$2")
                    newTables(i) = tableHeads(i) & newTables(i) & "</table>"
                Else
                    ' Unchanged tables are rebuilt from the tag and the rows, which drops any
                    ' whitespace the match consumed around the rows.
                    tableHeads(i) = tableTag
                    newTables(i) = tableHeads(i) & trHtml & "</table>"
                End If
            Next
            ' Working from the last table backwards keeps the earlier FirstIndex values pointing
            ' at the right text while replacement lengths change. FirstIndex is zero-based, hence
            ' the +1.
            For i = tableCount - 1 To 0 Step -1
                html = ReplaceText(html, newTables(i), _
                                   Matches(i).FirstIndex + 1, Len(Matches(i).Value))
            Next
        Catch Exc As Exception '1/16入れた
            ' Any failure, such as a CLng on bad text, returns 0 and discards all built tables
            ' with the file untouched.
            ColGroupingInner = 0
            GoTo SkipWrite
        End Try
RETRY:
        ' Retry rewrites the same html again until the write returns 1; Cancel ends the method
        ' with an IOException.
        result = WriteTextToHtml(FilePath, html) '再帰の都度上書き
        If result <> 1 Then '書き込みできるまでループ
            If MessageBox.Show(IOERROR_MESSAGE, ERROR_TITLE, MessageBoxButtons.RetryCancel, MessageBoxIcon.Stop) = DialogResult.Cancel Then
                Throw New System.IO.IOException
            End If
            GoTo RETRY
        End If
        Return 1
' Reached only from the no-table and exception paths, and the return value set there stands.
SkipWrite:       '入れた
    End Function
End Class

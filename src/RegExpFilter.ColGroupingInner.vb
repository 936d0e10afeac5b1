Imports VBScript_RegExp_55

Friend Partial Class RegExpFilter
    Public Function ColGroupingInner(ByVal FilePath As String) As Integer
        Dim objctHtml As String
        Dim Matchs As MatchCollection
        Dim MC As Match
        Dim trMatchs, MC_, m As MatchCollection
        Dim i, j, k, objctCol, DataCol, snwCol, RowNo As Integer
        Dim WidthPercent As String
        Dim width, strTemp, rowHtml, trHtml, tdValue, newTableTag As String
        Dim width_() As String
        Dim width__(), MatchValues_() As String
        Dim resultWidth() As Integer
        Dim result As Integer
        'False-通常テーブル True-入れ子テーブル
        Dim tateTable As Boolean
        objctHtml = ReadTextFromHtml(FilePath) '再帰の都度読み込み
        Dim width0 As Integer
        WidthPercent = ""
        ' An empty file returns 1 without writing anything.
        If objctHtml = "" Then Return 1
        RE.IgnoreCase = True
        RE.Global = True
        Try
            ' In VBScript patterns '.' does not match a line break, so a row only matches when its
            ' content stays on one line.
            RE.Pattern = "(<table[^<>]*>)\s*((?:<tr[^<>]*>.*?</tr>)+)\s*</table>"
            Matchs = RE.Execute(objctHtml)
            objctCol = Matchs.Count
            If objctCol = 0 Then
                ColGroupingInner = 1
                GoTo enndSimaks
            End If
            ' VB array bounds are inclusive, so these arrays hold one slot more than the tables
            ' found.
            ReDim width__(objctCol), MatchValues_(objctCol)
            For i = 0 To objctCol - 1
                tateTable = False
                width = Matchs(i).SubMatches(0)
                trHtml = Matchs(i).SubMatches(1)
                MatchValues_(i) = Matchs(i).Value
                RE.Pattern = "<table[^<>]*>"
                ' Only tables with no nested table tag in their rows are rebuilt with a colgroup;
                ' the rest keep tateTable False and are written back unchanged.
                If RE.Test(trHtml) = False Then
                    RE.Global = True
                    RE.Pattern = "<tr[^<>]*>.*?</tr>"
                    trMatchs = RE.Execute(trHtml)
                    strTemp = trMatchs(0).Value
                    RE.Pattern = "<table>.*?</table>"
                    strTemp = RE.Replace(strTemp, "")
                    RE.Pattern = "<td[^<>]*>.*?</td>"
                    MC_ = RE.Execute(strTemp)
                    DataCol = 0
                    snwCol = 0
                    For Each MC In MC_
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
                            snwCol += CLng(m(0).SubMatches(0))
                        End If
                    Next 'MC
                    ' DataCol equals the cell count only when no first-row cell spans more than
                    ' one column. For example, three cells, one with colspan=2, give DataCol 4
                    ' against 3 cells, so a later row with exactly 4 cells supplies the widths.
                    If DataCol = MC_.Count Then 'td段組みチェック
                        ReDim width_(DataCol - 1)
                        ReDim resultWidth(DataCol - 1)
                        RE.Pattern = "<td\s[^<>]*width:\s*([\.0-9]+\s*(pt|%));?"
                        For j = 0 To DataCol - 1
                            m = RE.Execute(MC_(j).Value)
                            If m.Count > 0 Then
                                tdValue = m(0).SubMatches(0)
                                width_(j) = tdValue
                            Else
                                width_(j) = ""
                            End If
                        Next
                        For j = 0 To DataCol - 1
                            RE.Pattern = "<td\s[^<>]*width=\s*([0-9]+)"
                            m = RE.Execute(MC_(j).Value)
                            If m.Count > 0 Then
                                tdValue = m(0).SubMatches(0)
                                resultWidth(j) = CLng(tdValue)
                                tateTable = True
                            End If
                        Next
                    Else 'tr段組みチェック
                        RowNo = trMatchs.Count
                        ' Row 0 was already checked; the first later row whose cell count equals
                        ' DataCol is used, and Exit For stops the search there.
                        For k = 1 To RowNo - 1
                            rowHtml = trMatchs(k).Value
                            '入れ子部テーブル抽出
                            RE.Pattern = "<td[^<>]*>.*?</td>"
                            MC_ = RE.Execute(rowHtml)
                            If MC_.Count = DataCol Then
                                ReDim width_(DataCol - 1)
                                ReDim resultWidth(DataCol - 1)
                                RE.Pattern = "<td\s[^<>]*width:\s*([\.0-9]+\s*(pt|%));?"
                                For j = 0 To DataCol - 1
                                    m = RE.Execute(MC_(j).Value)
                                    If m.Count > 0 Then
                                        tdValue = m(0).SubMatches(0)
                                        width_(j) = tdValue
                                    Else
                                        width_(j) = ""
                                    End If
                                Next
                                RE.Pattern = "<td\s[^<>]*width=\s*([0-9]+)"
                                For j = 0 To DataCol - 1
                                    m = RE.Execute(MC_(j).Value)
                                    If m.Count > 0 Then
                                        tdValue = m(0).SubMatches(0)
                                        resultWidth(j) = CLng(tdValue)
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
                    m = RE.Execute(width)
                    If m.Count > 0 Then
                        WidthPercent = m(0).SubMatches(0)
                    Else
                        WidthPercent = ""
                    End If
                    Dim intPercent As Single
                    Dim totalWidth As Integer
                    intPercent = 1
                    totalWidth = 0
                    For j = 0 To resultWidth.Length - 1
                        totalWidth += resultWidth(j)
                    Next
                    ' Cell widths are scaled to the table's width= value, or else to snwCol when the
                    ' first row gave widths. For example, table width=600 with cells 100 and 200
                    ' gives a factor of 2 and columns 200 and 400. Each product is rounded back to
                    ' Integer.
                    If WidthPercent <> "" Then
                        If CInt(WidthPercent) <> totalWidth Then
                            intPercent = CInt(WidthPercent) / totalWidth
                            For j = 0 To resultWidth.Length - 1
                                resultWidth(j) = resultWidth(j) * intPercent
                            Next
                        End If
                    ElseIf snwCol <> 0 And snwCol <> totalWidth Then
                        intPercent = snwCol / totalWidth
                        For j = 0 To resultWidth.Length - 1
                            resultWidth(j) = resultWidth(j) * intPercent
                        Next
                    End If
                    width__(i) = "<colgroup>"
                    width0 = 0
                    For j = 0 To DataCol - 1
                        If width_(j) = "" Then
                            width__(i) &= "<col width=" & resultWidth(j) & ">"
                        Else
                            width__(i) &= "<col width=" & resultWidth(j) & " style='width:" & width_(j) & "'>"
                        End If
                        width0 += resultWidth(j)
                    Next
                    width__(i) &= "</colgroup>"
                    RE.Pattern = "width=\s*[0-9]+"
                    width = RE.Replace(width, "")
                    ' A pt width in the table's style is removed and replaced by a width attribute
                    ' equal to the sum of the column widths.
                    RE.Pattern = "(<table)([^<>]*)(width:\s*[\.0-9]+pt\s*;)([^<>]*>)"
                    If (RE.Test(width)) Then
                        newTableTag = RE.Replace(width, "$1 width=" & width0 & "$2$4")
                    Else
                        RE.Pattern = "(<table)([^<>]*>)"
                        newTableTag = RE.Replace(width, "$1 width=" & width0 & "$2")
                    End If
                    width__(i) = newTableTag & width__(i)
                    RE.Global = True
                    ' Cell widths are stripped because the colgroup now carries them.
                    RE.Pattern = "(<td\s[^<>]*)width=[0-9]+([^<>]*>)"
                    MatchValues_(i) = RE.Replace(trHtml, "$1$2")
                    ' The [^-] before width keeps hyphenated properties such as min-width in
                    ' place.
                    RE.Pattern = "(<td\s[^<>]*[^-])width:\s*[\.0-9]+pt;?([^<>]*>)"
                    MatchValues_(i) = RE.Replace(MatchValues_(i), "$1$2")
                    MatchValues_(i) = width__(i) & MatchValues_(i) & "</table>"
                Else
                    width__(i) = width
                    MatchValues_(i) = width__(i) & trHtml & "</table>"
                End If
            Next
            ' Tables are spliced back from last to first so each earlier match's FirstIndex stays
            ' valid after later text changes length. FirstIndex is zero-based, hence the +1.
            For i = objctCol - 1 To 0 Step -1
                objctHtml = ReplaceText(objctHtml, MatchValues_(i), _
                                        Matchs(i).FirstIndex + 1, Len(Matchs(i).Value))
            Next
        Catch Exc As Exception '1/16入れた
            ColGroupingInner = 0
            GoTo enndSimaks
        End Try
RETRY:
        result = WriteTextToHtml(FilePath, objctHtml) '再帰の都度上書き
        ' The write is retried until it succeeds. Cancel raises IOException to the caller.
        If result <> 1 Then '書き込みできるまでループ
            If MessageBox.Show(IOERROR_MESSAGE, ERROR_TITLE, MessageBoxButtons.RetryCancel, MessageBoxIcon.Stop) = DialogResult.Cancel Then
                Throw New System.IO.IOException
            End If
            GoTo RETRY
        End If
        Return 1
' Reached only by the jumps above, so the result is the 0 or 1 already assigned to
' ColGroupingInner.
enndSimaks:       '入れた
    End Function
End Class

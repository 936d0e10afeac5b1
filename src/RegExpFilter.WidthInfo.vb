' Derives column-width information for HTML tables by regular-expression matching over the markup.
' GetCellWidthInfo reads per-column widths from the supportMisalignedColumns conditional block and
' maps each row's td tags onto a grid, honouring colspan and rowspan. It then sums, for each cell,
' the widths of its columns that are wider than a threshold. GetTableWidthInfo splits a file into
' tables with GetTable and joins each table's outer width. Both methods share the RE object and
' change its Pattern, IgnoreCase and Global settings before each Execute.
Imports VBScript_RegExp_55

Partial Class RegExpFilter

    ''' <summary>
    ''' Both fields come back as empty strings in four cases: the conditional block or its width
    ''' cells are missing, no column is at or below CorrectWidth, or any step throws.
    ''' </summary>
    Public Function GetCellWidthInfo(ByVal TableString As String, ByVal CorrectWidth As Integer) As TCellWidthInfo
        Dim RetCellWidthInfo As TCellWidthInfo
        Dim Matches As MatchCollection
        Dim SubMatches As MatchCollection
        Dim cellWidths() As Integer
        Dim CellHit As Boolean
        Dim RowCount As Integer
        Dim ColCount As Integer
        Dim CellData(,,) As Integer
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim l As Integer
        Dim rowMatches As MatchCollection
        Dim colMatches As MatchCollection
        Dim colspan As Integer
        Dim rowspan As Integer
        Dim RemainWidth As Integer
        Dim TableWidth As Integer
        Dim XMax As Single
        Dim RetString As String

        Try
            RetCellWidthInfo.CellWidth = ""
            RetCellWidthInfo.TableWidth = ""

            ' <![if !supportMisalignedColumns]>
            RE.IgnoreCase = True
            RE.Pattern = "<\!\[if \!supportMisalignedColumns\]>(.*?)<\!\[endif\]>"
            Matches = RE.Execute(TableString)
            If Matches.Count = 0 Then
                Return RetCellWidthInfo
            End If

            ' <td width=240
            RE.Pattern = "<td width=([0-9]+)"
            RE.Global = True
            ' Only the first conditional block is searched, and each match's group holds one
            ' column's width, so the match count becomes the column count.
            Matches = RE.Execute(Matches(0).SubMatches(0))
            If Matches.Count = 0 Then
                Return RetCellWidthInfo
            End If

            ' Data entries for row
            RE.Pattern = "<tr[^<>]*>(.*?)</tr>"
            RE.Global = True
            rowMatches = RE.Execute(TableString)
            ' The last tr match is left out of the count, so only the rows before it are laid out.
            RowCount = rowMatches.Count - 1

            ' Data count
            ColCount = Matches.Count

            ' Data set(cell width list)
            ReDim cellWidths(ColCount - 1)
            For i = 0 To cellWidths.Length - 1
                cellWidths(i) = Matches(i).SubMatches(0)
            Next i

            ' Hit judge
            CellHit = False
            For i = 0 To cellWidths.Length - 1
                ' At least one column must be at most CorrectWidth, or nothing is reported.
                If cellWidths(i) <= CorrectWidth Then
                    CellHit = True
                    Exit For
                End If
            Next i
            If CellHit = False Then
                Return RetCellWidthInfo
            End If

            ' Layer 0 holds a cell's colspan at its top-left slot, or minus the colspan of a
            ' rowspan cell above that covers the slot; layer 1 receives the summed width.
            ReDim CellData(RowCount, ColCount, 1)
            ' Data initialize
            For i = 0 To RowCount - 1
                For j = 0 To ColCount - 1
                    CellData(i, j, 0) = 0
                    CellData(i, j, 1) = 0
                Next j
            Next i

            ' Data scan
            For i = 0 To RowCount - 1
                RE.Pattern = "<td[^<>]*>"
                colMatches = RE.Execute(rowMatches(i).Value)
                k = 0
                For j = 0 To ColCount - 1
                    If CellData(i, j, 0) < 0 Then
                        ' When rowspan attribute in scope
                        j = j + (-CellData(i, j, 0) - 1)
                        Continue For
                    End If
                    ' Analyze colspan&rowspan attribute
                    RE.Pattern = "colspan=([0-9]+)"
                    SubMatches = RE.Execute(colMatches(k).Value)
                    If SubMatches.Count > 0 Then
                        colspan = SubMatches(0).SubMatches(0)
                    Else
                        colspan = 1
                    End If
                    CellData(i, j, 0) = colspan

                    RE.Pattern = "rowspan=([0-9]+)"
                    SubMatches = RE.Execute(colMatches(k).Value)
                    If SubMatches.Count > 0 Then
                        rowspan = SubMatches(0).SubMatches(0)
                        ' On mutli rows, fix flag made
                        For l = 2 To rowspan
                            ' Each later row of the span is marked with the negated colspan; e.g.
                            ' rowspan=3 colspan=2 at row 0 marks rows 1 and 2 with -2.
                            CellData(i + l - 1, j, 0) = -colspan
                        Next l
                    End If

                    ' On mutli cols, width shift
                    j = j + colspan - 1

                    ' Output fix cell data
                    k = k + 1
                    ' Stops once the row's td tags run out; the remaining columns keep their
                    ' earlier values.
                    If (k > colMatches.Count - 1) Then
                        Exit For
                    End If
                Next j
            Next i

            ' Sum up
            For i = 0 To RowCount - 1
                For j = 0 To ColCount - 1
                    ' Search top left corner
                    If CellData(i, j, 0) > 0 Then
                        For k = 0 To CellData(i, j, 0) - 1
                            ' Cell
                            If cellWidths(j + k) > CorrectWidth Then
                                CellData(i, j, 1) = CellData(i, j, 1) + cellWidths(j + k)
                            End If
                        Next k
                        ' After the loop k equals the colspan, so j moves past the spanned
                        ' columns.
                        j = j + k - 1
                    End If
                Next j
            Next i

            TableWidth = 0
            XMax = 1
            ' <table
            RE.Pattern = "<table[^<>]*width=([0-9]+)"
            Matches = RE.Execute(TableString)
            ' Tabla width
            If Matches.Count > 0 Then
                ' TableWidth stays 0 when the table tag has no width attribute.
                TableWidth = Matches(0).SubMatches(0)
                RemainWidth = 0
                For i = 0 To cellWidths.Length - 1
                    RemainWidth = RemainWidth + cellWidths(i)
                Next i
                XMax = TableWidth / RemainWidth
            End If

            RetString = ""
            For i = 0 To RowCount - 1
                For j = 0 To ColCount - 1
                    ' Zero sums are left out, so the list is row-major and comma-separated with no
                    ' empty entries; covered slots and cells made only of narrow columns produce
                    ' zero sums.
                    If CellData(i, j, 1) > 0 Then
                        If RetString = "" Then
                            RetString = CellData(i, j, 1)
                        Else
                            RetString = RetString & "," & CellData(i, j, 1)
                        End If
                    End If
                Next j
            Next i

            RetCellWidthInfo.CellWidth = RetString
            RetCellWidthInfo.TableWidth = TableWidth.ToString()

            Return RetCellWidthInfo
        Catch ex As Exception
            RetCellWidthInfo.CellWidth = ""
            RetCellWidthInfo.TableWidth = ""
            Return RetCellWidthInfo
        End Try
    End Function

    Public Function GetTableWidthInfo(ByVal FilePath As String) As String
        Dim i As Integer
        Dim Tables() As String
        Dim RetString As String

        Try
            Tables = GetTable(FilePath)
            If Tables Is Nothing Then
                Return ""
            End If

            ' An empty array makes Tables(0) throw, and the Catch then returns an empty string, as
            ' for Nothing.
            RetString = GetOuterTableWidth(Tables(0)).ToString
            For i = 1 To Tables.Length - 1
                RetString = RetString + "," + GetOuterTableWidth(Tables(i)).ToString
            Next i

            Return RetString
        Catch ex As Exception
            Return ""
        End Try
    End Function

End Class

Partial Class RegExpFilter
#Region "   <table>"

    'Need modified when HTMl Editor upgrade
    Private Function GetPixelWidth(ByVal TableString As String) As Integer
        'In this function, try to adapt any change of content changed

        Dim intWidth As Integer = 0
        Dim ReMatch As VBScript_RegExp_55.Match
        Dim ReMC As VBScript_RegExp_55.MatchCollection
        Dim i As Integer
        Dim intColSum As Single = 0.0
        With RE
            .IgnoreCase = True
            .Pattern = "</colgroup>"
            If .Test(TableString) Then   'TableString with colgroup <col> <col>
                .Global = True
                .Pattern = "<col[^<>]*width=('|"")*([0-9]+)('|"")*"
                ReMC = .Execute(TableString)
                ' A colgroup with no pixel widths falls back to point widths. If neither is
                ' present, the width stays 0 and only the table tag can set it.
                If ReMC.Count > 0 Then
                    For i = 0 To ReMC.Count - 1
                        ReMatch = ReMC(i)
                        intWidth += CInt(ReMatch.SubMatches(1))
                    Next
                Else
                    .Pattern = "<col[^<>]*width:\s*([\.0-9]+)\s*pt" 'Not HTML width ,style width, it's 1/72 in,not pix
                    ReMC = .Execute(TableString)
                    For i = 0 To ReMC.Count - 1
                        ReMatch = ReMC(i)
                        intColSum += CSng(ReMatch.SubMatches(0))
                    Next
                    'pt*4/3=pix
                    'Note: Not have good way,now pt convert to pixel
                    'Because new empty table will at 4pt even has few col,can not use MS provide,it will unexpected
                    'Can not make sure the scale of user screen,only use *4/3 better than other way
                    intWidth = intColSum * 1.333F 'Body table content width: tablewidth = sum(every td width)
                End If
            Else
                Dim intTableWidthTemp As Integer = 0
                Dim intColWidth As Single = 0.0


                'group by <tr>
                'Format:<tr ...>...<td ... ></tr>
                .Global = True
                'G:compute intWidth
                .Pattern = "<td[^<>]*width=('|"")*([0-9]+)('|"")*[^<>]*>"
                If .Test(TableString) Then
                    ' Each td tag carrying a width is reduced to a bare marker such as <120>, so
                    ' the per-row pass below sums only those widths. Cells without a width keep
                    ' their td tag and are not counted.
                    TableString = .Replace(TableString, "<$2>")
                    .Pattern = "<tr[^<>]*>(.*?)</tr>"
                    ReMC = .Execute(TableString)
                    For i = 0 To ReMC.Count - 1
                        ReMatch = ReMC(i)
                        With RE
                            .Global = True
                            .Pattern = "<([0-9]+)>"
                            Dim ReMatchSub As VBScript_RegExp_55.Match
                            Dim ReMC2 As VBScript_RegExp_55.MatchCollection
                            ReMC2 = .Execute(ReMatch.SubMatches(0))
                            Dim ij As Integer
                            For ij = 0 To ReMC2.Count - 1
                                ReMatchSub = ReMC2(ij)
                                intTableWidthTemp += CInt(ReMatchSub.SubMatches(0))  '2009-3-20
                            Next
                            ' The widest row wins. For example, a row with <100><200> gives 300
                            ' and a row with <150> gives 150, so the result is 300.
                            If intTableWidthTemp > intWidth Then
                                intWidth = intTableWidthTemp
                            End If
                            ' The sum is reset so that each row is measured on its own.
                            intTableWidthTemp = 0
                            'Ignore none width number
                        End With
                    Next
                Else
                    .Pattern = "<td[^<>]*width:\s*([\.0-9]+)\s*pt[^<>]*>"
                    'G:compute intWidth

                    TableString = .Replace(TableString, "<$1>")
                    .Pattern = "<tr[^<>]*>(.*?)</tr>"

                    ReMC = .Execute(TableString)
                    For i = 0 To ReMC.Count - 1
                        ReMatch = ReMC(i)
                        With RE
                            .Global = True
                            .Pattern = "<([\.0-9]+)>"
                            Dim ReMatchSub As VBScript_RegExp_55.Match
                            Dim ReMC2 As VBScript_RegExp_55.MatchCollection

                            ReMC2 = .Execute(ReMatch.SubMatches(0))
                            Dim ij As Integer
                            For ij = 0 To ReMC2.Count - 1
                                ReMatchSub = ReMC2(ij)
                                intColWidth += CSng(ReMatchSub.SubMatches(0))
                            Next


                            'pt*4/3=px
                            If intColWidth > intColSum Then
                                intColSum = intColWidth
                            End If
                            intColWidth = 0
                            'Ignore none width number
                        End With
                    Next
                    intWidth = intColSum * 1.333F
                End If

            End If
        End With

        'Get Table width=? style="width:?"
        With RE
            ' With Global off, only the first table tag counts, which is the outermost table when
            ' tables are nested.
            .Global = False
            .Pattern = "<table[^<>]*width=('|"")*([0-9]+)('|"")*" 'Test propurse add *
            ReMC = .Execute(TableString)
            If ReMC.Count > 0 Then
                ReMatch = ReMC(0)
                ' The table's own width can only raise the result, never lower it, so the final
                ' value is the larger of the table width and the column or row total.
                If CInt(ReMatch.SubMatches(1)) > intWidth Then
                    intWidth = ReMatch.SubMatches(1)
                End If
            Else
                .Pattern = "<table[^<>]*width:\s*([\.0-9]+)\s*pt" 'Not HTML width ,style width, it's 1/72 in, not pix
                ReMC = .Execute(TableString)
                If ReMC.Count > 0 Then
                    ReMatch = ReMC(0)
                    ' intColSum is reused here and holds the table's point width.
                    intColSum = ReMatch.SubMatches(0)
                    If CInt(intColSum * 1.333F) > intWidth Then
                        intWidth = intColSum * 1.333F  ' pt x 4/3 = pix
                    End If
                End If

            End If
        End With


        Return intWidth
    End Function

    'Modified when HTML Editor upgrade if need
    Public Function GetImage(ByVal FilePath As String) As String()
        Dim strHTML As String = ReadTextFromHtml(FilePath)
        Dim ReMC As VBScript_RegExp_55.MatchCollection
        With RE
            .Global = True
            .IgnoreCase = True
            ' Only CrLf pairs are removed, so an img tag split across lines still matches as one
            ' tag.
            strHTML = strHTML.Replace(ControlChars.CrLf, "")
            .Pattern = "<img[^<>]*>"
            ReMC = .Execute(strHTML)
            If ReMC.Count = 0 Then
                ' Nothing is returned rather than an empty array, so callers must check for it.
                Return Nothing
            Else
                Dim RetStr As String()
                ReDim RetStr(ReMC.Count - 1)
                Dim i As Integer
                For i = 0 To ReMC.Count - 1
                    RetStr(i) = ReMC.Item(i).Value
                Next
                Return RetStr
            End If
        End With
    End Function

    'Modified when HTML Editor upgrade if need
    Public Function IsContainsMisalignedTable(ByVal FilePath As String) As Boolean
        Dim strHTML As String = ReadTextFromHtml(FilePath)
        With RE
            .IgnoreCase = True
            ' This only detects whether Word's marker is present anywhere in the file.
            .Pattern = "<\!\[if \!supportMisalignedColumns\]>"
            Return .Test(strHTML)
        End With
    End Function
#End Region

End Class

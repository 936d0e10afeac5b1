' Removes or collects the tables nested inside an HTML table string. Both functions lazily match a
' nested table from an opening tag to the next closing tag. They then lengthen the pattern by one
' more closing tag until the opening and closing counts agree. Because they share RE, each step
' sets Pattern and Global before use.
Imports System.Text.RegularExpressions
Partial Class RegExpFilter

    '------------update:2009-01-06---------------------'
    '扩动这个函数。
    '查找剔除行中的内嵌表格,
    '比较起始和结束<table>的数量，确定不包括内嵌行.
    '此函数需要外部调用?How
    '功能：删除表格里面的所有的表格【包括单元格】。
    '输入：表格内容。
    '输出：删除单元格内表格后的文字。
    '同时除去一些垃圾==语句。
    Public Function DeleteInnerTable(ByVal TableString As String) As String
        RE.IgnoreCase = True
        RE.Global = False
        Dim Ma As VBScript_RegExp_55.Match
        Dim MaCollections As VBScript_RegExp_55.MatchCollection
        Dim StartMas As VBScript_RegExp_55.MatchCollection
        Dim EndMas As VBScript_RegExp_55.MatchCollection
        Dim FirstStart As String
        Dim RegExpString As String

        RE.Pattern = "(<table[^<>]*>)"
        MaCollections = RE.Execute(TableString)
        ' The input needs at least one opening table tag, since indexing an empty match collection
        ' raises an error; this tag is restored at the end.
        FirstStart = MaCollections(0).Value

        ' Global is False, so only the first opening tag is removed, and nested tables keep theirs
        ' for the loop below.
        TableString = RE.Replace(TableString, "")

        Do
            '下面为嵌套table删除。
            RegExpString = "<table[^<>]*>.*?</table>"
            RE.Pattern = RegExpString
            RE.Global = False
            MaCollections = RE.Execute(TableString)

            If MaCollections.Count = 0 Then
                Exit Do
            End If
            Do
                Ma = MaCollections(0)
                '内嵌子表。

                RE.Global = True
                RE.Pattern = "<table[^<>]*>"
                StartMas = RE.Execute(Ma.Value)
                RE.Pattern = "</table>"
                EndMas = RE.Execute(Ma.Value)
                ' For example, '<table><table>a</table>b</table>' first matches up to the first
                ' close, giving 2 opens to 1 close, so the pattern grows to reach the second
                ' close, giving 2 and 2.
                If StartMas.Count <> EndMas.Count Then
                    RegExpString += ".*?</table>"
                    RE.Pattern = RegExpString
                    RE.Global = False
                    MaCollections = RE.Execute(TableString)
                Else
                    Exit Do
                End If
            Loop

            RE.Pattern = RegExpString
            RE.Global = False
            ' Only the first balanced match is deleted, and the outer loop repeats until no table
            ' remains.
            TableString = RE.Replace(TableString, "")
        Loop
        ' The outer closing tag was never removed, so prefixing the saved opening tag rebuilds the
        ' outer table.
        Return FirstStart + TableString

    End Function


    '将table中的所有内嵌table取出.
    '注意严格按照起始和终止
    '只取一个内嵌表,按顺序。
    '从TableString,取出InnerTable和OutterTable.
    Public Function GetInnerTable(ByVal TableString As String) As String()
        RE.IgnoreCase = True
        RE.Global = False
        Dim Ma As VBScript_RegExp_55.Match
        Dim MaCollections As VBScript_RegExp_55.MatchCollection
        Dim StartMas As VBScript_RegExp_55.MatchCollection
        Dim EndMas As VBScript_RegExp_55.MatchCollection

        Dim OuterContent As String
        Dim RegExpString As String
        Dim InnerTable() As String

        ' The greedy capture runs from the first opening tag to the last closing tag, so the
        ' submatch is the outermost table's content.
        RE.Pattern = "<table[^<>]*>(.*)</table>"
        MaCollections = RE.Execute(TableString)
        OuterContent = MaCollections(0).SubMatches(0)
        Do
            '下面为嵌套table取出。
            RegExpString = "<table[^<>]*>.*?</table>"
            RE.Pattern = RegExpString
            RE.Global = False
            MaCollections = RE.Execute(OuterContent)

            If MaCollections.Count = 0 Then
                Exit Do
            End If
            Do
                Ma = MaCollections(0)
                '内嵌子表。

                RE.Global = True
                RE.Pattern = "<table[^<>]*>"
                StartMas = RE.Execute(Ma.Value)
                RE.Pattern = "</table>"
                EndMas = RE.Execute(Ma.Value)
                If StartMas.Count <> EndMas.Count Then
                    If StartMas.Count > EndMas.Count Then
                        RegExpString += ".*?</table>"
                        RE.Pattern = RegExpString
                        RE.Global = False
                        MaCollections = RE.Execute(OuterContent)
                    End If
                Else
                    Exit Do
                End If
            Loop
            '将表格放入表格数组。
            If InnerTable Is Nothing Then
                ReDim InnerTable(0)
            Else
                ReDim Preserve InnerTable(UBound(InnerTable) + 1)
            End If
            InnerTable(UBound(InnerTable)) = Ma.Value
            RE.Pattern = RegExpString
            RE.Global = False
            '从外部table中删除内部table
            OuterContent = RE.Replace(OuterContent, "")
        Loop

        Return InnerTable
    End Function


End Class

Imports System.IO
Imports System.Text

Partial Friend Class RegExpFilter
    ''' <summary>
    ''' Returns 1 after writing or on empty text, and 0 if a replacement throws. Throws IOException
    ''' if the user cancels a failed write.
    ''' </summary>
    Public Function TableFilter(ByVal FilePath As String) As Integer
        Dim WriteResult As Integer
        Dim strText As String = ReadTextFromHtml(FilePath)
        ' New String(20) gives 21 slots, indices 0 to 20, one for each rule below.
        Dim strAll() As String = New String(20) {}
        Dim i As Integer
        Dim myStringBuilder As New StringBuilder("")
        ' Empty text counts as success, and the file is not rewritten.
        If strText = "" Then Return 1
        RE.IgnoreCase = True
        Try
            ' Every class sets padding to 0pt, which is why inline zero padding is stripped
            ' further down.
            strAll(0) = "td.sq {border:solid windowtext 1px; padding:0pt 0pt 0pt 0pt; layout-grid-mode:none;} "
            ' Class names follow these rules. "s" plus a side letter is a full solid border with
            ' that side none (st, sl, sb, sr). "n" plus a side is three solid sides with that one
            ' none (nt, nl, nb, nr). A side plus "o" is only that side solid (to, lo, bo, ro). Two
            ' side letters are those two sides solid (tl, tb, tr, lb, lr, br). Every border in
            ' these rules is 1px, whatever width the source used.
            strAll(1) = "td.st {border:solid windowtext 1px; border-top:none; padding:0pt 0pt 0pt 0pt; layout-grid-mode:none;} "
            strAll(2) = "td.sl {border:solid windowtext 1px; border-left:none; padding:0pt 0pt 0pt 0pt; layout-grid-mode:none;} "
            strAll(3) = "td.sb {border:solid windowtext 1px; border-bottom:none; padding:0pt 0pt 0pt 0pt; layout-grid-mode:none;} "
            strAll(4) = "td.sr {border:solid windowtext 1px; border-right:none; padding:0pt 0pt 0pt 0pt; layout-grid-mode:none;}"
            strAll(5) = "td.nn {border:none; padding:0pt 0pt 0pt 0pt; layout-grid-mode:none;}"
            strAll(6) = "td.to {border:none; border-top:solid windowtext 1px;padding:0pt 0pt 0pt 0pt; layout-grid-mode:none;} "
            strAll(7) = "td.lo {border:none; border-left:solid windowtext 1px; padding:0pt 0pt 0pt 0pt; layout-grid-mode:none;} "
            strAll(8) = "td.bo {border:none; border-bottom:solid windowtext 1px; padding:0pt 0pt 0pt 0pt; layout-grid-mode:none;} "
            strAll(9) = "td.ro {border:none; border-right:solid windowtext 1px; padding:0pt 0pt 0pt 0pt; layout-grid-mode:none;} "
            strAll(10) = "td.nt {border-top:none ;border-left:solid windowtext 1px;border-bottom:solid windowtext 1px;border-right:solid windowtext 1px; padding:0pt 0pt 0pt 0pt; layout-grid-mode:none;} "
            strAll(11) = "td.nl {border-top:solid windowtext 1px;border-left:none ;border-bottom:solid windowtext 1px;border-right:solid windowtext 1px; padding:0pt 0pt 0pt 0pt; layout-grid-mode:none;} "
            strAll(12) = "td.nb {border-top:solid windowtext 1px;border-left:solid windowtext 1px;border-bottom:none ;border-right:solid windowtext 1px; padding:0pt 0pt 0pt 0pt; layout-grid-mode:none;} "
            strAll(13) = "td.nr {border-top:solid windowtext 1px;border-left:solid windowtext 1px;border-bottom:solid windowtext 1px;border-right:none ; padding:0pt 0pt 0pt 0pt; layout-grid-mode:none;} "
            strAll(14) = "td.tl {border-top:solid windowtext 1px;border-left:solid windowtext 1px;border-bottom:none ;border-right:none ; padding:0pt 0pt 0pt 0pt; layout-grid-mode:none;} "
            strAll(15) = "td.tb {border-top:solid windowtext 1px;border-left:none ;border-bottom:solid windowtext 1px;border-right:none ; padding:0pt 0pt 0pt 0pt; layout-grid-mode:none;} "
            strAll(16) = "td.tr {border-top:solid windowtext 1px;border-left:none ;border-bottom:none ;border-right:solid windowtext 1px; padding:0pt 0pt 0pt 0pt; layout-grid-mode:none;} "
            strAll(17) = "td.lb {border-top:none ;border-left:solid windowtext 1px;border-bottom:solid windowtext 1px;border-right:none ; padding:0pt 0pt 0pt 0pt; layout-grid-mode:none;} "
            strAll(18) = "td.lr {border-top:none ;border-left:solid windowtext 1px;border-bottom:none ;border-right:solid windowtext 1px; padding:0pt 0pt 0pt 0pt; layout-grid-mode:none;} "
            strAll(19) = "td.br {border-top:none ;border-left:none ;border-bottom:solid windowtext 1px;border-right:solid windowtext 1px; padding:0pt 0pt 0pt 0pt; layout-grid-mode:none;} "
            strAll(20) = "table {layout-grid-mode:none;}"

            '以下是对网格类型进行匹配
            For i = 0 To strAll.Length - 1
                ' The rules are joined into one string so they can be inserted in one replacement.
                myStringBuilder.Append(strAll(i))
            Next
            ' Global is off, so the class rules go in before the first </style> only. An optional
            ' "-->" is kept in $1, which puts the rules ahead of it and inside the comment.
            ' Without a </style> no rules are added, but cells are still classed.
            RE.Global = False

             RE.Pattern = "((-->)?\s*</style>)"

             strText = RE.Replace(strText, myStringBuilder.ToString & " $1")
             ' Every later pattern must rewrite all cells, not just the first.
             RE.Global = True
            '对<P>&nsdp;</P>的替换，因为这个格式的单元格里面没有内容。为了让后面的一些格式正确匹配就去掉此格式
            RE.Pattern = "(<td[^>]*>)(\s*<p[^<>]*>)*(\s*</?span[^<>]*>)*\s*&nbsp;\s*(\s*</?span[^<>]*>)*(\s*</p>)*\s*(</td>)"
            ' $6 is the </td>, so an empty cell keeps only its opening and closing tags.
            strText = RE.Replace(strText, "$1$6")
            '以下是对高度的匹配
            RE.Pattern = "<tr>\s*(<td[^<>]*(height=[0-9]+)[^<>]*>)"
            ' A height on the first cell of an attribute-less <tr> is copied onto the row.
            ' "<tr><td width=5 height=20>" becomes "<tr height=20><td width=5 height=20>", and the
            ' next pattern then removes it from the cell.
            If RE.Test(strText) Then
                strText = RE.Replace(strText, "<tr $2>$1")
            End If
            ' The match spans the whole tag, so only one height is removed per cell.
            RE.Pattern = "(<td\s+[^<>]*)height=\s*[0-9]+([^<>]*>)"
            strText = RE.Replace(strText, "$1$2")
            ' Also removes one "height:" entry, with its optional ";", from the cell's inline
            ' style.
            RE.Pattern = "(<td\s+[^<>]*style='[^'<>]*)height:\s*[\.0-9a-z]+;?([^'<>]*'[^<>]*>)"
            strText = RE.Replace(strText, "$1$2")

            '以下的格式替换中都要判断许多情况
            '对单元格边框和文字的匹配——行向对齐方式
            RE.Pattern = "(<td\s+[^<>]*)\svalign=('|"")?center\2([^<>]*>)"
            strText = RE.Replace(strText, "$1$3")
            '单元格边框和文字的匹配——margins
            RE.Pattern = "(<td\s+[^<>]*style='[^<>']*)padding:\s*0pt\s+0pt\s+0pt\s+0pt\s*;?([^'<>]*'[^<>]*>)"
            strText = RE.Replace(strText, "$1$2")

            '对边框颜色的替换格式可分为顺序为：边框的颜色、边框的种类、空格、边框的宽度，可能不存在边框宽度，再将有颜色的边框变成没有颜色的：顺序为 种类、宽度、颜色
            RE.Pattern = "(<td\s+[^<>]*style='[^'<>]*(border):\s*solid\s)([a-z]{1,9}|#\w{6})(\s[^'<>]*)"
            If RE.Test(strText) Then
                ' $4 runs to the end of the style value, so the colour lands last and each of
                ' these five patterns rewrites at most one property per cell.
                strText = RE.Replace(strText, "$1windowtext$4; $2-color:$3;")
            End If
            RE.Pattern = "(<td\s+[^<>]*style='[^'<>]*(border-left):\s*solid\s)([a-z]{1,9}|#\w{6})(\s[^'<>]*)"
            If RE.Test(strText) Then
                strText = RE.Replace(strText, "$1windowtext$4; $2-color:$3;")
            End If
            RE.Pattern = "(<td\s+[^<>]*style='[^'<>]*(border-top):\s*solid\s)([a-z]{1,9}|#\w{6})(\s[^'<>]*)"
            If RE.Test(strText) Then
                strText = RE.Replace(strText, "$1windowtext$4; $2-color:$3;")
            End If
            RE.Pattern = "(<td\s+[^<>]*style='[^'<>]*(border-right):\s*solid\s)([a-z]{1,9}|#\w{6})(\s[^'<>]*)"
            If RE.Test(strText) Then
                strText = RE.Replace(strText, "$1windowtext$4; $2-color:$3;")
            End If
            RE.Pattern = "(<td\s+[^<>]*style='[^'<>]*(border-bottom):\s*solid\s)([a-z]{1,9}|#\w{6})(\s[^'<>]*)"
            If RE.Test(strText) Then
                strText = RE.Replace(strText, "$1windowtext$4; $2-color:$3;")
            End If
            '对boron的头改正——style='border-top:double windowtext .5pt
            RE.Pattern = "(<td\s+[^<>]*style='[^'<>]*)(border-top:\s*)double\s*windowtext\s*(\.5|1\.5)pt"
            If RE.Test(strText) Then
                strText = RE.Replace(strText, "$1$2double windowtext 2pt")
            End If
            RE.Pattern = "(<td\s+[^<>]*style='[^'<>]*)(border-left:\s*)double\s*windowtext\s*(\.5|1\.5)pt"
            If RE.Test(strText) Then
                strText = RE.Replace(strText, "$1$2double windowtext 2pt")
            End If
            RE.Pattern = "(<td\s+[^<>]*style='[^'<>]*)(border-bottom:\s*)double\s*windowtext\s*(\.5|1\.5)pt"
            If RE.Test(strText) Then
                strText = RE.Replace(strText, "$1$2double windowtext 2pt")
            End If
            RE.Pattern = "(<td\s+[^<>]*style='[^'<>]*)(border-right:\s*)double\s*windowtext\s*(\.5|1\.5)pt"
            If RE.Test(strText) Then
                strText = RE.Replace(strText, "$1$2double windowtext 2pt")
            End If

            '写入一个临时的★，防止在类后替换后再替换时弄错

            RE.Pattern = "(<td\s+[^<>]*style='[^'<>]*)border:\s*solid\s*windowtext\s*(\.25|\.5|\.75|1\.0)*pt\s*(?=('|;))"
            strText = RE.Replace(strText, "$1★A")
            RE.Pattern = "(<td\s+[^<>]*style='[^'<>]*)border-top:\s*solid\s*windowtext\s*(\.25|\.5|\.75|1\.0)*pt\s*(?=('|;))"
            strText = RE.Replace(strText, "$1★1")
            RE.Pattern = "(<td\s+[^<>]*style='[^'<>]*)border-left:\s*solid\s*windowtext\s*(\.25|\.5|\.75|1\.0)*pt\s*(?=('|;))"
            strText = RE.Replace(strText, "$1★2")
            RE.Pattern = "(<td\s+[^<>]*style='[^'<>]*)border-bottom:\s*solid\s*windowtext\s*(\.25|\.5|\.75|1\.0)*pt\s*(?=('|;))"
            strText = RE.Replace(strText, "$1★3")
            RE.Pattern = "(<td\s+[^<>]*style='[^'<>]*)border-right:\s*solid\s*windowtext\s*(\.25|\.5|\.75|1\.0)*pt\s*(?=('|;))"
            strText = RE.Replace(strText, "$1★4")

            ' ★B is a whole border of none, ★5 to ★8 are none on top, left, bottom and right. The
            ' value must end right after "none" and optional spaces.
            RE.Pattern = "(<td\s+[^<>]*style='[^'<>]*)border:\s*none\s*(?=('|;))"
            strText = RE.Replace(strText, "$1★B")
            RE.Pattern = "(<td\s+[^<>]*style='[^'<>]*)border-top:\s*none\s*(?=('|;))"
            strText = RE.Replace(strText, "$1★5")
            RE.Pattern = "(<td\s+[^<>]*style='[^'<>]*)border-left:\s*none\s*(?=('|;))"
            strText = RE.Replace(strText, "$1★6")
            RE.Pattern = "(<td\s+[^<>]*style='[^'<>]*)border-bottom:\s*none\s*(?=('|;))"
            strText = RE.Replace(strText, "$1★7")
            RE.Pattern = "(<td\s+[^<>]*style='[^'<>]*)border-right:\s*none\s*(?=('|;))"
            strText = RE.Replace(strText, "$1★8")

            '以下的匹配的顺序不能改变
            '上下左右都有的
            RE.Pattern = "(<td)(\s+[^<>]*style='[^'<>★]*)★A([^'<>★]*')"
            strText = RE.Replace(strText, "$1 class=sq$2$3")
            ' A whole solid border followed by one solid side is still solid on all four sides.
            RE.Pattern = "(<td)(\s+[^<>]*style='[^'<>★]*)★A[\s;]*★[1-4]([^'<>★]*')"
            strText = RE.Replace(strText, "$1 class=sq$2$3")

            RE.Pattern = "(<td)(\s+[^<>]*style='[^'<>★]*)★A[\s;]*★5([^'<>★]*')"
            strText = RE.Replace(strText, "$1 class=st$2$3")

            RE.Pattern = "(<td)(\s+[^<>]*style='[^'<>★]*)★A[\s;]*★6([^'<>★]*')"
            strText = RE.Replace(strText, "$1 class=sl$2$3")

            RE.Pattern = "(<td)(\s+[^<>]*style='[^'<>★]*)★A[\s;]*★7([^'<>★]*')"
            strText = RE.Replace(strText, "$1 class=sb$2$3")

            RE.Pattern = "(<td)(\s+[^<>]*style='[^'<>★]*)★A[\s;]*★8([^'<>★]*')"
            strText = RE.Replace(strText, "$1 class=sr$2$3")

            RE.Pattern = "(<td)(\s+[^<>]*style='[^'<>★]*)★B([^'<>★]*')"
            strText = RE.Replace(strText, "$1 class=nn$2$3")

            ' For ★B followed by a side marker, only that one side is solid.
            RE.Pattern = "(<td)(\s+[^<>]*style='[^'<>★]*)★B[\s;]*★1([^'<>★]*')"
            strText = RE.Replace(strText, "$1 class=to$2$3")

            RE.Pattern = "(<td)(\s+[^<>]*style='[^'<>★]*)★B[\s;]*★2([^'<>★]*')"
            strText = RE.Replace(strText, "$1 class=lo$2$3")

            RE.Pattern = "(<td)(\s+[^<>]*style='[^'<>★]*)★B[\s;]*★3([^'<>★]*')"
            strText = RE.Replace(strText, "$1 class=bo$2$3")

            RE.Pattern = "(<td)(\s+[^<>]*style='[^'<>★]*)★B[\s;]*★4([^'<>★]*')"
            strText = RE.Replace(strText, "$1 class=ro$2$3")

            ' The four-marker patterns expect the sides in the order top, left, bottom, right.
            ' Here ★5★2★3★4 is top none with the other three solid.
            RE.Pattern = "(<td)(\s+[^<>]*style='[^'<>★]*)★5[\s;]*★2[\s;]*★3[\s;]*★4([^'<>★]*')"
            strText = RE.Replace(strText, "$1 class=nt$2$3")

            RE.Pattern = "(<td)(\s+[^<>]*style='[^'<>★]*)★1[\s;]*★6[\s;]*★3[\s;]*★4([^'<>★]*')"

            strText = RE.Replace(strText, "$1 class=nl$2$3")

            RE.Pattern = "(<td)(\s+[^<>]*style='[^'<>★]*)★1[\s;]*★2[\s;]*★7[\s;]*★4([^'<>★]*')"

            strText = RE.Replace(strText, "$1 class=nb$2$3")

            RE.Pattern = "(<td)(\s+[^<>]*style='[^'<>★]*)★1[\s;]*★2[\s;]*★3[\s;]*★8([^'<>★]*')"

            strText = RE.Replace(strText, "$1 class=nr$2$3")

            ' ★1★2★7★8 is top and left solid with bottom and right none, the tl rule.
            RE.Pattern = "(<td)(\s+[^<>]*style='[^'<>★]*)★1[\s;]*★2[\s;]*★7[\s;]*★8([^'<>★]*')"

            strText = RE.Replace(strText, "$1 class=tl$2$3")

            RE.Pattern = "(<td)(\s+[^<>]*style='[^'<>★]*)★1[\s;]*★6[\s;]*★3[\s;]*★8([^'<>★]*')"

            strText = RE.Replace(strText, "$1 class=tb$2$3")

            RE.Pattern = "(<td)(\s+[^<>]*style='[^'<>★]*)★1[\s;]*★6[\s;]*★7[\s;]*★4([^'<>★]*')"

            strText = RE.Replace(strText, "$1 class=tr$2$3")

            RE.Pattern = "(<td)(\s+[^<>]*style='[^'<>★]*)★5[\s;]*★2[\s;]*★3[\s;]*★8([^'<>★]*')"

            strText = RE.Replace(strText, "$1 class=lb$2$3")

            RE.Pattern = "(<td)(\s+[^<>]*style='[^'<>★]*)★5[\s;]*★2[\s;]*★7[\s;]*★4([^'<>★]*')"

            strText = RE.Replace(strText, "$1 class=lr$2$3")

            RE.Pattern = "(<td)(\s+[^<>]*style='[^'<>★]*)★5[\s;]*★6[\s;]*★3[\s;]*★4([^'<>★]*')"

            strText = RE.Replace(strText, "$1 class=br$2$3")

            '以下对A，B，1-8的处理仍然为边框
            RE.Pattern = "★A(?=[^<>]*>)"
            If RE.Test(strText) Then
                strText = RE.Replace(strText, "border: solid windowtext 1px")
            End If
            RE.Pattern = "★1(?=[^<>]*>)"
            If RE.Test(strText) Then
                strText = RE.Replace(strText, "border-top: solid windowtext 1px")
            End If
            RE.Pattern = "★2(?=[^<>]*>)"
            If RE.Test(strText) Then
                strText = RE.Replace(strText, "border-left: solid windowtext 1px")
            End If
            RE.Pattern = "★3(?=[^<>]*>)"
            If RE.Test(strText) Then
                strText = RE.Replace(strText, "border-bottom: solid windowtext 1px")
            End If
            RE.Pattern = "★4(?=[^<>]*>)"
            If RE.Test(strText) Then
                strText = RE.Replace(strText, "border-right: solid windowtext 1px")
            End If
            RE.Pattern = "★B(?=[^<>]*>)"
            If RE.Test(strText) Then
                strText = RE.Replace(strText, "border: none")
            End If
            RE.Pattern = "★5(?=[^<>]*>)"
            If RE.Test(strText) Then
                strText = RE.Replace(strText, "border-top: none")
            End If
            RE.Pattern = "★6(?=[^<>]*>)"
            If RE.Test(strText) Then
                strText = RE.Replace(strText, "border-left: none")
            End If
            RE.Pattern = "★7(?=[^<>]*>)"
            If RE.Test(strText) Then
                strText = RE.Replace(strText, "border-bottom: none")
            End If
            RE.Pattern = "★8(?=[^<>]*>)"
            If RE.Test(strText) Then
                strText = RE.Replace(strText, "border-right: none")
            End If
        Catch ex As Exception
            ' Nothing has been written yet, so a failing pattern leaves the file as it was.
            TableFilter = 0
            Exit Function
        End Try
        ' Only a return of 1 ends the loop, and any other value prompts again. Cancel throws an
        ' IOException to the caller, leaving the file unwritten.
        Do
            WriteResult = WriteTextToHtml(FilePath, strText)
            If WriteResult = 1 Then
                Exit Do
            End If
            If MessageBox.Show(IOERROR_MESSAGE, ERROR_TITLE, MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = DialogResult.Cancel Then
                Throw New IOException
            End If
        Loop
        Return 1

    End Function

End Class

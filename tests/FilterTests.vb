' Tests of the RegExpFilter filters' rules, each on a small HTML file that the test writes and the
' filter rewrites in place, through RegExpFilter as CreateHTML makes it.
Public Class FilterTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets its own random temp folder.
    ''' Dispose deletes that folder with everything in it, including the images and pics folders
    ''' that the picture tests create.
    ''' </summary>
    Private ReadOnly mFolder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    Private ReadOnly mFile As String = Path.Combine(mFolder, "doc.htm")
    ''' <summary>
    ''' Most methods take a file path and rewrite that file. DeleteInnerTable, GetInnerTable and
    ''' GetCellWidthInfo take HTML text instead.
    ''' </summary>
    Private ReadOnly mFilter As New RegExpFilter

    ' Writes the lines with CRLF ends, as Word does, runs Filter on the file and returns its text.
    Private Function Run(ByVal Filter As Action(Of String), ByVal ParamArray Lines() As String) As String
        ' The lines are joined, not terminated, so the file has no CRLF after its last line.
        ' Expected strings built with the same Join therefore compare exactly.
        File.WriteAllText(mFile, Join(Lines, vbCrLf))
        Filter(mFile)
        ' The filter rewrites the file in place, so reading it back after the call is how every
        ' Run test sees the result.
        Return File.ReadAllText(mFile)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The delete is recursive, so subfolders made by MoveLinkedPicture tests go too.
        Directory.Delete(mFolder, True)
    End Sub

    '---------------- MsoFilter

    <Fact>
    Public Sub MsoFilterWithoutVmlRemovesWordMarkup()
        ' With VML off, the html tag loses its namespaces and the <xml> block and every behavior
        ' rule go. mso- and table-border-color-light properties leave both the style block and
        ' inline styles. The empty lang span and <o:p></o:p> are dropped, and body loses lang=JA.
        Dim html As String = Run(Sub(f) mFilter.MsoFilter(f, False),
            "<html xmlns:v=""urn:schemas-microsoft-com:vml"" xmlns:o=""urn:schemas-microsoft-com:office:office"">",
            "<head><xml><o:DocumentProperties>x</o:DocumentProperties></xml>",
            "<style>v\:* {behavior:url(#default#VML);} o\:* {behavior:url(#default#VML);} .shape {behavior:url(#default#VML);}",
            "p.a {mso-style-parent:"""";margin:0; table-border-color-light:red;}</style></head>",
            "<body lang=JA><p class=a style='mso-pagination:none;margin:0'>mso-text: kept<span lang=EN-US></span><o:p></o:p></p></body></html>")
        Assert.StartsWith("<html>", html)
        Assert.DoesNotContain("<xml>", html)
        Assert.DoesNotContain("behavior", html)
        Assert.DoesNotContain("table-border-color-light", html)
        Assert.Contains("p.a {margin:0; }", html)
        ' The words "mso-text: kept" are body text, not a style property, and they survive. In the
        ' rule, p.a keeps "margin:0; " with its trailing space once mso-style-parent is cut.
        Assert.Contains("<body><p class=a style='margin:0'>mso-text: kept</p>", html)
    End Sub

    <Fact>
    Public Sub MsoFilterWithVmlKeepsTheVmlNamespaceAndElements()
        ' With VML on, the o\:* behavior rule and the <o:p> element go, while the v\:* rule and
        ' the v: elements stay.
        Dim html As String = Run(Sub(f) mFilter.MsoFilter(f, True),
            "<html xmlns:o=""urn:schemas-microsoft-com:office:office"">",
            "<head><style>v\:* {behavior:url(#default#VML);} o\:* {behavior:url(#default#VML);}</style></head>",
            "<body><v:shape id=s1 style='width:10pt'><v:fill/></v:shape><o:p></o:p></body></html>")
        ' The html tag comes out declaring the VML namespace even though the input declared only
        ' the Office one.
        Assert.StartsWith("<html xmlns:v=""urn:schemas-microsoft-com:vml"">", html)
        Assert.Contains("v\:* {behavior:url(#default#VML);}", html)
        Assert.DoesNotContain("o\:*", html)
        Assert.Contains("<body><v:shape id=s1 style='width:10pt'><v:fill/></v:shape></body>", html)
    End Sub

    <Fact>
    Public Sub MsoFilterRecomputesThePaddingOfANamedPageWithABorder()
        ' A named page with a border gets its padding recomputed from its margin.
        Dim html As String = Run(Sub(f) mFilter.MsoFilter(f, False),
            "<html><head><style>@page Section1",
            "	{size:595.3pt 841.9pt;",
            "	margin:72.0pt 90.0pt 72.0pt 90.0pt;",
            "	border:solid windowtext .5pt;",
            "	padding:24.0pt 4.0pt 1.0pt 4.0pt;}",
            "</style></head><body></body></html>")
        ' Worked: the new padding is the margin less the old padding, side by side: 72 − 24 = 48,
        ' 90 − 4 = 86, 72 − 1 = 71 and 90 − 4 = 86.
        Assert.Contains("padding:48pt 86pt 71pt 86pt;", html)
        Assert.Contains("margin:72.0pt 90.0pt 72.0pt 90.0pt;", html)
    End Sub

    '---------------- TableFilter

    <Fact>
    Public Sub TableFilterAddsTheCellClassesAndClassesTheCells()
        Dim html As String = Run(Sub(f) mFilter.TableFilter(f),
            "<html><head><style>",
            "<!--",
            "p {margin:0}",
            "-->",
            "</style></head><body><table>",
            "<tr>",
            "<td height=20 valign=center style='border:solid windowtext 1.0pt;padding:0pt 0pt 0pt 0pt'>a</td>",
            "<td style='border:solid windowtext 1.0pt;border-left:none'><p class=x><span>&nbsp;</span></p></td>",
            "</tr></table></body></html>")
        ' The cell rules are inserted inside the style comment after the existing p rule. They
        ' start with td.sq and end with a table layout-grid-mode rule just before the closing -->.
        Assert.Matches("p \{margin:0\}\s*td\.sq \{[^}]*\}.*table \{layout-grid-mode:none;\} -->\s*</style>", html)
        ' The first cell, bordered on every side, becomes class sq. Its height moves onto the tr
        ' and valign goes. Once border and padding are taken out its style keeps only ';', with
        ' two spaces left after the class.
        Assert.Contains("<tr height=20><td class=sq  style=';'>a</td>", html)
        ' The second cell, with border-left:none, becomes sl. Its paragraph holding only &nbsp; is
        ' removed, leaving the td empty.
        Assert.Contains("<td class=sl style=''></td>", html)
    End Sub

    '---------------- CssFilter

    <Fact>
    Public Sub CssFilterDropsUnusedClassesAndRenamesTheRest()
        ' Checks how CssFilter treats used, unused and oddly named classes.
        Dim html As String = Run(Sub(f) mFilter.CssFilter(f),
            "<html><head><style><!-- a:link {color:blue} a:visited {color:purple} p.used {color:red} p.unused {color:blue} p.my-cls {margin:0} p.1abc {margin:1} --></style></head>",
            "<body><p class=used>a</p><p class=my-cls>b</p><p class=1abc>c</p></body></html>")
        ' Classes used in the body keep their rule; p.unused loses its rule. A hyphen in a class
        ' name becomes "recs" and a leading digit gets "ys" put in front, in both the rule and the
        ' class attribute. a:link and a:visited stay though the page has no link, but the space
        ' between the two rules and before --> is lost.
        Assert.Contains("p.used {color:red}", html)
        Assert.DoesNotContain("unused", html)
        Assert.Contains("p.myrecscls {margin:0}", html)
        Assert.Contains("<p class=myrecscls>b</p>", html)
        Assert.Contains("p.ys1abc {margin:1}", html)
        Assert.Contains("<p class=ys1abc>c</p>", html)
        Assert.Contains("a:link {color:blue}a:visited {color:purple}--></style>", html)
    End Sub

    <Fact>
    Public Sub CssFilterKeepsTheTextBeforeTheHtmlTag()
        ' A DOCTYPE line before <html> comes back unchanged. So does the rest of the page, whose
        ' only class is used.
        Dim page() As String = {"<!DOCTYPE html>", "<html><head><style><!-- p.used {color:red} --></style></head><body><p class=used>a</p></body></html>"}
        Assert.Equal(Join(page, vbCrLf), Run(Sub(f) mFilter.CssFilter(f), page))
    End Sub

    <Fact>
    Public Sub CssFilterDropsAnUnusedPseudoClassRuleWithItsSelector()
        ' Unlike a:link and a:visited in the test above, an a:hover rule is removed together with
        ' its selector when the page does not use it.
        Assert.Equal("<html><head><style><!-- p {margin:0} --></style></head><body><p>a</p></body></html>",
                     Run(Sub(f) mFilter.CssFilter(f), "<html><head><style><!-- a:hover {color:red} p {margin:0} --></style></head><body><p>a</p></body></html>"))
    End Sub

    '---------------- ColGroupingInner and ColGroupingOuter

    <Fact>
    Public Sub ColGroupingInnerGivesATableWithCellWidthsAColgroupScaledToItsWidth()
        ' Worked: the cells add up to 100 + 200 = 300 against the table's 600, a factor of 2, so
        ' the cols get 200 and 400. Each td loses its width, leaving a space in the tag, and the
        ' table tag also gains a trailing space.
        Dim html As String = Run(Sub(f) mFilter.ColGroupingInner(f),
            "<body><table width=600><tr><td width=100>a</td><td width=200>b</td></tr></table></body>")
        Assert.Equal("<body><table width=600 ><colgroup><col width=200><col width=400></colgroup><tr><td >a</td><td >b</td></tr></table></body>", html)
    End Sub

    <Fact>
    Public Sub ColGroupingInnerTakesTheWidthsOfALaterRowWhenTheFirstRowHasNone()
        ' The first row's colspan cell has no width, so the widths come from the second row. The
        ' table had no width, so it gets their sum, 100 + 200 = 300, and the cols keep 100 and
        ' 200.
        Dim html As String = Run(Sub(f) mFilter.ColGroupingInner(f),
            "<body><table><tr><td colspan=2>h</td></tr><tr><td width=100>a</td><td width=200>b</td></tr></table></body>")
        Assert.Equal("<body><table width=300><colgroup><col width=100><col width=200></colgroup><tr><td colspan=2>h</td></tr><tr><td >a</td><td >b</td></tr></table></body>", html)
    End Sub

    <Fact>
    Public Sub ColGroupingOuterGivesATableWithCellWidthsAColgroupAndLeavesANestedTableInPlace()
        ' The outer table gets cols 200 and 400 as in the inner case and its td widths go. The
        ' nested table, its td width=5 included, is left as it was. The expected outer width is
        ' 602.
        Dim html As String = Run(Sub(f) mFilter.ColGroupingOuter(f),
            "<body><table width=600><tr><td width=100><table><tr><td width=5>x</td></tr></table></td><td width=200>b</td></tr></table></body>")
        Assert.Equal("<body><table width=602 ><colgroup><col width=200><col width=400></colgroup><tr><td ><table><tr><td width=5>x</td></tr></table></td><td >b</td></tr></table></body>", html)
    End Sub

    <Fact>
    Public Sub ColGroupingOuterMovesAPointWidthOntoTheColAsAWidth()
        ' A width in pt from the cell's style moves onto its col, beside the scaled width
        ' attribute.
        Dim html As String = Run(Sub(f) mFilter.ColGroupingOuter(f),
            "<body><table width=600><tr><td width=100 style='width:75pt'>a</td><td width=200>b</td></tr></table></body>")
        Assert.Contains("<colgroup><col width=200 style='width:75pt'><col width=400></colgroup>", html)
    End Sub

    <Fact>
    Public Sub ColGroupingLeavesATableThatHasAColgroup()
        ' Both groupings leave a table that already has a colgroup exactly as it was, td width
        ' included.
        Dim table As String = "<body><table width=600><colgroup><col width=300></colgroup><tr><td width=100>a</td></tr></table></body>"
        Assert.Equal(table, Run(Sub(f) mFilter.ColGroupingInner(f), table))
        Assert.Equal(table, Run(Sub(f) mFilter.ColGroupingOuter(f), table))
    End Sub

    '---------------- EdinetOptions

    Private ReadOnly mEdinetPage() As String = {"<body><script>alert(1)</script><input type=text>",
        "<form action=""/send""><p>in form</p></form>",
        "<a href=""http://example.com/"">link</a> <a href=""#top"">top</a></body>"}

    <Fact>
    Public Sub EdinetOptionsWithTagsRemovesTheListedTagsAndKeepsTheFormsContent()
        ' With the tags option, the script and input tags go, and so do the form tags, though the
        ' form's paragraph stays. The CRLFs between the joined lines go too, and the links are
        ' untouched.
        Dim html As String = Run(Sub(f) mFilter.EdinetOptions(f, True, False), mEdinetPage)
        Assert.Equal("<body><p>in form</p><a href=""http://example.com/"">link</a> <a href=""#top"">top</a></body>", html)
    End Sub

    <Fact>
    Public Sub EdinetOptionsWithLinksKeepsOnlyTheTextOfHttpLinks()
        ' With the links option, the http link becomes its bare text and loses the space after it.
        ' The #top link and the script stay.
        Dim html As String = Run(Sub(f) mFilter.EdinetOptions(f, False, True), mEdinetPage)
        Assert.EndsWith("link<a href=""#top"">top</a></body>", html)
        Assert.Contains("<script>", html)
    End Sub

    <Fact>
    Public Sub EdinetOptionsChangeNothingWithBothOff()
        ' With both options off the file is unchanged, CRLFs included.
        Assert.Equal(Join(mEdinetPage, vbCrLf), Run(Sub(f) mFilter.EdinetOptions(f, False, False), mEdinetPage))
    End Sub

    '---------------- InsertContentsAlignment and TextBoxPosition

    <Fact>
    Public Sub InsertContentsAlignmentCentresTheBody()
        ' The center tags go just inside body, and body keeps its lang attribute.
        Assert.Equal("<html><body lang=JA><center><p>a</p></center></body></html>",
                     Run(Sub(f) mFilter.InsertContentsAlignment(f, "center"), "<html><body lang=JA><p>a</p></body></html>"))
    End Sub

    <Fact>
    Public Sub TextBoxPositionWrapsAnAbsoluteTextBoxInARelativeSpan()
        ' The absolute span keeps its own style and is wrapped in a relative span.
        Assert.Equal("<body><span style='position:relative;'><span style='position:absolute;z-index:1'><table><tr><td>t</td></tr></table></span></span></body>",
                     Run(Sub(f) mFilter.TextBoxPosition(f), "<body><span style='position:absolute;z-index:1'><table><tr><td>t</td></tr></table></span></body>"))
    End Sub

    '---------------- MergeStyle

    <Fact>
    Public Sub MergeStyleMovesTheSpanStyleOntoTheParagraphAndConvertsFontSizes()
        ' In the style block, the selector p.MsoNormal, li.MsoNormal, div.MsoNormal becomes p, li,
        ' div, and its 9pt font-size becomes 12px.
        Dim html As String = Run(Sub(f) mFilter.MergeStyle(f),
            "<html><head><style><!-- p.MsoNormal, li.MsoNormal, div.MsoNormal {margin:0; line-height:9pt; font-size:9.0pt;} --></style></head>",
            "<body><p class=MsoNormal><span style='font-size:10.5pt'>t</span></p><p style='margin-bottom:.0001pt;font-size:5.0pt'>u</p></body></html>")
        ' Worked: the span's 10.5pt becomes 10.5 × 4 / 3 = 14px and moves onto the paragraph. The
        ' paragraph loses its MsoNormal class, leaving two spaces. The inline 5.0pt gives 6.67 and
        ' is written 6px, so the fraction is dropped, and margin-bottom:.0001pt is removed.
        Assert.Contains("<p  style='font-size:14px'>t</p>", html)
        Assert.Contains("<p style='font-size:6px'>u</p>", html)
        ' The rule's 9pt line-height is 12px, no more than its font-size, so it grows by 1px.
        Assert.Contains("p, li, div {margin:0; line-height:13px; font-size:12px;}", html)
    End Sub

    <Fact>
    Public Sub MergeStyleRenamesMsoNormalWhereAPlainParagraphRuleExists()
        Dim html As String = Run(Sub(f) mFilter.MergeStyle(f),
            "<html><head><style>p {margin:0} p.MsoNormal {margin:0}</style></head>",
            "<body><p class=MsoNormal>t</p></body></html>")
        ' Where a plain p rule already exists, MsoNormal paragraphs are renamed nml in the body
        ' rather than losing their class, and the p.MsoNormal rule itself stays.
        Assert.Contains("<p class=nml>t</p>", html)
        Assert.Contains("p.MsoNormal {margin:0}", html)
    End Sub

    '---------------- OrganizeTags

    Private ReadOnly mSpacedPage() As String = {"<html><head><style><!-- p, li, div {margin:0} --></style></head>",
        "<body><p style='letter-spacing:1.5pt'>t</p></body></html>"}

    <Fact>
    Public Sub OrganizeTagsWithoutWebSpacingDoublesLetterSpacing()
        ' Without web spacing, 1.5pt doubles to 3pt and the p, li, div rule gets letter-spacing:0
        ' appended after a semicolon.
        Dim html As String = Run(Sub(f) mFilter.OrganizeTags(f, False), mSpacedPage)
        Assert.Contains("<p style='letter-spacing:3pt'>t</p>", html)
        Assert.Contains("p, li, div {margin:0;letter-spacing:0;}", html)
    End Sub

    <Fact>
    Public Sub OrganizeTagsDoublesEachLetterSpacingOnce()
        ' Worked: 1pt and 2pt must become 2pt and 4pt. A pass that replaced every 1pt and then
        ' every 2pt across the whole text would turn the first into 4pt as well.
        Dim html As String = Run(Sub(f) mFilter.OrganizeTags(f, False), "<body><p style='letter-spacing:1pt'>a</p><p style='letter-spacing:2pt'>b</p></body>")
        Assert.Contains("<p style='letter-spacing:2pt'>a</p>", html)
        Assert.Contains("<p style='letter-spacing:4pt'>b</p>", html)
    End Sub

    <Fact>
    Public Sub OrganizeTagsWithWebSpacingKeepsLetterSpacing()
        ' With web spacing, the inline 1.5pt and the p, li, div rule are both left as they were.
        Dim html As String = Run(Sub(f) mFilter.OrganizeTags(f, True), mSpacedPage)
        Assert.Contains("<p style='letter-spacing:1.5pt'>t</p>", html)
        Assert.Contains("p, li, div {margin:0}", html)
    End Sub

    '---------------- InsertPadding, InsertBodyMargin and InsertMETA

    Private Const PAGE As String = "@page Section1 {size:595.3pt 841.9pt; margin:72pt 90pt 72pt 90pt;}"
    ''' <summary>
    ''' Both pages are 595.3pt wide with 90pt side margins, so the 415.3 passed as text width is
    ''' 595.3 − 90 − 90. BORDERED_PAGE adds a border and 1pt 4pt padding.
    ''' </summary>
    Private Const BORDERED_PAGE As String = "@page Section1 {size:595.3pt 841.9pt; margin:72pt 90pt 72pt 90pt; border:solid windowtext .5pt; padding:1pt 4pt 1pt 4pt;}"

    Private Function Padded(ByVal Page As String, ByVal IsFixWidth As Boolean) As String
        ' Padded passes 0 and "415.3" to InsertPadding, and the div.Section1 rule is the one that
        ' receives the added properties.
        Return Run(Sub(f) mFilter.InsertPadding(f, 0, "415.3", IsFixWidth),
                   "<html><head><style><!-- " & Page & " div.Section1 {page:Section1;} --></style></head><body><div class=Section1></div></body></html>")
    End Function

    <Fact>
    Public Sub InsertPaddingWithoutPageBorders()
        ' Worked: without a page border the section gets padding-left 1pt. With a fixed width its
        ' width is 415.3 + 1 = 416.3pt; without one no width is written.
        Assert.Contains("div.Section1 {page:Section1; padding-left: 1pt;width: 416.3pt;}", Padded(PAGE, True))
        Assert.Contains("div.Section1 {page:Section1; padding-left: 1pt;}", Padded(PAGE, False))
    End Sub

    <Fact>
    Public Sub InsertPaddingWithPageBordersMovesThemOntoTheSection()
        ' Worked: the section's margin is the page margin less the page padding, 72 − 1 = 71 and
        ' 90 − 4 = 86. The border and padding are copied onto it, and the fixed width is 424.3pt,
        ' 9pt above the 415.3 passed in.
        Assert.Contains("div.Section1 {page:Section1; margin: 71pt 86pt 71pt 86pt;border:solid windowtext .5pt;padding:1pt 4pt 1pt 4pt;width: 424.3pt;}",
                        Padded(BORDERED_PAGE, True))
        Assert.Contains("div.Section1 {page:Section1; margin: 71pt 86pt 71pt 86pt;border:solid windowtext .5pt;padding:1pt 4pt 1pt 4pt;}",
                        Padded(BORDERED_PAGE, False))
    End Sub

    <Fact>
    Public Sub InsertBodyMarginAddsTheBodyRuleToTheFirstStyle()
        ' The body rule goes at the start of the first style comment only, set between tabs, and
        ' the second style block is untouched. The four numbers fill left, right, top and bottom
        ' in that order.
        Assert.Equal("<head><style><!--" & vbTab & "body {margin-left: 1;margin-right: 2;margin-top: 3;margin-bottom: 4;}" & vbTab & " p {margin:0} --></style><style><!-- --></style></head>",
                     Run(Sub(f) mFilter.InsertBodyMargin(f, 1, 2, 3, 4), "<head><style><!-- p {margin:0} --></style><style><!-- --></style></head>"))
    End Sub

    <Fact>
    Public Sub InsertMetaReplacesTheOldMetaTagsWithTheChosenOnes()
        Dim html As String = Run(Sub(f) mFilter.InsertMETA(True, "A", "", "D", "", "", True, False, f),
            "<html><head>",
            "<meta name=Generator content=""Word"">",
            "<title>t</title></head></html>")
        Assert.Equal(Join({"<html><head>",
            "<meta http-equiv=""Content-Type"" content=""text/html; charset=UTF-8"">",
            "<meta name=""Author"" content=""A"">",
            "<meta name=""Description"" content=""D"">",
            "<meta http-equiv=""Pragma"" content=""no-cache"">",
            "<title>t</title></head></html>"}, vbCrLf), html)
    End Sub

    '---------------- Pictures, encodings and reading

    <Fact>
    Public Sub ChangeImgSrcPointsThePicturesAtThePicturesFolder()
        ' Worked: "doc%201.files\image001.png" with a backslash and "./doc%201.files/image002.gif"
        ' both become "images/doc%201" plus the picture name. The name is given as "doc 1" yet is
        ' matched and kept in its %20 form.
        Assert.Equal("<img src=""images/doc%201image001.png""><img src=""images/doc%201image002.gif"">",
                     Run(Sub(f) mFilter.ChangeImgSrc(f, "images", "doc 1"), "<img src=""doc%201.files\image001.png""><img src=""./doc%201.files/image002.gif"">"))
    End Sub

    <Fact>
    Public Sub ChangeImgSrcTakesADocumentNameWithPatternCharacters()
        ' +, [ and ] in the document name are matched as plain characters, not as pattern syntax.
        Assert.Equal("<img src=""images/a+b[1]image001.png"">",
                     Run(Sub(f) mFilter.ChangeImgSrc(f, "images", "a+b[1]"), "<img src=""a+b[1].files/image001.png"">"))
    End Sub

    <Fact>
    Public Sub MoveLinkedPictureCopiesALinkedPictureIntoThePicturesFolder()
        Dim pictures As String = Directory.CreateDirectory(Path.Combine(mFolder, "images")).FullName
        Directory.CreateDirectory(Path.Combine(mFolder, "pics"))
        File.WriteAllText(Path.Combine(mFolder, "pics", "a.png"), "png")
        Dim result As Integer

        ' A picture linked by a relative path is copied with its content into the pictures folder.
        ' The src then points at images/a.png, and 1 is returned.
        Dim html As String = Run(Sub(f) result = mFilter.MoveLinkedPicture(f, "images", pictures), "<img src=""pics/a.png"">")

        Assert.Equal(1, result)
        Assert.Equal("<img src=""images/a.png"">", html)
        Assert.Equal("png", File.ReadAllText(Path.Combine(pictures, "a.png")))
    End Sub

    <Fact>
    Public Sub MoveLinkedPictureGivesMinusOneForAMissingPicture()
        Dim pictures As String = Directory.CreateDirectory(Path.Combine(mFolder, "images")).FullName
        Dim result As Integer

        ' A relative src whose file does not exist is left as it was, and -1 is returned.
        Assert.Equal("<img src=""../gone.png"">", Run(Sub(f) result = mFilter.MoveLinkedPicture(f, "images", pictures), "<img src=""../gone.png"">"))
        Assert.Equal(-1, result)
    End Sub

    <Fact>
    Public Sub MoveLinkedPictureLeavesAPictureOnTheWeb()
        Dim pictures As String = Directory.CreateDirectory(Path.Combine(mFolder, "images")).FullName
        Directory.CreateDirectory(Path.Combine(mFolder, "pics"))
        File.WriteAllText(Path.Combine(mFolder, "pics", "a.png"), "png")
        Dim result As Integer

        ' An http src is left alone, and the result is still 1.
        Dim html As String = Run(Sub(f) result = mFilter.MoveLinkedPicture(f, "images", pictures), "<img src=""pics/a.png""><img src=""http://example.com/b.png"">")

        Assert.Equal(1, result)
        Assert.Equal("<img src=""images/a.png""><img src=""http://example.com/b.png"">", html)
    End Sub

    <Fact>
    Public Sub WriteInUtf8WritesTheTextWithAByteOrderMark()
        ' The text is first written in Encoding.Default, the form WriteInUTF8 then converts.
        File.WriteAllText(mFile, "<p>日本語</p>", Text.Encoding.Default)

        ' WriteInUTF8 returns 1, and the file then starts with the UTF-8 byte order mark followed
        ' by the same text.
        Assert.Equal(1, mFilter.WriteInUTF8(mFile))

        Dim bytes As Byte() = File.ReadAllBytes(mFile)
        Assert.Equal({239, 187, 191}, bytes.Take(3).Select(Function(b) CInt(b)))
        Assert.Equal("<p>日本語</p>", Text.Encoding.UTF8.GetString(bytes, 3, bytes.Length - 3))
    End Sub

    <Fact>
    Public Sub WriteInUtf8LeavesAFileItCannotRead()
        ' For a file named doc.HTM, WriteInUTF8 returns 0 and the file keeps its text.
        Dim other As String = Path.Combine(mFolder, "doc.HTM")
        File.WriteAllText(other, "<p>a</p>")
        Assert.Equal(0, mFilter.WriteInUTF8(other))
        Assert.Equal("<p>a</p>", File.ReadAllText(other))
    End Sub

    <Fact>
    Public Sub ReadTextFromHtmlReadsOnlyHtmFiles()
        Dim other As String = Path.Combine(mFolder, "doc.html")
        File.WriteAllText(other, "<p>a</p>")
        ' ReadTextFromHtml gives an empty string, not the file's text, for a .html file.
        Assert.Equal("", mFilter.ReadTextFromHtml(other))
    End Sub

    '---------------- Tables

    Private Const NESTED As String = "<table width=320><tr><td>a<table><tr><td>x</td></tr></table></td></tr></table>"

    <Fact>
    Public Sub IsContainsMisalignedTableLooksForWordsMarker()
        ' The misaligned-table check looks for the <![if !supportMisalignedColumns]> marker; the
        ' same table without it gives False.
        File.WriteAllText(mFile, "<table><![if !supportMisalignedColumns]><tr></tr><![endif]></table>")
        Assert.True(mFilter.IsContainsMisalignedTable(mFile))
        File.WriteAllText(mFile, "<table><tr></tr></table>")
        Assert.False(mFilter.IsContainsMisalignedTable(mFile))
    End Sub

    <Fact>
    Public Sub GetTableGivesEachOuterTableWhole()
        ' GetTable returns each outermost table as one string, nested table included, in document
        ' order, and leaves out the text between tables.
        File.WriteAllText(mFile, Join({"<body>" & NESTED, "<p>b</p><table><tr><td>c</td></tr></table></body>"}, vbCrLf))
        Assert.Equal({NESTED, "<table><tr><td>c</td></tr></table>"}, mFilter.GetTable(mFile))
    End Sub

    <Fact>
    Public Sub DeleteInnerTableAndGetInnerTableSplitANestedTable()
        ' DeleteInnerTable keeps the outer table and the cell's own text "a" but cuts the nested
        ' table, and GetInnerTable returns that nested table alone.
        Assert.Equal("<table width=320><tr><td>a</td></tr></table>", mFilter.DeleteInnerTable(NESTED))
        Assert.Equal({"<table><tr><td>x</td></tr></table>"}, mFilter.GetInnerTable(NESTED))
    End Sub

    <Fact>
    Public Sub GetCellWidthInfoSumsTheWideColumnsOfEachCell()
        ' Worked: the marker row's columns are 100, 20 and 200, and with 30 passed the 20 column
        ' does not count. The first cell, spanning the 100 and 20 columns, gets 100 and the second
        ' gets 200. 320 is both the table's attribute and the sum of the three columns.
        Dim info As RegExpFilter.TCellWidthInfo = mFilter.GetCellWidthInfo(
            "<table width=320><tr><td colspan=2 width=120>a</td><td width=200>b</td></tr>" &
            "<![if !supportMisalignedColumns]><tr height=0><td width=100></td><td width=20></td><td width=200></td></tr><![endif]></table>", 30)
        Assert.Equal("100,200", info.CellWidth)
        Assert.Equal("320", info.TableWidth)
    End Sub

End Class

' Tests of the conversion, through the form's own start and cancel buttons and the stand-ins of
' stubs/, on documents saved as Web pages that each test writes.
Public Class ConversionTests
    Inherits FormTestBase

    ''' <summary>
    ''' Each test writes its documents into this docs folder under mDesktop and passes the same name
    ''' to SelectFolder. The converted pages, and the images folder, are then looked for beside the
    ''' sources here.
    ''' </summary>
    Private ReadOnly mFolder As String = Path.Combine(mDesktop, "docs")

    ' A document as Word saves a Web page, with a picture in "<Name>.files" beside it.
    Private Sub WriteDocument(ByVal Name As String)
        ' The picture folder is named after the document. The default test expects this folder to
        ' be gone after the run, and expects its picture to sit in images as Reportimage001.png,
        ' with the document name put in front of the file name.
        Directory.CreateDirectory(Path.Combine(mFolder, Name & ".files"))
        ' A few bytes stand in for the picture data. No test reads them back; the tests only check
        ' where the file ends up.
        File.WriteAllBytes(Path.Combine(mFolder, Name & ".files", "image001.png"), {137, 80, 78, 71})
        ' The file has a .doc name but holds HTML, which is all the stub add-in's OpenDocument
        ' asks for: an existing file containing "<html". Its @page Section1 block is what
        ' dGetTextWidth measures: 595.3 less two 88.3pt margins gives 418.7pt. The mso-
        ' properties, the <xml> block and the two bordered cells, the second with
        ' border-left:none, are what the default test checks were removed or classed.
        File.WriteAllText(Path.Combine(mFolder, Name & ".doc"), Join({
            "<html xmlns:v=""urn:schemas-microsoft-com:vml""",
            "xmlns:o=""urn:schemas-microsoft-com:office:office""",
            "xmlns:w=""urn:schemas-microsoft-com:office:word""",
            "xmlns=""http://www.w3.org/TR/REC-html40"">",
            "<head>",
            "<meta http-equiv=Content-Type content=""text/html; charset=utf-8"">",
            "<meta name=Generator content=""Microsoft Word 11"">",
            "<title>" & Name & "</title>",
            "<!--[if gte mso 9]><xml>",
            " <o:DocumentProperties>",
            "  <o:Author>someone</o:Author>",
            " </o:DocumentProperties>",
            "</xml><![endif]-->",
            "<style>",
            "<!--",
            " p.MsoNormal, li.MsoNormal, div.MsoNormal",
            "	{margin:0mm;",
            "	margin-bottom:.0001pt;",
            "	mso-pagination:none;",
            "	font-size:10.5pt;}",
            "@page Section1",
            "	{size:595.3pt 841.9pt;",
            "	margin:99.25pt 88.3pt 85.05pt 88.3pt;",
            "	mso-header-margin:42.55pt;}",
            "div.Section1",
            "	{page:Section1;}",
            "-->",
            "</style>",
            "</head>",
            "<body lang=JA>",
            "<div class=Section1>",
            "<p class=MsoNormal><span lang=EN-US style='mso-bidi-font-size:10.5pt'>Hello</span></p>",
            "<table class=MsoTableGrid border=1 cellspacing=0 cellpadding=0 style='border-collapse:collapse;border:none;mso-border-alt:solid windowtext .5pt'>",
            " <tr>",
            "  <td width=100 valign=top style='width:75pt;border:solid windowtext 1.0pt;mso-border-alt:solid windowtext .5pt;padding:0mm 5.4pt 0mm 5.4pt'>",
            "  <p class=MsoNormal>A</p>",
            "  </td>",
            "  <td width=200 valign=top style='width:150pt;border:solid windowtext 1.0pt;border-left:none;padding:0mm 5.4pt 0mm 5.4pt'>",
            "  <p class=MsoNormal>B</p>",
            "  </td>",
            " </tr>",
            "</table>",
            "<p class=MsoNormal><img width=32 height=32 src=""" & Name & ".files/image001.png""></p>",
            "</div>",
            "</body>",
            "</html>"}, vbCrLf))
    End Sub

    ''' <summary>
    ''' Convert clicks Start and checks at once that Start is disabled and Cancel enabled, so the
    ''' click returns while the work runs on mThread. It then blocks until that thread has ended, so
    ''' every assertion after a Convert sees a finished run.
    ''' </summary>
    Private Sub Convert()
        mForm.btnStart.PerformClick()
        Assert.False(mForm.btnStart.Enabled)
        Assert.True(mForm.btnCancel.Enabled)
        WaitFor(Function() Not mForm.mThread.IsAlive)
    End Sub

    ''' <summary>
    ''' With the form's default options the page goes to Report.htm beside its source, without mso-
    ''' properties or the &lt;xml&gt; block. Its two cells are classed sq and sl, and the picture is
    ''' moved from Report.files into images.
    ''' </summary>
    <Fact>
    Public Sub DefaultOptionsWriteTheCleanedHtmlAndMoveThePicture()
        WriteDocument("Report")
        SelectFolder("docs")

        Convert()

        Dim html As String = File.ReadAllText(Path.Combine(mFolder, "Report.htm"))
        Assert.DoesNotContain("mso-", html)
        Assert.DoesNotContain("<xml>", html)
        Assert.Contains("<td class=sq", html)
        Assert.Contains("<td class=sl", html)
        Assert.Contains("src=""images/Reportimage001.png""", html)
        Assert.True(File.Exists(Path.Combine(mFolder, "images", "Reportimage001.png")))
        Assert.False(Directory.Exists(Path.Combine(mFolder, "Report.files")))
        ' The stub add-in logs each cleaning step under its method name, so FirstPageOnly in
        ' txtReport shows that the add-in's log reached the report. The next line checks the
        ' closing no-errors line.
        Assert.Contains("FirstPageOnly", mForm.txtReport.Text)
        Assert.Contains("[〇]エラーはありませんでした", mForm.txtReport.Text)
        ' At the end the progress bar stands at its maximum, and the buttons are back to Start
        ' enabled and Cancel disabled.
        Assert.Equal(mForm.ProgressBar1.Maximum, mForm.ProgressBar1.Value)
        Assert.True(mForm.btnStart.Enabled And Not mForm.btnCancel.Enabled)
    End Sub

    ''' <summary>
    ''' Sets several output options for one run and checks the mark each leaves on the single output
    ''' file.
    ''' </summary>
    <Fact>
    Public Sub OutputOptionsTogether()
        WriteDocument("Report")
        SelectFolder("docs")
        mForm.rdbHTML.Checked = True
        mForm.CheckBoxChrCode.Checked = True
        mForm.txtAuthor.Text = "著者"
        mForm.txtKeywords.Text = "key"
        mForm.OptMargin.Checked = True
        mForm.nudLeftMargin.Value = 10
        mForm.OptPageWidth.Checked = True
        mForm.rdbAlignCenter.Checked = True

        Convert()

        ' With rdbHTML checked the page is written as Report.html, and no Report.htm is made.
        Assert.False(File.Exists(Path.Combine(mFolder, "Report.htm")))
        Dim bytes As Byte() = File.ReadAllBytes(Path.Combine(mFolder, "Report.html"))
        ' The first three bytes must be the UTF-8 byte order mark, and the charset meta below must
        ' name UTF-8 to match.
        Assert.Equal({239, 187, 191}, bytes.Take(3).Select(Function(b) CInt(b)))
        Dim html As String = Text.Encoding.UTF8.GetString(bytes)
        Assert.Contains("<meta http-equiv=""Content-Type"" content=""text/html; charset=UTF-8"">", html)
        Assert.Contains("<meta name=""Author"" content=""著者"">", html)
        Assert.Contains("<meta name=""Keywords"" content=""key"">", html)
        ' The 10 from nudLeftMargin becomes margin-left, written without a unit; the other three
        ' sides are 0.
        Assert.Contains("body {margin-left: 10;margin-right: 0;margin-top: 0;margin-bottom: 0;}", html)
        ' 595.3pt less the 88.3pt margins, plus the 1pt that InsertPadding adds to the left padding.
        Assert.Contains("padding-left: 1pt;width: 419.7pt;", html)
        ' rdbAlignCenter puts a center tag straight after the body tag, whitespace aside.
        Assert.Matches("<body[^>]*>\s*<center>", html)
    End Sub

    <Fact>
    Public Sub ADocumentThatNoLongerOpensIsReportedAndTheNextStillConverts()
        WriteDocument("First")
        WriteDocument("Second")
        SelectFolder("docs")
        ' First.doc is deleted after SelectFolder, yet the report must still say it could not be
        ' opened. The stub's OpenDocument returns 0 for a missing file, and Second must still be
        ' converted after that failure.
        File.Delete(Path.Combine(mFolder, "First.doc"))

        Convert()

        Assert.Contains("[×]First.docを開けませんでした", mForm.txtReport.Text)
        Assert.False(File.Exists(Path.Combine(mFolder, "First.htm")))
        Assert.True(File.Exists(Path.Combine(mFolder, "Second.htm")))
    End Sub

    <Fact>
    Public Sub CancelStopsARunAndTurnsTheButtonsBack()
        ' Forty documents keep the run going long enough for Cancel to arrive before the last one
        ' is converted.
        For i As Integer = 1 To 40
            WriteDocument("Report" & i)
        Next
        SelectFolder("docs")
        mForm.btnStart.PerformClick()
        ' Cancel is pressed only once the report contains ファイル名, so it stops a run that has
        ' already written to the report.
        WaitFor(Function() mForm.txtReport.Text.Contains("ファイル名"))

        mForm.btnCancel.PerformClick()
        WaitFor(Function() Not mForm.mThread.IsAlive)

        ' The report must end with the cancellation line. Report40 must not exist, showing that
        ' the run stopped before its last document.
        Assert.EndsWith("[×]処理がキャンセルされました", mForm.txtReport.Text)
        Assert.True(mForm.btnStart.Enabled And Not mForm.btnCancel.Enabled)
        Assert.False(File.Exists(Path.Combine(mFolder, "Report40.htm")))
    End Sub

End Class

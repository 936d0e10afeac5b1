' Converts each document ticked in the form's list into an HTML file. A hidden Word instance and a
' COM add-in open the document, run a fixed series of formatting passes and export it.
' RegExpFilter then rewrites the exported file on disk, and images are moved into a shared side
' folder. Create reads every option straight from the form, writes status and report text back to
' it, and raises Progress and StepJob so listeners can follow each file and each step. Word is
' started once per Create call, shared by all files, and always quit in the final block.
Imports Word = Microsoft.Office.Interop.Word
Imports Office = Microsoft.Office.Interop.Office
Imports System.IO
Imports System.Threading


''' <summary>
''' Runs one conversion batch per Create call, which reads its inputs from the form passed to the
''' constructor.
''' </summary>
Public Class CreateHTML
    ''' <summary>
    ''' Item is 0 before the file loop, the 1-based file index inside it, and -1 at the end. Status
    ''' 1 means a file is starting, 2 means the HTML stage, 3 means the file is done (even after an
    ''' error), 4 means it could not be opened, and 0 means the batch is over.
    ''' </summary>
    Public Event Progress(ByVal Item As Integer, ByVal Status As Integer)
    Public Event FinishJob()
    Public Event StartJob()
    ''' <summary>
    ''' The count labels the step just reached. It is reset with 0 after each file, and some labels
    ''' are raised more than once per file.
    ''' </summary>
    Public Event StepJob(ByVal count As Integer)
    ''' <summary>
    ''' The form supplies the checked file list, the output directory, every option control, and the
    ''' gblnFirstTime flag. It receives the report text and the status bar text.
    ''' </summary>
    Private mrefForm As KgHTMLWordMain
    ''' <summary>
    ''' A new instance is created at the start of each Create call and shared by every file in that
    ''' batch.
    ''' </summary>
    Private clsRegExpFilter As RegExpFilter
    Public Sub New(ByVal frm As KgHTMLWordMain)
        MyBase.New()
        mrefForm = frm
    End Sub

    ''' <summary>
    ''' Runs synchronously and touches form controls directly. Errors for one file are caught inside
    ''' the loop, so the batch moves on to the next file. Errors outside that inner block, or a
    ''' thread abort, end the whole batch. In every case the Finally block quits Word and raises
    ''' FinishJob.
    ''' </summary>
    Public Sub Create()

        Dim objWordApplication As Word.ApplicationClass
        Dim objAddInContext As Object
        Dim objSrcFile As FileInfo
        Dim objShape As FileInfo
        Dim intResult As Integer
        Dim i As Integer
        ' Has two jobs. It first guards the FirstPageOnly call, then carries the web-spacing test
        ' result into OrganizeTags.
        Dim blnOprSuccess As Boolean
        Dim strOutNamewk As String
        Dim strErrMsg As String
        Dim nowDate As Date
        Dim strReportLog As String
        Dim sngIndent As Single
        Dim strWidth As String
        Dim objFolderName As DirectoryInfo
        Dim objFuzuiName As DirectoryInfo
        Dim objFiles() As FileInfo
        Dim strColInfo As RegExpFilter.TCellWidthInfo

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        ' Status 1 with item 0 marks Word starting up. Status 3 with item 0, raised after the
        ' add-in connects, marks it ready.
        RaiseEvent Progress(0, 1)
        clsRegExpFilter = New RegExpFilter()
        nowDate = Date.Now
        ' Replaces any earlier report text with just the date, so each batch starts a fresh
        ' report.
        mrefForm.txtReport.Text = "DATE: " & nowDate.ToString & vbCrLf & vbCrLf

        Try
            PrintStatus("Microsoft Wordを起動しています")
            ' A separate Word instance is hidden and has alerts turned off, so no dialog can stop
            ' the unattended run.
            objWordApplication = New Word.ApplicationClass
            objWordApplication.Visible = False
            objWordApplication.DisplayAlerts = Word.WdAlertLevel.wdAlertsNone

            'アドインの接続
            objWordApplication.COMAddIns.Item("KgHTMLWord.KgHTMLAddIn").Connect = True

            ' The add-in object is late-bound as Object. Every call made through objAddInContext
            ' below is therefore resolved at run time, and its result is converted implicitly into
            ' intResult.
            objAddInContext = objWordApplication.COMAddIns.Item("KgHTMLWord.KgHTMLAddIn").Object
            RaiseEvent Progress(0, 3)

            'ファイルの数だけ繰り返す
            For i = 0 To mrefForm.CheckedListBox1.CheckedItems.Count - 1
                ' The file index reported to listeners is 1-based, while i itself starts at 0.
                RaiseEvent Progress(i + 1, 1)
                RaiseEvent StartJob()

                PrintStatus("Word文書の準備をしています")
                ' CheckedItems yields Object, so each checked item must be a FileInfo for this
                ' implicit conversion to work.
                objSrcFile = mrefForm.CheckedListBox1.CheckedItems(i)

                strReportLog = "-----------------------------------------" & vbCrLf & _
                "ファイル名： " & objSrcFile.Name & vbCrLf & _
                "-----------------------------------------" & vbCrLf
                mrefForm.txtReport.Text &= strReportLog

                ' The output keeps the source's base name with an .htm extension. For example,
                ' "report.docx" becomes "<output dir>\report.htm". The same path is used for the
                ' temporary HTML, the real export and every filter pass.
                strOutNamewk = Path.Combine(mrefForm.lblOutDirectory.Text, Path.ChangeExtension(objSrcFile.Name, ".htm"))


                strErrMsg = ""

                ' A leftover .html from an earlier run is removed up front. The rename near the
                ' end moves the .htm onto this name, and FileInfo.MoveTo fails when the target
                ' already exists.
                Dim fiTemp As New FileInfo(Path.ChangeExtension(strOutNamewk, ".html"))
                If fiTemp.Exists Then fiTemp.Delete()

                'Wordの処理開始

                RaiseEvent StepJob(1)

                If mrefForm.OptCorrectTable.Checked Then
                    ' Writes a preliminary HTML to the output path. IsContainsMisalignedTable
                    ' reads it below, and ExportAsHTML later writes over it.
                    intResult = objAddInContext.CreateTempHTML(objSrcFile.FullName, strOutNamewk)
                End If

                RaiseEvent StepJob(2)

                'ファイルをオープン
                PrintStatus("Word文書を開いています")
                ' A zero result takes the Else branch, which skips all processing for this file
                ' and reports status 4.
                intResult = objAddInContext.OpenDocument(objSrcFile.FullName)

                If intResult Then
                    Try
                        blnOprSuccess = True
                        ' The flag was set to True just above, so FirstPageOnly runs for every
                        ' opened file.
                        If blnOprSuccess Then
                            intResult = objAddInContext.FirstPageOnly
                        End If

                        RaiseEvent StepJob(31)

                        If mrefForm.OptCorrectTable.Checked Then
                            PrintStatus("セルのずれを確認しています")
                            ' Only runs when the table option is on, because the temporary HTML it
                            ' inspects exists only in that case.
                            If clsRegExpFilter.IsContainsMisalignedTable(strOutNamewk) Then

                                Dim strTable() As String = clsRegExpFilter.GetTable(strOutNamewk)
                                For k As Integer = 0 To strTable.Length - 1
                                    ' Nested tables are stripped first, so the width data comes
                                    ' from the outer table's own cells only.
                                    strTable(k) = clsRegExpFilter.DeleteInnerTable(strTable(k))
                                    strColInfo = clsRegExpFilter.GetCellWidthInfo(strTable(k), mrefForm.nudCorrectWidth.Value)

                                    If strColInfo.CellWidth <> "" Then
                                        PrintStatus("セルのずれを修正しています")
                                        ' Word's table collection is 1-based, so the k-th table
                                        ' found in the HTML is addressed as table k+1. This relies
                                        ' on both listing tables in the same order. An empty
                                        ' CellWidth means the table needs no correction.
                                        objAddInContext.CorrectMisalignedTable(k + 1, strColInfo.CellWidth, strColInfo.TableWidth)
                                    End If
                                Next
                            End If
                        End If

                        RaiseEvent StepJob(3)

                        '2)オプション変更
                        intResult = objAddInContext.ChangeOption(mrefForm.optAllowPNG.Checked, mrefForm.gblnFirstTime)

                        objWordApplication.Visible = False  'Wordをバックグラウンドにする
                        mrefForm.gblnFirstTime = False

                        PrintStatus("書式をチェックしています")
                        RaiseEvent StepJob(4)

                        '3)ハイパーリンク
                        intResult = objAddInContext.dEnumHyperLinks

                        RaiseEvent StepJob(5)

                        '4)文字書式変換
                        intResult = objAddInContext.dFontFormat

                        RaiseEvent StepJob(6)

                        '5)文字位置変換
                        intResult = objAddInContext.dCharacterUnitToPoints()

                        RaiseEvent StepJob(7)
                        '6)全角化
                        intResult = objAddInContext.dHalfToFull(mrefForm.OptHalfToFull.Checked)

                        RaiseEvent StepJob(8)

                        '7)四半角の消去
                        intResult = objAddInContext.dQuarterSpace

                        RaiseEvent StepJob(9)

                        '8)文字間隔の縮小
                        intResult = objAddInContext.dLetterSpacing

                        RaiseEvent StepJob(10)
                        '9)罫線タグに変換
                        intResult = objAddInContext.tBorder()

                        RaiseEvent StepJob(11)
                        RaiseEvent StepJob(11)
                        '文字単位罫線の補正
                        intResult = objAddInContext.tDiagonalBorder()

                        RaiseEvent StepJob(12)
                        '10)デフォルト行高タグの挿入
                        intResult = objAddInContext.tHeightAtLeast

                        RaiseEvent StepJob(13)
                        '11)改ページ設定の変更
                        intResult = objAddInContext.dChangePageBorder


                        PrintStatus("文字コードをチェックしています")
                        RaiseEvent StepJob(14)

                        intResult = objAddInContext.dPrivateAreaChr(mrefForm.OptPrivateAreaChr.Checked)

                        PrintStatus("オプション選択項目を実行しています")
                        RaiseEvent StepJob(15)

                        '12.5 タイトルマーク
                        If mrefForm.optSetTitle.Checked Then
                            intResult = objAddInContext.dSetTitle
                        End If

                        RaiseEvent StepJob(16)
                        '英数字フォントのMSゴシックへの変換
                        intResult = objAddInContext.dAsciiFontToJapaneseFont(mrefForm.OptAsciiFontToJapaneseFont.Checked)

                        RaiseEvent StepJob(17)

                        '改行設定
                        If mrefForm.OptInsertBreak.Checked Then
                            intResult = objAddInContext.dBreakAfterParagraph()
                        End If

                        RaiseEvent StepJob(18)

                        '13)改行タグの挿入
                        If mrefForm.OptInsertBreak.Checked Then
                            intResult = objAddInContext.dInsertBreak()
                        End If

                        RaiseEvent StepJob(19)
                        '角括弧消去
                        If mrefForm.CheckBoxSumikakko.Checked Then
                            intResult = objAddInContext.Sumikakko()
                        End If

                        PrintStatus("文字と段落の書式を最適化しています")
                        RaiseEvent StepJob(20)
                        '段落内揃え変更
                        intResult = objAddInContext.dAutoJustify()

                        RaiseEvent StepJob(21)
                        '行揃え設定
                        intResult = objAddInContext.dGridLayout

                        RaiseEvent StepJob(22)
                        '段落の高さの変換
                        intResult = objAddInContext.dParagraphHeight

                        RaiseEvent StepJob(23)
                        '文字単位罫線の変換
                        intResult = objAddInContext.dLineBreakUnderLine

                        RaiseEvent StepJob(24)
                        'ページ置換罫線とページ区切り線の差し替え
                        intResult = objAddInContext.dLinePageBreak

                        RaiseEvent StepJob(25)
                        'ワードラップの処理
                        intResult = objAddInContext.dWordWrap()

                        RaiseEvent StepJob(26)
                        'Webスペーシングモードの時のインデント処理
                        intResult = objAddInContext.dSpaceToIndent()

                        RaiseEvent StepJob(27)

                        intResult = objAddInContext.dReplaceTab()

                        RaiseEvent StepJob(14)
                        '図形の位置の最適化
                        intResult = objAddInContext.dShapePosition()

                        PrintStatus("表の書式を最適化しています")
                        RaiseEvent StepJob(28)

                        '19)表の高さの変換
                        intResult = objAddInContext.ttableHeight()

                        RaiseEvent StepJob(29)
                        '表のオプション属性を削除
                        intResult = objAddInContext.tTableOptionOff()

                        RaiseEvent StepJob(30)

                        If mrefForm.OptMaxWidth.Checked Then
                            intResult = objAddInContext.tWidthAdjust(CInt(mrefForm.nudMaxWidth.Value))
                        End If

                        ' A result of 0 sets the flag to False, and any other result sets it to
                        ' True. The value is later handed to OrganizeTags.
                        If objAddInContext.dIsWebSpacingMode = 0 Then
                            blnOprSuccess = False
                        Else
                            blnOprSuccess = True

                        End If

                        RaiseEvent StepJob(31)
                        ' When unchecked, strWidth and sngIndent keep the previous file's values,
                        ' or Nothing and 0 on the first file. InsertPadding's last argument tells
                        ' it whether to use them.
                        If mrefForm.OptPageWidth.Checked Then
                            ' These are read while the document is still open, because it is
                            ' closed right after export and InsertPadding runs later on the file.
                            strWidth = objAddInContext.dGetTextWidth
                            sngIndent = objAddInContext.dGetLeftPaddingPt()
                        End If


                        PrintStatus("HTMLを出力しています")
                        RaiseEvent StepJob(32)
                        'HTML出力
                        intResult = objAddInContext.ExportAsHTML(strOutNamewk)


                        RaiseEvent StepJob(33)
                        '12)オプション変更
                        intResult = objAddInContext.RestoreOption()

                        '新しいファイルをクローズ
                        intResult = objAddInContext.CloseDocument

                        '******ここからHTMLファイルの処理******
                        RaiseEvent Progress(i + 1, 2)

                        PrintStatus("msoマークアップを削除しています")
                        RaiseEvent StepJob(34)

                        ' MsoFilter's result is not checked. Each later filter that returns 0 adds
                        ' a line to strErrMsg, and processing goes on regardless.
                        intResult = clsRegExpFilter.MsoFilter(strOutNamewk, mrefForm.optAllowVML.Checked)

                        PrintStatus("スタイルシートの最適化を実行しています")
                        RaiseEvent StepJob(35)

                        'Table定義の最適化
                        intResult = clsRegExpFilter.TableFilter(strOutNamewk)
                        If intResult = 0 Then
                            strErrMsg &= "　[×]表のスタイル設定に失敗しました" & vbCrLf
                        End If

                        RaiseEvent StepJob(36)
                        'CSS定義の最適化
                        intResult = clsRegExpFilter.CssFilter(strOutNamewk)
                        If intResult = 0 Then
                            strErrMsg &= "　[×]スタイルシートの軽量化に失敗しました" & vbCrLf
                        End If

                        PrintStatus("tableタグの組換えを実行しています")
                        RaiseEvent StepJob(37)
                        ' col_groupingのネストの削除
                        intResult = clsRegExpFilter.ColGroupingInner(strOutNamewk)
                        If intResult = 0 Then
                            strErrMsg &= "　[×]tableタグの組替えに失敗しました" & vbCrLf
                        End If

                        RaiseEvent StepJob(38)
                        ' 中がtableタグで空の場合の削除
                        intResult = clsRegExpFilter.ColGroupingOuter(strOutNamewk)
                        If intResult = 0 Then
                            strErrMsg &= "　[×]tableタグの組替えに失敗しました" & vbCrLf
                        End If

                        PrintStatus("EDINETオプションを実行しています")
                        RaiseEvent StepJob(39)
                        'EDINETオプションを実行
                        intResult = clsRegExpFilter.EdinetOptions(strOutNamewk, mrefForm.CheckBoxDeleteTags.Checked, mrefForm.CheckBoxDeleteLinks.Checked)
                        If intResult = 0 Then
                            strErrMsg &= "　[×]EDINETオプションの実行に失敗しました" & vbCrLf
                        End If

                        PrintStatus("アトリビュートの最適化を実行しています")
                        RaiseEvent StepJob(43)
                        '*****アライメントの指定****
                        If mrefForm.GBAlignment.Enabled AndAlso mrefForm.rdbAlignCenter.Checked Then
                            intResult = clsRegExpFilter.InsertContentsAlignment(strOutNamewk, "center")
                            intResult = clsRegExpFilter.TextBoxPosition(strOutNamewk)
                        End If

                        RaiseEvent StepJob(39)
                        'インラインスタイルシートの結合、div→pタグ変換
                        intResult = clsRegExpFilter.MergeStyle(strOutNamewk)
                        If intResult = 0 Then
                            strErrMsg &= "　[×]スタイルシートの最適化に失敗しました" & vbCrLf
                        End If

                        RaiseEvent StepJob(40)
                        'タグの最適化
                        intResult = clsRegExpFilter.OrganizeTags(strOutNamewk, blnOprSuccess)
                        If intResult = 0 Then
                            strErrMsg &= "　[×]タグの最適化に失敗しました" & vbCrLf
                        End If

                        PrintStatus("幅と余白を確認しています")
                        RaiseEvent StepJob(41)

                        'ドキュメントをリサイズ
                        intResult = clsRegExpFilter.InsertPadding(strOutNamewk, sngIndent, strWidth, mrefForm.OptPageWidth.Checked)
                        If intResult = 0 Then
                            strErrMsg &= "　[×]余白の設定に失敗しました" & vbCrLf
                        End If

                        RaiseEvent StepJob(42)
                        If mrefForm.OptMargin.Checked Then
                            ' Margins from the four numeric controls are passed as their Decimal
                            ' values.
                            intResult = clsRegExpFilter.InsertBodyMargin(strOutNamewk, mrefForm.nudLeftMargin.Value, mrefForm.nudRightMargin.Value, mrefForm.nudTopMargin.Value, mrefForm.nudBottomMargin.Value)
                        End If

                        RaiseEvent StepJob(43)
                        '**8)文字コードとメタキーワードを設定**
                        intResult = clsRegExpFilter.InsertMETA(mrefForm.CheckBoxChrCode.Checked, mrefForm.txtAuthor.Text, mrefForm.txtKeywords.Text, mrefForm.txtDescription.Text, mrefForm.txtRefresh.Text, mrefForm.txtRobot.Text, mrefForm.optCache.Checked, mrefForm.optHideToolBar.Checked, strOutNamewk)
                        '******以上がHTMLファイルの処理******

                        PrintStatus("不要なファイルを削除しています")
                        RaiseEvent StepJob(44)
                        '不要ファイルと空フォルダの削除
                        objFolderName = New DirectoryInfo(Path.Combine(mrefForm.lblOutDirectory.Text, Path.GetFileNameWithoutExtension(objSrcFile.FullName) + ".files"))
                        ' The shared image folder serves every file in the batch. It is created
                        ' here if missing and removed below if it ends up empty.
                        objFuzuiName = New DirectoryInfo(Path.Combine(mrefForm.lblOutDirectory.Text, OutDirectoryInfo.FuzuiName))


                        If objFuzuiName.Exists = False Then objFuzuiName.Create()
                        If objFolderName.Exists Then
                            objFiles = objFolderName.GetFiles()
                            For it As Integer = 0 To objFiles.Length - 1
                                ' Only image files are looked at. Anything else stays in the
                                ' folder and is deleted along with it.
                                Select Case Path.GetExtension(objFiles(it).Name)
                                    Case ".gif", ".jpg", ".png", ".wmz"

                                    Case Else
                                        Continue For
                                End Select

                                If clsRegExpFilter.IsImageRequired(strOutNamewk, objFiles(it).Name) Then
                                    ' Each image name is prefixed with the source's base name, so
                                    ' files from different documents do not clash. For example,
                                    ' image001.png from report.docx becomes "reportimage001.png".
                                    ' An existing target is deleted first because MoveTo fails
                                    ' when the target exists.
                                    objShape = New FileInfo(Path.Combine(objFuzuiName.FullName, Path.GetFileNameWithoutExtension(objSrcFile.Name) & objFiles(it).Name))
                                    If objShape.Exists Then objShape.Delete()
                                    objFiles(it).MoveTo(objShape.FullName)

                                End If
                            Next

                            'PictureディレクトリをFuzuiNameに変更
                            clsRegExpFilter.ChangeImgSrc(strOutNamewk, OutDirectoryInfo.FuzuiName, Path.GetFileNameWithoutExtension(objSrcFile.Name))

                            ' Deleting the folder recursively also discards images that
                            ' IsImageRequired rejected. ChangeImgSrc, just above, has already
                            ' pointed the HTML at the renamed copies.
                            objFolderName.Delete(True)
                            'オブジェクトを開放
                            objFolderName = Nothing
                            objFiles = Nothing
                        End If

                        If mrefForm.optMoveLinkedPicture.Checked Then
                            intResult = clsRegExpFilter.MoveLinkedPicture(strOutNamewk, OutDirectoryInfo.FuzuiName, OutDirectoryInfo.OutDirectoryFuzui)
                            ' A result of -1 means a broken link and 0 means a failed copy. Any
                            ' other value adds no message.
                            Select Case intResult
                                Case -1
                                    strErrMsg &= "　[×]画像のリンクが切れています" & vbCrLf
                                Case 0
                                    strErrMsg &= "　[×]リンクした画像のコピーに失敗しました" & vbCrLf

                            End Select
                        End If

                        ' Only top-level files are counted. If no document in the batch has put an
                        ' image here, the folder is removed.
                        objFiles = objFuzuiName.GetFiles
                        If objFiles.Length = 0 Then
                            objFuzuiName.Delete()
                        End If

                        If mrefForm.CheckBoxChrCode.Checked Then
                            intResult = clsRegExpFilter.WriteInUTF8(strOutNamewk)
                            ' intResult is an Integer, so comparing it with False treats 0 as
                            ' failure.
                            If intResult = False Then strErrMsg &= "　[×]UTF-8で出力できませんでした" & vbCrLf
                        End If

                        If mrefForm.rdbHTML.Checked Then
                            ' Switches the extension to .html. Step 77 already removed any file
                            ' with that name.
                            fiTemp = New FileInfo(strOutNamewk)
                            fiTemp.MoveTo(Path.ChangeExtension(strOutNamewk, ".html"))
                            fiTemp = Nothing
                        End If

                        'エラーがあればエラーメッセージを追加
                        If strErrMsg = "" Then
                            ' With no filter errors, a success line is written instead of an empty
                            ' section.
                            strErrMsg = "HTMLファイルの処理：" & vbCrLf & "　[〇]エラーはありませんでした" & vbCrLf
                        Else
                            strErrMsg = "HTMLファイルの処理：" & vbCrLf & strErrMsg & vbCrLf
                        End If

                        'レポートにログを追加して表示
                        mrefForm.txtReport.Text &= objAddInContext.GetReportLog & vbCrLf & strErrMsg & vbCrLf
                    Catch ex As Threading.ThreadAbortException

                    Catch ex As IOException
                        ' IOException and other exceptions end only the current file. The loop
                        ' then carries on with the next checked item.
                        mrefForm.txtReport.Text &= "　[×]ファイルの書込みに失敗しました" & vbCrLf & vbCrLf
                    Catch ex As Exception
                        mrefForm.txtReport.Text &= "　[×]HTMLファイルの処理中にエラーが発生しました" & vbCrLf & vbCrLf
                    Finally
                        ' Status 3 and a step reset are raised even when the file failed partway
                        ' through.
                        RaiseEvent Progress(i + 1, 3)
                        RaiseEvent StepJob(0)
                    End Try
                Else
                    ' Opening failed, so this file gets only its header line in the report, plus
                    ' status 4.
                    blnOprSuccess = True
                    RaiseEvent Progress(i + 1, 4)
                    RaiseEvent StepJob(0)
                End If

            Next i

        Catch ex As Threading.ThreadAbortException
            ' ThreadAbortException is raised again at the end of the inner catch, so an abort
            ' during a file also arrives here. The rest of the batch is skipped, and the Finally
            ' block still quits Word.
            PrintStatus("処理をキャンセルしています")
            mrefForm.txtReport.Text &= "　[×]処理がキャンセルされました"
        Catch ex As System.Runtime.InteropServices.COMException

            ' The error code picks which message the modal dialog shows. Both branches put the
            ' full exception text in the dialog.
            If ex.ErrorCode = -2147352565 Then
                Dim objError = New ErrorDialog
                objError.Label1.Text = "必要なファイルが見つからないため処理ができません。"
                objError.txtError.Text = ex.ToString
                objError.ShowDialog()
                objError.Dispose()
            Else
                Dim objError1 = New ErrorDialog
                objError1.Label1.Text = "HTMLファイルの作成中にエラーが発生したため、処理を中止しました。"
                objError1.txtError.Text = ex.ToString
                objError1.ShowDialog()
                objError1.Dispose()
            End If
        Catch ex As Exception
            Dim objError = New ErrorDialog
            objError.Label1.Text = "エラーが発生したため、処理を中止しました。"
            objError.txtError.Text = ex.ToString
            objError.ShowDialog()
            objError.Dispose()
        Finally
            PrintStatus("終了処理をしています")
            ' Item -1 with status 0 tells listeners the batch is over, before Word shuts down.
            RaiseEvent Progress(-1, 0)
            '終了
            If Not objWordApplication Is Nothing Then
                ' If Word never started, because it failed before the instance was created,
                ' cleanup is skipped. Otherwise the add-in is disconnected if still connected, and
                ' alerts and screen updating are restored before Quit.
                If objWordApplication.COMAddIns.Item("KgHTMLWord.KgHTMLAddIn").Connect Then
                    objWordApplication.WindowState = Word.WdWindowState.wdWindowStateMinimize
                    objWordApplication.COMAddIns.Item("KgHTMLWord.KgHTMLAddIn").Connect = False
                End If
                objWordApplication.DisplayAlerts = Word.WdAlertLevel.wdAlertsAll
                objWordApplication.ScreenUpdating = True
                objWordApplication.Quit()

                objWordApplication = Nothing
            End If


            System.Windows.Forms.Cursor.Current = Cursors.Default

            PrintStatus("")
            RaiseEvent FinishJob()

        End Try
    End Sub

    Private Sub PrintStatus(ByVal Message As String)
        ' A full-width space is put in front of the message. An empty message therefore leaves
        ' only that space in the status bar.
        mrefForm.StatusBarPanel1.Text = "　" & Message
    End Sub

End Class

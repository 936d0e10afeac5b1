Partial Class KgHTMLWordMain
    Inherits System.Windows.Forms.Form

#Region " Windows フォーム デザイナで生成されたコード "

    ' Form は、コンポーネント一覧に後処理を実行するために dispose をオーバーライドします。
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    ' メモ : 以下のプロシージャは Windows フォーム デザイナで必要です。
    ' Windows フォーム デザイナを使って変更できます。  
    ' コード エディタを使って変更しないでください。
    Friend WithEvents DirectoryTreeView1 As DirectoryTreeView
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CheckedListBox1 As System.Windows.Forms.CheckedListBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblOutDirectory As System.Windows.Forms.Label
    Friend WithEvents OptCorrectTable As System.Windows.Forms.CheckBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents nudCorrectWidth As System.Windows.Forms.NumericUpDown
    Friend WithEvents optAllowPNG As System.Windows.Forms.CheckBox
    Friend WithEvents OptHalfToFull As System.Windows.Forms.CheckBox
    Friend WithEvents OptPrivateAreaChr As System.Windows.Forms.CheckBox
    Friend WithEvents optSetTitle As System.Windows.Forms.CheckBox
    Friend WithEvents OptAsciiFontToJapaneseFont As System.Windows.Forms.CheckBox
    Friend WithEvents OptInsertBreak As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxSumikakko As System.Windows.Forms.CheckBox
    Friend WithEvents OptMaxWidth As System.Windows.Forms.CheckBox
    Friend WithEvents nudMaxWidth As System.Windows.Forms.NumericUpDown
    Friend WithEvents optAllowVML As System.Windows.Forms.CheckBox
    Friend WithEvents optMoveLinkedPicture As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxDeleteTags As System.Windows.Forms.CheckBox
    Friend WithEvents HelpIcon1 As HelpIcon
    Friend WithEvents CheckBoxDeleteLinks As System.Windows.Forms.CheckBox
    Friend WithEvents OptPageWidth As System.Windows.Forms.CheckBox
    Friend WithEvents GBAlignment As System.Windows.Forms.GroupBox
    Friend WithEvents rdbAlignLeft As System.Windows.Forms.RadioButton
    Friend WithEvents rdbAlignCenter As System.Windows.Forms.RadioButton
    Friend WithEvents OptMargin As System.Windows.Forms.CheckBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents nudLeftMargin As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents nudRightMargin As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents nudTopMargin As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents nudBottomMargin As System.Windows.Forms.NumericUpDown
    Friend WithEvents CheckBoxChrCode As System.Windows.Forms.CheckBox
    Friend WithEvents optCache As System.Windows.Forms.CheckBox
    Friend WithEvents optHideToolBar As System.Windows.Forms.CheckBox
    Friend WithEvents rdbHTM As System.Windows.Forms.RadioButton
    Friend WithEvents rdbHTML As System.Windows.Forms.RadioButton
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtAuthor As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtKeywords As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtDescription As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtRefresh As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtRobot As System.Windows.Forms.TextBox
    Friend WithEvents txtReport As ReportTextBox
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents btnStart As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents StatusBar1 As System.Windows.Forms.StatusBar
    Friend WithEvents StatusBarPanel1 As System.Windows.Forms.StatusBarPanel
    Friend WithEvents ContextMenu1 As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuRefresh As System.Windows.Forms.MenuItem
    Friend WithEvents mnuReload As System.Windows.Forms.MenuItem
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.DirectoryTreeView1 = New DirectoryTreeView
        Me.Label1 = New System.Windows.Forms.Label
        Me.CheckedListBox1 = New System.Windows.Forms.CheckedListBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.lblOutDirectory = New System.Windows.Forms.Label
        Me.OptCorrectTable = New System.Windows.Forms.CheckBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.nudCorrectWidth = New System.Windows.Forms.NumericUpDown
        Me.optAllowPNG = New System.Windows.Forms.CheckBox
        Me.OptHalfToFull = New System.Windows.Forms.CheckBox
        Me.OptPrivateAreaChr = New System.Windows.Forms.CheckBox
        Me.optSetTitle = New System.Windows.Forms.CheckBox
        Me.OptAsciiFontToJapaneseFont = New System.Windows.Forms.CheckBox
        Me.OptInsertBreak = New System.Windows.Forms.CheckBox
        Me.CheckBoxSumikakko = New System.Windows.Forms.CheckBox
        Me.OptMaxWidth = New System.Windows.Forms.CheckBox
        Me.nudMaxWidth = New System.Windows.Forms.NumericUpDown
        Me.optAllowVML = New System.Windows.Forms.CheckBox
        Me.optMoveLinkedPicture = New System.Windows.Forms.CheckBox
        Me.CheckBoxDeleteTags = New System.Windows.Forms.CheckBox
        Me.HelpIcon1 = New HelpIcon
        Me.CheckBoxDeleteLinks = New System.Windows.Forms.CheckBox
        Me.OptPageWidth = New System.Windows.Forms.CheckBox
        Me.GBAlignment = New System.Windows.Forms.GroupBox
        Me.rdbAlignLeft = New System.Windows.Forms.RadioButton
        Me.rdbAlignCenter = New System.Windows.Forms.RadioButton
        Me.OptMargin = New System.Windows.Forms.CheckBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.nudLeftMargin = New System.Windows.Forms.NumericUpDown
        Me.Label5 = New System.Windows.Forms.Label
        Me.nudRightMargin = New System.Windows.Forms.NumericUpDown
        Me.Label6 = New System.Windows.Forms.Label
        Me.nudTopMargin = New System.Windows.Forms.NumericUpDown
        Me.Label7 = New System.Windows.Forms.Label
        Me.nudBottomMargin = New System.Windows.Forms.NumericUpDown
        Me.CheckBoxChrCode = New System.Windows.Forms.CheckBox
        Me.optCache = New System.Windows.Forms.CheckBox
        Me.optHideToolBar = New System.Windows.Forms.CheckBox
        Me.rdbHTM = New System.Windows.Forms.RadioButton
        Me.rdbHTML = New System.Windows.Forms.RadioButton
        Me.Label8 = New System.Windows.Forms.Label
        Me.txtAuthor = New System.Windows.Forms.TextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.txtKeywords = New System.Windows.Forms.TextBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.txtDescription = New System.Windows.Forms.TextBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.txtRefresh = New System.Windows.Forms.TextBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.txtRobot = New System.Windows.Forms.TextBox
        Me.txtReport = New ReportTextBox
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.btnStart = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.StatusBar1 = New System.Windows.Forms.StatusBar
        Me.StatusBarPanel1 = New System.Windows.Forms.StatusBarPanel
        Me.ContextMenu1 = New System.Windows.Forms.ContextMenu
        Me.mnuRefresh = New System.Windows.Forms.MenuItem
        Me.mnuReload = New System.Windows.Forms.MenuItem
        CType(Me.nudCorrectWidth, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudMaxWidth, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudLeftMargin, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudRightMargin, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudTopMargin, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudBottomMargin, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatusBarPanel1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GBAlignment.SuspendLayout()
        Me.SuspendLayout()
        '
        'DirectoryTreeView1
        '
        Me.DirectoryTreeView1.Location = New System.Drawing.Point(8, 8)
        Me.DirectoryTreeView1.ContextMenu = Me.ContextMenu1
        Me.DirectoryTreeView1.Name = "DirectoryTreeView1"
        Me.DirectoryTreeView1.Size = New System.Drawing.Size(220, 360)
        Me.DirectoryTreeView1.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(236, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(260, 16)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "変換するWord文書"
        '
        'CheckedListBox1
        '
        Me.CheckedListBox1.Location = New System.Drawing.Point(236, 26)
        Me.CheckedListBox1.CheckOnClick = True
        Me.CheckedListBox1.DisplayMember = "Name"
        Me.CheckedListBox1.Name = "CheckedListBox1"
        Me.CheckedListBox1.Size = New System.Drawing.Size(260, 220)
        Me.CheckedListBox1.TabIndex = 2
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(236, 256)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(260, 16)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "出力フォルダ"
        '
        'lblOutDirectory
        '
        Me.lblOutDirectory.Location = New System.Drawing.Point(236, 274)
        Me.lblOutDirectory.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblOutDirectory.Name = "lblOutDirectory"
        Me.lblOutDirectory.Size = New System.Drawing.Size(260, 40)
        Me.lblOutDirectory.TabIndex = 4
        '
        'OptCorrectTable
        '
        Me.OptCorrectTable.Location = New System.Drawing.Point(504, 8)
        Me.OptCorrectTable.Name = "OptCorrectTable"
        Me.OptCorrectTable.Size = New System.Drawing.Size(190, 20)
        Me.OptCorrectTable.TabIndex = 5
        Me.OptCorrectTable.Text = "表のセルのずれを補正する"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(522, 32)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(76, 16)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "補正する幅"
        '
        'nudCorrectWidth
        '
        Me.nudCorrectWidth.Location = New System.Drawing.Point(600, 30)
        Me.nudCorrectWidth.Maximum = New Decimal(1000)
        Me.nudCorrectWidth.Name = "nudCorrectWidth"
        Me.nudCorrectWidth.Size = New System.Drawing.Size(60, 19)
        Me.nudCorrectWidth.TabIndex = 7
        Me.nudCorrectWidth.Value = New Decimal(10)
        '
        'optAllowPNG
        '
        Me.optAllowPNG.Location = New System.Drawing.Point(504, 54)
        Me.optAllowPNG.Name = "optAllowPNG"
        Me.optAllowPNG.Size = New System.Drawing.Size(190, 20)
        Me.optAllowPNG.TabIndex = 8
        Me.optAllowPNG.Text = "PNG形式の画像を許可する"
        '
        'OptHalfToFull
        '
        Me.OptHalfToFull.Location = New System.Drawing.Point(504, 76)
        Me.OptHalfToFull.Name = "OptHalfToFull"
        Me.OptHalfToFull.Size = New System.Drawing.Size(190, 20)
        Me.OptHalfToFull.TabIndex = 9
        Me.OptHalfToFull.Text = "半角カナを全角に変換する"
        '
        'OptPrivateAreaChr
        '
        Me.OptPrivateAreaChr.Location = New System.Drawing.Point(504, 98)
        Me.OptPrivateAreaChr.Name = "OptPrivateAreaChr"
        Me.OptPrivateAreaChr.Size = New System.Drawing.Size(190, 20)
        Me.OptPrivateAreaChr.TabIndex = 10
        Me.OptPrivateAreaChr.Text = "外字を変換する"
        '
        'optSetTitle
        '
        Me.optSetTitle.Location = New System.Drawing.Point(504, 120)
        Me.optSetTitle.Name = "optSetTitle"
        Me.optSetTitle.Size = New System.Drawing.Size(190, 20)
        Me.optSetTitle.TabIndex = 11
        Me.optSetTitle.Text = "タイトルを設定する"
        '
        'OptAsciiFontToJapaneseFont
        '
        Me.OptAsciiFontToJapaneseFont.Location = New System.Drawing.Point(504, 142)
        Me.OptAsciiFontToJapaneseFont.Name = "OptAsciiFontToJapaneseFont"
        Me.OptAsciiFontToJapaneseFont.Size = New System.Drawing.Size(190, 20)
        Me.OptAsciiFontToJapaneseFont.TabIndex = 12
        Me.OptAsciiFontToJapaneseFont.Text = "英数字を日本語フォントにする"
        '
        'OptInsertBreak
        '
        Me.OptInsertBreak.Location = New System.Drawing.Point(504, 164)
        Me.OptInsertBreak.Name = "OptInsertBreak"
        Me.OptInsertBreak.Size = New System.Drawing.Size(190, 20)
        Me.OptInsertBreak.TabIndex = 13
        Me.OptInsertBreak.Text = "段落の後に改行を挿入する"
        '
        'CheckBoxSumikakko
        '
        Me.CheckBoxSumikakko.Location = New System.Drawing.Point(504, 186)
        Me.CheckBoxSumikakko.Name = "CheckBoxSumikakko"
        Me.CheckBoxSumikakko.Size = New System.Drawing.Size(190, 20)
        Me.CheckBoxSumikakko.TabIndex = 14
        Me.CheckBoxSumikakko.Text = "角括弧を消去する"
        '
        'OptMaxWidth
        '
        Me.OptMaxWidth.Location = New System.Drawing.Point(504, 208)
        Me.OptMaxWidth.Name = "OptMaxWidth"
        Me.OptMaxWidth.Size = New System.Drawing.Size(92, 20)
        Me.OptMaxWidth.TabIndex = 15
        Me.OptMaxWidth.Text = "表の最大幅"
        '
        'nudMaxWidth
        '
        Me.nudMaxWidth.Location = New System.Drawing.Point(600, 208)
        Me.nudMaxWidth.Maximum = New Decimal(2000)
        Me.nudMaxWidth.Name = "nudMaxWidth"
        Me.nudMaxWidth.Size = New System.Drawing.Size(60, 19)
        Me.nudMaxWidth.TabIndex = 16
        Me.nudMaxWidth.Value = New Decimal(600)
        '
        'optAllowVML
        '
        Me.optAllowVML.Location = New System.Drawing.Point(504, 232)
        Me.optAllowVML.Name = "optAllowVML"
        Me.optAllowVML.Size = New System.Drawing.Size(190, 20)
        Me.optAllowVML.TabIndex = 17
        Me.optAllowVML.Text = "VMLを許可する"
        '
        'optMoveLinkedPicture
        '
        Me.optMoveLinkedPicture.Location = New System.Drawing.Point(504, 254)
        Me.optMoveLinkedPicture.Name = "optMoveLinkedPicture"
        Me.optMoveLinkedPicture.Size = New System.Drawing.Size(190, 20)
        Me.optMoveLinkedPicture.TabIndex = 18
        Me.optMoveLinkedPicture.Text = "リンクした画像をコピーする"
        '
        'CheckBoxDeleteTags
        '
        Me.CheckBoxDeleteTags.Location = New System.Drawing.Point(504, 276)
        Me.CheckBoxDeleteTags.Name = "CheckBoxDeleteTags"
        Me.CheckBoxDeleteTags.Size = New System.Drawing.Size(176, 20)
        Me.CheckBoxDeleteTags.TabIndex = 19
        Me.CheckBoxDeleteTags.Text = "EDINET: タグを削除する"
        '
        'HelpIcon1
        '
        Me.HelpIcon1.Location = New System.Drawing.Point(682, 278)
        Me.HelpIcon1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.HelpIcon1.Name = "HelpIcon1"
        Me.HelpIcon1.TabIndex = 20
        '
        'CheckBoxDeleteLinks
        '
        Me.CheckBoxDeleteLinks.Location = New System.Drawing.Point(504, 298)
        Me.CheckBoxDeleteLinks.Name = "CheckBoxDeleteLinks"
        Me.CheckBoxDeleteLinks.Size = New System.Drawing.Size(190, 20)
        Me.CheckBoxDeleteLinks.TabIndex = 21
        Me.CheckBoxDeleteLinks.Text = "EDINET: リンクを削除する"
        '
        'OptPageWidth
        '
        Me.OptPageWidth.Location = New System.Drawing.Point(700, 8)
        Me.OptPageWidth.Name = "OptPageWidth"
        Me.OptPageWidth.Size = New System.Drawing.Size(190, 20)
        Me.OptPageWidth.TabIndex = 22
        Me.OptPageWidth.Text = "ページ幅を固定する"
        '
        'GBAlignment
        '
        Me.GBAlignment.Controls.AddRange(New System.Windows.Forms.Control() {Me.rdbAlignCenter, Me.rdbAlignLeft})
        Me.GBAlignment.Location = New System.Drawing.Point(700, 30)
        Me.GBAlignment.Enabled = False
        Me.GBAlignment.Name = "GBAlignment"
        Me.GBAlignment.Size = New System.Drawing.Size(192, 44)
        Me.GBAlignment.TabIndex = 23
        Me.GBAlignment.Text = "配置"
        '
        'rdbAlignLeft
        '
        Me.rdbAlignLeft.Location = New System.Drawing.Point(8, 16)
        Me.rdbAlignLeft.Checked = True
        Me.rdbAlignLeft.Name = "rdbAlignLeft"
        Me.rdbAlignLeft.Size = New System.Drawing.Size(84, 20)
        Me.rdbAlignLeft.TabIndex = 0
        Me.rdbAlignLeft.Text = "左揃え"
        '
        'rdbAlignCenter
        '
        Me.rdbAlignCenter.Location = New System.Drawing.Point(96, 16)
        Me.rdbAlignCenter.Name = "rdbAlignCenter"
        Me.rdbAlignCenter.Size = New System.Drawing.Size(88, 20)
        Me.rdbAlignCenter.TabIndex = 1
        Me.rdbAlignCenter.Text = "中央揃え"
        '
        'OptMargin
        '
        Me.OptMargin.Location = New System.Drawing.Point(700, 80)
        Me.OptMargin.Name = "OptMargin"
        Me.OptMargin.Size = New System.Drawing.Size(190, 20)
        Me.OptMargin.TabIndex = 24
        Me.OptMargin.Text = "余白を設定する"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(700, 106)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(20, 16)
        Me.Label4.TabIndex = 25
        Me.Label4.Text = "左"
        '
        'nudLeftMargin
        '
        Me.nudLeftMargin.Location = New System.Drawing.Point(722, 104)
        Me.nudLeftMargin.Maximum = New Decimal(500)
        Me.nudLeftMargin.Name = "nudLeftMargin"
        Me.nudLeftMargin.Size = New System.Drawing.Size(60, 19)
        Me.nudLeftMargin.TabIndex = 26
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(796, 106)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(20, 16)
        Me.Label5.TabIndex = 27
        Me.Label5.Text = "右"
        '
        'nudRightMargin
        '
        Me.nudRightMargin.Location = New System.Drawing.Point(818, 104)
        Me.nudRightMargin.Maximum = New Decimal(500)
        Me.nudRightMargin.Name = "nudRightMargin"
        Me.nudRightMargin.Size = New System.Drawing.Size(60, 19)
        Me.nudRightMargin.TabIndex = 28
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(700, 130)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(20, 16)
        Me.Label6.TabIndex = 29
        Me.Label6.Text = "上"
        '
        'nudTopMargin
        '
        Me.nudTopMargin.Location = New System.Drawing.Point(722, 128)
        Me.nudTopMargin.Maximum = New Decimal(500)
        Me.nudTopMargin.Name = "nudTopMargin"
        Me.nudTopMargin.Size = New System.Drawing.Size(60, 19)
        Me.nudTopMargin.TabIndex = 30
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(796, 130)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(20, 16)
        Me.Label7.TabIndex = 31
        Me.Label7.Text = "下"
        '
        'nudBottomMargin
        '
        Me.nudBottomMargin.Location = New System.Drawing.Point(818, 128)
        Me.nudBottomMargin.Maximum = New Decimal(500)
        Me.nudBottomMargin.Name = "nudBottomMargin"
        Me.nudBottomMargin.Size = New System.Drawing.Size(60, 19)
        Me.nudBottomMargin.TabIndex = 32
        '
        'CheckBoxChrCode
        '
        Me.CheckBoxChrCode.Location = New System.Drawing.Point(700, 152)
        Me.CheckBoxChrCode.Name = "CheckBoxChrCode"
        Me.CheckBoxChrCode.Size = New System.Drawing.Size(190, 20)
        Me.CheckBoxChrCode.TabIndex = 33
        Me.CheckBoxChrCode.Text = "UTF-8で出力する"
        '
        'optCache
        '
        Me.optCache.Location = New System.Drawing.Point(700, 174)
        Me.optCache.Name = "optCache"
        Me.optCache.Size = New System.Drawing.Size(190, 20)
        Me.optCache.TabIndex = 34
        Me.optCache.Text = "キャッシュさせない"
        '
        'optHideToolBar
        '
        Me.optHideToolBar.Location = New System.Drawing.Point(700, 196)
        Me.optHideToolBar.Name = "optHideToolBar"
        Me.optHideToolBar.Size = New System.Drawing.Size(190, 20)
        Me.optHideToolBar.TabIndex = 35
        Me.optHideToolBar.Text = "画像ツールバーを隠す"
        '
        'rdbHTM
        '
        Me.rdbHTM.Location = New System.Drawing.Point(700, 218)
        Me.rdbHTM.Checked = True
        Me.rdbHTM.Name = "rdbHTM"
        Me.rdbHTM.Size = New System.Drawing.Size(80, 20)
        Me.rdbHTM.TabIndex = 36
        Me.rdbHTM.Text = ".htm"
        '
        'rdbHTML
        '
        Me.rdbHTML.Location = New System.Drawing.Point(796, 218)
        Me.rdbHTML.Name = "rdbHTML"
        Me.rdbHTML.Size = New System.Drawing.Size(80, 20)
        Me.rdbHTML.TabIndex = 37
        Me.rdbHTML.Text = ".html"
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(700, 246)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(72, 16)
        Me.Label8.TabIndex = 38
        Me.Label8.Text = "作成者"
        '
        'txtAuthor
        '
        Me.txtAuthor.Location = New System.Drawing.Point(774, 244)
        Me.txtAuthor.Name = "txtAuthor"
        Me.txtAuthor.Size = New System.Drawing.Size(118, 19)
        Me.txtAuthor.TabIndex = 39
        Me.txtAuthor.Text = ""
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(700, 270)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(72, 16)
        Me.Label9.TabIndex = 40
        Me.Label9.Text = "キーワード"
        '
        'txtKeywords
        '
        Me.txtKeywords.Location = New System.Drawing.Point(774, 268)
        Me.txtKeywords.Name = "txtKeywords"
        Me.txtKeywords.Size = New System.Drawing.Size(118, 19)
        Me.txtKeywords.TabIndex = 41
        Me.txtKeywords.Text = ""
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(700, 294)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(72, 16)
        Me.Label10.TabIndex = 42
        Me.Label10.Text = "説明"
        '
        'txtDescription
        '
        Me.txtDescription.Location = New System.Drawing.Point(774, 292)
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.Size = New System.Drawing.Size(118, 19)
        Me.txtDescription.TabIndex = 43
        Me.txtDescription.Text = ""
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(700, 318)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(72, 16)
        Me.Label11.TabIndex = 44
        Me.Label11.Text = "リフレッシュ"
        '
        'txtRefresh
        '
        Me.txtRefresh.Location = New System.Drawing.Point(774, 316)
        Me.txtRefresh.Name = "txtRefresh"
        Me.txtRefresh.Size = New System.Drawing.Size(118, 19)
        Me.txtRefresh.TabIndex = 45
        Me.txtRefresh.Text = ""
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(700, 342)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(72, 16)
        Me.Label12.TabIndex = 46
        Me.Label12.Text = "ロボット"
        '
        'txtRobot
        '
        Me.txtRobot.Location = New System.Drawing.Point(774, 340)
        Me.txtRobot.Name = "txtRobot"
        Me.txtRobot.Size = New System.Drawing.Size(118, 19)
        Me.txtRobot.TabIndex = 47
        Me.txtRobot.Text = ""
        '
        'txtReport
        '
        Me.txtReport.Location = New System.Drawing.Point(8, 376)
        Me.txtReport.Multiline = True
        Me.txtReport.Name = "txtReport"
        Me.txtReport.ReadOnly = True
        Me.txtReport.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtReport.Size = New System.Drawing.Size(884, 180)
        Me.txtReport.TabIndex = 48
        Me.txtReport.Text = ""
        Me.txtReport.WordWrap = False
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(8, 562)
        Me.ProgressBar1.Maximum = 44
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(704, 24)
        Me.ProgressBar1.Step = 1
        Me.ProgressBar1.TabIndex = 49
        '
        'btnStart
        '
        Me.btnStart.Location = New System.Drawing.Point(720, 562)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(80, 24)
        Me.btnStart.TabIndex = 50
        Me.btnStart.Text = "変換開始"
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(808, 562)
        Me.btnCancel.Enabled = False
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(84, 24)
        Me.btnCancel.TabIndex = 51
        Me.btnCancel.Text = "中止"
        '
        'StatusBar1
        '
        Me.StatusBar1.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.StatusBarPanel1})
        Me.StatusBar1.Location = New System.Drawing.Point(0, 594)
        Me.StatusBar1.Name = "StatusBar1"
        Me.StatusBar1.ShowPanels = True
        Me.StatusBar1.Size = New System.Drawing.Size(900, 22)
        Me.StatusBar1.TabIndex = 52
        '
        'StatusBarPanel1
        '
        Me.StatusBarPanel1.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.StatusBarPanel1.Text = ""
        '
        'ContextMenu1
        '
        Me.ContextMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuRefresh, Me.mnuReload})
        '
        'mnuRefresh
        '
        Me.mnuRefresh.Index = 0
        Me.mnuRefresh.Text = "最新の情報に更新"
        '
        'mnuReload
        '
        Me.mnuReload.Index = 1
        Me.mnuReload.Text = "すべて再読み込み"
        '
        'KgHTMLWordMain
        '
        Me.ClientSize = New System.Drawing.Size(900, 616)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.StatusBar1, Me.btnCancel, Me.btnStart, Me.ProgressBar1, Me.txtReport, Me.txtRobot, Me.Label12, Me.txtRefresh, Me.Label11, Me.txtDescription, Me.Label10, Me.txtKeywords, Me.Label9, Me.txtAuthor, Me.Label8, Me.rdbHTML, Me.rdbHTM, Me.optHideToolBar, Me.optCache, Me.CheckBoxChrCode, Me.nudBottomMargin, Me.Label7, Me.nudTopMargin, Me.Label6, Me.nudRightMargin, Me.Label5, Me.nudLeftMargin, Me.Label4, Me.OptMargin, Me.GBAlignment, Me.OptPageWidth, Me.CheckBoxDeleteLinks, Me.HelpIcon1, Me.CheckBoxDeleteTags, Me.optMoveLinkedPicture, Me.optAllowVML, Me.nudMaxWidth, Me.OptMaxWidth, Me.CheckBoxSumikakko, Me.OptInsertBreak, Me.OptAsciiFontToJapaneseFont, Me.optSetTitle, Me.OptPrivateAreaChr, Me.OptHalfToFull, Me.optAllowPNG, Me.nudCorrectWidth, Me.Label3, Me.OptCorrectTable, Me.lblOutDirectory, Me.Label2, Me.CheckedListBox1, Me.Label1, Me.DirectoryTreeView1})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "KgHTMLWordMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Word文書のHTML変換"
        CType(Me.nudCorrectWidth, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudMaxWidth, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudLeftMargin, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudRightMargin, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudTopMargin, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudBottomMargin, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StatusBarPanel1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GBAlignment.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class

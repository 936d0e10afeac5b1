' Tests of the main window, through the form as the program opens it, on a desktop folder that
' each test makes.
Public Class MainFormTests
    Implements IDisposable

    Private ReadOnly mDesktop As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly mForm As KgHTMLWordMain

    Public Sub New()
        Directory.CreateDirectory(mDesktop)
        ' Mono takes the desktop folder from XDG_DESKTOP_DIR before $HOME/Desktop.
        Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", mDesktop)
        mForm = New KgHTMLWordMain
        mForm.Show()
        Application.DoEvents()
    End Sub

    ' Expands the desktop root and selects its child folder named Name, as a click does.
    Private Function SelectFolder(ByVal Name As String) As TreeNode
        Dim desktop As TreeNode = mForm.DirectoryTreeView1.Nodes(mForm.DirectoryTreeView1.Nodes.Count - 1)
        desktop.Expand()
        For Each node As TreeNode In desktop.Nodes
            If node.Text = Name Then mForm.DirectoryTreeView1.SelectedNode = node
        Next
        Return mForm.DirectoryTreeView1.SelectedNode
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        mForm.Dispose()
        Directory.Delete(mDesktop, True)
    End Sub

    <Fact>
    Public Sub StartOpensTheMainWindowWithItsControls()
        Assert.True(mForm.Visible)
        Dim desktop As TreeNode = mForm.DirectoryTreeView1.Nodes(mForm.DirectoryTreeView1.Nodes.Count - 1)
        Assert.Equal("デスクトップ", desktop.Text)
        Assert.Equal(mDesktop, mForm.DirectoryTreeView1.GetPathFromNode(CType(desktop, DirectoryNode)))
        Assert.True(mForm.txtReport.Multiline And mForm.txtReport.ReadOnly)
        Assert.Same(mForm.StatusBarPanel1, mForm.StatusBar1.Panels(0))
        Assert.True(mForm.rdbHTM.Checked And Not mForm.rdbHTML.Checked)
        Assert.True(mForm.gblnFirstTime)
        Assert.True(mForm.btnStart.Enabled And Not mForm.btnCancel.Enabled)
    End Sub

    <Fact>
    Public Sub SelectingAFolderListsItsWordDocumentsCheckedAndMakesItTheOutputFolder()
        Dim folder As String = Directory.CreateDirectory(Path.Combine(mDesktop, "docs")).FullName
        File.WriteAllText(Path.Combine(folder, "a.doc"), "")
        File.WriteAllText(Path.Combine(folder, "b.docx"), "")
        File.WriteAllText(Path.Combine(folder, "c.txt"), "")
        mForm.DirectoryTreeView1.FillDirectoryTree()

        SelectFolder("docs")

        Assert.Equal({"a.doc", "b.docx"}, mForm.CheckedListBox1.Items.Cast(Of FileInfo).Select(Function(f) f.Name).OrderBy(Function(n) n))
        Assert.Equal(2, mForm.CheckedListBox1.CheckedItems.Count)
        Assert.Equal(folder, mForm.lblOutDirectory.Text)
        Assert.Equal(Path.Combine(folder, "images"), OutDirectoryInfo.OutDirectoryFuzui)
    End Sub

    <Fact>
    Public Sub RefreshShowsASubfolderMadeAfterTheTreeWasLoaded()
        Directory.CreateDirectory(Path.Combine(mDesktop, "docs"))
        mForm.DirectoryTreeView1.FillDirectoryTree()
        Dim docs As TreeNode = SelectFolder("docs")
        Assert.Equal(0, docs.Nodes.Count)
        Directory.CreateDirectory(Path.Combine(mDesktop, "docs", "new"))

        mForm.mnuRefresh.PerformClick()

        Assert.Equal("new", docs.Nodes(0).Text)
    End Sub

    <Fact>
    Public Sub ReloadRebuildsTheTreeAndKeepsTheSelectedFolder()
        Directory.CreateDirectory(Path.Combine(mDesktop, "docs"))
        mForm.DirectoryTreeView1.FillDirectoryTree()
        Dim before As TreeNode = SelectFolder("docs")

        mForm.mnuReload.PerformClick()

        Assert.NotSame(before, mForm.DirectoryTreeView1.SelectedNode)
        Assert.Equal("デスクトップ/docs", mForm.DirectoryTreeView1.SelectedNode.FullPath)
        Assert.Equal(Path.Combine(mDesktop, "docs"), mForm.lblOutDirectory.Text)
    End Sub

    <Fact>
    Public Sub HelpIconOpensItsUrlOnAClick()
        Assert.Equal("https://disclosure2.edinet-fsa.go.jp/", mForm.HelpIcon1.URL)
        ' A program stands in for the URL: opening it runs it, and it leaves a mark.
        Dim opener As String = Path.Combine(mDesktop, "open.sh")
        File.WriteAllText(opener, "#!/bin/sh" & vbLf & "touch '" & mDesktop & "/opened'" & vbLf)
        Process.Start("chmod", "+x " & opener).WaitForExit()
        mForm.HelpIcon1.URL = opener

        GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(mForm.HelpIcon1, {EventArgs.Empty})

        Dim waited As Integer = 0
        While Not File.Exists(Path.Combine(mDesktop, "opened")) AndAlso waited < 100
            Threading.Thread.Sleep(50)
            waited += 1
        End While
        Assert.True(File.Exists(Path.Combine(mDesktop, "opened")))
    End Sub

End Class

' Tests of the main window's folder tree, document list, context menu and help icon.
Public Class MainFormTests
    Inherits FormTestBase

    <Fact>
    Public Sub StartOpensTheMainWindowWithItsControls()
        Assert.True(mForm.Visible)
        ' The desktop root is the last root node of the tree, the same node SelectFolder expands,
        ' and it must map back to the temporary folder the constructor set as the desktop.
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

        SelectFolder("docs")

        ' Only the .doc and .docx files may be listed, so c.txt must be left out; names are sorted
        ' because the list's order is not part of the check.
        Assert.Equal({"a.doc", "b.docx"}, mForm.CheckedListBox1.Items.Cast(Of FileInfo).Select(Function(f) f.Name).OrderBy(Function(n) n))
        Assert.Equal(2, mForm.CheckedListBox1.CheckedItems.Count)
        Assert.Equal(folder, mForm.lblOutDirectory.Text)
        ' OutDirectoryFuzui is shared state that selecting a folder sets to that folder's images
        ' subfolder.
        Assert.Equal(Path.Combine(folder, "images"), OutDirectoryInfo.OutDirectoryFuzui)
    End Sub

    <Fact>
    Public Sub RefreshShowsASubfolderMadeAfterTheTreeWasLoaded()
        Directory.CreateDirectory(Path.Combine(mDesktop, "docs"))
        Dim docs As TreeNode = SelectFolder("docs")
        ' The empty node proves the later child came from the refresh reading the disk again.
        Assert.Equal(0, docs.Nodes.Count)
        Directory.CreateDirectory(Path.Combine(mDesktop, "docs", "new"))

        mForm.mnuRefresh.PerformClick()

        Assert.Equal("new", docs.Nodes(0).Text)
    End Sub

    <Fact>
    Public Sub RefreshOfACollapsedFolderLoadsTheNextLevelOnExpand()
        Directory.CreateDirectory(Path.Combine(mDesktop, "docs", "a"))
        Dim docs As TreeNode = SelectFolder("docs")
        ' Expanding and then collapsing leaves docs loaded but closed when the refresh runs.
        docs.Expand()
        docs.Collapse()
        Directory.CreateDirectory(Path.Combine(mDesktop, "docs", "a", "c"))

        mForm.mnuRefresh.PerformClick()
        docs.Expand()

        ' The folder c lies two levels below docs, so it shows only if the refreshed, collapsed
        ' node loads its next level on the following expand.
        Assert.Equal("c", docs.Nodes(0).Nodes(0).Text)
    End Sub

    <Fact>
    Public Sub ReloadRebuildsTheTreeAndKeepsTheSelectedFolder()
        Directory.CreateDirectory(Path.Combine(mDesktop, "docs"))
        Dim before As TreeNode = SelectFolder("docs")

        mForm.mnuReload.PerformClick()

        ' A different node object shows the tree was rebuilt, while the same FullPath shows the
        ' selection was restored by path.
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
        ' Waiting for chmod to finish makes sure the script can run before the click.
        Process.Start("chmod", "+x " & opener).WaitForExit()
        mForm.HelpIcon1.URL = opener

        ' OnClick is protected on Control, so reflection raises the click without a real pointer
        ' event.
        GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(mForm.HelpIcon1, {EventArgs.Empty})

        ' The script runs in another process, so messages are pumped until its mark appears.
        WaitFor(Function() File.Exists(Path.Combine(mDesktop, "opened")))
    End Sub

End Class

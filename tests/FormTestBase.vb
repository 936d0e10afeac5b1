' The main window as the program opens it, on a desktop folder that each test makes.
Public MustInherit Class FormTestBase
    Implements IDisposable

    Protected ReadOnly mDesktop As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Protected ReadOnly mForm As KgHTMLWordMain

    Public Sub New()
        Directory.CreateDirectory(mDesktop)
        ' Mono takes the desktop folder from XDG_DESKTOP_DIR before $HOME/Desktop.
        Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", mDesktop)
        mForm = New KgHTMLWordMain
        mForm.Show()
        Application.DoEvents()
    End Sub

    ' Loads the tree again to show the folders the test made, expands the desktop root and
    ' selects its child folder named Name, as a click does.
    Protected Function SelectFolder(ByVal Name As String) As TreeNode
        mForm.DirectoryTreeView1.FillDirectoryTree()
        Dim desktop As TreeNode = mForm.DirectoryTreeView1.Nodes(mForm.DirectoryTreeView1.Nodes.Count - 1)
        desktop.Expand()
        For Each node As TreeNode In desktop.Nodes
            If node.Text = Name Then mForm.DirectoryTreeView1.SelectedNode = node
        Next
        Return mForm.DirectoryTreeView1.SelectedNode
    End Function

    ' Keeps the form's messages flowing, as the program's message loop does, until Done is true.
    Protected Sub WaitFor(ByVal Done As Func(Of Boolean))
        Dim limit As Date = Date.Now.AddSeconds(60)
        While Not Done() AndAlso Date.Now < limit
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        End While
        Assert.True(Done())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mForm.Dispose()
        Directory.Delete(mDesktop, True)
    End Sub

End Class

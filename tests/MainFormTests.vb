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

End Class

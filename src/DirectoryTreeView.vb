' Shows the fixed drives and the desktop folder as a directory tree that loads its folders lazily.
' FillDirectoryTree builds the roots with one level of child folders. Whenever a node is about to
' expand, the BeforeExpand handler loads that node's grandchildren, so a visible folder with
' subfolders already shows an expander. A node's full path is rebuilt by walking up through its
' parents and combining their Path values. Refresh reloads a subtree and reopens the folders that
' were open, matched by name, and SelectNodeFromPath opens and selects a node from a
' slash-separated list of node texts.
Option Strict On
Imports System.IO

Public Class DirectoryTreeView

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Drive root texts such as C:\ end in a backslash, so a slash separator keeps each root's
        ' text as one segment when SelectNodeFromPath splits a path.
        PathSeparator = "/"
    End Sub

    '
    '-------------------------------------------------------
    ' [AddDirectories]
    '  ノードの持つディレクトリパス内に含まれるディレクトリを
    '  子ノードとして登録します
    '-------------------------------------------------------
    '
    Private Sub AddDirectories(ByVal node As System.Windows.Forms.TreeNode)
        Dim argdi As System.IO.DirectoryInfo
        Dim argDiArray() As System.IO.DirectoryInfo
        Dim argindex As Int32
        Dim strDirectoryName As String

        Try
            ' If the folder cannot be listed, or the node is not a DirectoryNode, the empty Catch
            ' absorbs the failure and the node just gets no new children.
            argdi = New DirectoryInfo(Me.GetPathFromNode(CType(node, DirectoryNode)))
            '
            '   指定されたディレクトリに含まれる
            '   ディレクトリの情報を取得する
            '
            argDiArray = argdi.GetDirectories()
            '
            For argindex = 0 To argDiArray.Length - 1
                strDirectoryName = argDiArray(argindex).Name
                If (Not strDirectoryName.Equals(".")) And (Not strDirectoryName.Equals("..")) Then
                    ' A child stores only its own folder name; GetPathFromNode joins it with its
                    ' ancestors' paths when a full path is needed.
                    node.Nodes.Add(New DirectoryNode(strDirectoryName))

                End If
            Next
        Catch ex As System.Exception
        End Try

    End Sub
    '
    '-------------------------------------------------------
    ' [AddSubDirectories]
    '  すべてのノードのディレクトリパス内に含まれるディレクトリを
    '  一つ深い親ノードとして登録します
    '-------------------------------------------------------
    '
    Private Sub AddSubDirectories(ByVal node As DirectoryNode)
        Dim argindex As Int32
        '
        For argindex = 0 To node.Nodes.Count - 1
            ' Loads one level below each current child, so every child can show an expander before
            ' it is opened; this reads the disk once per child.
            Me.AddDirectories(node.Nodes(argindex))
        Next
        '
        '   全てのノードがサブディレクトリを
        '   取得済みとしてマーク
        '
        node.SubDirectoriesAdded = True

    End Sub


    '
    '---------------------------------------------------------------------
    '  Directoryをを結合して返す
    '---------------------------------------------------------------------
    '
    Public Function GetPathFromNode(ByVal node As DirectoryNode) As String
        '
        If node Is Nothing Then
            Return ""
        End If

        ' Only a root holds a full path. For example, root C:\ with child Windows gives
        ' Path.Combine("C:\", "Windows"), which is C:\Windows.
        If node.Parent Is Nothing Then
            '
            '   Rootノードの場合
            '
            Return node.Path
        Else
            '
            '   サブディレクトリノードの場合はPathを
            '   結合して返す
            '
            Return System.IO.Path.Combine(Me.GetPathFromNode(CType(node.Parent, DirectoryNode)), node.Path)
        End If

    End Function

    '
    '-------------------------------------------------------------------------------
    ' [DirectoryTree TreeView の再填]
    '-------------------------------------------------------------------------------
    '
    Public Sub FillDirectoryTree()
        '
        Dim argstrDesktopPath As String
        Dim argDesktop As DirectoryNode
        '
        '   TreeViewをクリア
        '
        Me.Nodes.Clear()
        '
        '   ツリーにドライブのルートノードを追加
        '
        Dim argindex As Int32
        Dim argDriveArray() As String = System.Environment.GetLogicalDrives
        '
        For argindex = 0 To argDriveArray.Length - 1
            Try
                ' Only drives reported as fixed become roots, and the Try stops one failing drive
                ' from halting the loop over the rest.
                If PlatformInvokeKernel32.GetDriveType(argDriveArray(argindex)) = PlatformInvokeKernel32.DRIVE_FIXED Then
                    '
                    '   HardDiskならば追加
                    '
                    Dim argRootNode As New DirectoryNode(argDriveArray(argindex))
                    '
                    Me.Nodes.Add(argRootNode)
                    ' Roots get one level of children here, and BeforeExpand loads deeper levels
                    ' on demand.
                    Me.AddDirectories(argRootNode)
                End If
            Catch ex As System.Exception
            End Try

        Next
        '
        '   デスクトップへのパス取得
        '
        argstrDesktopPath = System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
        '
        '   ツリーにデスクトップを追加
        '
        argDesktop = New DirectoryNode("デスクトップ")
        ' The node's text is only a display label, so the root Path is set to the real desktop
        ' folder for GetPathFromNode to use.
        argDesktop.Path = argstrDesktopPath
        '
        '   TreeViewにデスクトップを登録
        '
        Me.Nodes.Add(argDesktop)
        Me.AddDirectories(argDesktop)

    End Sub
    '
    '-----------------------------------------------------
    ' [Refresh_GetExpanded]
    '  現在展開されているノードを再帰的に
    '  検索しバッファに保存する
    '-----------------------------------------------------
    '
    Private Function Refresh_GetExpanded(ByVal Node As TreeNode, _
                                         ByVal ExpandedNodes() As String, _
                                         ByVal StartIndex As Int32) As Int32

        ' Walks the tree depth first, recording the text of each expanded node and skipping the
        ' subtrees of collapsed ones, and returns the next free slot, or -1 once the buffer is
        ' full.
        If StartIndex < ExpandedNodes.Length Then
            '
            '   現在のノードが展開されていれば記録
            '
            If Node.IsExpanded Then
                '
                '   ノードのテキストを記録
                '
                ExpandedNodes(StartIndex) = Node.Text
                StartIndex = StartIndex + 1
                Dim argindex As Int32
                '
                '   子ノードが展開されていれば再帰的に記録
                '
                For argindex = 0 To Node.Nodes.Count - 1
                    ' Each recursive call continues from the slot that the previous sibling's
                    ' subtree left free.
                    StartIndex = Refresh_GetExpanded _
                        (Node.Nodes(argindex), ExpandedNodes, StartIndex)
                Next
            End If
            '
            Return StartIndex
        Else
            Return -1
        End If
    End Function
    '
    '---------------------------------------------------------------------------
    ' [Refresh_Expand]
    '   Refresh_GetExpandedによって記録されたノードを展開
    '---------------------------------------------------------------------------
    '
    Private Sub Refresh_Expand(ByVal Node As TreeNode, ByVal ExpandedNodes() As String)
        '
        Dim argindex As Int32
        '
        For argindex = ExpandedNodes.Length - 1 To 0 Step -1
            '
            '   ノードをテキストから識別し展開する
            '
            If ExpandedNodes(argindex) = Node.Text Then
                '
                '   ノードを展開
                '
                AddSubDirectories(CType(Node, DirectoryNode))
                ' Expand raises BeforeExpand, but AddSubDirectories has just set
                ' SubDirectoriesAdded, so the handler does not load the children a second time.
                Node.Expand()
                Dim argindex2 As Int32
                '
                '   子ノードが展開されていれば再帰的に展開
                '
                For argindex2 = 0 To Node.Nodes.Count - 1
                    ' Matching is by text alone, so a child opens if any recorded entry at any
                    ' depth has the same name.
                    Refresh_Expand(Node.Nodes(argindex2), ExpandedNodes)
                Next
                '
                Return
            End If
        Next
    End Sub

    '
    '-----------------------------------------------------
    '　[RefreshSubNode]
    '   指定のノードを再読み込みする
    '-----------------------------------------------------
    '
    Public Sub RefreshSubNode(ByVal node As TreeNode)
        ' Painting is suspended while nodes are cleared and re-added, so the partly rebuilt tree
        ' is not drawn.
        Me.BeginUpdate()
        Me.Refresh(node)
        Me.EndUpdate()
    End Sub

    '
    '------------------------------------------------
    ' [TreeViewのリフレッシュ]
    '   現在展開されているノードを記録してコントロールを
    '   クリアし、ノードを再登録後、前の状態への展開を試みる
    '------------------------------------------------
    '
    Public Sub Refresh(ByVal node As TreeNode)
        '
        If node.Nodes.Count > 0 Then
            '
            '   サブノードがある場合
            '
            If node.IsExpanded Then
                '
                '   指定されたノードが展開されているならば
                '   Nodeから展開されているノードを検索し、記録する
                '
                Dim argstrExpandedSubNodes(node.GetNodeCount(True)) As String
                ' The buffer above holds one slot per descendant plus one, enough for the node and
                ' everything under it.
                Dim argFoundCount As Int32
                '
                argFoundCount = Refresh_GetExpanded(node, argstrExpandedSubNodes, 0)
                '
                '   記録された展開中のノードに対して再帰的に展開状態を復元
                '
                Dim argstrExpandedSubNodes2(argFoundCount) As String
                ' Keeps only the recorded names. For example, if the node and one child Windows
                ' were open, the count is 2 and both names are copied.
                System.Array.Copy(argstrExpandedSubNodes, 0, argstrExpandedSubNodes2, 0, argFoundCount)
                node.Nodes.Clear()
                AddDirectories(node)
                AddSubDirectories(CType(node, DirectoryNode))
                ' Both levels are loaded before expanding, so the flag is already set and
                ' BeforeExpand adds nothing.
                node.Expand()
                Dim argindex As Int32
                '
                '   ノードの子が展開されていれば再帰的に展開
                '
                For argindex = 0 To node.Nodes.Count - 1
                    ' Only children that have subfolders can be reopened, so leaf children are
                    ' skipped.
                    If node.Nodes(argindex).Nodes.Count > 0 Then
                        Refresh_Expand(node.Nodes(argindex), argstrExpandedSubNodes2)
                    End If
                Next
            Else
                '
                '   閉じている場合は現在の登録ノードをクリア
                '
                node.Nodes.Clear()
                ' A collapsed node reloads one level only; the next expand loads the level below.
                AddDirectories(node)
                CType(node, DirectoryNode).SubDirectoriesAdded = False
            End If
        Else
            '
            '   サブノードを持たない場合は破棄後再構築する。
            '	（ノードを持つ・持たないでの状態の移行に対応するため）
            '
            node.Nodes.Clear()
            AddDirectories(node)
            ' Without children, the node may have gained subfolders since it was loaded, so the
            ' flag is cleared and its first expand loads the next level.
            CType(node, DirectoryNode).SubDirectoriesAdded = False
        End If

    End Sub
    '
    '----------------------------------------------------------
    '  [DirectoryTreeView_BeforeExpand]
    '   ノード展開時にサブディレクトリを読み込む
    '----------------------------------------------------------
    '
    Private Sub DirectoryTreeView_BeforeExpand(ByVal sender As Object, _
                ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles MyBase.BeforeExpand
        Dim argDirectoryNode As DirectoryNode
        ' Every node this control adds is a DirectoryNode, so the cast holds for them.
        argDirectoryNode = CType(e.Node, DirectoryNode)
        '
        If argDirectoryNode.SubDirectoriesAdded = False Then
            '
            '   読み込まれていないサブノードを取得
            '
            Me.AddSubDirectories(argDirectoryNode)
        End If
    End Sub
    '
    '--------------------------------------------------------
    '　[SelectNodeFromPath]
    '   パスに対応するノードを展開して選択する
    '--------------------------------------------------------
    '
    Public Sub SelectNodeFromPath(ByVal NodePath As String)
        '
        Dim argDirSplitPath() As String
        Dim argindex As Int32, argIntNodeIndex As Int32
        Dim argTarget As TreeNode
        '
        argDirSplitPath = Split(NodePath, Me.PathSeparator, -1, CompareMethod.Binary)

        Try
            ' Only the root nodes are compared with the first segment; the matching root is opened
            ' and the deeper segments are searched beneath it.
            For argindex = 0 To Me.GetNodeCount(False) - 1
                argTarget = Me.Nodes(argindex)
                '
                If argTarget.Text = argDirSplitPath(0) Then
                    If argDirSplitPath.Length = 1 Then
                        Me.SelectedNode = argTarget
                    Else
                        '
                        '   最後のノード展開前に全ての親ノードを発見する
                        '
                        argTarget.Expand()
                        '
                        For argIntNodeIndex = 1 To argDirSplitPath.Length - 2
                            ' Once a segment is not found, the target stays Nothing and the
                            ' remaining segments are skipped.
                            If argTarget Is Nothing = False Then
                                argTarget = Me.ExpandSubNode _
                                    (argTarget, argDirSplitPath(argIntNodeIndex), False)

                            End If
                        Next
                        '
                        '   最後のノードを選択する
                        '
                        If argTarget Is Nothing = True Then Exit Sub

                        ' After the loop, argIntNodeIndex equals the last index. For
                        ' C:\/Windows/System32 the loop opens Windows, then this call selects
                        ' System32.
                        Me.ExpandSubNode _
                            (argTarget, argDirSplitPath(argIntNodeIndex), True)
                        Exit Sub
                    End If
                End If
            Next
        Catch ex As System.Exception
        End Try
    End Sub
    '
    '-----------------------------------------------------
    ' [ExpandSubNode]
    '  指定のノードにDirectoryStringを持つノードがあれば
    '  選択または展開する
    '-----------------------------------------------------
    '
    Private Function ExpandSubNode(ByVal node As TreeNode, _
                                   ByVal DirectoryString As String, _
                                   ByVal IsDestination As Boolean) As TreeNode
        ' Returns the matched child when it is a step on the way, and returns Nothing when it
        ' selects the destination or finds no child with that text.
        Dim argIntNodeIndex As Int32
        Dim argTarget As TreeNode
        '
        For argIntNodeIndex = 0 To node.GetNodeCount(False) - 1
            argTarget = node.Nodes(argIntNodeIndex)
            '
            If argTarget.Text = DirectoryString Then
                If IsDestination = False Then
                    '
                    '   中継なら展開
                    '
                    argTarget.Expand()
                    ' Expanding runs BeforeExpand, which loads this child's grandchildren, so the
                    ' next segment's lookup finds its nodes.
                    Return argTarget
                Else
                    '
                    '   目的のノードならば展開して選択
                    '
                    argTarget.TreeView.SelectedNode = argTarget
                    Return Nothing
                End If
            End If
        Next

        Return Nothing

    End Function
    '
    '--------------------------------------------------------
    ' [DirectoryTreeView_MouseDown]
    '  右クリックされたUIを選択
    '--------------------------------------------------------
    '
    Private Sub DirectoryTreeView_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        Dim argSelected As TreeNode
        '
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' The node under the cursor becomes selected, so later code reading SelectedNode sees
            ' the clicked node.
            argSelected = Me.GetNodeAt(e.X, e.Y)
            '
            If argSelected Is Nothing = False Then
                '
                '   右クリックでTreeView上を選択する
                '
                Me.SelectedNode = argSelected
            End If
        End If
    End Sub

End Class
''' <summary>
''' Adds to TreeNode a Path value and a flag recording whether the level below its children has been
''' loaded.
''' </summary>
Public Class DirectoryNode
    Inherits System.Windows.Forms.TreeNode

    Public SubDirectoriesAdded As Boolean
    Private PathName As String

    Public Sub New(ByVal text As String)
        MyBase.New(text)
        ' Path starts as the display text, which is the folder name for child nodes; a root can
        ' override it, as the desktop node does.
        Me.PathName = Me.Text

    End Sub

    Public Property Path() As String
        Get
            Return Me.PathName
        End Get
        Set(ByVal Value As String)
            Me.PathName = Value
        End Set
    End Property

End Class

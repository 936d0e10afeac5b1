Partial Class DirectoryTreeView
    Inherits System.Windows.Forms.TreeView
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList

#Region " Windows フォーム デザイナで生成されたコード "

    'コントロールが他のコントロールに対して複製の場合、Dispose はコンポーネント一覧を消去します。
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    '必要。Windows フォーム デザイナでの使用。
    Private components As System.ComponentModel.IContainer

    ' メモ : 以下のプロシージャは Windows フォーム デザイナで必要です。
    ' 変更には Windows フォーム デザイナを使用できます。  
    ' コード エディタを使って表示しないでください。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(DirectoryTreeView))
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'DirectoryTreeView
        '
        Me.HideSelection = False
        Me.ImageIndex = 0
        Me.ImageList = Me.ImageList1
        Me.SelectedImageIndex = 1
        Me.Sorted = True

    End Sub

#End Region

End Class

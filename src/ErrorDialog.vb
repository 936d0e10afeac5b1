''' <summary>
''' Designer-built dialog with a close button that closes the form; the constructor only runs the
''' designer initialization.
''' </summary>
Public Class ErrorDialog

    Public Sub New()
        MyBase.New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub

    '
    '----------------------------------------------------
    '  [btnClose_Click]
    '  閉じるボタンが押された
    '----------------------------------------------------
    '
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        '
        Me.Close()
    End Sub

End Class

' After designer initialization, the control sets itself to 16 by 16 pixels, clears its text and
' shows a hand cursor; it also keeps a URL string, empty by default, behind the URL property.
Partial Public Class HelpIcon

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        InitSetting()
    End Sub

    Private Sub InitSetting()
        Me.Size = New Size(16, 16)
        Me.Text = ""
        Me.Cursor = Cursors.Hand
    End Sub

    '
    '-------------------------------------------------------
    '　プロパティ定義
    '-------------------------------------------------------
    '
    Private mstrURL As String = ""

    Public Property [URL]() As String
        Get
            '
            Return mstrURL
        End Get
        Set(ByVal Value As String)
            '
            mstrURL = Value
        End Set
    End Property

End Class

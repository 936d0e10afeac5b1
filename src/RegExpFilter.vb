Option Strict On
Imports System.IO

Partial Friend Class RegExpFilter

    '正規表現オブジェクト
    Dim RE As Object

    '定数宣言
    Const IOERROR_MESSAGE As String = "HTMLファイルに書き込みできません" + ControlChars.CrLf + "ファイルが使用中でないか確認して下さい"


    '********************************************************************************
    '　機能： コンストラクタ
    '********************************************************************************
    Public Sub New()

        MyBase.New()

        ' Throws if the VBScript.RegExp COM class is not registered.
        RE = CreateObject("VBScript.RegExp")

    End Sub

    '********************************************************************************
    '　機能： PathNameのファイルのテキスト文字列を返す
    '　返値： ReadTextFromHtml 読み込んだテキスト文字列
    '　機能説明：
    '　備考：
    '********************************************************************************
    Public Function ReadTextFromHtml(ByVal PathName As String) As String
        Try

            ' Exact, case-sensitive match: ".HTM" or ".html" return "".
            If Path.GetExtension(PathName) = ".htm" Then

                Dim ReadFile As FileStream = File.OpenRead(PathName)
                ' A byte order mark in the file overrides the system code page.
                Dim HtmlReader As New StreamReader(ReadFile, System.Text.Encoding.Default)

                Dim strHtmlDocument As String

                '読み込む
                strHtmlDocument = HtmlReader.ReadToEnd()

                'アクセスを終了
                HtmlReader.Close()

                ReadFile.Close()

                Return strHtmlDocument
            Else
                Return ""
            End If
        Catch ex As Exception
            ' Errors return "", the same as an empty file.
            Return ""
        End Try

    End Function

    '********************************************************************************
    '　機能： PathNameにWriteStringを上書きモードで書き込む
    '　返値： WriteTextToHtml 0：IO以外の例外、1：成功、-1IOException
    '　機能説明：WriteStringを書き込む前にPathNameのファイルを書き込みことも兼ねている
    '　備考：
    '********************************************************************************
    Public Function WriteTextToHtml(ByVal PathName As String, ByVal WriteString As String) As Integer

        Try
            ' Truncate needs an existing file. A missing or in-use file (FileShare.None) throws an
            ' IOException and returns -1.
            ' Using closes the file also when the write throws, e.g. on a full disk.
            Using WriteFile As New FileStream(PathName, FileMode.Truncate, FileAccess.Write, FileShare.None)
                ' Characters outside the system code page are not kept.
                Dim HtmlWriter As New StreamWriter(WriteFile, System.Text.Encoding.Default)

                'UTF8→SJISに変換に書き込み
                HtmlWriter.Write(WriteString)

                '書き込み
                HtmlWriter.Flush()

                'アクセスのみを終了
                HtmlWriter.Close()

                '書き込み自体を終了
                WriteFile.Close()
            End Using

            Return 1

        Catch ex As IOException
            '書き込みを開くときに例外
            Return -1
        Catch ex As Exception
            '書き込み時に例外
            Return 0
        End Try

    End Function

    ''UTF向け
    '********************************************************************************
    '　機能： UTF用
    '　返値： WriteInUTF8 0：IO以外の例外、1：成功、-1IOException
    '　機能説明：
    '　備考：
    '********************************************************************************
    Public Function WriteInUTF8(ByVal PathName As String) As Integer

        ' Read before opening with Truncate, which empties the file. A failed read or a non-.htm
        ' path gives "", and the file is then left as it is.
        Dim WriteString As String = ReadTextFromHtml(PathName)
        If WriteString = "" Then Return 0

        Try

            Using WriteFile As New FileStream(PathName, FileMode.Truncate, FileAccess.Write, FileShare.None)
                Dim HtmlWriter As New StreamWriter(WriteFile, System.Text.Encoding.UTF8)

                HtmlWriter.Write(WriteString)

                '書き込み
                HtmlWriter.Flush()

                'アクセスのみを終了
                HtmlWriter.Close()

                '書き込み自体を終了
                WriteFile.Close()
            End Using

            Return 1

        Catch ex As IOException
            Return -1
        Catch ex As Exception
            Return 0
        End Try

    End Function


End Class

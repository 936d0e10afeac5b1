' Stand-in for Microsoft Word (Microsoft.Office.Interop.Word) and the Word add-in that CreateHTML
' drives. Word is a host program that this machine lacks: this plain stand-in keeps only what
' CreateHTML calls. The add-in opens a document saved as a Web page (HTML text), logs each
' cleaning step by name instead of doing it, and exports the HTML unchanged.
Imports System.Collections.Generic
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Microsoft.Office.Interop.Word

    Public Enum WdAlertLevel
        wdAlertsNone = 0
        wdAlertsAll = -1
    End Enum

    Public Enum WdWindowState
        wdWindowStateNormal = 0
        wdWindowStateMinimize = 2
    End Enum

    Public Class ApplicationClass
        ''' <summary>
        ''' Visible starts True in this stub, while a Word instance started through automation
        ''' starts hidden.
        ''' </summary>
        Public Property Visible As Boolean = True
        Public Property DisplayAlerts As WdAlertLevel = WdAlertLevel.wdAlertsAll
        Public Property WindowState As WdWindowState
        Public Property ScreenUpdating As Boolean = True
        Public ReadOnly Property COMAddIns As New COMAddIns

        ''' <summary>
        ''' Quit does nothing and takes no arguments in this stub, whereas Word's Quit closes the
        ''' application and accepts optional SaveChanges, OriginalFormat and RouteDocument
        ''' arguments.
        ''' </summary>
        Public Sub Quit()
        End Sub
    End Class

    ' Holds the one add-in, under its ProgId.
    Public Class COMAddIns
        Private ReadOnly mAddIn As New COMAddIn

        Public Function Item(ByVal Index As Object) As COMAddIn
            ' Only the one ProgId is accepted here; Office's COMAddIns.Item also takes a one-based
            ' numeric index, which throws in this stub.
            If CStr(Index) <> COMAddIn.ProgId Then Throw New COMException("Index", &H8002000B)
            Return mAddIn
        End Function
    End Class

    Public Class COMAddIn
        Friend Const ProgId As String = "KgHTMLWord.KgHTMLAddIn"
        ''' <summary>
        ''' Setting Connect only stores the value here, whereas in Office it loads or unloads the
        ''' add-in.
        ''' </summary>
        Public Property Connect As Boolean
        Public ReadOnly Property [Object] As Object = New WordAddIn
    End Class

    Public Class WordAddIn
        Private mDocument As String
        Private ReadOnly mLog As New List(Of String)

        ' 1 once the file opens as HTML text, 0 when it is missing or holds no HTML.
        Public Function OpenDocument(ByVal FileName As String) As Integer
            mDocument = Nothing
            mLog.Clear()
            If Not File.Exists(FileName) Then Return 0
            Dim text As String = File.ReadAllText(FileName)
            If text.IndexOf("<html", StringComparison.OrdinalIgnoreCase) < 0 Then Return 0
            mDocument = text
            Return 1
        End Function

        Public Function ExportAsHTML(ByVal FileName As String) As Integer
            File.WriteAllText(FileName, mDocument, Encoding.Default)
            Return 1
        End Function

        Public Function CreateTempHTML(ByVal SourceName As String, ByVal FileName As String) As Integer
            If OpenDocument(SourceName) = 0 Then Return 0
            Return ExportAsHTML(FileName)
        End Function

        ' Text width in pt of each section, comma-joined: page width less left and right margins.
        Public Function dGetTextWidth() As String
            Dim widths As New List(Of String)
            For Each page As System.Text.RegularExpressions.Match In Regex.Matches(mDocument, "@page\s+Section[0-9]+\s*\{[^\{\}]*\}")
                Dim size As System.Text.RegularExpressions.Match = Regex.Match(page.Value, "size:\s*([\.0-9]+)pt")
                Dim margin As System.Text.RegularExpressions.Match = Regex.Match(page.Value, "margin:\s*[\.0-9]+pt\s+([\.0-9]+)pt\s+[\.0-9]+pt\s+([\.0-9]+)pt")
                widths.Add((Val(size.Groups(1).Value) - Val(margin.Groups(2).Value) - Val(margin.Groups(1).Value)).ToString())
            Next
            Return String.Join(",", widths)
        End Function

        Public Function dGetLeftPaddingPt() As Single
            Return 0
        End Function

        Public Function dIsWebSpacingMode() As Integer
            Return 0
        End Function

        Public Function GetReportLog() As String
            Return String.Join(vbCrLf, mLog)
        End Function

        Private Function Logged(<CallerMemberName> Optional ByVal StepName As String = "") As Integer
            mLog.Add("　" & StepName)
            Return 1
        End Function

        Public Function FirstPageOnly() As Integer
            Return Logged()
        End Function
        Public Function ChangeOption(ByVal AllowPNG As Boolean, ByVal FirstTime As Boolean) As Integer
            Return Logged()
        End Function
        Public Function dEnumHyperLinks() As Integer
            Return Logged()
        End Function
        Public Function dFontFormat() As Integer
            Return Logged()
        End Function
        Public Function dCharacterUnitToPoints() As Integer
            Return Logged()
        End Function
        Public Function dHalfToFull(ByVal Enabled As Boolean) As Integer
            Return Logged()
        End Function
        Public Function dQuarterSpace() As Integer
            Return Logged()
        End Function
        Public Function dLetterSpacing() As Integer
            Return Logged()
        End Function
        Public Function tBorder() As Integer
            Return Logged()
        End Function
        Public Function tDiagonalBorder() As Integer
            Return Logged()
        End Function
        Public Function tHeightAtLeast() As Integer
            Return Logged()
        End Function
        Public Function dChangePageBorder() As Integer
            Return Logged()
        End Function
        Public Function dPrivateAreaChr(ByVal Enabled As Boolean) As Integer
            Return Logged()
        End Function
        Public Function dSetTitle() As Integer
            Return Logged()
        End Function
        Public Function dAsciiFontToJapaneseFont(ByVal Enabled As Boolean) As Integer
            Return Logged()
        End Function
        Public Function dBreakAfterParagraph() As Integer
            Return Logged()
        End Function
        Public Function dInsertBreak() As Integer
            Return Logged()
        End Function
        Public Function Sumikakko() As Integer
            Return Logged()
        End Function
        Public Function dAutoJustify() As Integer
            Return Logged()
        End Function
        Public Function dGridLayout() As Integer
            Return Logged()
        End Function
        Public Function dParagraphHeight() As Integer
            Return Logged()
        End Function
        Public Function dLineBreakUnderLine() As Integer
            Return Logged()
        End Function
        Public Function dLinePageBreak() As Integer
            Return Logged()
        End Function
        Public Function dWordWrap() As Integer
            Return Logged()
        End Function
        Public Function dSpaceToIndent() As Integer
            Return Logged()
        End Function
        Public Function dReplaceTab() As Integer
            Return Logged()
        End Function
        Public Function dShapePosition() As Integer
            Return Logged()
        End Function
        Public Function ttableHeight() As Integer
            Return Logged()
        End Function
        Public Function tTableOptionOff() As Integer
            Return Logged()
        End Function
        Public Function tWidthAdjust(ByVal MaxWidth As Integer) As Integer
            Return Logged()
        End Function
        Public Function CorrectMisalignedTable(ByVal TableNo As Integer, ByVal CellWidth As String, ByVal TableWidth As String) As Integer
            Return Logged()
        End Function
        Public Function RestoreOption() As Integer
            Return Logged()
        End Function
        Public Function CloseDocument() As Integer
            Return Logged()
        End Function
    End Class

End Namespace

Option Strict Off
Option Explicit On 
Imports System.IO
Imports VB = Microsoft.VisualBasic

Partial Friend Class RegExpFilter

	''' <summary>
	''' Points image and background references that lead into the "&lt;ImgName&gt;.files/" folder at
	''' NewSrc instead, then writes the file back. Returns 1 after writing and 0 if a regex step
	''' throws. Throws IOException if the user cancels a failed write.
	''' </summary>
	Public Function ChangeImgSrc(ByVal FilePath As String, ByVal NewSrc As String, ByVal ImgName As String) As Integer

	Dim Str As String
    Str = ReadTextFromHtml(FilePath)

    RE.IgnoreCase = True
    RE.Global = True


    Try

        ' The name is encoded as it appears in attribute values, "&" as "&amp;" and spaces as
        ' "%20", so it can be found in the markup and is written back in that form.
        ImgName = ImgName.Replace("&", "&amp;")
        ImgName = ImgName.Replace(" ", "%20")

        Dim EscapedImgName As String
        ' Escaping makes characters such as "." or "(" in the name match literally in the patterns
        ' below.
        EscapedImgName = System.Text.RegularExpressions.Regex.Escape(ImgName)

        ' Backslashes inside tags become slashes first, so the "/" in the patterns below also
        ' catches backslash paths.
        RE.Pattern = "\\(?=[^<>]*>)"
        If RE.Test(Str) Then
            Str = RE.Replace(Str, "/")
        End If

        RE.Pattern = "(src|background)=""" & EscapedImgName & ".files/([^'""<>]*)(""|')(?=[^<>]*>)"
        If RE.Test(Str) Then
            ' The ".files/" part is dropped. With NewSrc "img" and ImgName "doc",
            ' src="doc.files/a.gif" becomes src="img/doca.gif". Only values opened with a double
            ' quote are matched.
            Str = RE.Replace(Str, "$1=""" & NewSrc & "/" & ImgName & "$2$3")
        End If

        ' Same rewrite for references that start with "./".
        RE.Pattern = "(src|background)=""\./" & EscapedImgName & ".files/([^'""<>]*)(""|')(?=[^<>]*>)"
        If RE.Test(Str) Then
            Str = RE.Replace(Str, "$1=""" & NewSrc & "/" & ImgName & "$2$3")
        End If

    Catch ex As Exception
        Return 0
    End Try

	Dim ReturnValue As Integer

    ' Retries while WriteTextToHtml returns anything but 1. Cancel throws IOException, so the
    ' return of 1 below is reached only after a write succeeds.
    While True
        ReturnValue = WriteTextToHtml(FilePath, Str)
        If ReturnValue = 1 Then
            Exit While
        Else
            If MessageBox.Show(IOERROR_MESSAGE, ERROR_TITLE, MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = DialogResult.Cancel Then
                Throw New System.IO.IOException
            End If
        End If
    End While

	ChangeImgSrc = 1

    End Function

	''' <summary>
	''' Copies each locally referenced picture into ImgDirPath and, if any copy happened, repoints
	''' the non-web src and background values to ImgDirName. Returns 1 when every file was found and
	''' -1 when any was missing; the others are still copied and the file is still written. Returns
	''' 0 if a step inside the Try throws.
	''' </summary>
	Public Function MoveLinkedPicture(ByVal FilePath As String, ByVal ImgDirName As String, ByVal ImgDirPath As String) As Integer

	Dim Str As String
    Str = ReadTextFromHtml(FilePath)

    Dim MediaFileMove As Boolean
    Dim ReturnValue As Integer
    MediaFileMove = False
	MoveLinkedPicture = 1

    RE.IgnoreCase = True
    RE.Global = True

    RE.Pattern = "\\(?=[^<>]*>)"
    If RE.Test(Str) Then
        Str = RE.Replace(Str, "/")
    End If

    ' Dropping a leading "./" makes relative paths start with their first folder or file name.
    RE.Pattern = "(src|background)(="")\./"
    If RE.Test(Str) Then
        Str = RE.Replace(Str, "$1$2")
    End If


    ' Escapes inside tags are decoded so the paths can be used on the file system, and the decoded
    ' form is what gets written back.
    RE.Pattern = "%20(?=[^<>]*>)"
    If RE.Test(Str) Then
        Str = RE.Replace(Str, " ")
    End If

    RE.Pattern = "%26(?=[^<>]*>)"
    If RE.Test(Str) Then
        Str = RE.Replace(Str, "&")
    End If

    RE.Pattern = "&amp;(?=[^<>]*>)"
    If RE.Test(Str) Then
        Str = RE.Replace(Str, "&")
    End If

    Try

        RE.Global = True
        RE.Pattern = "(src|background)=""([^""<>]*)""(?=[^<>]*>)"
        Dim Matches As VBScript_RegExp_55.MatchCollection
        Matches = RE.Execute(Str)

        Dim i As Integer
        For i = 0 To Matches.Count - 1

            Dim MatchObj As VBScript_RegExp_55.Match
            Dim Dir As DirectoryInfo
            ' Dir is rebuilt for every match because the parent climb below changes it.
            Dir = New DirectoryInfo(ImgDirPath)
            MatchObj = Matches.Item(i)
            Dim MediaPath As String

            Dim FileName As String
            Dim ImgPath As String

            ImgPath = MatchObj.SubMatches(1)
            ' FileName is the text after the last "/". InStrRev gives 0 when there is none, so the
            ' whole path is kept.
            FileName = Microsoft.VisualBasic.Right(ImgPath, ImgPath.Length - InStrRev(ImgPath, "/", , vbBinaryCompare))

            ' A picture on the web is left where it is.
            If ImgPath <> (ImgDirName & "/" & FileName) And Not LCase(ImgPath) Like "http*://*" Then

                If Microsoft.VisualBasic.Left(ImgPath, 8) = "file:///" Then
                    MediaPath = Microsoft.VisualBasic.Right(ImgPath, ImgPath.Length - 8)
                Else

                    RE.Global = True
                    RE.Pattern = "\.\./"
                    Dim DoubleDots As VBScript_RegExp_55.MatchCollection
                    DoubleDots = RE.Execute(ImgPath)
                    ImgPath = RE.Replace(ImgPath, "")

                    Dim DotCount As Integer
                    ' Every "../" is removed, and the directory climbs one level more than their
                    ' count, starting at ImgDirPath. With C:\out\images, "a.gif" resolves against
                    ' C:\out and "../pics/a.gif" against C:\.
                    For DotCount = 0 To DoubleDots.Count
                        Dir = Dir.Parent
                    Next

                    MediaPath = Path.Combine(Dir.FullName, ImgPath)

                End If

                Dim Media As FileInfo
                Media = New FileInfo(MediaPath)

                If Media.Exists Then
                    ' A file with the same name in ImgDirPath is overwritten, so two pictures
                    ' sharing a file name in different folders end up as one file.
                    Media.CopyTo(Path.Combine(ImgDirPath, FileName), True)
                    MediaFileMove = True
                Else
                    MoveLinkedPicture = -1
                End If

            End If
        Next

        If MediaFileMove Then

            ' Only the last path segment is kept, so with ImgDirName "images", src="../pics/a.gif"
            ' becomes src="images/a.gif". This applies to every non-http value containing a slash,
            ' including ones whose file was not found.
            RE.Pattern = "(src|background)=""(?!https?://)[^<>]*(/[^/<>]*)""(?=[^<>]*>)"
            Str = RE.Replace(Str, "$1=""" & ImgDirName & "$2""")

        End If

    Catch ex As Exception
        Return 0
    End Try

    While True
        ReturnValue = WriteTextToHtml(FilePath, Str)
        If ReturnValue = 1 Then
            Exit While
        Else
            If MessageBox.Show(IOERROR_MESSAGE, ERROR_TITLE, MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = DialogResult.Cancel Then
                Throw New System.IO.IOException
            End If
        End If
    End While

    End Function

	''' <summary>
	''' Replaces lngLength characters starting at 1-based lngStart. For "abcdef", start 3, length 2
	''' and "XY", the result is "ab" &amp; "XY" &amp; "ef" = "abXYef".
	''' </summary>
	Private Function ReplaceText(ByVal strSourceText As String, ByVal strReplaceText As String, ByVal lngStart As Long, ByVal lngLength As Long) As String
		Dim Header As String
		Dim Bottom As String

		Header = VB.Left(strSourceText, CInt(lngStart - 1))
		Bottom = VB.Right(strSourceText, CInt(Len(strSourceText) - lngStart - lngLength + 1))

		ReplaceText = Header & strReplaceText & Bottom
	End Function

	''' <summary>
	''' Collects the file's font-family values into one string, each followed by a comma, e.g.
	''' "Arial,MS Mincho,". Duplicates are kept, and a missing file gives "".
	''' </summary>
	Public Function GetFonts(ByVal PathName As String) As String
		Dim CountMatch As Integer
		Dim Matches As VBScript_RegExp_55.MatchCollection
		Dim MatchObj As Object
		Dim Fonts As String
		Dim Family As String

        Dim Str As String
        Str = ReadTextFromHtml(PathName)

		Fonts = ""
		Dim FileInfo As FileInfo
		FileInfo = New FileInfo(PathName)
		If Not FileInfo.Exists Then
            Return ""
		End If

        RE.Global = True
        RE.IgnoreCase = True


        ' Requiring a character other than "-" before "font-family" skips properties ending in
        ' "-font-family". The value runs up to the next ";" or "'".
        RE.Pattern = "[^-]font-family:\s*([^;']*)\s*(;|')"
        Matches = RE.Execute(Str)

        For CountMatch = 0 To Matches.Count - 1

            MatchObj = Matches.Item(CountMatch)
            ' Changing the pattern inside the loop does not affect Matches, which was already
            ' collected.
            RE.Pattern = Chr(34)
            Family = RE.Replace(MatchObj.submatches(0), "")
            Fonts = Fonts & Family & ","

        Next CountMatch

        GetFonts = Fonts

		
	End Function

    ''' <summary>
    ''' Returns each top-level table as a string, with nested tables left inside their parent.
    ''' Returns Nothing when the file has no table.
    ''' </summary>
    Public Function GetTable(ByVal FilePath As String) As String()
        	Dim ResultTables() As String
        	Dim TableRegex As String
        	Dim strHtml As String
        	Dim MatchTable As VBScript_RegExp_55.Match
        	Dim TableMatches As VBScript_RegExp_55.MatchCollection
        	Dim StartTable As VBScript_RegExp_55.MatchCollection
        	Dim EndTable As VBScript_RegExp_55.MatchCollection

		strHtml = ReadTextFromHtml(FilePath)

		RE.Global = True
		RE.IgnoreCase = True

		' Line breaks become spaces because "." in the pattern does not match them.
		strHtml = strHtml.Replace(vbCrLf, " ")


		Do
			TableRegex = "<table[^<>]*>.*?</table>"
			
			RE.Pattern = TableRegex
			RE.Global = False
            TableMatches = RE.Execute(strHtml)
            If TableMatches.Count = 0 Then
                Exit Do
            End If


            Do
                MatchTable = TableMatches.Item(0)

                RE.Global = True
                RE.Pattern = "<table[^<>]*>"
                StartTable = RE.Execute(MatchTable.Value)

                RE.Pattern = "</table>"
                EndTable = RE.Execute(MatchTable.Value)

                If StartTable.Count = EndTable.Count Then
                    Exit Do
                End If

                ' Unequal counts mean the lazy match stopped at an inner </table>, and one more
                ' ".*?</table>" stretches it to the next closing tag. For
                ' "<table><td><table>x</table></td></table>" the first try has 2 openings and 1
                ' closing, the second 2 and 2.
                TableRegex = TableRegex & ".*?</table>"

                RE.Pattern = TableRegex
                RE.Global = False
                TableMatches = RE.Execute(strHtml)

            Loop

            RE.Pattern = TableRegex
            RE.Global = False
            ' With Global off, only the first occurrence, the table just taken, is removed, so the
            ' next pass finds the following table.
            strHtml = RE.Replace(strHtml, "")

            ' ResultTables starts as Nothing, so the first table creates the array and each later
            ' one grows it by one.
            If ResultTables Is Nothing Then
                ReDim ResultTables(0)
            Else
                ReDim Preserve ResultTables(UBound(ResultTables) + 1)
            End If

            ResultTables(UBound(ResultTables)) = MatchTable.Value

            TableMatches = Nothing

        Loop

        GetTable = ResultTables

	End Function
	
	Public Function GetOuterTableWidth(ByVal TableString As String) As Integer
		TableString = DeleteInnerTable(TableString)
		GetOuterTableWidth = GetPixelWidth(TableString)
	End Function




End Class

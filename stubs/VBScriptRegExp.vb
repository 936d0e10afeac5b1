' Stand-in for the VBScript regular-expression COM library (VBScript_RegExp_55), which this
' machine lacks. It does the matching with System.Text.RegularExpressions, in ECMAScript mode so
' that a backreference to a group that took no part matches the empty string, as in VBScript.
Imports System.Collections
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions

Namespace VBScript_RegExp_55

    <ProgId("VBScript.RegExp")>
    Public Class RegExp
        Public Property Pattern As String = ""
        Public Property IgnoreCase As Boolean
        Public Property [Global] As Boolean

        Private Function Build() As Regex
            Dim options As RegexOptions = RegexOptions.ECMAScript
            If IgnoreCase Then options = options Or RegexOptions.IgnoreCase
            Return New Regex(Pattern, options)
        End Function

        Public Function Test(ByVal sourceString As String) As Boolean
            Return Build().IsMatch(If(sourceString, ""))
        End Function

        ' While Global is False, only the first match is given.
        Public Function Execute(ByVal sourceString As String) As MatchCollection
            Dim found As New MatchCollection
            Dim m As System.Text.RegularExpressions.Match = Build().Match(If(sourceString, ""))
            While m.Success
                found.Items.Add(New Match(m))
                If Not [Global] Then Exit While
                m = m.NextMatch()
            End While
            Return found
        End Function

        ' While Global is False, only the first match is replaced.
        Public Function Replace(ByVal sourceString As String, ByVal replaceString As String) As String
            Return Build().Replace(If(sourceString, ""), If(replaceString, ""), If([Global], -1, 1))
        End Function
    End Class

    Public Class MatchCollection
        Implements IEnumerable

        Friend ReadOnly Items As New ArrayList

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As Match
            Get
                Return CType(Items(index), Match)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function
    End Class

    Public Class Match
        Private ReadOnly mMatch As System.Text.RegularExpressions.Match

        Friend Sub New(ByVal m As System.Text.RegularExpressions.Match)
            mMatch = m
        End Sub

        Public ReadOnly Property Value As String
            Get
                Return mMatch.Value
            End Get
        End Property

        ' Zero-based, as in VBScript.
        Public ReadOnly Property FirstIndex As Integer
            Get
                Return mMatch.Index
            End Get
        End Property

        Public ReadOnly Property SubMatches As SubMatches
            Get
                Return New SubMatches(mMatch.Groups)
            End Get
        End Property
    End Class

    Public Class SubMatches
        Private ReadOnly mGroups As GroupCollection

        Friend Sub New(ByVal groups As GroupCollection)
            mGroups = groups
        End Sub

        ' Item(i) is capture group i + 1; a group that took no part gives Nothing, as VBScript's
        ' Empty.
        Default Public ReadOnly Property Item(ByVal index As Integer) As Object
            Get
                Dim g As Group = mGroups(index + 1)
                If g.Success Then Return g.Value
                Return Nothing
            End Get
        End Property
    End Class

End Namespace

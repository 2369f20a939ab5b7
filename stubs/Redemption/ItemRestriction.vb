' Stand-in for the Redemption library, working on the Outlook stand-in's in-memory mailbox.
' An Outlook item filter ("[Property] op 'value'", joined with AND/OR) as RDOItems.Find takes it.

Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Microsoft.Office.Interop.Outlook

Namespace Redemption

    Friend Class ItemRestriction

        Private Class Condition
            Friend PropertyName As String
            Friend Op As String
            Friend Value As String
        End Class

        ' Alternatives joined by OR, each a list of conditions joined by AND.
        Private ReadOnly _Alternatives As New List(Of List(Of Condition))

        Private Shared ReadOnly _ConditionPattern As New Regex(
            "^\s*\[(?<name>[^\]]+)\]\s*(?<op><>|>=|<=|=|<|>)\s*(?:'(?<val>[^']*)'|""(?<val>[^""]*)""|(?<val>\S+))\s*$")

        Friend Sub New(ByVal Filter As String)
            For Each orPart As String In SplitOutsideQuotes(Filter, "OR")
                Dim conditions As New List(Of Condition)
                For Each andPart As String In SplitOutsideQuotes(orPart, "AND")
                    Dim m As Match = _ConditionPattern.Match(andPart.Trim().Trim("("c, ")"c))
                    If Not m.Success Then Throw New ArgumentException("Filter not understood: " & Filter)
                    conditions.Add(New Condition With {.PropertyName = m.Groups("name").Value.Trim(),
                                                       .Op = m.Groups("op").Value, .Value = m.Groups("val").Value})
                Next
                _Alternatives.Add(conditions)
            Next
        End Sub

        Friend Function Matches(ByVal Item As OutlookItemBase) As Boolean
            Return _Alternatives.Any(Function(c) c.All(Function(x) ConditionMatches(Item, x)))
        End Function

        Private Shared Function ConditionMatches(ByVal Item As OutlookItemBase, ByVal c As Condition) As Boolean
            Dim v As Object
            Try
                v = CallByName(Item, c.PropertyName, CallType.Get)
            Catch ex As MissingMemberException
                Return False
            End Try
            If v Is Nothing Then Return False
            Dim cmp As Integer
            If TypeOf v Is Date Then
                Dim d As Date
                If Not TryParseDate(c.Value, d) Then Return False
                cmp = CDate(v).CompareTo(d)
            ElseIf TypeOf v Is Boolean Then
                cmp = CBool(v).CompareTo(c.Value.Equals("True", StringComparison.OrdinalIgnoreCase) OrElse c.Value = "1" OrElse c.Value = "-1")
            ElseIf IsNumeric(v) AndAlso Not TypeOf v Is String Then
                Dim n As Double
                If Not Double.TryParse(c.Value, NumberStyles.Any, CultureInfo.InvariantCulture, n) Then Return False
                cmp = CDbl(v).CompareTo(n)
            Else
                cmp = String.Compare(CStr(v), c.Value, StringComparison.OrdinalIgnoreCase)
            End If
            Select Case c.Op
                Case "=" : Return cmp = 0
                Case "<>" : Return cmp <> 0
                Case "<" : Return cmp < 0
                Case "<=" : Return cmp <= 0
                Case ">" : Return cmp > 0
                Case Else : Return cmp >= 0
            End Select
        End Function

        Private Shared Function TryParseDate(ByVal s As String, ByRef d As Date) As Boolean
            Return Date.TryParse(s, CultureInfo.InvariantCulture, DateTimeStyles.None, d) OrElse
                   Date.TryParse(s, CultureInfo.CurrentCulture, DateTimeStyles.None, d)
        End Function

        ''' <summary>Splits on the word (as " WORD ") where it is not inside quotes.</summary>
        Private Shared Function SplitOutsideQuotes(ByVal s As String, ByVal Word As String) As List(Of String)
            Dim parts As New List(Of String)
            Dim quote As Char = Nothing
            Dim start As Integer = 0
            Dim sep As String = " " & Word & " "
            Dim i As Integer = 0
            Do While i < s.Length
                Dim ch As Char = s(i)
                If quote <> Nothing Then
                    If ch = quote Then quote = Nothing
                ElseIf ch = "'"c OrElse ch = """"c Then
                    quote = ch
                ElseIf String.Compare(s, i, sep, 0, sep.Length, StringComparison.OrdinalIgnoreCase) = 0 Then
                    parts.Add(s.Substring(start, i - start))
                    i += sep.Length
                    start = i
                    Continue Do
                End If
                i += 1
            Loop
            parts.Add(s.Substring(start))
            Return parts
        End Function

    End Class

End Namespace

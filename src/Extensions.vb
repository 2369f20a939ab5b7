''' <summary>
''' Replaces each match of a substring, ignoring case by default, by stitching the text between
''' matches around the replacement.
''' </summary>
Module Extensions

    Friend Function Replace(ByVal original As String, _
                            ByVal find As String, _
                            ByVal replaceBy As String, _
                            Optional ByVal ignoreCase As Boolean = True) As String
        Dim strOut As String = ""
        ' Nothing or empty input comes back unchanged.
        If String.IsNullOrEmpty(original) Then
            Return original
        End If
        ' An empty find would match at the same position forever without advancing, so the input
        ' is returned.
        If String.IsNullOrEmpty(find) Then
            Return original
        End If
        Dim compare As StringComparison
        If ignoreCase Then
            compare = StringComparison.OrdinalIgnoreCase
        Else
            compare = StringComparison.Ordinal
        End If
        Dim findLen As Integer = find.Length
        Dim start As Integer = 0
        Dim idx As Integer = original.IndexOf(find, compare)
        While idx > -1
            strOut += original.Substring(start, idx - start)
            strOut += replaceBy
            ' Resuming after the match keeps matches from overlapping: "aaa" with "aa" replaced by
            ' "b" gives "ba".
            start = idx + findLen
            idx = original.IndexOf(find, start, compare)
        End While
        strOut += original.Substring(start)
        Return strOut
    End Function

End Module

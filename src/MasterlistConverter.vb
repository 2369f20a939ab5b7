''' <summary>
''' Converts category masterlists between text formats and CategoryList objects. FromReg reads the
''' Masterlist value from registry-export text, which may be a quoted string or a hex byte list.
''' FromCsv reads one category per line with name, colour, shortcut and private flag, and ToCsv
''' writes that same four-field layout back out. Both readers split on commas and semicolons alike,
''' so ToCsv output with either list separator can be read again by FromCsv. The methods are shared
''' and keep no state.
''' </summary>
Friend Class MasterlistConverter
    Private Const REG_HEADER As String = "Windows Registry Editor Version 5.00" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10)

#Region " Methods "
    Friend Shared Function FromReg(ByVal data As String) As CategoryList
        ' Empty input gives an empty list, but non-empty text without a Masterlist value throws
        ' ArgumentException with a resource message.
        If data.Length = 0 Then Return New CategoryList
        Dim IsHex As Boolean

        Dim pos As Integer
        pos = data.IndexOf("""Masterlist""=", 0, StringComparison.OrdinalIgnoreCase)
        If pos = -1 Then Throw New ArgumentException(ThisApp.GetResource(4805))
        Dim sName As String = "Masterlist"
        ' pos points at the opening quote of "Masterlist", so adding the ten-letter name plus
        ' three (two quotes and the equals sign) lands on the value's first character. Substring
        ' below needs at least three characters there or it throws.
        pos += sName.Length + 3
        If data.Substring(pos, 3).ToLower = "hex" Then
            ' Skips "hex" and the one character after it; a quoted string instead skips only its
            ' opening quote.
            pos += 4
            IsHex = True
        Else : pos += 1
        End If
        Dim len As Integer
        If IsHex Then
            ' Hex data ends at the first "00" followed by a line break, and the increment below
            ' moves len onto the second zero so both zeros are kept. Example: value 41,00 plus
            ' CRLF starting at pos 20 gives index 23, len 24, length 24-20+1 = 5, i.e. "41,00".
            len = data.IndexOf("00" & ChrW(13) & ChrW(10), pos)
        Else : len = data.IndexOf(""""c, pos)
        End If
        If len = -1 Then
            ' Without a terminator a quoted string is taken to run to the end of the text.
            len = data.Length
        ElseIf IsHex Then
            len += 1
        End If

        If IsHex Then
            data = data.Substring(pos, (len - pos + 1))
            ' Strips the backslash continuations and the line breaks with two-space indent that
            ' wrap long hex values, leaving one comma-separated byte list.
            data = data.Replace("\", "")
            data = data.Replace(ChrW(13) & ChrW(10) & "  ", "")
            data = data.Replace(ChrW(13) & ChrW(10), "")
        Else : data = data.Substring(pos, len - pos)
        End If

        If IsHex Then
            If data.Length > 0 Then
                ' Splitting on both commas and spaces with empty entries removed tolerates stray
                ' spacing between byte pairs.
                Dim a() As String = data.Split(New Char() {","c, " "c}, StringSplitOptions.RemoveEmptyEntries)
                Dim b() As Byte = PrideTor.Convert.HexToByte(a)
                ' Drops the final two bytes before conversion to text; a single-byte array is left
                ' unchanged.
                If b.Length > 1 Then Array.Resize(b, b.Length - 2)
                data = PrideTor.Convert.ByteToString(b)
            End If
        End If
        ' Commas become semicolons so names separated by either character split alike; a name
        ' containing a comma therefore becomes two categories.
        data = data.Replace(","c, ";"c)

        Dim arr() As String = data.Split(";"c)
        Dim list As New CategoryList
        Dim cat As CategoryListItem = Nothing
        For i As Integer = 0 To arr.Length - 1
            ' Empty pieces from doubled or trailing separators are skipped, so ";A;;B;" gives two
            ' categories.
            If arr(i).Length > 0 Then
                cat = New CategoryListItem
                cat.Name = arr(i)
                list.Append(cat)
            End If
        Next
        Return list
    End Function
    Friend Shared Function FromCsv(ByVal data As String) As CategoryList
        If data.Length = 0 Then Return New CategoryList
        Dim doublequote As String = """"
        Dim tripplequote As String = doublequote & doublequote

        Dim list As New CategoryList
        Dim cat As CategoryListItem = Nothing

        ' Normalises the text so records are comma-delimited and fields semicolon-delimited: field
        ' commas become semicolons first, then each CRLF, CR or LF becomes a comma.
        data = data.Replace(",", ";")
        data = data.Replace(ChrW(13) & ChrW(10), ",")
        data = data.Replace(ChrW(13), ",")
        data = data.Replace(ChrW(10), ",")
        ' Collapsing repeated commas removes blank lines; it loops because one pass over ",,,"
        ' leaves ",,".
        Do
            data = data.Replace(",,", ",")
        Loop While data.IndexOf(",,") > -1

        Dim items() As String = data.Split(","c)
        For n As Integer = 0 To items.Length - 1
            If items(n).Length > 0 Then
                cat = New CategoryListItem
                Dim arr() As String = items(n).Split(";"c)
                For t As Integer = 0 To arr.Length - 1
                    If arr(t).Length > 0 Then
                        ' Strips up to two quote characters from each end, so "Work" and ""Work""
                        ' both become Work.
                        If arr(t).StartsWith(tripplequote) Then
                            arr(t) = arr(t).Substring(2)
                        ElseIf arr(t).StartsWith(doublequote) Then
                            arr(t) = arr(t).Substring(1)
                        End If
                        If arr(t).EndsWith(tripplequote) Then
                            arr(t) = arr(t).Substring(0, arr(t).Length - 2)
                        ElseIf arr(t).EndsWith(doublequote) Then
                            arr(t) = arr(t).Substring(0, arr(t).Length - 1)
                        End If
                        ' Position decides meaning (name, colour, shortcut, private flag); fields
                        ' past the fourth are ignored and an empty field leaves that property at
                        ' its default.
                        Select Case t
                            Case 0 : cat.Name = arr(t)
                            Case 1 : cat.Color = PrideTor.Convert.StringToInteger(arr(t))
                            Case 2 : cat.ShortCut = PrideTor.Convert.StringToInteger(arr(t))
                            Case 3 : cat.IsPrivate = PrideTor.Convert.StringToBool(arr(t))
                        End Select
                    End If
                Next
                ' Records with an empty name are dropped.
                If cat.Name.Length > 0 Then list.Append(cat)
            End If
        Next
        Return list
    End Function

    Friend Shared Function ToCsv(ByVal List As CategoryList) As String
        If List Is Nothing Then Throw New NullReferenceException
        If List.Count = 0 Then Return ""

        ' The culture's list separator is used only when it is a semicolon or comma, the two
        ' FromCsv recognises; anything else falls back to a semicolon.
        Dim ci As New System.Globalization.CultureInfo( _
            System.Globalization.CultureInfo.CurrentCulture.LCID)
        Dim lsp As String = ci.TextInfo.ListSeparator
        If lsp <> ";" AndAlso lsp <> "," Then lsp = ";"

        Dim cat As CategoryListItem = Nothing

        Dim data As String = ""
        ' CategoryList is indexed from 1 here.
        For i As Integer = 1 To List.Count
            cat = List(i)
            data = data _
              & PrideTor.Excel.ValidateCsv(cat.Name, lsp) & lsp _
              & cat.Color & lsp _
              & cat.ShortCut & lsp _
              & PrideTor.Convert.Abs(cat.IsPrivate) & vbNewLine
        Next
        ' Removes the line break after the last row so the text ends on the final record.
        If Right(data, 2) = vbNewLine Then data = Mid(data, 1, Len(data) - 2)
        Return data
    End Function
#End Region

End Class

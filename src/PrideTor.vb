' Groups small shared helpers under one class. App reads the running assembly's version and
' process details, and Convert moves data between bytes, hex text, strings, numbers and dates and
' handles byte order marks. CountedList tallies names case-insensitively, and DataListUnique keeps
' unique strings in a keyed collection and flags edits through Changed. In Crypt, CryptRegData
' chains AES.Encrypt with a hex-per-character text form before writing to the user's application
' settings, and Read reverses that chain with AES.Decrypt. Helper failures are passed to
' Log.WriteMsg, and CryptRegData rethrows them as its own exception types.
Partial Friend Class PrideTor
    Friend Const Comma As String = ","
    Friend Const Semi As String = ";"
    
    Friend Class App
        Friend Shared Function GetMajorVersion() As String
            ' The Integer major number is implicitly converted to the String return value.
            Return My.Application.Info.Version.Major
        End Function

        Friend Shared Function GetVersion(Optional ByVal IncludeBuild As Boolean = True, Optional ByVal IncludeRevision As Boolean = True) As String
            Dim V As String
            Try
                Dim Vinfo As System.Version = My.Application.Info.Version
                If IncludeBuild Then
                    If IncludeRevision Then
                        V = String.Format("{0}.{1}.{2}.{3}", Vinfo.Major, Vinfo.Minor, Vinfo.Build, Vinfo.Revision)
                    Else
                        V = String.Format("{0}.{1}.{2}", Vinfo.Major, Vinfo.Minor, Vinfo.Build)
                    End If
                Else
                    V = String.Format("{0}.{1}", Vinfo.Major, Vinfo.Minor)
                End If
            Catch
                ' Any failure reading the version yields an empty string rather than an exception.
                V = ""
            End Try
            Return V
        End Function

        Friend Shared Function GetBitness() As String
            ' IntPtr.Size is 4 in a 32-bit process and 8 in a 64-bit one, so subtracting 4 maps
            ' them to cases 0 and 4.
            Select Case IntPtr.Size - 4
                Case 0
                    Return "32-bit"
                Case 4
                    Return "64-bit"
                Case Else
                    ' Any other pointer size returns an empty string.
                    Return ""
            End Select
        End Function

        Friend Shared Function GetUserName() As String
            Dim u As New Microsoft.VisualBasic.ApplicationServices.User
            Return u.Name
        End Function

        Friend Shared Function InIDE() As Boolean
            Try
                ' True whenever any debugger is attached, not only an IDE session; any error
                ' reading the flag is treated as not attached.
                Return Diagnostics.Debugger.IsAttached()
            Catch ex As Exception
                Return False
            End Try
        End Function

    End Class

    Friend Class Convert

        ''' <summary>
        ''' Maps True to 1 and False to 0.
        ''' </summary>
        Friend Shared Function Abs(ByVal value As Boolean) As Integer
            If value Then Return 1
            Return 0
        End Function

        ''' <summary>
        ''' Returns one two-character uppercase hex string per byte, so 10 becomes "0A" and 255
        ''' becomes "FF"; Nothing gives an empty array.
        ''' </summary>
        Friend Shared Function ByteToHex(ByVal b() As Byte) As String()
            If (Not (b Is Nothing)) Then
                Dim result((b.Length) - 1) As String
                For i As Integer = 0 To (b.Length) - 1
                    result(i) = Hex(b(i))
                    ' Hex drops leading zeros, so single digits are padded to keep every entry two
                    ' characters wide.
                    If (result(i).Length = 1) Then
                        result(i) = ("0" + result(i))
                    End If
                Next
                Return result
            Else
                Return New String(-1) {}
            End If
        End Function

        ''' <summary>
        ''' Decodes as UTF-16 little-endian, the reverse of StringToByte; Nothing gives an empty
        ''' string.
        ''' </summary>
        Friend Shared Function ByteToString(ByVal b() As Byte) As String
            If (b IsNot Nothing) Then
                Return System.Text.Encoding.Unicode.GetString(b)
            Else
                Return ""
            End If
        End Function

        ''' <summary>
        ''' Tries the current culture first, then two fixed cultures, and returns the first
        ''' successful parse re-rendered in format (by default two-digit day.month.year and 24-hour
        ''' hour:minute); if nothing parses, the input comes back unchanged.
        ''' </summary>
        Friend Shared Function DateTimeToString(ByVal dt As String, Optional ByVal format As String = "dd.MM.yyyy HH:mm") As String
            Dim result As String = ""
            Dim lcid As Integer = System.Globalization.CultureInfo.CurrentCulture.LCID
            Dim dtVal As Date
            If System.DateTime.TryParse(dt, System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat, System.Globalization.DateTimeStyles.None, dtVal) Then
                Return dtVal.ToString(format)
            Else
                ' A culture is only retried when it differs from the current one, because that
                ' parse has already failed above.
                If lcid <> &H409 Then
                    If System.DateTime.TryParse(dt, New System.Globalization.CultureInfo(&H409).DateTimeFormat, System.Globalization.DateTimeStyles.None, dtVal) Then
                        Return dtVal.ToString(format)
                    End If
                End If
                If lcid <> &H407 Then
                    If System.DateTime.TryParse(dt, New System.Globalization.CultureInfo(&H407).DateTimeFormat, System.Globalization.DateTimeStyles.None, dtVal) Then
                        Return dtVal.ToString(format)
                    End If
                Else
                    ' When the current culture is the second fixed one, its retry is skipped and
                    ' the original text is returned.
                    Return dt
                End If
            End If
            Return dt
        End Function

        ''' <summary>
        ''' Checks the start of data against the marks GetBom gives, in the order UTF-16, UTF-8,
        ''' UTF-32, and returns a new encoding of the first match; empty data or no match returns
        ''' Nothing.
        ''' </summary>
        Friend Shared Function DetectEncodingFromBom(ByVal data() As Byte) As System.Text.Encoding
            Dim bom() As Byte
            ' GetBom replaces this array through ByRef before each comparison, so its initial
            ' content is never compared.
            bom = New Byte(0) {}
            Dim enc As System.Text.Encoding = Nothing
            If (data.Length = 0) Then
                Return Nothing
            End If
            enc = New System.Text.UnicodeEncoding(False, True)
            GetBom(enc, bom)
            If DataStartsWithBom(data, bom) Then
                Return enc
            End If
            enc = New System.Text.UTF8Encoding(False, True)
            GetBom(enc, bom)
            If DataStartsWithBom(data, bom) Then
                Return enc
            End If
            enc = New System.Text.UTF32Encoding(False, True)
            GetBom(enc, bom)
            If DataStartsWithBom(data, bom) Then
                Return enc
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Fills bom through ByRef with the fixed byte order mark for the three supported encoding
        ''' types and returns True; for any other encoding bom is left as passed in and False is
        ''' returned.
        ''' </summary>
        Friend Shared Function GetBom(ByVal enc As System.Text.Encoding, ByRef bom() As Byte) As Boolean
            If (TypeOf enc Is System.Text.UTF8Encoding) Then
                bom = New Byte(2) {&HEF, &HBB, &HBF}
                Return True

            ElseIf (TypeOf enc Is System.Text.UnicodeEncoding) Then
                bom = New Byte(1) {&HFF, &HFE}
                Return True

            ElseIf (TypeOf enc Is System.Text.UTF32Encoding) Then
                bom = New Byte(3) {&HFF, &HFE, 0, 0}
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Strips the leading mark only when enc is given, has a known mark, data starts with a
        ''' detectable mark, and the detected encoding has the same type as enc; otherwise data is
        ''' returned as is.
        ''' </summary>
        Friend Shared Function RemoveBom(ByVal data() As Byte, ByVal enc As System.Text.Encoding) As Byte()
            Dim bom() As Byte
            bom = New Byte(-1) {}
            Try
                ' DetectEncodingFromBom runs twice here, once to check for a match and once to
                ' compare its type with enc.
                If (enc Is Nothing) OrElse (Not Convert.GetBom(enc, bom) OrElse (Convert.DetectEncodingFromBom(data) Is Nothing)) OrElse Not enc.GetType.Equals(Convert.DetectEncodingFromBom(data).GetType) Then
                    Return data
                ElseIf (data.Length = bom.Length) Then
                    Return New Byte(-1) {}
                Else
                    Dim i, start, L As Integer
                    Dim res() As Byte
                    ' L is the upper bound of the result; for data EF BB BF 41 with UTF-8, L = 4 -
                    ' 3 - 1 = 0, so res holds the single byte 41.
                    L = (data.Length - bom.Length) - 1
                    start = bom.Length
                    If (L < 0) Then L = 0
                    ReDim res(L)
                    For i = 0 To (res.Length - 1)
                        res(i) = data(i + start)
                    Next
                    data = res
                End If
            Catch ex As Exception
                Log.WriteMsg(ex)
            End Try
            Return data
        End Function

        ''' <summary>
        ''' Compares data against the encoding's own preamble instead of a fixed table; an empty
        ''' preamble or data shorter than it gives False.
        ''' </summary>
        Private Shared Function DataStartsWithBom(ByVal data() As Byte, ByVal enc As System.Text.Encoding) As Boolean
            Dim bom() As Byte = enc.GetPreamble
            If ((bom.Length > 0) AndAlso (data.Length >= bom.Length)) Then
                For i As Integer = 0 To (bom.Length - 1)
                    If (Not (bom(i) = data(i))) Then
                        Return False
                    End If
                Next
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Byte-by-byte prefix test; an empty mark or data shorter than the mark gives False.
        ''' </summary>
        Private Shared Function DataStartsWithBom(ByVal data() As Byte, ByVal bom() As Byte) As Boolean
            If ((bom.Length > 0) AndAlso (data.Length >= bom.Length)) Then
                Dim i As Integer
                For i = 0 To (bom.Length - 1)
                    If (Not (bom(i) = data(i))) Then
                        Return False
                    End If
                Next
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Text starting with "0x" in any case is parsed as hex and returned as an Integer, so
        ''' "0x1F" gives 31; other text is returned unchanged and Nothing or empty gives
        ''' String.Empty.
        ''' </summary>
        Friend Shared Function GetIntOrString(ByVal b As String) As Object
            If ((b Is Nothing) OrElse String.IsNullOrEmpty(b)) Then
                Return String.Empty
            End If
            If (b.Length > 1 AndAlso b.Substring(0, 2).ToLower = "0x") Then
                Return CType(("&h" + b.Substring(2)), Integer)
            End If
            Return b
        End Function

        ''' <summary>
        ''' Strings come back as they are and other objects through ToString; Nothing gives
        ''' String.Empty.
        ''' </summary>
        Friend Shared Function GetStringValue(ByVal str As Object) As String
            If ((str Is Nothing) OrElse String.IsNullOrEmpty(CType(str, String))) Then
                Return String.Empty
            End If
            If (TypeOf str Is String) Then
                Return CType(str, String)
            End If
            Return str.ToString
        End Function

        ''' <summary>
        ''' Each element is read as a hex byte, so {"0A","FF"} gives {10,255}; the reverse of
        ''' ByteToHex.
        ''' </summary>
        Friend Shared Function HexToByte(ByVal v() As String) As Byte()
            If (v.Length > 0) Then
                Dim r((v.Length) - 1) As Byte
                For i As Integer = 0 To (v.Length) - 1
                    r(i) = CType(("&h" + v(i)), Byte)
                Next
                Return r
            Else
                Return New Byte(-1) {}
            End If
        End Function

        ''' <summary>
        ''' "0x1A" gives 26 through hex parsing, "42" gives 42 through IsNumeric and CInt, and
        ''' non-numeric, Nothing or empty text gives 0.
        ''' </summary>
        Friend Shared Function HexToInteger(ByVal b As String) As Integer
            If ((b Is Nothing) OrElse (b.Length = 0)) Then Return 0
            If (b.Length > 1 AndAlso b.Substring(0, 2).ToLower = "0x") Then
                Return CType(("&h" + b.Substring(2)), Integer)
            End If
            If IsNumeric(b) Then
                Return CInt(b)
            End If
            Return 0
        End Function

        ''' <summary>
        ''' Each element is converted with CType to Byte; Nothing gives an empty array.
        ''' </summary>
        Friend Shared Function ObjToByte(ByVal ar() As Object) As Byte()
            If (Not (ar Is Nothing)) Then
                Dim mr(ar.Length - 1) As Byte
                For i As Integer = 0 To (ar.Length) - 1
                    mr(i) = CType(ar(i), Byte)
                Next
                Return mr
            Else
                Return New Byte(-1) {}
            End If
        End Function

        ''' <summary>
        ''' Only a non-empty value other than "0" counts as True; Nothing, "" and "0" all give
        ''' False.
        ''' </summary>
        Friend Shared Function StringToBool(ByVal value As String) As Boolean
            Dim c As Integer
            If ((value Is Nothing) OrElse (value.Length = 0)) Then
                c = 1
            Else
                If (Not (value = "0")) Then
                    c = 0
                Else
                    c = 1
                End If
            End If
            If (c <> 0) Then
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Encodes as UTF-16 little-endian, two bytes per character; Nothing gives an empty array.
        ''' </summary>
        Friend Shared Function StringToByte(ByVal s As String) As Byte()
            If (s Is Nothing) Then
                Return System.Text.Encoding.Unicode.GetBytes("")
            Else
                Return System.Text.Encoding.Unicode.GetBytes(s)
            End If
        End Function

        ''' <summary>
        ''' Any conversion failure, such as "12abc", gives 0 instead of an exception.
        ''' </summary>
        Friend Shared Function StringToInteger(ByVal s As String) As Integer
            Try
                Return System.Convert.ToInt32(s)
            Catch ex As Exception
                Return 0
            End Try
        End Function

    End Class

    ''' <summary>
    ''' Keeps one ListItem per distinct name, matched by its lower-cased form, with a count of how
    ''' often it was added.
    ''' </summary>
    Friend Class CountedList
        Private _List As List(Of CountedList.ListItem)

        ''' <summary>
        ''' A new name is stored with count 1 and returns 1; a repeat, in any letter case,
        ''' increments the existing item and returns its new count, keeping the first spelling seen.
        ''' </summary>
        Friend Function Add(ByVal Name As String) As Integer
            Dim found As Boolean = False
            Dim item As ListItem
            Dim lowName As String = Name.ToLower
            item = Nothing
            Dim i, grow As Integer
            For i = 0 To _List.Count - 1
                item = _List(i)
                If item.LowerName = lowName Then
                    found = True
                    Exit For
                End If
            Next
            If Not found Then
                ' When the list is full its capacity grows by half its size, so 20 items raise
                ' capacity from 20 to 30; a capacity of 0 skips this and leaves growth to List.
                If _List.Capacity > 0 Then
                    grow = _List.Count
                    If grow = _List.Capacity Then
                        grow = CInt(grow / 2)
                        _List.Capacity += grow
                    End If
                End If
                _List.Add(New ListItem(Name, lowName))
                Return 1
            Else
                item.Count += 1
                Return item.Count
            End If
        End Function

        Friend Sub Clear()
            _List.Clear()
        End Sub

        Friend ReadOnly Property Count() As Integer
            Get
                Return _List.Count
            End Get
        End Property

        ''' <summary>
        ''' Case-insensitive lookup; a name never added gives 0.
        ''' </summary>
        Friend Function CountOf(ByVal Name As String) As Integer
            Dim item As ListItem
            Dim lowName As String
            If _List.Count > 0 Then
                item = Nothing
                lowName = Name.ToLower
                For i As Integer = 0 To _List.Count - 1
                    item = _List(i)
                    If item.LowerName = lowName Then Return item.Count
                Next
            End If
            Return 0
        End Function

        ''' <summary>
        ''' An index at or beyond Count returns Nothing instead of throwing.
        ''' </summary>
        Default Friend ReadOnly Property Item(ByVal index As Integer) As ListItem
            Get
                If Not (_List.Count <= index) Then
                    Return _List(index)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' A negative capacity is replaced by the default 20; errors are logged, leaving _List
        ''' unset.
        ''' </summary>
        Friend Sub New(Optional ByVal Capacity As Integer = 20)
            Try
                If Capacity < 0 Then Capacity = 20
                _List = New List(Of CountedList.ListItem)(Capacity)
            Catch ex As Exception
                Log.WriteMsg(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Name keeps the original spelling for display, LowerName is the lookup key, and Count
        ''' starts at 1 because creating an item records its first add.
        ''' </summary>
        Friend Class ListItem
            Friend ReadOnly Name As String
            Friend ReadOnly LowerName As String
            Friend Property Count As Integer

            Friend Sub New(ByVal OriginalName As String, ByVal LowName As String)
                Try
                    Name = OriginalName
                    LowerName = LowName
                    Count = 1
                Catch ex As Exception
                    Log.WriteMsg(ex)
                End Try
            End Sub
        End Class

    End Class

    Friend Class Crypt

        Friend Class AES

            ''' <summary>
            ''' Uses the password as its own salt, which then needs at least 8 characters.
            ''' </summary>
            Friend Shared Function Encrypt(ByVal input As String, ByVal pwd As String) As String
                Return Encrypt(input, pwd, pwd)
            End Function

            ''' <summary>
            ''' Derives key and IV from pwd and salt, encrypts the UTF-8 bytes of input with AES-256
            ''' in CBC mode, and returns the ciphertext as Base64.
            ''' </summary>
            Friend Shared Function Encrypt(ByVal input As String, ByVal pwd As String, ByVal salt As String) As String
                Dim err As Integer
                ' Rfc2898DeriveBytes rejects salts under 8 bytes; when the salt is the password, a
                ' password of at least 8 characters gives at least 8 UTF-8 bytes.
                If ((Not (pwd = salt)) OrElse (pwd.Length >= 8)) Then
                    err = 0
                Else
                    err = 1
                End If
                If (err <> 0) Then
                    Throw New ArgumentException("pwd")
                End If
                Dim key As New System.Security.Cryptography.Rfc2898DeriveBytes(pwd, System.Text.Encoding.UTF8.GetBytes(salt))
                Dim aesAlg As New System.Security.Cryptography.AesManaged
                aesAlg.KeySize = 256
                aesAlg.BlockSize = 128
                aesAlg.Mode = System.Security.Cryptography.CipherMode.CBC
                ' Key and IV come from one derived byte stream: the first 32 bytes are the key and
                ' the next 16 the IV, so Decrypt must take them in the same order to rebuild both.
                aesAlg.Key = key.GetBytes((aesAlg.KeySize \ 8))
                aesAlg.IV = key.GetBytes((aesAlg.BlockSize \ 8))
                Dim ms As System.IO.MemoryStream = New System.IO.MemoryStream
                Dim cs As New System.Security.Cryptography.CryptoStream(ms, aesAlg.CreateEncryptor, System.Security.Cryptography.CryptoStreamMode.Write)
                Dim b() As Byte = System.Text.Encoding.UTF8.GetBytes(input)
                cs.Write(b, 0, b.Length)
                ' FlushFinalBlock writes the padded last block; without it the output would be cut
                ' short.
                cs.FlushFinalBlock()
                cs.Close()
                Dim result As String = System.Convert.ToBase64String(ms.ToArray)
                ms.Close()
                aesAlg.Clear()
                Return result
            End Function

            ''' <summary>
            ''' Same password-as-salt rule as the matching Encrypt overload.
            ''' </summary>
            Friend Shared Function Decrypt(ByVal input As String, ByVal pwd As String) As String
                Return Decrypt(input, pwd, pwd)
            End Function

            ''' <summary>
            ''' Rebuilds the key and IV exactly as Encrypt does and reverses it; input must be the
            ''' Base64 text Encrypt produced with the same pwd and salt.
            ''' </summary>
            Friend Shared Function Decrypt(ByVal input As String, ByVal pwd As String, ByVal salt As String) As String
                Dim err As Integer
                If ((Not (pwd = salt)) OrElse (pwd.Length >= 8)) Then
                    err = 0
                Else
                    err = 1
                End If
                If (err <> 0) Then
                    Throw New ArgumentException("pwd")
                End If
                Dim result As String = ""
                Dim key As New System.Security.Cryptography.Rfc2898DeriveBytes(pwd, System.Text.Encoding.UTF8.GetBytes(salt))
                Dim aesAlg As New System.Security.Cryptography.AesManaged
                aesAlg.KeySize = 256
                aesAlg.BlockSize = 128
                aesAlg.Mode = System.Security.Cryptography.CipherMode.CBC
                aesAlg.Key = key.GetBytes((aesAlg.KeySize \ 8))
                aesAlg.IV = key.GetBytes((aesAlg.BlockSize \ 8))
                Dim ms As System.IO.MemoryStream = New System.IO.MemoryStream
                Dim encrypt As System.Security.Cryptography.CryptoStream = New System.Security.Cryptography.CryptoStream(ms, aesAlg.CreateDecryptor, System.Security.Cryptography.CryptoStreamMode.Write)
                ' Bad Base64, a wrong password or salt, and padding errors all surface as one
                ' ArgumentException.
                Try
                    Dim b() As Byte = System.Convert.FromBase64String(input)
                    encrypt.Write(b, 0, b.Length)
                    encrypt.FlushFinalBlock()
                    encrypt.Close()
                    result = System.Text.Encoding.UTF8.GetString(ms.ToArray)
                    ms.Close()
                    aesAlg.Clear()
                Catch ex As Exception
                    Throw New ArgumentException("Invalid pwd")
                End Try
                Return result
            End Function

        End Class

        Friend Class MD5Hash

            ''' <summary>
            ''' Hashes the UTF-16 little-endian bytes of Input, not UTF-8, and returns 32 lowercase
            ''' hex characters.
            ''' </summary>
            Friend Shared Function Compute(ByVal Input As String) As String
                Using md5 As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create
                    Dim data() As Byte = System.Text.Encoding.Unicode.GetBytes(Input)
                    data = md5.ComputeHash(data)
                    Dim sb As New System.Text.StringBuilder
                    For i As Integer = 0 To (data.Length) - 1
                        sb.Append(data(i).ToString("x2"))
                    Next
                    Return sb.ToString
                End Using
            End Function

            ''' <summary>
            ''' Recomputes the hash and compares it ignoring case, so an uppercase stored hash still
            ''' matches.
            ''' </summary>
            Friend Shared Function Verify(ByVal Input As String, ByVal Md5Hash As String) As Boolean
                Dim h As String = Compute(Input)
                Dim sc As System.StringComparer = System.StringComparer.OrdinalIgnoreCase
                If sc.Compare(h, Md5Hash) = 0 Then Return True Else Return False
            End Function

        End Class

        ''' <summary>
        ''' Stores one setting as hex text: the version in hex, then, for each character of the
        ''' Base64 ciphertext of the value, its character code in hex, all separated by single
        ''' spaces.
        ''' </summary>
        Friend Class CryptRegData
            Private ReadOnly _SettingName As String
            Private ReadOnly _Key As String
            ''' <summary>
            ''' Version and Value hold the last data read or saved; both are Nothing after a Read of
            ''' an empty setting.
            ''' </summary>
            Friend Version As System.Nullable(Of Integer) = Nothing
            Friend Value As String = Nothing

            Friend Sub New(ByVal SettingName As String, ByVal Key As String)
                _SettingName = SettingName
                _Key = Key
            End Sub

            ''' <summary>
            ''' Returns False when the setting is empty; otherwise it fills Version and Value and
            ''' returns True, or throws UnknownVersionException or UnknownFormatException.
            ''' </summary>
            Friend Function Read() As Boolean
                ' Clearing first keeps a failed read from leaving old data behind.
                Version = Nothing
                Value = Nothing
                Dim s As String = Registry.CurrentUser.AppSettings.GetValueString(_SettingName)
                Dim buf() As String

                If s.Length = 0 Then Return False
                Try
                    buf = s.Split(Space(1))
                    ' The first token is the version in hex, so "1A" reads as 26.
                    Version = CType(("&h" + buf(0)), Integer)
                Catch ex As Exception
                    Log.WriteMsg(ex)
                    Throw New UnknownVersionException
                End Try
                Try
                    Dim tmp As String = String.Empty
                    For i As Integer = 1 To (buf.Length) - 1
                        ' Base64 characters are ASCII, so each hex code turns back into the same
                        ' character of the ciphertext.
                        tmp &= Chr(CType(("&h" + buf(i)), Integer))
                    Next
                    ' A wrong key makes Decrypt throw, which is reported here as
                    ' UnknownFormatException.
                    Value = Crypt.AES.Decrypt(tmp, _Key)
                    Return True
                Catch ex As Exception
                    Log.WriteMsg(ex)
                    Throw New UnknownFormatException
                End Try
            End Function

            ''' <summary>
            ''' Encrypts value with _Key and writes the hex form; for version 3 and ciphertext
            ''' "QQ==" the stored text is "3 51 51 3D 3D".
            ''' </summary>
            Friend Sub Save(ByVal version As Integer, ByVal value As String)
                ' Empty values are refused because Read treats an empty setting as no data.
                If (String.IsNullOrEmpty(value)) Then
                    Throw New UnknownFormatException
                End If
                Try
                    Dim tmp As String = Crypt.AES.Encrypt(value, _Key)
                    ' One extra slot at index 0 holds the version ahead of the character codes.
                    Dim bArray((tmp.Length)) As Object
                    bArray(0) = Hex(version)
                    For i As Integer = 0 To (tmp.Length) - 1
                        bArray((i + 1)) = Hex(Asc(tmp.Substring(i, 1)))
                    Next
                    tmp = String.Join(Space(1), bArray)
                    Registry.CurrentUser.AppSettings.SetValue(_SettingName, tmp)
                    ' The fields are updated only after the write succeeded, so they match what is
                    ' stored.
                    Me.Version = CType(version, Integer?)
                    Me.Value = value
                Catch ex As Exception
                    Log.WriteMsg(ex)
                    Throw New UnknownFormatException
                End Try
            End Sub

            ''' <summary>
            ''' Raised by Read when the version token cannot be parsed; the message is the text for
            ''' language id 1031 when that is active, otherwise English.
            ''' </summary>
            Friend Class UnknownVersionException
                Inherits ApplicationException
                Friend Sub New(Optional ByVal inner As Exception = Nothing)
                    MyBase.New(GetMsg, inner)
                End Sub

                Private Shared Function GetMsg() As String
                    Dim result As String = ""
                    Select Case Language.LangId()
                        Case 1031
                            result = "Die Versionsnummer konnte nicht ermittelt werden."
                        Case Else
                            result = "The version number could not be identified."
                    End Select
                    Return result
                End Function

            End Class

            ''' <summary>
            ''' Raised by Read and Save when the stored text, its decryption, or an empty value
            ''' cannot be handled; same language choice as UnknownVersionException.
            ''' </summary>
            Friend Class UnknownFormatException
                Inherits ApplicationException
                Friend Sub New(Optional ByVal inner As Exception = Nothing)
                    MyBase.New(GetMsg, inner)
                End Sub

                Private Shared Function GetMsg() As String
                    Dim result As String = ""
                    Select Case Language.LangId()
                        Case 1031
                            result = "Das Datenformat ist ungültig."
                        Case Else
                            result = "Invalid data format."
                    End Select
                    Return result
                End Function
            End Class

        End Class

    End Class

    Partial Friend Class DataListUnique
        Implements PrideTor.ISerialize

        ''' <summary>
        ''' Set True by every successful edit and by Clear; clearing it is left to the caller.
        ''' </summary>
        Friend Property Changed() As Boolean
            Get
                Return _Changed
            End Get
            Set(ByVal value As Boolean)
                _Changed = value
            End Set
        End Property

        ''' <summary>
        ''' Only stored here; none of the methods shown reads it.
        ''' </summary>
        Friend Property Delimiter() As String
            Get
                Return _Delimiter
            End Get
            Set(ByVal value As String)
                _Delimiter = value
            End Set
        End Property

        ''' <summary>
        ''' Each value is also its own key in the Visual Basic Collection, whose keys ignore case,
        ''' so "Abc" and "abc" count as one; returns True only when the value was added.
        ''' </summary>
        Friend Function Add(ByVal value As String) As Boolean
            If Not _Coll.Contains(value) Then
                _Coll.Add(value, value)
                Changed = True
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' A value not yet present goes before the first item when the list has entries, otherwise
        ''' it is appended; returns False when it already exists.
        ''' </summary>
        Friend Function InsertFirst(ByVal value As String) As Boolean
            Dim err As Integer
            If (_Coll.Count <= 0) OrElse _Coll.Contains(value) Then
                err = 0
            Else
                err = 1
            End If
            If (err <> 0) Then
                ' The third argument is Before:=1, placing the value ahead of the current first
                ' item.
                _Coll.Add(value, value, 1)
                Changed = True
                Return True
            Else
                ' An empty list takes the value with its key; a value already there stays once.
                If _Coll.Contains(value) Then Return False
                _Coll.Add(value, value)
                Changed = True
                Return True
            End If
        End Function

        ''' <summary>
        ''' Merges another list in its order, skipping values already here; returns True if at least
        ''' one was added.
        ''' </summary>
        Friend Function Add(ByVal NewList As PrideTor.DataListUnique) As Boolean
            Dim result As Boolean = False
            Dim i As Integer
            Dim s As String = ""
            Dim l As Microsoft.VisualBasic.Collection = NewList._Coll
            ' Collection indexes start at 1, so the loop runs from 1 to Count.
            For i = 1 To (l.Count)
                s = CType(l.Item(i), String)
                If Add(s) Then result = True
            Next
            Return result
        End Function

        Friend Sub Clear()
            ' A new collection replaces the old one only when it has entries, yet Changed is set
            ' even when the list was already empty.
            If (_Coll.Count > 0) Then _Coll = New Microsoft.VisualBasic.Collection
            Changed = True
        End Sub

        Friend ReadOnly Property Count() As Integer
            Get
                Return _Coll.Count
            End Get
        End Property

        ''' <summary>
        ''' Default property: list("x") tells whether x is present, ignoring case as the collection
        ''' keys do.
        ''' </summary>
        Default Friend ReadOnly Property Contains(ByVal name As String) As Boolean
            Get
                Return _Coll.Contains(name)
            End Get
        End Property
      
    End Class

End Class

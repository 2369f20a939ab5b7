' Provides nested PrideTor helpers for lists, dates, CSV fields, localized exceptions, files,
' exclusive file locks, app-data folders, INI settings, the language choice and log settings. The
' INI path runs from IniFile's shared methods into an IniFileShared. IniFileShared loads the whole
' file through File.Read into nested collections, edits them in memory, and writes everything back
' through File.Write. File.Write stores UTF-16 text, and File.Read's StreamReader recognizes that
' text from its byte order mark. The exception classes read Language.LangId to choose their
' message text, and several helpers pass caught errors to PrideTor.Log.WriteMsg instead of
' rethrowing them.
Imports System.IO
Imports Microsoft.VisualBasic.Devices
Imports System.Text
Imports System.Runtime.InteropServices
Imports System.Security.AccessControl
Imports Microsoft.Win32
Imports System.Threading

Partial Friend Class PrideTor

#Region "DataListUnique"
    Partial Friend Class DataListUnique
        Implements ISerialize

        ''' <summary>
        ''' Holds the list entries in a 1-based VB Collection, so the indexes of Item and Remove
        ''' start at 1.
        ''' </summary>
        Private _Coll As New Collection
        Private _Changed As Boolean = False
        ''' <summary>
        ''' Separates entries in Data and DataTrimmed; the constructor can replace it, and ";" is
        ''' the default.
        ''' </summary>
        Private _Delimiter As String = ";"

        Friend ReadOnly Property Item(ByVal index As Integer) As String
            Get
                ' Not (Count < index) means index <= Count, so with 3 entries index 3 is read and
                ' index 4 yields Nothing instead of an exception.
                If (Not (_Coll.Count < index)) Then
                    Return _Coll.Item(index)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Friend ReadOnly Property Item(ByVal key As String) As String
            Get
                ' Checking Contains first makes an unknown key yield Nothing rather than the
                ' exception a direct Collection lookup would raise.
                If (_Coll.Contains(key)) Then
                    Return _Coll.Item(key)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Friend Sub Remove(ByVal index As Integer)
            ' Uses the same upper-bound test as the indexed Item getter, so an index past Count is
            ' ignored and the list stays marked as it was.
            If (Not (_Coll.Count < index)) Then
                _Coll.Remove(index)
                Changed = True
            End If
        End Sub

        Friend Sub Remove(ByVal key As String)
            ' Changed is only set when a matching entry was actually removed.
            If (_Coll.Contains(key)) Then
                _Coll.Remove(key)
                Changed = True
            End If
        End Sub


        '##########################################################################################
        ' This is the format that has to be returned when calling the Data property. 
        ' Data returns a String Delim_Data_Delim_Data_Delim...
        ' Remember: Delim [Delimiter] must be specified in the Constructor of DataListUnique or as a 
        ' optional Parameter in the Constructor as  a one Character  String!
        ' This way DataListUnique can be used with Comma,Semicolon or a different delimiter is really 
        '##########################################################################################
        Friend Property Data() As String Implements ISerialize.Data
            Get
                ' Each entry is followed by the delimiter, including the last: entries "a" and "b"
                ' with ";" give "a;b;".
                Dim singleElement As String = ""
                For index As Integer = 1 To _Coll.Count
                    singleElement &= _Coll.Item(index) & _Delimiter
                Next
                Return singleElement
            End Get
            Set(ByVal value As String)
                ' Loading replaces the whole content, so the old entries are cleared before the
                ' new text is split.
                Clear()
                If value.Length > 0 Then
                    Dim items As String() = value.Split(_Delimiter)
                    Dim singleElement As String = ""
                    For index As Integer = 0 To items.Length - 1
                        ' Pieces are trimmed and empty ones skipped, so " a ; ;b" adds only "a"
                        ' and "b", and the "a;b;" form from the getter reads back without an empty
                        ' last entry.
                        singleElement = items(index).Trim
                        If singleElement.Length > 0 Then Add(singleElement)
                    Next
                End If
                ' Changed is reset after the load so that a freshly loaded list reads as
                ' unchanged.
                Changed = False
            End Set
        End Property

        Friend ReadOnly Property DataTrimmed() As String
            Get
                Dim allData As String = Me.Data

                ' Removes just the one trailing delimiter the Data getter adds, so "a;b;" becomes
                ' "a;b"; an empty list gives "".
                If allData.EndsWith(_Delimiter) Then
                    Return allData.Substring(0, allData.Length - _Delimiter.Length)
                Else
                    Return allData
                End If
            End Get
        End Property

        Friend Sub New(Optional ByVal Delim As String = ";")
            Try
                ' Only the delimiter is set here; the collection starts empty from its field
                ' initializer.
                _Delimiter = Delim
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
    End Class
#End Region ' DataListUnique

#Region "DateTime"
    Friend Class DateTime

        '##########################################################################################
        ' Adds a timestamp at the beginning of the Msg
        '##########################################################################################
        Friend Shared Sub AddTimeStamp(ByRef Msg As String)
            ' Wraps the current local time in brackets at the front and appends a CRLF, so each
            ' stamped message ends a line of its own.
            Msg = "[" & Microsoft.VisualBasic.DateAndTime.Now.ToString & "] " & Msg & vbCrLf
        End Sub

        '##########################################################################################
        Friend Shared Function GetDateDiff(ByVal interval As String, ByVal d1 As Date, ByVal d2 As Date) As Integer
            ' returns d2 - d1
            If interval = "d" Then
                ' Both dates are cut to midnight, so the result counts calendar days crossed:
                ' 23:00 on one day to 01:00 on the next gives 1, not 0.
                d1 = New Date(d1.Year, d1.Month, d1.Day)
                d2 = New Date(d2.Year, d2.Month, d2.Day)
                Dim t As TimeSpan = d2 - d1
                ' The result is d2 minus d1, so it is negative when d2 is earlier. Any interval
                ' other than "d" yields 0.
                Return CInt(t.TotalDays)
            Else
                Return 0
            End If
        End Function

        '##########################################################################################
        Friend Shared Function GetNow(ByVal addMs As Boolean) As String
            Dim clock As New Clock
            ' Clock.GmtTime gives the time in UTC, so the result does not depend on the machine's
            ' time zone.
            Dim t As System.DateTime = clock.GmtTime
            If addMs Then
                ' The T is not a format specifier, so it is copied literally between date and
                ' time; addMs adds three millisecond digits after a dot.
                Return t.ToString("yyyy-MM-ddTHH:mm:ss.fff")
            End If
            Return t.ToString("yyyy-MM-ddTHH:mm:ss")
        End Function
    End Class
#End Region ' DateTime

#Region "Excel"
    Friend Class Excel

        ''' <summary>
        ''' Quotes a single CSV field when needed. Text that contains none of the special
        ''' characters, and empty text, comes back unchanged.
        ''' </summary>
        Friend Shared Function ValidateCsv(ByVal csv As String, ByVal delim As String) As String
            Dim DoubleQuotes As String = Chr(34)
            Dim DoubleQuotes2 As String = DoubleQuotes & DoubleQuotes
            Dim DoubleQuotes3 As String = DoubleQuotes2 & DoubleQuotes
            If csv.Length > 0 Then
                Select Case True
                    ' Select Case True runs the block when any one of these conditions holds: the
                    ' delimiter, CR, LF, a double quote or an apostrophe appears in the value.
                    Case csv.IndexOf(delim) > -1, csv.IndexOf(vbCr) > -1, csv.IndexOf(vbLf) > -1, csv.IndexOf(DoubleQuotes) > -1, csv.IndexOf("'") > -1
                        ' CRLF pairs become single LF line breaks before the value is wrapped in
                        ' double quotes.
                        If csv.IndexOf(vbCrLf) > -1 Then csv = csv.Replace(vbCrLf, vbLf)
                        csv = DoubleQuotes & csv & DoubleQuotes
                        ' A value that already began with a quote now starts with two; its first
                        ' two characters become three quotes. For example, a value of one quote
                        ' followed by a becomes three quotes, a, quote.
                        If csv.StartsWith(DoubleQuotes2) Then
                            csv = DoubleQuotes3 & csv.Substring(2)
                        End If
                        ' The same happens at the end, so a value ending in a quote gets three
                        ' quotes there instead of two.
                        If csv.EndsWith(DoubleQuotes2) Then csv = csv.Substring(0, csv.Length - 2) & DoubleQuotes3
                End Select
            End If
            Return csv
        End Function
    End Class
#End Region ' Excel

#Region "Exceptions"
    Friend Class Exceptions

        Friend Class AsyncRunningException
            Inherits ApplicationException

            Friend Sub New(Optional ByVal inner As Exception = Nothing)
                MyBase.New(GetMsg(""), inner)
            End Sub

            Private Shared Function GetMsg(ByVal value As String) As String
                ' LangId 1031 selects the German text; any other id selects the English one. The
                ' value argument does not affect the text.
                Select Case PrideTor.Language.LangId
                    Case 1031
                        Return String.Format("Warte auf das Ende der asynchronen Methode.")
                    Case Else
                        Return String.Format("Waiting for the finish of the asynchronous method.")
                End Select
            End Function
        End Class

        Friend Class TimeoutException
            Inherits ApplicationException

            Friend Sub New(Optional ByVal Timeout As String = "", Optional ByVal inner As Exception = Nothing)
                MyBase.New(GetMsg(Timeout), inner)
            End Sub

            Private Shared Function GetMsg(ByVal value As String) As String
                ' A non-empty timeout text is appended in parentheses: "30s" gives "Timeout
                ' (30s)", and "" or Nothing gives just "Timeout".
                If Not value Is Nothing AndAlso value.Length > 0 Then
                    value = String.Format(" ({0})", value)
                End If
                Select Case PrideTor.Language.LangId
                    Case 1031
                        Return String.Format("Timeout{0}", value)
                    Case Else
                        Return String.Format("Timeout{0}", value)
                End Select
            End Function
        End Class
    End Class
#End Region ' Exceptions

#Region "File"
    Friend Class File
        ''' <summary>
        ''' Wraps the FileInfo given to the constructor; the File properties read their values from
        ''' it.
        ''' </summary>
        Private _Info As System.IO.FileInfo = Nothing
        ''' <summary>
        ''' Wraps the file's parent folder, built once in NewEx so that Write and CopyTo can create
        ''' it on demand.
        ''' </summary>
        Private _Directory As PrideTor.Directory = Nothing

        Friend Sub New(ByVal FullName As String)
            NewEx(New FileInfo(FullName))
        End Sub

        Friend Sub New(ByVal Info As FileInfo)
            NewEx(Info)
        End Sub

        Private Sub NewEx(ByVal Info As FileInfo)
            ' A Nothing FileInfo is rejected at once, before any use of it.
            If Info Is Nothing Then Throw New ArgumentNullException
            _Info = Info
            _Directory = New PrideTor.Directory(_Info.Directory)
        End Sub

        Friend Function CopyTo(ByVal destFileName As String, ByVal overwrite As Boolean) As PrideTor.File
            ' Wrapping the destination path first gives access to its folder, which is created so
            ' that copying into a new folder does not fail.
            Dim destFile As New PrideTor.File(destFileName)
            destFile.Directory.Create()
            Dim fi As System.IO.FileInfo = Nothing
            ' Without overwrite, FileInfo.CopyTo throws if the destination already exists; with
            ' it, the existing file is replaced.
            If overwrite Then
                fi = _Info.CopyTo(destFileName, True)
            Else
                fi = _Info.CopyTo(destFileName)
            End If
            ' Returns a new File built on the copied file's FileInfo, not the one made from the
            ' destination path above.
            Return New PrideTor.File(fi)
        End Function

        Friend Sub Delete()
            ' The Exists check lets Delete be called for a file that is already gone.
            If Exists Then _Info.Delete()
        End Sub

        Friend ReadOnly Property Exists() As Boolean
            Get
                Return _Info.Exists
            End Get
        End Property

        Friend Shared ReadOnly Property Exists(ByVal FullName As String) As Boolean
            Get
                Return System.IO.File.Exists(FullName)
            End Get
        End Property

        Friend Shared Function Start(ByVal FullName As String) As Boolean
            Try
                ' Only an existing file is handed to Process.Start, which opens it with the
                ' program the system links to it; any failure is logged rather than thrown.
                If File.Exists(FullName) Then
                    Dim p As System.Diagnostics.Process = System.Diagnostics.Process.Start(FullName)
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Builds a name in Path of the form prefix, counter, suffix, extension, where the prefix
        ''' is the file's Name plus the template text before "*". Path is joined directly to the
        ''' names, so it must end with a separator.
        ''' </summary>
        Friend Shared Function GetNextFreeFileName(ByVal FileName As String, ByVal Path As String, ByVal FirstFileWithoutCounter As Boolean, Optional ByVal CounterTemplate As String = " [*]") As String
            Dim FreeCounter As Integer = 0
            Dim errNumber As Integer
            Dim fname As String = ""
            Dim order As String = ""
            Dim extension As String = ""
            Dim FoundName As String = ""
            Dim baseFile As PrideTor.File = Nothing
            Dim found As FileInfo() = Nothing
            Dim ix As Integer
            Dim beg As String = ""
            Dim en As String = ""
            Dim p As Integer
            Dim lenBeg As Integer
            Dim lenTot As Integer
            ' The template must contain "*"; the text before it (" [" by default) and after it
            ' ("]") go on either side of the counter.
            ix = CounterTemplate.IndexOf("*")
            If ix < 0 Then Throw New ArgumentException()
            beg = CounterTemplate.Substring(0, ix)
            en = CounterTemplate.Substring(ix + 1)

            Dim targetDir As New PrideTor.Directory(Path)
            ' The target folder is created first, so GetFiles below can always list it.
            targetDir.Create()
            baseFile = New File(Path & FileName)
            fname = baseFile.Name & beg
            order = fname
            extension = en & baseFile.Extension.ToLower
            ' Lists only the files whose names start with the prefix, which are the candidates for
            ' earlier counters.
            found = targetDir.GetFiles(fname & "*")
            If found.Length = 0 Then
                FreeCounter = 1
                ' A name without a counter is returned only when no counted file exists and the
                ' base file itself is missing; otherwise counting starts at 1.
                If FirstFileWithoutCounter Then
                    If Not baseFile.Exists Then Return Path & FileName
                End If
            Else
                ' In this branch lenBeg holds the length of the suffix plus extension, which the
                ' counter text is cut off from.
                lenBeg = extension.Length
                For ix = 0 To found.Length - 1
                    FoundName = found(ix).Name
                    If FoundName.ToLower.EndsWith(extension) Then
                        ' The counter text lies between the last occurrence of the template prefix
                        ' and the suffix plus extension, so "[3]" yields "3".
                        p = FoundName.LastIndexOf(beg) + beg.Length
                        lenTot = FoundName.Length
                        errNumber = PrideTor.Convert.StringToInteger(FoundName.Substring(p, lenTot - p - lenBeg))
                        ' Keeps the highest counter found: with counters 1 and 3 present,
                        ' FreeCounter ends at 3 and the result uses 4; gaps are not reused.
                        If errNumber > FreeCounter Then
                            FreeCounter = errNumber
                        End If
                    End If
                Next
                FreeCounter += 1
            End If
            Return Path & order & CStr(FreeCounter) & extension
        End Function

        Friend Shared Function ReplaceInvalidChars(ByVal Filename As String, Optional ByVal ReplaceBy As String = "_") As String
            ' Each of these eight characters is replaced by ReplaceBy: "a:b?c" becomes "a_b_c".
            Dim invalidChars() As String = {"/", "\", ":", "?", Chr(34), "<", ">", "|"}
            For ix As Integer = 0 To invalidChars.Length - 1
                Filename = Filename.Replace(invalidChars(ix), ReplaceBy)
            Next
            Return Filename
        End Function

        Friend ReadOnly Property IsReadOnly() As Boolean
            Get
                Return _Info.IsReadOnly
            End Get
        End Property

        Friend ReadOnly Property Directory() As PrideTor.Directory
            Get
                Return _Directory
            End Get
        End Property

        Friend ReadOnly Property Name() As String
            Get
                Return _Info.Name
            End Get
        End Property

        Friend ReadOnly Property NameOnly() As String
            Get
                If _Info.Extension.Length = 0 Then Return _Info.Name
                ' Cuts the name before the last occurrence of the extension: "archive.tar.gz" has
                ' extension ".gz" and gives "archive.tar".
                Dim ix As Integer = _Info.Name.LastIndexOf(_Info.Extension)
                Return _Info.Name.Substring(0, ix)
            End Get
        End Property

        Friend ReadOnly Property Extension() As String
            Get
                Return _Info.Extension
            End Get
        End Property

        Friend Function Read( _
            Optional ByVal ShareRead As Boolean = True) As String

            If Exists Then

                Dim fs As FileStream = Nothing
                Dim sr As StreamReader = Nothing
                Try
                    ' FileShare.Read lets other processes keep reading the file while it is open
                    ' here.
                    If ShareRead Then
                        fs = _Info.Open(FileMode.Open, FileAccess.Read, FileShare.Read)
                    Else
                        fs = _Info.OpenRead
                    End If
                    ' An empty file returns "" without creating a reader; a missing file also
                    ' returns "" (outer branch).
                    If fs.Length > 0 Then
                        sr = New StreamReader(fs)
                        ' StreamReader detects the encoding from a byte order mark, so text saved
                        ' by Write in UTF-16 reads back correctly.
                        Return sr.ReadToEnd
                    Else
                        Return ""
                    End If
                Finally
                    ' The Finally closes the reader and the stream after the Return value is
                    ' computed, and also when reading throws.
                    If Not sr Is Nothing Then sr.Close()
                    If Not fs Is Nothing Then fs.Close()
                End Try
            Else
                Return ""
            End If

        End Function

        Friend Sub Write(ByVal Msg As String, ByVal Append As Boolean)
            Dim fs As FileStream = Nothing
            Dim sw As StreamWriter = Nothing
            Try
                ' The folder is created first, so writing to a file in a new folder works.
                _Directory.Create()
                If Append Then
                    ' FileMode.Append only works with write access; it creates a missing file and
                    ' positions at the end.
                    fs = New FileStream(_Info.FullName, IO.FileMode.Append, IO.FileAccess.Write)
                Else
                    ' OpenOrCreate followed by SetLength(0) empties an existing file, so a shorter
                    ' text leaves no remains of the old content.
                    fs = New FileStream(_Info.FullName, IO.FileMode.OpenOrCreate, IO.FileAccess.ReadWrite)
                    fs.SetLength(0)
                End If
                ' Text is stored as UTF-16 (Encoding.Unicode), whatever encoding the file had
                ' before.
                sw = New StreamWriter(fs, System.Text.Encoding.Unicode)
                sw.Write(Msg)
            Finally
                If Not sw Is Nothing Then sw.Close()
                If Not fs Is Nothing Then fs.Close()
            End Try
        End Sub
    End Class
#End Region ' File

#Region "FileLocker"
    ''' <summary>
    ''' Keeps one file open without sharing from the constructor until Close, so other openers are
    ''' locked out while Read and Write use the same stream.
    ''' </summary>
    Friend Class FileLocker
        Private _Info As System.IO.FileInfo = Nothing
        ''' <summary>
        ''' Opened in the constructor and used by Read and Write; Close is the only place it is
        ''' released.
        ''' </summary>
        Private _Fs As FileStream = Nothing
        Private _Sr As StreamReader = Nothing
        Private _Sw As StreamWriter = Nothing

        Friend ReadOnly Property Info() As FileInfo
            Get
                Return _Info
            End Get
        End Property

        Friend Sub New(ByVal FullName As String)
            _Info = New FileInfo(FullName)

            Dim d As DirectoryInfo = _Info.Directory
            ' A missing folder is created so that opening the file in a new folder works.
            If Not d.Exists Then d.Create()
            ' FileShare.None blocks all other opens of the file, including read-only ones, until
            ' Close.
            _Fs = New FileStream(_Info.FullName, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.None)

        End Sub

        ''' <summary>
        ''' Reading starts at the current stream position. A Write with Append set to True
        ''' continues at the end of the file.
        ''' </summary>
        Friend Function Read() As String
            Dim Msg As String = ""
            ' An empty file gives "" without creating a reader.
            If _Fs.Length > 0 Then
                _Sr = New StreamReader(_Fs)
                Msg = _Sr.ReadToEnd()
            End If
            Return Msg
        End Function

        Friend Sub Write(ByVal msg As String, Optional ByVal Append As Boolean = False)
            ' The text of an earlier Write is flushed first. SetLength(0) also moves the position
            ' back to 0, so a non-append Write replaces the content; an append goes to the end.
            If Not _Sw Is Nothing Then _Sw.Flush()
            ' Append seeks to the end first; otherwise the file is emptied before writing.
            If Append Then _Fs.Seek(0, SeekOrigin.End) Else _Fs.SetLength(0)
            ' A new writer is made on each call; earlier writers were flushed above and stay
            ' referenced only until this field is replaced.
            _Sw = New StreamWriter(_Fs, System.Text.Encoding.Unicode)
            _Sw.Write(msg)
        End Sub

        Friend Sub Close()

            Try
                ' The writer is closed first so any text it still buffers reaches the file before
                ' the stream itself closes.
                If Not _Sw Is Nothing Then _Sw.Close()
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            Finally
                ' Each part sits in its own Try, so a failure on one is logged and the others are
                ' still closed; the fields are cleared in every case.
                _Sw = Nothing
            End Try

            Try
                If Not _Sr Is Nothing Then _Sr.Close()
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            Finally
                _Sr = Nothing
            End Try

            Try
                If Not _Fs Is Nothing Then _Fs.Close()
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            Finally
                _Fs = Nothing
            End Try

        End Sub
    End Class
#End Region ' FileLocker

#Region "Folder"
    Friend Class Folder
        Public Shared Function GetFolderUserAppData() As String
            ' The per-user roaming application data folder is the base; the result ends with a
            ' backslash so a file name can be appended.
            Dim root As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData)
            Directory.QualifyPath(root)
            Return root & "PrideTor\" & ThisApp.DisplayName & "\"
        End Function

        Public Shared Function GetFolderUserAppDataTemp() As String
            ' Adds a temp subfolder below the per-user application folder.
            Dim root As String = GetFolderUserAppData()
            Return root & "temp\"
        End Function

        Public Shared Function GetFolderCommonAppData() As String
            ' The folder shared by all users is the base here, with the same PrideTor and app-name
            ' subfolders as the per-user path.
            Dim root As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData)
            Directory.QualifyPath(root)
            Return root & "PrideTor\" & ThisApp.DisplayName & "\"
        End Function

        Public Shared Function GetFolderCommonAppDataTemp() As String
            Dim root As String = GetFolderCommonAppData()
            Return root & "temp\"
        End Function

        ''' <summary>
        ''' Checks whether the current user can write File in Path. An existing file needs append
        ''' rights, a missing file in an existing folder needs create-file rights, and a missing
        ''' folder needs create-folder rights on the nearest existing parent.
        ''' </summary>
        Public Shared Function UserCanCreateOrEditFile(ByVal Path As String, ByVal File As String) As Boolean
            Try
                ' A trailing backslash is added so that Path and File join into a valid full name.
                If Path.EndsWith("\") = False Then Path = Path & "\"
                Dim f As New PrideTor.File(Path & File)
                Dim canWrite As Boolean
                Dim usar As PrideTor.UserAccessRights
                If f.Exists Then
                    ' A read-only file counts as not writable, whatever the access-control rights
                    ' say.
                    If f.IsReadOnly Then
                        canWrite = False
                    Else
                        usar = New PrideTor.UserAccessRights(Path & File)
                        canWrite = usar.CanAppendData
                    End If
                Else
                    If f.Directory.Exists Then
                        usar = New PrideTor.UserAccessRights(Path)
                        canWrite = usar.CanCreateFiles
                    Else
                        Dim d As PrideTor.Directory = f.Directory.Parent()

                        ' Walks up the parent folders until one exists. If none does, canWrite
                        ' keeps its default False.
                        Do While Not d Is Nothing
                            If d.Exists Then
                                usar = New PrideTor.UserAccessRights(d.FullName)
                                canWrite = usar.CanCreateDirectories
                                Exit Do
                            End If
                            d = d.Parent
                        Loop
                    End If
                End If
                Return canWrite
            Catch ex As Exception When TypeOf ex Is PlatformNotSupportedException OrElse TypeOf ex Is NotImplementedException
                ' No access-control lists here (not Windows): only the read-only attribute counts.
                Return True
            Catch ex As Exception
                ' Any other error is logged and reported as no write access.
                PrideTor.Log.WriteMsg(ex)
                Return False
            End Try
        End Function

    End Class
#End Region ' Folder


#Region "IniFile"
    Friend Class IniFile

        Private Declare Ansi Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" ( _
                ByVal lpApplicationName As String, _
                ByVal lpKeyName As String, _
                ByVal lpString As String, _
                ByVal lpFileName As String) As Integer

        Private Declare Ansi Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" ( _
                ByVal lpApplicationName As String, _
                ByVal lpKeyName As String, _
                ByVal lpDefault As String, _
                ByVal lpReturnedString As String, _
                ByVal nSize As Int32, _
                ByVal lpFileName As String) As Int32

        Friend Shared Function Exists(ByVal FileName As String) As Boolean
            Dim iniFile As New PrideTor.File(FileName)
            Return iniFile.Exists
        End Function

        ''' <summary>
        ''' Reads one key of a section; the section name is wrapped in brackets to match how
        ''' IniFileShared stores headers, so "Main" becomes "[Main]".
        ''' </summary>
        Friend Shared Function ReadSetting( _
                ByVal sFile As String, _
                ByVal sSection As String, _
                ByVal sKey As String) As String

            ' Read through IniFileShared: kernel32's profile API is not there outside Windows. A
            ' missing key yields "".
            Return New IniFileShared(sFile).Item(sKey, "[" & sSection & "]")

        End Function

        ''' <summary>
        ''' Sets one key and saves at once, so each call reads and rewrites the whole file through
        ''' IniFileShared.
        ''' </summary>
        Friend Shared Function WriteSetting( _
                ByVal sFile As String, _
                ByVal sSection As String, _
                ByVal sKey As String, _
                ByVal sValue As String, _
                Optional ByVal CreateDir As Boolean = True) As Integer

            If CreateDir Then
                Dim iniFile As New PrideTor.File(sFile)
                ' The folder is created only when CreateDir is True; with False, a missing folder
                ' leaves creating it to the save below.
                If Not iniFile.Directory.Exists Then iniFile.Directory.Create()
            End If
            ' Nothing is turned into "" to store an empty value. The return value is nonzero on
            ' success.
            If sValue Is Nothing Then sValue = ""
            Dim ini As New IniFileShared(sFile)
            ini.Item(sKey, "[" & sSection & "]") = sValue
            ini.Save()
            Return 1

        End Function

    End Class

    ''' <summary>
    ''' Keeps a whole INI file in nested Collections. The outer collection is keyed by the section
    ''' header text, brackets included. In each section, item 1 is the header text and items 2
    ''' onward are entries keyed by key name; in each entry, item 1 is the key and item 2 is the
    ''' value.
    ''' </summary>
    Friend Class IniFileShared

        Private _coll As New Collection
        Private _File As PrideTor.File
        ''' <summary>
        ''' Holds the text last loaded or saved; Save writes it back unchanged when nothing was
        ''' edited.
        ''' </summary>
        Private _content As String = ""
        ''' <summary>
        ''' Set by Item and Remove; it tells Save whether to rebuild the text from the collections.
        ''' </summary>
        Private _changed As Boolean

        Friend Property Item(ByVal key As String, Optional ByVal section As String = "[Default]") As String
            Get
                Dim value As String = ""
                ' A missing section or key gives "" rather than Nothing.
                If _coll.Contains(section) Then
                    Dim sect As Collection = _coll.Item(section)
                    If sect.Contains(key) Then
                        Dim entry As Collection = sect.Item(key)
                        value = entry.Item(2)
                    End If
                End If
                Return value
            End Get
            Set(ByVal value As String)
                If value Is Nothing Then value = ""
                Dim entry As Collection
                Dim sect As Collection
                If Not _coll.Contains(section) Then
                    sect = New Collection
                    ' The header text is stored as item 1 so Save can write it before the entries.
                    sect.Add(section)
                    _coll.Add(sect, section)
                    entry = New Collection
                    entry.Add(key)
                    entry.Add(value, key)
                    sect.Add(entry, key)
                Else
                    sect = _coll.Item(section)
                    If sect.Contains(key) Then
                        entry = sect.Item(key)
                        ' The old value is removed first because it carries the key, and
                        ' Collection.Add with a key that is already present throws.
                        entry.Remove(2)
                        entry.Add(value, key)
                    Else
                        entry = New Collection
                        entry.Add(key)
                        entry.Add(value, key)
                        sect.Add(entry, key)
                    End If
                End If
                _changed = True
            End Set
        End Property

        Friend Sub Remove(ByVal key As String, Optional ByVal section As String = "[Default]")
            If _coll.Contains(section) Then
                Dim sect As Collection = _coll.Item(section)
                If sect.Contains(key) Then
                    ' Only the entry is removed; its section stays, even when it ends up empty,
                    ' and Save still writes its header.
                    sect.Remove(key)
                    _changed = True
                End If
            End If
        End Sub

        Friend ReadOnly Property File() As PrideTor.File
            Get
                Return _File
            End Get
        End Property

        Friend ReadOnly Property Exists() As Boolean
            Get
                Return _File.Exists
            End Get
        End Property

        Friend Shared ReadOnly Property Exists(ByVal FileName As String) As Boolean
            Get
                Return System.IO.File.Exists(FileName)
            End Get
        End Property

        Friend Sub New(ByVal FileName As String)
            _File = New PrideTor.File(FileName)
            If _File.Exists Then
                _content = _File.Read()
                ' CRLF is turned into LF so files with either line ending split the same way.
                Dim s As String = _content.Replace(vbCrLf, vbLf)
                Dim Lines As String()
                If s.Length > 0 Then
                    Lines = s.Split(vbLf)
                    Dim Keys As Collection = Nothing
                    Dim Values As Collection = Nothing
                    Dim sect As String = ""
                    Dim key As String = ""
                    Dim pos As Integer
                    For ix As Integer = 0 To Lines.Length - 1
                        ' A line counts as an entry when it contains "=", even if it also looks
                        ' like a header, so "[a=b]" is an entry.
                        pos = Lines(ix).IndexOf("=")
                        If pos > -1 Then
                            ' Entries before any header go into a "[default]" section made on the
                            ' first such line.
                            If Keys Is Nothing Then
                                sect = "[default]"
                                Keys = New Collection
                                Keys.Add(sect)
                                _coll.Add(Keys, sect)
                            End If
                            ' The split is at the first "=" and nothing is trimmed: "a = b" gives
                            ' key "a " and value " b".
                            key = Lines(ix).Substring(0, pos)
                            Values = New Collection
                            Values.Add(key)
                            Values.Add(Lines(ix).Substring(pos + 1), key)
                            ' A duplicate key in the same section makes Collection.Add throw, so
                            ' such a file fails to load.
                            Keys.Add(Values, key)
                        Else
                            ' Other lines, such as blank or comment lines, are dropped from the
                            ' collections; they survive only when Save writes the loaded text
                            ' unchanged.
                            If Lines(ix).StartsWith("[") AndAlso Lines(ix).EndsWith("]") Then
                                ' defines a new section
                                sect = Lines(ix)
                                Keys = New Collection
                                Keys.Add(sect)
                                ' A header that appears twice makes Collection.Add throw, because
                                ' the section text is the key.
                                _coll.Add(Keys, sect)
                            End If
                        End If
                    Next
                End If
            End If
            ' Loading does not count as an edit, so saving right away writes back the original
            ' text.
            _changed = False
        End Sub

        Friend Sub Save()
            ' Only an edited file is rebuilt from the collections; otherwise the loaded text is
            ' kept as it is.
            If _changed Then
                Dim s As String = ""
                Dim sect As Collection
                Dim entry As Collection
                For ix As Integer = 1 To _coll.Count
                    sect = _coll.Item(ix)
                    ' Sections are separated by one blank line: a section "[Main]" with key x set
                    ' to 1 gives "[Main]", CRLF, "x=1", CRLF.
                    If s.Length > 0 Then s &= vbCrLf
                    s &= sect.Item(1) & vbCrLf
                    For ix2 As Integer = 2 To sect.Count
                        entry = sect.Item(ix2)
                        s &= entry.Item(1) & "=" & entry.Item(2) & vbCrLf
                    Next
                Next
                _content = s
                _changed = False
            End If
            ' The file is written on every call, even when nothing changed, and always as UTF-16
            ' through File.Write.
            _File.Write(_content, False)
        End Sub
    End Class
#End Region ' IniFile

#Region "Language"
    Friend Class Language
        ''' <summary>
        ''' Starts at 1033, which the exception classes treat as English.
        ''' </summary>
        Private Shared _LangId As Integer = CInt(1033)
        Private Const _100 As Integer = 10000

        Friend Shared Property LangId() As Integer
            Get
                Return _LangId
            End Get
            Set(ByVal value As Integer)
                ' Only 1031 and 1033 are accepted; any other value is ignored and the current id
                ' stays.
                Select Case value
                    Case 1031, 1033
                        _LangId = value
                End Select
            End Set
        End Property

        Friend Shared ReadOnly Property Offset() As Integer
            Get
                ' Gives 0 for 1031 and 10000 for 1033.
                Select Case _LangId
                    Case 1031
                        Return 0
                    Case 1033
                        Return _100
                    Case Else
                        Return 0
                End Select
            End Get
        End Property

    End Class
#End Region ' Language

#Region "Log"
    Partial Friend Class Log
        ''' <summary>
        ''' These shared fields are filled from the ThisApp.Log settings when the Log class is first
        ''' used.
        ''' </summary>
        Private Shared _MaxFileSize As Integer = ThisApp.Log.MaxFileSize
        Private Shared _FileName As String = ThisApp.Log.FileName
        Private Shared _Path As String = ThisApp.Log.FilePath
    End Class
#End Region ' Log

End Class

Imports System.Security
Imports System.Runtime.InteropServices
Imports System.IO
Imports Microsoft.Win32


Partial Class PrideTor

#Region "== Log =========================================================================================="

    Partial Friend Class Log

        Friend Shared Sub Show()
            Try
                If (FileExists) Then
                    Dim Proc As System.Diagnostics.Process = System.Diagnostics.Process.Start(Fullname)
                End If
            Catch ex As Exception
            End Try
        End Sub

        Friend Shared Sub Delete()
            Try
                Dim file = New PrideTor.File(Fullname)
                file.Delete()
            Catch ex As Exception
            End Try
        End Sub


#Region "== Helper ======================================================================================"


        Friend Shared Sub Trace(sf As StackFrame, Optional value As String = "")
        End Sub

        Private Shared Sub EnsureOneCrLf(ByRef b As String)
            If (Not b.EndsWith(vbCrLf)) Then
                b += vbCrLf
            End If
        End Sub

        Friend Shared Sub WriteMsg(ex As Exception)
            ' AddTime is False below because this text already starts with a [Now] header. The
            ' extra CrLf leaves a blank line between exception entries.
            Dim msg As String = Log.GetErrorStackMessage(ex)
            Log.EnsureOneCrLf(msg)
            msg += vbCrLf

            If (ThisApp.Log.DebugFile) Then
                Log.WriteFile(msg, _Path, _FileName, True, False)
            End If
            If (ThisApp.Log.DebugWindow) Then
            End If
        End Sub

        Friend Shared Sub WriteMsg(Msg As String)
            Log.EnsureOneCrLf(Msg)

            If (ThisApp.Log.DebugFile) Then
                Log.WriteFile(Msg, _Path, _FileName, True, True)
            End If
            If (ThisApp.Log.DebugWindow) Then
            End If
        End Sub
        Friend Shared Sub WriteMsg(Msg As String, Append As Boolean, Optional Path As String = "", Optional File As String = "")
            Log.EnsureOneCrLf(Msg)

            If (ThisApp.Log.DebugFile) Then
                If (Path.Length = 0) Then Path = _Path
                If (File.Length = 0) Then File = _FileName
                Log.WriteFile(Msg, Path, File, Append, True)
            End If
            If (ThisApp.Log.DebugWindow) Then
            End If
        End Sub
        Friend Shared Sub WriteMsg(Name As String, Value As String)
            If (ThisApp.Log.DebugFile) Then
                Log.WriteFile(String.Format("{0}: {1}", Name, Value) + vbCrLf, _Path, _FileName, True, True)
            End If
            If (ThisApp.Log.DebugWindow) Then
            End If
        End Sub
        Friend Shared Sub WriteMsg(sf As StackFrame, Value As String)
            Dim msg As String = Log.GetFrameMessage(sf, Value)
            Log.EnsureOneCrLf(msg)

            If (ThisApp.Log.DebugFile) Then
                Log.WriteFile(msg, _Path, _FileName, True, True)
            End If
            If (ThisApp.Log.DebugWindow) Then
            End If
        End Sub
        Friend Shared Sub WriteMsg(Msg As String, ParamArray Args() As String)
            Log.EnsureOneCrLf(Msg)

            If (ThisApp.Log.DebugFile) Then
                Log.WriteFile(String.Format(Msg, Args), _Path, _FileName, True, True)
            End If
            If (ThisApp.Log.DebugWindow) Then
            End If
        End Sub


        Private Shared Sub WriteFile(Msg As String, Path As String, File As String, Append As Boolean, AddTime As Boolean)
            Dim s As System.IO.FileStream = Nothing
            Dim st As System.IO.StreamWriter = Nothing

            Try
                If (Not System.IO.Directory.Exists(Path)) Then
                    System.IO.Directory.CreateDirectory(Path)
                End If

                ' Path must already end with a backslash, because it is joined to the file name
                ' without a separator.
                File = Path + File
                If (AddTime) Then
                    ' The timestamp is added before LimitFileSize, so the size check includes it.
                    DateTime.AddTimeStamp(Msg)
                End If
                ' LimitFileSize can set Append to False. That is why the open mode is tested again
                ' below rather than in the same If.
                If (Append) Then
                    Log.LimitFileSize(Msg, File, Append)
                End If

                If (Append) Then
                    s = New System.IO.FileStream(File, System.IO.FileMode.Append, System.IO.FileAccess.Write)
                Else
                    ' OpenOrCreate does not truncate, so SetLength(0) removes the old content
                    ' before the new text is written.
                    s = New System.IO.FileStream(File, System.IO.FileMode.OpenOrCreate, System.IO.FileAccess.ReadWrite)
                    s.SetLength(0)
                End If

                ' UTF-16 must match the reader in LimitFileSize. In Append mode the stream starts
                ' at the end, so the preamble is only written to a new or truncated file.
                st = New System.IO.StreamWriter(s, System.Text.Encoding.Unicode)

                st.Write(Msg)

            Catch ex As Exception
            Finally
                ' The writer is closed first so its buffer is flushed into the stream before the
                ' stream closes.
                If (st IsNot Nothing) Then st.Close()
                If (s IsNot Nothing) Then s.Close()
            End Try
        End Sub

#End Region


#Region "== Properties ==================================================================================="

        Friend Shared Property MaxFileSize As Integer
            Get
                Return _MaxFileSize
            End Get
            Set(value As Integer)
                _MaxFileSize = value
            End Set
        End Property
        Friend Shared ReadOnly Property FileName As String
            Get
                Return _FileName
            End Get
        End Property
        Friend Shared ReadOnly Property Path As String
            Get
                Return _Path
            End Get
        End Property

        Friend Shared ReadOnly Property Fullname() As String
            Get
                ' _Path is joined directly, so it must end with a backslash.
                Return _Path & _FileName
            End Get
        End Property

        ''' <summary>
        ''' Returns the length in bytes, or -1 when the file does not exist. LimitFileSize relies on
        ''' -1 and 0 to skip trimming.
        ''' </summary>
        Friend Shared ReadOnly Property FileSize() As Integer
            Get
                If (System.IO.File.Exists(Fullname)) Then
                    Dim info = New System.IO.FileInfo(Fullname)
                    Return CInt(info.Length)
                Else
                    Return -1
                End If
            End Get
        End Property
        Friend Shared ReadOnly Property FileExists() As Boolean
            Get
                Return System.IO.File.Exists(Fullname)
            End Get
        End Property

#End Region


        Private Shared Function GetFrameMessage(sf As StackFrame, value As String) As String
            Dim method = sf.GetMethod()

            Dim type = method.ReflectedType
            Dim msg = String.Format("{0}.{1}.{2}.{3}: {4}", type.Namespace, type.Name, method.Name, sf.GetFileLineNumber(), value)
            Return msg
        End Function
        Friend Shared Function GetErrorStackMessage(ex As Exception) As String
            Dim msg As String = "[" & Now.ToString & "]" & vbCrLf
            Dim exMsg As String = ""
            ' Outer exceptions are pushed first, so enumerating the stack reports the innermost
            ' exception first.
            Dim exStack As Stack(Of Exception) = New Stack(Of Exception)()
            Dim st As StackTrace = Nothing
            Dim sf As StackFrame = Nothing
            Dim method As System.Reflection.MemberInfo = Nothing

            Const MsgMsg As String = "  msg: {0}" & vbCrLf
            Const MsgAt As String = "   at: {0}.{1} ({2},{3})"

            ' Obtain inner exceptions 
            While ex IsNot Nothing
                exStack.Push(ex)
                ex = ex.InnerException
            End While

            ' Retrieve individual nested exceptions and associated stack traces recursively 
            For Each iex In exStack
                ' True asks for file and line data. Without symbols, GetFileLineNumber and
                ' GetFileColumnNumber return 0.
                st = New StackTrace(iex, True)
                For num = 0 To st.FrameCount - 1

                    sf = st.GetFrame(num)
                    method = sf.GetMethod
                    ' A native frame (as under Mono) has no method.
                    If method Is Nothing Then Continue For

                    ' The "msg:" line is written only on the first frame of an exception whose
                    ' message differs from the one before. An exception with no frames adds no
                    ' lines at all, not even its message.
                    If (exMsg.Length = 0 OrElse (Not exMsg = iex.Message)) Then
                        msg += String.Format(MsgMsg, iex.Message)
                    End If

                    exMsg = iex.Message
                    msg += String.Format(MsgAt, method.ReflectedType.FullName, method.Name, sf.GetFileLineNumber, sf.GetFileColumnNumber) & vbCrLf
                Next
            Next
            Return msg
        End Function
        ''' <summary>
        ''' Trims the log before an append. FileSize is always that of Fullname, whatever File is
        ''' passed. A missing file (-1) or an empty one (0) leaves msg and Append unchanged.
        ''' </summary>
        Private Shared Sub LimitFileSize(ByRef msg As String, File As String, ByRef Append As Boolean)
            Dim newSize As Integer = msg.Length

            Dim oldSize As Integer = FileSize
            If (oldSize <= 0) Then
                Exit Sub
            End If

            ' zur Kontrolle ...
            Dim cnkSize As Integer = CInt(oldSize / 2)

            Dim txt As String = ""

            ' A message at least as long as the limit replaces the whole file. If MaxFileSize
            ' stays 0, every write to an existing non-empty log overwrites it.
            If (newSize >= _MaxFileSize) Then
                Append = False
            ElseIf ((cnkSize + newSize) > _MaxFileSize) Then
                Dim s As IO.FileStream = Nothing
                Dim st As IO.StreamReader = Nothing
                Try
                    s = New IO.FileStream(File, IO.FileMode.Open, IO.FileAccess.Read)
                    st = New IO.StreamReader(s, System.Text.Encoding.Unicode)

                    txt = st.ReadToEnd()
                    ' Drops as many leading characters as the new message holds, then puts the
                    ' message at the end. If Substring or the read throws, the exception reaches
                    ' WriteFile's empty Catch and nothing is written.
                    msg = txt.Substring(newSize) + msg
                    ' Append is ByRef, so WriteFile sees False and truncates the file before
                    ' writing the combined text.
                    Append = False
                Finally
                    If (st IsNot Nothing) Then st.Close()
                    If (s IsNot Nothing) Then s.Close()
                End Try
            End If

        End Sub

    End Class

#End Region


#Region "== Misc ========================================================================================"

    Friend Class Misc
        ''' <summary>
        ''' True maps to 1, unlike CInt(True), which is -1 in VB.
        ''' </summary>
        Friend Shared Function Abs(value As Boolean) As Integer
            If (value) Then
                Return 1
            Else
                Return 0
            End If
        End Function

        Friend Shared Function GetComputerName() As String
            Return SystemInformation.ComputerName
        End Function

        Friend Shared Function CreateGuid() As String
            ' Default "D" format: 36 lowercase characters with hyphens.
            Dim guid As System.Guid = System.Guid.NewGuid()
            Return guid.ToString()
        End Function
        Friend Shared Function CreateGuidInBrackets() As String
            Dim guid As System.Guid = System.Guid.NewGuid()
            Return "{" + guid.ToString() + "}"
        End Function


        ''' <summary>
        ''' Records in the per-user Settings key whether the task named TaskName already ran today.
        ''' The task name is used as the registry value name.
        ''' </summary>
        Friend Class DailyCheck

            Private _LastCheck As Date? = Nothing
            Private ReadOnly _TaskName As String

            Friend Sub New(TaskName As String)
                _TaskName = TaskName
            End Sub

            Friend Property CheckedToday As Boolean
                Get
                    Dim value As String = ""

                    ' The registry is read only while nothing is cached. A value written later by
                    ' another instance is not seen once a date is cached.
                    If (Not (_LastCheck.HasValue)) Then
                        value = Registry.CurrentUser.AppSettings.GetValueString(_TaskName)
                        If (Not (String.IsNullOrEmpty(value))) Then
                            Try
                                ' A value that cannot be parsed is ignored. The result is then
                                ' False, and the registry is read again on the next access.
                                _LastCheck = Date.FromOADate(CDbl(value))
                            Catch ex As Exception
                            End Try
                        End If
                    End If

                    If (_LastCheck.HasValue) Then
                        ' True only when GetDateDiff with "d" gives 0 between the stored date and
                        ' Today.
                        Return (DateTime.GetDateDiff("d", _LastCheck.Value, Today) = 0)
                    Else
                        Return False
                    End If
                End Get
                Set(value As Boolean)
                    Dim dblCs As String
                    If (value) Then
                        _LastCheck = Today
                        ' Today has no time part, so its OADate is a whole number. The CStr/CDbl
                        ' round trip therefore never depends on a decimal separator.
                        dblCs = CStr(Today.ToOADate)
                        Registry.CurrentUser.AppSettings.SetValue(_TaskName, dblCs)
                    Else
                        _LastCheck = Nothing
                        ' RegistryKey.DeleteValue throws when the value does not exist. Setting
                        ' False for a task that was never stored raises an exception.
                        Registry.CurrentUser.AppSettings.DeleteValue(_TaskName)
                    End If
                End Set
            End Property

        End Class
    End Class

#End Region


#Region "== Directory ==================================================================================="

    Friend Class Directory
        Private _Info As DirectoryInfo

        Friend Sub New(FullName As String)
            NewEx(New DirectoryInfo(FullName))
        End Sub
        Friend Sub New(Info As DirectoryInfo)
            NewEx(Info)
        End Sub
        Private Sub NewEx(Info As DirectoryInfo)
            If (Info Is Nothing) Then Throw New ArgumentNullException()
            _Info = Info
        End Sub


        Friend ReadOnly Property Name As String
            Get
                ' A root such as "C:\" yields "C:".
                Dim out As String = _Info.Name
                If (out.EndsWith("\")) Then
                    out = out.Substring(0, out.Length - 1)
                End If
                Return out
            End Get
        End Property

        Friend ReadOnly Property FullName As String
            Get
                ' Always ends with a backslash, so file names can be appended directly.
                Dim out As String = _Info.FullName
                If (Not out.EndsWith("\")) Then
                    out = out + "\"
                End If
                Return out
            End Get
        End Property

        Friend ReadOnly Property Exists As Boolean
            Get
                ' DirectoryInfo caches existence on first access. After Create this can still
                ' report False until the info is refreshed.
                Return _Info.Exists
            End Get
        End Property
        Friend Shared ReadOnly Property Exists(FullName As String) As Boolean
            Get
                Return System.IO.Directory.Exists(FullName)
            End Get
        End Property

        Friend Shared Function Start(path As String) As Boolean
            Try
                If (Exists(path)) Then
                    Dim proc As System.Diagnostics.Process = System.Diagnostics.Process.Start(path)
                End If
            Catch ex As Exception
                Log.WriteMsg(ex)
            End Try
            Return False
        End Function


        Friend ReadOnly Property Parent As PrideTor.Directory
            Get
                ' A root has no parent. For other paths, a missing Parent falls back to Root.
                If (IsRoot) Then
                    Return Nothing
                Else
                    Dim item = _Info.Parent
                    If (item Is Nothing) Then item = _Info.Root
                    If (item IsNot Nothing) Then
                        Return New PrideTor.Directory(item)
                    End If
                    Return Nothing
                End If
            End Get
        End Property
        Friend ReadOnly Property Root As PrideTor.Directory
            Get
                Return New PrideTor.Directory(_Info.Root)
            End Get
        End Property

        Friend ReadOnly Property IsRoot As Boolean
            Get
                ' Compares the path strings exactly, case included.
                Return (_Info.Root.FullName = _Info.FullName)
            End Get
        End Property

        Friend Sub Create()
            If (Not _Info.Exists) Then
                _Info.Create()
            End If
        End Sub
        Friend Shared Sub Create(Path As String)
            Dim di = New DirectoryInfo(Path)
            If (Not di.Exists) Then di.Create()
        End Sub

        Friend Function GetFiles(Pattern As String) As FileInfo()
            Return _Info.GetFiles(Pattern)
        End Function

        Friend Shared Sub QualifyPath(ByRef Path As String)
            ' An empty path stays empty rather than becoming "\".
            If (Path.Length > 0) Then
                If (Not (Path.EndsWith("\"))) Then Path = Path + "\"
            End If
        End Sub

    End Class

#End Region


#Region "== Process ======================================================================================"

    Friend Class Process

        Friend Shared Function IsOutlookRunning() As Boolean
            ' Returns every process with this name, including those in other user sessions.
            Dim procList() As System.Diagnostics.Process = System.Diagnostics.Process.GetProcessesByName("outlook")
            Dim sid As Integer = System.Diagnostics.Process.GetCurrentProcess.SessionId
            For Each proc As System.Diagnostics.Process In procList
                Try
                    ' MainModule can throw for processes this one may not inspect. The Catch skips
                    ' them. The session check limits the result to the current logon session.
                    If (String.Compare(proc.MainModule.ModuleName, "outlook.exe", True) = 0 AndAlso
                        proc.SessionId = sid) Then
                        Return True
                    End If
                Catch ex As Exception
                End Try
            Next
            Return False
        End Function

        Friend Shared Function OpenWebsite(Url As String,
                                           Optional WindowStyle As ProcessWindowStyle = ProcessWindowStyle.Normal) As System.Diagnostics.Process
            ' Relies on the shell opening the URL with its default handler, so the default
            ' UseShellExecute is required.
            Dim psi As New ProcessStartInfo()
            psi.WindowStyle = WindowStyle
            psi.FileName = Url
            Return System.Diagnostics.Process.Start(psi)
        End Function

        Friend Shared Function WinExplorer(Folder As String,
                                           Optional SelectFile As Boolean = False,
                                           Optional WindowStyle As ProcessWindowStyle = ProcessWindowStyle.Normal) As System.Diagnostics.Process

            ' Builds arguments such as: /n, /select, "C:\a b\x.txt". With SelectFile, Folder
            ' should name the file to highlight.
            Dim args As String = "/n"
            If (SelectFile) Then
                args += ", /select"
            End If

            ' The quotes keep paths that contain spaces as a single argument.
            Folder = """" + Folder + """"
            args = args + ", " + Folder

            Dim psi As New ProcessStartInfo()
            psi.WindowStyle = WindowStyle
            psi.FileName = "explorer.exe"
            psi.Arguments = args
            Return System.Diagnostics.Process.Start(psi)
        End Function

        Friend Shared Function OpenFile(File As String,
                                        Optional WindowStyle As ProcessWindowStyle = ProcessWindowStyle.Normal) As System.Diagnostics.Process
            Dim psi As New ProcessStartInfo()
            psi.WindowStyle = WindowStyle
            psi.FileName = File
            psi.Verb = "open"
            ' Process.Start returns Nothing when no new process is started, for example when an
            ' already running application handles the file.
            Return System.Diagnostics.Process.Start(psi)
        End Function
        Friend Shared Function PrintFile(File As String,
                                        Optional WindowStyle As ProcessWindowStyle = ProcessWindowStyle.Hidden) As System.Diagnostics.Process
            Dim psi As New ProcessStartInfo()
            psi.WindowStyle = WindowStyle
            psi.FileName = File
            ' Needs a "print" verb registered for the file type. Otherwise Process.Start throws.
            psi.Verb = "print"
            Return System.Diagnostics.Process.Start(psi)
        End Function

    End Class

#End Region


#Region "== Registry ===================================================================================="

    Friend Class Registry

        ''' <summary>
        ''' Returns Nothing when either the subkey or the value is missing. The key is opened
        ''' read-only.
        ''' </summary>
        Friend Shared Function GetValue(Key As RegistryKey, SubKey As String, Name As String) As Object
            Dim k As RegistryKey = Key.OpenSubKey(SubKey)
            If (k IsNot Nothing) Then
                Return k.GetValue(Name, Nothing)
            End If
            Return Nothing
        End Function
        Friend Shared Function GetValueString(Key As RegistryKey, SubKey As String, Name As String) As String
            Dim k As RegistryKey = Key.OpenSubKey(SubKey)
            If (k IsNot Nothing) Then
                ' Returns an empty string when the subkey or value is missing. Non-string data
                ' goes through VB string conversion.
                Return CType(k.GetValue(Name, String.Empty), String)
            End If
            Return String.Empty
        End Function
        Friend Shared Sub SetValue(Key As RegistryKey, SubKey As String, Name As String, Value As Object)
            ' CreateSubKey opens the key for writing and creates any missing part of the path.
            Dim k As RegistryKey = Key.CreateSubKey(SubKey)
            If (k IsNot Nothing) Then
                k.SetValue(Name, Value)
            End If
        End Sub
        Friend Shared Sub DeleteValue(Key As RegistryKey, SubKey As String, Name As String)
            ' Opened writable. A missing subkey is ignored, but a missing value name throws.
            Dim k As RegistryKey = Key.OpenSubKey(SubKey, True)
            If (k IsNot Nothing) Then
                k.DeleteValue(Name)
            End If
        End Sub

        Friend Class CurrentUser
            Friend Shared ReadOnly Key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser

            Friend Shared Function GetValue(SubKey As String, Name As String) As Object
                Dim k As RegistryKey = Key.OpenSubKey(SubKey)
                If (k IsNot Nothing) Then
                    Return k.GetValue(Name, Nothing)
                End If
                Return Nothing
            End Function
            Friend Shared Function GetValueString(SubKey As String, Name As String) As String
                Dim k As RegistryKey = Key.OpenSubKey(SubKey)
                If (k IsNot Nothing) Then
                    Return CType(k.GetValue(Name, String.Empty), String)
                End If
                Return String.Empty
            End Function
            Friend Shared Sub SetValue(SubKey As String, Name As String, Value As Object)
                Dim k As RegistryKey = Key.CreateSubKey(SubKey)
                If (k IsNot Nothing) Then
                    k.SetValue(Name, Value)
                End If
            End Sub
            Friend Shared Sub DeleteValue(SubKey As String, Name As String)
                Dim k As RegistryKey = Key.OpenSubKey(SubKey, True)
                If (k IsNot Nothing) Then
                    k.DeleteValue(Name)
                End If
            End Sub

            Friend Class AppRoot
                ''' <summary>
                ''' Built once when the class is first used, from ThisApp.DisplayName. Later changes
                ''' to the name are not picked up.
                ''' </summary>
                Friend Shared SubKey As String = "Software\PrideTor\" & ThisApp.DisplayName & "\"
                Friend Shared Function GetValue(Name As String) As Object
                    Dim k As RegistryKey = Registry.CurrentUser.Key.OpenSubKey(SubKey)
                    If (k IsNot Nothing) Then
                        Return k.GetValue(Name, Nothing)
                    End If
                    Return Nothing
                End Function
                Friend Shared Function GetValueString(Name As String) As String
                    Dim k As RegistryKey = Registry.CurrentUser.Key.OpenSubKey(SubKey)
                    If (k IsNot Nothing) Then
                        Return CType(k.GetValue(Name, String.Empty), String)
                    End If
                    Return String.Empty
                End Function
                Friend Shared Sub SetValue(Name As String, Value As Object)
                    Dim k As RegistryKey = Registry.CurrentUser.Key.CreateSubKey(SubKey)
                    If (k IsNot Nothing) Then
                        k.SetValue(Name, Value)
                    End If
                End Sub
                Friend Shared Sub DeleteValue(Name As String)
                    Dim k As RegistryKey = Registry.CurrentUser.Key.OpenSubKey(SubKey, True)
                    If (k IsNot Nothing) Then
                        k.DeleteValue(Name)
                    End If
                End Sub
            End Class
            Friend Class AppSettings
                Friend Shared SubKey As String = "Software\PrideTor\" & ThisApp.DisplayName & "\Settings\"
                Friend Shared Function GetValue(Name As String) As Object
                    Dim k As RegistryKey = Registry.CurrentUser.Key.OpenSubKey(SubKey)
                    If (k IsNot Nothing) Then
                        Return k.GetValue(Name, Nothing)
                    End If
                    Return Nothing
                End Function
                Friend Shared Function GetValueString(Name As String) As String
                    Dim k As RegistryKey = Registry.CurrentUser.Key.OpenSubKey(SubKey)
                    If (k IsNot Nothing) Then
                        Return CType(k.GetValue(Name, String.Empty), String)
                    End If
                    Return String.Empty
                End Function
                Friend Shared Sub SetValue(Name As String, Value As Object)
                    Dim k As RegistryKey = Registry.CurrentUser.Key.CreateSubKey(SubKey)
                    If (k IsNot Nothing) Then
                        k.SetValue(Name, Value)
                    End If
                End Sub
                Friend Shared Sub DeleteValue(Name As String)
                    Dim k As RegistryKey = Registry.CurrentUser.Key.OpenSubKey(SubKey, True)
                    If (k IsNot Nothing) Then
                        k.DeleteValue(Name)
                    End If
                End Sub
            End Class
        End Class

        Friend Class LocaleMachine
            ''' <summary>
            ''' Writing under LocalMachine usually needs elevated rights.
            ''' </summary>
            Friend Shared ReadOnly Key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine

            Friend Shared Function GetValue(SubKey As String, Name As String) As Object
                Dim k As RegistryKey = Key.OpenSubKey(SubKey)
                If (k IsNot Nothing) Then
                    Return k.GetValue(Name, Nothing)
                End If
                Return Nothing
            End Function
            Friend Shared Function GetValueString(SubKey As String, Name As String) As String
                Dim k As RegistryKey = Key.OpenSubKey(SubKey)
                If (k IsNot Nothing) Then
                    Return CType(k.GetValue(Name, String.Empty), String)
                End If
                Return String.Empty
            End Function
            Friend Shared Sub SetValue(SubKey As String, Name As String, Value As Object)
                Dim k As RegistryKey = Key.CreateSubKey(SubKey)
                If (k IsNot Nothing) Then
                    k.SetValue(Name, Value)
                End If
            End Sub
            Friend Shared Sub DeleteValue(SubKey As String, Name As String)
                Dim k As RegistryKey = Key.OpenSubKey(SubKey, True)
                If (k IsNot Nothing) Then
                    k.DeleteValue(Name)
                End If
            End Sub

            Friend Class AppRoot
                Friend Shared SubKey As String = "Software\PrideTor\" & ThisApp.DisplayName & "\"
                Friend Shared Function GetValue(Name As String) As Object
                    Dim k As RegistryKey = Registry.LocaleMachine.Key.OpenSubKey(SubKey)
                    If (k IsNot Nothing) Then
                        Return k.GetValue(Name, Nothing)
                    End If
                    Return Nothing
                End Function
                Friend Shared Function GetValueString(Name As String) As String
                    Dim k As RegistryKey = Registry.LocaleMachine.Key.OpenSubKey(SubKey)
                    If (k IsNot Nothing) Then
                        Return CType(k.GetValue(Name, String.Empty), String)
                    End If
                    Return String.Empty
                End Function
                Friend Shared Sub SetValue(Name As String, Value As Object)
                    Dim k As RegistryKey = Registry.LocaleMachine.Key.CreateSubKey(SubKey)
                    If (k IsNot Nothing) Then
                        k.SetValue(Name, Value)
                    End If
                End Sub
                Friend Shared Sub DeleteValue(Name As String)
                    Dim k As RegistryKey = Registry.LocaleMachine.Key.OpenSubKey(SubKey, True)
                    If (k IsNot Nothing) Then
                        k.DeleteValue(Name)
                    End If
                End Sub
            End Class
            Friend Class AppSettings
                Friend Shared SubKey As String = "Software\PrideTor\" & ThisApp.DisplayName & "\Settings\"
                Friend Shared Function GetValue(Name As String) As Object
                    Dim k As RegistryKey = Registry.LocaleMachine.Key.OpenSubKey(SubKey)
                    If (k IsNot Nothing) Then
                        Return k.GetValue(Name, Nothing)
                    End If
                    Return Nothing
                End Function
                Friend Shared Function GetValueString(Name As String) As String
                    Dim k As RegistryKey = Registry.LocaleMachine.Key.OpenSubKey(SubKey)
                    If (k IsNot Nothing) Then
                        Return CType(k.GetValue(Name, String.Empty), String)
                    End If
                    Return String.Empty
                End Function
                Friend Shared Sub SetValue(Name As String, Value As Object)
                    Dim k As RegistryKey = Registry.LocaleMachine.Key.CreateSubKey(SubKey)
                    If (k IsNot Nothing) Then
                        k.SetValue(Name, Value)
                    End If
                End Sub
                Friend Shared Sub DeleteValue(Name As String)
                    Dim k As RegistryKey = Registry.LocaleMachine.Key.OpenSubKey(SubKey, True)
                    If (k IsNot Nothing) Then
                        k.DeleteValue(Name)
                    End If
                End Sub
            End Class
        End Class

    End Class

#End Region


#Region "== UNCPath ====================================================================================="

    Friend Class UNCPath

        <DllImport("mpr.dll")>
        Private Shared Function WNetGetUniversalName(
                ByVal lpLocalPath As String,
                <MarshalAs(UnmanagedType.U4)> ByVal dwInfoLevel As Integer,
                ByVal lpBuffer As IntPtr,
                <MarshalAs(UnmanagedType.U4)> ByRef lpBufferSize As Integer) As Integer
        End Function

        <Serializable(),
            StructLayout(LayoutKind.Sequential, charSet:=System.Runtime.InteropServices.CharSet.Unicode)>
        Private Class UNCPathStruct
            <MarshalAs(UnmanagedType.LPStr)> Public UniversalName As String
            <MarshalAs(UnmanagedType.LPStr)> Public ConnectionName As String
            <MarshalAs(UnmanagedType.LPStr)> Public RemainingPath As String
        End Class

        Friend Shared Function GetUncPath(Path As String) As String
            Dim retVal As Integer
            Dim BufferSize As Integer = 2000
            Dim pBuffer As IntPtr

            pBuffer = Marshal.AllocHGlobal(BufferSize)
            ' Level 2 requests REMOTE_NAME_INFO. Its three string pointers fill UNCPathStruct in
            ' field order. BufferSize is in bytes and is passed ByRef so the API can report the
            ' size it needs.
            Try
                retVal = WNetGetUniversalName(Path, 2, pBuffer, BufferSize)
            Catch ex As DllNotFoundException
                ' Without mpr.dll (not Windows) no mapped drive can be resolved.
                retVal = -1
            End Try
            If (retVal = 0) Then
                Dim uncstr As New UNCPathStruct
                ' The strings point into pBuffer, so the struct is read before anything else
                ' touches the buffer.
                Marshal.PtrToStructure(pBuffer, uncstr)
                Marshal.FreeHGlobal(pBuffer)
                ' create UNC name like "\\netname\appdata\"
                Directory.QualifyPath(uncstr.UniversalName)
                Return uncstr.UniversalName
            Else
                Marshal.FreeHGlobal(pBuffer)
                ' use given name
                Dim sTmp As String = Path
                Directory.QualifyPath(sTmp)
                Return sTmp
            End If
        End Function

    End Class

#End Region

    Partial Friend Class UserAccessRights
        Private pFileInfo As FileInfo
        Private pRights As Dictionary(Of String, AccessRight)
        Private pUser As Principal.WindowsIdentity


        Public Sub New(ByVal fullPath As String)
            ' A missing path with no extension is reported as a directory, otherwise as a file. A
            ' missing folder named like "data.v1" therefore gives FileNotFoundException.
            If Not System.IO.File.Exists(fullPath) AndAlso Not System.IO.Directory.Exists(fullPath) Then
                If String.IsNullOrEmpty(System.IO.Path.GetExtension(fullPath)) Then
                    Throw New DirectoryNotFoundException
                Else
                    Throw New FileNotFoundException
                End If
            End If
            Me.pFileInfo = New FileInfo(fullPath)
            Me.pUser = Principal.WindowsIdentity.GetCurrent
            Me.pRights = New Dictionary(Of String, AccessRight)
            ' GetNames includes every alias name. Whichever name ToString picks for a shared
            ' value, its key is present.
            For Each strName As String In [Enum].GetNames(GetType(AccessControl.FileSystemRights))
                Me.pRights.Add(strName, New AccessRight())
            Next

            InitializeRights()
        End Sub

        Public ReadOnly Property CanAppendData As Boolean
            Get
                ' An explicit Deny overrides any Allow.
                Return Me.pRights(AccessControl.FileSystemRights.AppendData.ToString).Deny = False AndAlso Me.pRights(AccessControl.FileSystemRights.AppendData.ToString).Allow = True
            End Get
        End Property

        Public ReadOnly Property CanChangePermissions As Boolean
            Get
                Return Me.pRights(AccessControl.FileSystemRights.ChangePermissions.ToString).Deny = False AndAlso Me.pRights(AccessControl.FileSystemRights.ChangePermissions.ToString).Allow = True
            End Get
        End Property

        Public ReadOnly Property CanCreateDirectories As Boolean
            Get
                ' CreateDirectories and AppendData are the same FileSystemRights bit, so reading
                ' AppendData gives the same result.
                Return Me.pRights(AccessControl.FileSystemRights.AppendData.ToString).Deny = False AndAlso Me.pRights(AccessControl.FileSystemRights.AppendData.ToString).Allow = True
            End Get
        End Property

        Public ReadOnly Property CanCreateFiles As Boolean
            Get
                ' WriteData and CreateFiles share one bit in FileSystemRights.
                Return Me.pRights(AccessControl.FileSystemRights.WriteData.ToString).Deny = False AndAlso Me.pRights(AccessControl.FileSystemRights.WriteData.ToString).Allow = True
            End Get
        End Property

    End Class

End Class

' Keeps the GUID, date/time and user stored in the [SyncInfo] section of an INI file, together
' with a flag showing whether that file was found or written. Read clears the object before
' loading, and Write sets the flag after saving.
Option Explicit On
Option Strict On
Friend Class SyncInfo
    Private _GUID As String = ""
    Private _DateTime As String = ""
    Private _User As String = ""
    Private _Exists As Boolean

    Friend Property GUID() As String
        Get
            Return Me._GUID
        End Get
        Set(ByVal value As String)
            Me._GUID = value
        End Set
    End Property

    Friend Property DateTime() As String
        Get
            Return Me._DateTime
        End Get
        Set(ByVal value As String)
            Me._DateTime = value
        End Set
    End Property

    Friend Property User() As String
        Get
            Return Me._User
        End Get
        Set(ByVal value As String)
            ' A Nothing user is stored as an empty string, so User never returns Nothing.
            If value Is Nothing Then
                value = ""
            End If
            Me._User = value
        End Set
    End Property

    Friend Property Exists() As Boolean
        Get
            Return Me._Exists
        End Get
        Set(ByVal value As Boolean)
            Me._Exists = value
        End Set
    End Property

    ''' <summary>
    ''' Exists is not copied, so the target keeps its own flag.
    ''' </summary>
    Friend Sub Copy(ByVal CopyThis As SyncInfo)
        Me.GUID = CopyThis.GUID
        Me.DateTime = CopyThis.DateTime
        Me.User = CopyThis.User
    End Sub

    Friend Sub Clear()
        Me.GUID = ""
        Me.DateTime = ""
        Me.User = ""
        Me.Exists = False
    End Sub

    ''' <summary>
    ''' Reads SyncInfo.ini, section [SyncInfo]. A missing file clears the values and leaves Exists
    ''' False.
    ''' </summary>
    Friend Sub Read(ByVal FileName As String)
        Me.Clear()
        If PrideTor.File.Exists(FileName) Then
            Dim ini As New PrideTorTask.IniFile(3, 1000, 3000)
            ini.Read(FileName)
            Me.GUID = ini("GUID", SECTION)
            Me.DateTime = ini("DateTime", SECTION)
            Me.User = ini("User", SECTION)
            Me.Exists = True
        End If
    End Sub

    ''' <summary>
    ''' Loads the existing file before setting the three keys, then marks Exists even if the values
    ''' are empty.
    ''' </summary>
    Friend Sub Write(ByVal FileName As String)
        Dim ini As New PrideTorTask.IniFile(3, 1000, 3000)
        ini.Read(FileName)
        ini("GUID", SECTION) = Me.GUID
        ini("DateTime", SECTION) = Me.DateTime
        ini("User", SECTION) = Me.User
        ini.Write()
        Me.Exists = True
    End Sub

    Private Const SECTION As String = "[SyncInfo]"
End Class

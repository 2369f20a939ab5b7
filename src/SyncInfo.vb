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
            ' Nothing is stored as an empty string, so User is never Nothing. GUID and DateTime do
            ' not get this treatment.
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
    ''' Exists is not copied and keeps its current value; only Clear resets it.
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
End Class

' Stand-in for the Redemption library, working on the Outlook stand-in's in-memory mailbox.
' The stores of the mailbox and their default folders.

Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop.Outlook

Namespace Redemption

    Public Interface IRDOStore
        ReadOnly Property StoreKind As TxStoreKind
    End Interface

    Public Class RDOStore
        Implements IRDOStore

        Private Const MAPI_E_NOT_FOUND As Integer = &H8004010F

        Private ReadOnly _Session As RDOSession
        Private ReadOnly _Store As Store

        Friend Sub New(ByVal Session As RDOSession, ByVal Store As Store)
            _Session = Session
            _Store = Store
        End Sub

        Friend ReadOnly Property MailboxStore As Store
            Get
                Return _Store
            End Get
        End Property

        Public ReadOnly Property EntryID As String
            Get
                Return _Store.StoreID
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return _Store.DisplayName
            End Get
        End Property

        Public ReadOnly Property [Default] As Boolean
            Get
                Return _Store.IsDefault
            End Get
        End Property

        Public ReadOnly Property StoreKind As TxStoreKind Implements IRDOStore.StoreKind
            Get
                Select Case _Store.Kind
                    Case "PstAnsi" : Return TxStoreKind.skPstAnsi
                    Case "PstUnicode" : Return TxStoreKind.skPstUnicode
                    Case "PrimaryExchangeMailbox" : Return TxStoreKind.skPrimaryExchangeMailbox
                    Case "DelegateExchangeMailbox" : Return TxStoreKind.skDelegateExchangeMailbox
                    Case "PublicFolders" : Return TxStoreKind.skPublicFolders
                    Case "IMAP" : Return TxStoreKind.skIMAP4
                    Case "Hotmail" : Return TxStoreKind.skHotmail
                    Case "EAS" : Return TxStoreKind.skEAS
                End Select
                Return TxStoreKind.skUnknown
            End Get
        End Property

        ''' <summary>The account the store belongs to; stores that are not an account's own (PST files, Exchange) have none here.</summary>
        Public ReadOnly Property StoreAccount As RDOAccount
            Get
                Select Case StoreKind
                    Case TxStoreKind.skIMAP4 : Return New RDOAccount(rdoAccountType.atIMAP)
                    Case TxStoreKind.skHotmail : Return New RDOAccount(rdoAccountType.atHTTP)
                End Select
                Return Nothing
            End Get
        End Property

        ''' <summary>Top of the store's folder tree.</summary>
        Public ReadOnly Property IPMRootFolder As RDOFolder
            Get
                Dim root As Folder = _Store.GetRootFolder()
                If root Is Nothing Then Return Nothing
                Return New RDOFolder2(_Session, root)
            End Get
        End Property

        Public Function GetDefaultFolder(ByVal FolderType As rdoDefaultFolders) As RDOFolder
            Dim f As Folder = _Store.GetDefaultFolder(CType(CInt(FolderType), OlDefaultFolders))
            If f Is Nothing Then Throw New COMException("The store has no default folder " & FolderType.ToString(), MAPI_E_NOT_FOUND)
            Return New RDOFolder2(_Session, f)
        End Function

        Public Function GetFolderFromID(ByVal EntryID As String) As RDOFolder
            Dim f As Folder = _Session.FindFolder(EntryID)
            If f Is Nothing OrElse f.Store IsNot _Store Then Throw New COMException("Folder not found: " & EntryID, MAPI_E_NOT_FOUND)
            Return New RDOFolder2(_Session, f)
        End Function

        Public Function GetMessageFromID(ByVal EntryID As String) As RDOMail
            Dim i As OutlookItemBase = _Session.FindItem(EntryID)
            If i Is Nothing OrElse i.Store IsNot _Store Then Throw New COMException("Message not found: " & EntryID, MAPI_E_NOT_FOUND)
            Return New RDOMail(_Session, i)
        End Function

        ''' <summary>A store property by tag (Props of the mailbox store), Nothing when not set.</summary>
        Default Public ReadOnly Property Fields(ByVal PropTag As Object) As Object
            Get
                Return PropertyMap.GetStoreProp(_Store, PropertyMap.ParseTag(PropTag))
            End Get
        End Property

    End Class

    Public Class RDOAccount
        Private ReadOnly _AccountType As rdoAccountType

        Friend Sub New(ByVal AccountType As rdoAccountType)
            _AccountType = AccountType
        End Sub

        Public ReadOnly Property AccountType As rdoAccountType
            Get
                Return _AccountType
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The stores of the session (1-based). The mailbox sends no notifications, so changes of its
    ''' store list (added, removed, renamed or other kind) are raised as events when the
    ''' collection is next used.
    ''' </summary>
    Public Class RDOStores

        Private ReadOnly _Session As RDOSession
        ''' <summary>Store ID -> name and kind as last seen.</summary>
        Private _Known As Dictionary(Of String, String)

        Public Event StoreAdd(ByVal Store As IRDOStore)
        Public Event StoreChange(ByVal Store As IRDOStore)
        Public Event StoreRemove(ByVal InstanceKey As String)

        Friend Sub New(ByVal Session As RDOSession)
            _Session = Session
            _Known = Snapshot()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                CheckChanges()
                Return _Session.Mailbox.Stores.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Integer) As RDOStore
            Get
                CheckChanges()
                Return New RDOStore(_Session, _Session.Mailbox.Stores(Index - 1))
            End Get
        End Property

        Public ReadOnly Property DefaultStore As RDOStore
            Get
                CheckChanges()
                Dim s As Store = _Session.Mailbox.DefaultStore
                If s Is Nothing Then Throw New COMException("The profile has no default store.", &H8004010F)
                Return New RDOStore(_Session, s)
            End Get
        End Property

        Private Function Snapshot() As Dictionary(Of String, String)
            Dim d As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each s As Store In _Session.Mailbox.Stores
                d(s.StoreID) = s.DisplayName & "|" & s.Kind
            Next
            Return d
        End Function

        Private Sub CheckChanges()
            Dim before As Dictionary(Of String, String) = _Known
            Dim now As Dictionary(Of String, String) = Snapshot()
            _Known = now
            For Each s As Store In _Session.Mailbox.Stores
                Dim seen As String = Nothing
                If Not before.TryGetValue(s.StoreID, seen) Then
                    RaiseEvent StoreAdd(New RDOStore(_Session, s))
                ElseIf seen <> now(s.StoreID) Then
                    RaiseEvent StoreChange(New RDOStore(_Session, s))
                End If
            Next
            For Each id As String In before.Keys
                If Not now.ContainsKey(id) Then RaiseEvent StoreRemove(id)
            Next
        End Sub

    End Class

End Namespace

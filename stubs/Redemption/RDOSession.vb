' Stand-in for the Redemption library, working on the Outlook stand-in's in-memory mailbox.
' The session (late-bound "dimdo.dimdosession"): logs on by taking Outlook's MAPIOBJECT, which is
' the stand-in's Mailbox.

Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop.Outlook

Namespace Redemption

    <ProgId("dimdo.dimdosession")>
    Public Class RDOSession

        Private Const MAPI_E_NOT_FOUND As Integer = &H8004010F
        Private Const MAPI_E_LOGON_FAILED As Integer = &H80040111
        Private Const PR_REPLICA_VERSION As Integer = &H664B0014

        ''' <summary>The mailbox Outlook handed over last; a session of its own logs on to it.</summary>
        Private Shared _LastMailbox As Mailbox

        Private _Mailbox As Mailbox
        Private _Stores As RDOStores

        Public ReadOnly Property LoggedOn As Boolean
            Get
                Return _Mailbox IsNot Nothing
            End Get
        End Property

        ''' <summary>Outlook's NameSpace.MAPIOBJECT: setting it logs this session on to Outlook's mailbox.</summary>
        Public Property MAPIOBJECT As Object
            Get
                Return _Mailbox
            End Get
            Set(ByVal value As Object)
                Dim mb As Mailbox = TryCast(value, Mailbox)
                If mb Is Nothing AndAlso value IsNot Nothing Then
                    Throw New COMException("MAPIOBJECT is not a MAPI session.", &H80070057)
                End If
                _Mailbox = mb
                _Stores = Nothing
                If mb IsNot Nothing Then _LastMailbox = mb
            End Set
        End Property

        ''' <summary>Logs on to the profile's mailbox, which here is the mailbox Outlook has open.</summary>
        Public Sub Logon(Optional ByVal ProfileName As Object = Nothing, Optional ByVal Password As Object = Nothing,
                         Optional ByVal ShowDialog As Object = Nothing, Optional ByVal NewSession As Object = Nothing)
            If _LastMailbox Is Nothing Then Throw New COMException("No MAPI profile is available.", MAPI_E_LOGON_FAILED)
            _Mailbox = _LastMailbox
            _Stores = Nothing
        End Sub

        Public Sub Logoff()
            _Mailbox = Nothing
            _Stores = Nothing
        End Sub

        Friend ReadOnly Property Mailbox As Mailbox
            Get
                If _Mailbox Is Nothing Then Throw New COMException("The session is not logged on.", MAPI_E_LOGON_FAILED)
                Return _Mailbox
            End Get
        End Property

        Public ReadOnly Property Stores As RDOStores
            Get
                If _Stores Is Nothing Then _Stores = New RDOStores(Me)
                Return _Stores
            End Get
        End Property

        Public ReadOnly Property Version As String
            Get
                Return GetType(RDOSession).Assembly.GetName().Version.ToString()
            End Get
        End Property

        ''' <summary>The profile is the mailbox file Outlook loaded.</summary>
        Public ReadOnly Property ProfileName As String
            Get
                Return IO.Path.GetFileNameWithoutExtension(Mailbox.Path)
            End Get
        End Property

        ''' <summary>Server version from the Exchange store's PR_REPLICA_VERSION ("major.minor.build.revision"), "" without Exchange.</summary>
        Public ReadOnly Property ExchangeMailboxServerVersion As String
            Get
                For Each s As Store In Mailbox.Stores
                    If s.Kind = "PrimaryExchangeMailbox" Then
                        Dim v As Object = Nothing
                        If s.Props IsNot Nothing AndAlso s.Props.TryGetValue(PR_REPLICA_VERSION, v) Then
                            Dim n As Long = CLng(v)
                            Return String.Format("{0}.{1}.{2}.{3}", (n >> 48) And &HFFFF, (n >> 32) And &HFFFF, (n >> 16) And &HFFFF, n And &HFFFF)
                        End If
                    End If
                Next
                Return ""
            End Get
        End Property

        ''' <summary>The profile's user.</summary>
        Public ReadOnly Property CurrentUser As RDOAddressEntry
            Get
                Return New RDOAddressEntry(Mailbox.CurrentUserName, Mailbox.CurrentUserAddress)
            End Get
        End Property

        Public Function GetDefaultFolder(ByVal FolderType As rdoDefaultFolders) As RDOFolder
            Return Stores.DefaultStore.GetDefaultFolder(FolderType)
        End Function

        Public Function GetStoreFromID(ByVal StoreID As String) As RDOStore
            For Each s As Store In Mailbox.Stores
                If PropertyMap.SameEntryID(s.StoreID, StoreID) Then Return New RDOStore(Me, s)
            Next
            Throw New COMException("Store not found: " & StoreID, MAPI_E_NOT_FOUND)
        End Function

        Public Function GetFolderFromID(ByVal EntryID As String, Optional ByVal StoreID As Object = Nothing) As RDOFolder
            Dim f As Folder = FindFolder(EntryID)
            If f Is Nothing Then Throw New COMException("Folder not found: " & EntryID, MAPI_E_NOT_FOUND)
            Return New RDOFolder2(Me, f)
        End Function

        Public Function GetMessageFromID(ByVal EntryID As String, Optional ByVal StoreID As Object = Nothing) As RDOMail
            Dim i As OutlookItemBase = FindItem(EntryID)
            If i Is Nothing Then Throw New COMException("Message not found: " & EntryID, MAPI_E_NOT_FOUND)
            Return New RDOMail(Me, i)
        End Function

        Public Function CompareEntryIDs(ByVal EntryID1 As String, ByVal EntryID2 As String) As Boolean
            Return PropertyMap.SameEntryID(EntryID1, EntryID2)
        End Function

        ''' <summary>
        ''' Shows the folder dialog; only folders holding DefaultItemType items can be chosen.
        ''' Folder is preselected. Returns Nothing when the user cancels.
        ''' </summary>
        Public Function PickFolder(Optional ByVal Folder As Object = Nothing, Optional ByVal Caption As String = Nothing,
                                   Optional ByVal ParentWindow As Object = Nothing, Optional ByVal Flags As rdoPickFolderFlags = rdoPickFolderFlags.pfNone,
                                   Optional ByVal DefaultItemType As Object = Nothing) As RDOFolder
            Dim startID As String = Nothing
            If TypeOf Folder Is RDOFolder Then
                startID = CType(Folder, RDOFolder).EntryID
            ElseIf Folder IsNot Nothing Then
                startID = CStr(Folder.EntryID)
            End If
            Dim itemType As Integer = -1
            If DefaultItemType IsNot Nothing Then itemType = CInt(DefaultItemType)
            Using dlg As New PickFolderDialog(Mailbox, Caption, startID, itemType)
                Dim owner As IWin32Window = TryCast(ParentWindow, IWin32Window)
                If dlg.ShowDialog(owner) <> DialogResult.OK OrElse dlg.SelectedFolder Is Nothing Then Return Nothing
                Return New RDOFolder2(Me, dlg.SelectedFolder)
            End Using
        End Function

        ''' <summary>A folder by entry ID, compared as in CompareEntryIDs.</summary>
        Friend Function FindFolder(ByVal EntryID As String) As Folder
            Dim f As Folder = Mailbox.FindFolder(EntryID)
            If f IsNot Nothing OrElse String.IsNullOrEmpty(EntryID) Then Return f
            ' An ID in the mailbox file that is not hex comes back from a table as the hex of its text.
            Return Mailbox.Stores.SelectMany(Function(s) s.AllFolders()).FirstOrDefault(Function(x) PropertyMap.SameEntryID(x.EntryID, EntryID))
        End Function

        ''' <summary>An item or hidden item by entry ID, compared as in CompareEntryIDs.</summary>
        Friend Function FindItem(ByVal EntryID As String) As OutlookItemBase
            Dim i As OutlookItemBase = Mailbox.FindItem(EntryID)
            If i IsNot Nothing OrElse String.IsNullOrEmpty(EntryID) Then Return i
            Return Mailbox.Stores.SelectMany(Function(s) s.AllFolders()).SelectMany(Function(f) f.ItemList.Concat(f.HiddenItems)).
                FirstOrDefault(Function(x) PropertyMap.SameEntryID(x.EntryID, EntryID))
        End Function

    End Class

End Namespace

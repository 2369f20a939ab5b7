' Helpers for code that works with Outlook data through both the Redemption RDO objects and the
' Outlook object model. Items and folders are moved between the two models by reading their
' EntryID and StoreID and looking them up again through the shared RDO Session or the Outlook
' MsSession. Both sessions must be set before any lookup runs. Other helpers read MAPI property
' values and table rows, treating the PropDoesNotExist marker as a missing value. They also gather
' the current user's addresses, parsing proxy strings into ProxyAddress objects. The Support class
' assembles a diagnostic text body and passes it to CreateEmail.
Imports System.Runtime.InteropServices
Imports Redemption
Imports System.IO
Imports Microsoft.Win32

Partial Friend Class PrideTor

#Region "Private Methods"

    Partial Friend Class Dimdo
        Friend Const PropDoesNotExist As Integer = -2147221233 'PR_NULL - hr=MAPI_E_NOT_FOUND, may indicate that a property is invalid but does not really exists (ie. PR_PRIMARY_SEND_ACCT)

#Region "Friend Variables and Constants"

#End Region

#Region "Friend Methods"


        ''' <summary>
        ''' Accepts either an RDOFolder or an Outlook folder object; the latter is converted through
        ''' GetRdoFolder. Reads the flags property by tag and returns True when its lowest bit is
        ''' clear. It returns False when that bit is set, when the property is absent, when Folder
        ''' is Nothing, or when any step throws; exceptions are logged.
        ''' </summary>
        Friend Shared Function FolderIsReadOnly(ByVal Folder As Object) As Boolean

            Try
                Dim flags As Integer
                Dim rdOlFolder As RDOFolder = Nothing

                Dim PR_FOLDER_FLAGS As Integer = &HFF40003

                If Not Folder Is Nothing Then
                    If TypeOf Folder Is Redemption.RDOFolder Then
                        rdOlFolder = CType(Folder, RDOFolder)
                    Else
                        rdOlFolder = GetRdoFolder(Folder)
                    End If


                    If Not rdOlFolder(PR_FOLDER_FLAGS) Is Nothing Then
                        flags = rdOlFolder(PR_FOLDER_FLAGS)
                        If Not (flags Or 1) = flags Then Return True
                    End If
                End If

            Catch ex As System.Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Function

        ''' <summary>
        ''' Shorthand for FolderIsDefaultFolder with the Outbox folder type. With the default
        ''' DefaultStoreOnly, only the default store's Outbox counts.
        ''' </summary>
        Friend Shared Function FolderIsOutbox(ByVal Folder As RDOFolder,
                Optional ByVal DefaultStoreOnly As Boolean = True) As Boolean
            Return FolderIsDefaultFolder(Folder, rdoDefaultFolders.olFolderOutbox, DefaultStoreOnly)
        End Function
        ''' <summary>
        ''' Compares Folder with the store's default folder of the given type by lowercased EntryID.
        ''' When DefaultStoreOnly is True the default store is used, so a matching folder in a
        ''' secondary store returns False. When it is False, the folder's own store is used. Errors,
        ''' such as a store with no folder of that type, are logged and return False.
        ''' </summary>
        Friend Shared Function FolderIsDefaultFolder(ByVal Folder As RDOFolder,
                ByVal FolderType As rdoDefaultFolders,
                Optional ByVal DefaultStoreOnly As Boolean = True) As Boolean
            Try
                If Not Folder Is Nothing Then
                    Dim rdStore As RDOStore = Nothing
                    If DefaultStoreOnly Then
                        rdStore = Session.Stores.DefaultStore
                    Else
                        rdStore = Folder.Store
                    End If
                    Dim DefFld As RDOFolder = rdStore.GetDefaultFolder(FolderType)
                    Return Folder.EntryID.ToLower = DefFld.EntryID.ToLower
                End If

            Catch ex As System.Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Uses the same lowest-bit test as FolderIsReadOnly. It reads the bit through the Fields
        ''' collection of the object returned by CreateSafeObject, with late binding. It returns
        ''' False when Item is Nothing, when the value is missing, or after a logged exception.
        ''' </summary>
        Friend Shared Function ItemIsReadOnly(ByVal Item As Object) As Boolean
            Try
                Dim flags As Integer
                Dim rdOlItem As Object = Nothing
                Dim PR_MESSAGE_FLAGS As Integer = &HFF40003
                If Not Item Is Nothing Then
                    rdOlItem = CreateSafeObject(Item)
                    If Not rdOlItem.Fields(PR_MESSAGE_FLAGS) Is Nothing Then
                        flags = rdOlItem.Fields(PR_MESSAGE_FLAGS)
                        If Not (flags Or 1) = flags Then
                            Return True
                        End If
                    End If
                End If
            Catch ex As System.Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Function

        ''' <summary>
        ''' Gets everything GetCurrentUserAddresses returns. When the user entry gave no SMTP
        ''' address, it falls back to the first proxy entry flagged as default SMTP. If no entry is
        ''' flagged, DefaultSmtpAddress stays empty.
        ''' </summary>
        Friend Shared Sub GetCurrentUserDefaultSmtpAdr(ByRef Name As String, ByRef Address As String, ByRef DefaultSmtpAddress As String, ByRef HasProxyAddresses As Boolean, ByRef ProxyAddresses As Collection)
            Dim Prox As ProxyAddress
            GetCurrentUserAddresses(Name, Address, DefaultSmtpAddress, HasProxyAddresses, ProxyAddresses)
            If DefaultSmtpAddress.Length = 0 AndAlso HasProxyAddresses Then
                For Each Prox In ProxyAddresses
                    If Prox.IsDefaultSmtpAddress Then
                        DefaultSmtpAddress = Prox.Address
                        Exit For
                    End If
                Next Prox
            End If
        End Sub
        ''' <summary>
        ''' Name, Address and SmtpAddress are reset to empty first. HasProxyAddresses and
        ''' ProxyAddresses are only written when the multi-valued property comes back as an array,
        ''' so otherwise they keep the caller's values. Each property read has its own Try, so one
        ''' failing property does not stop the others.
        ''' </summary>
        Friend Shared Sub GetCurrentUserAddresses(ByRef Name As String, ByRef Address As String, ByRef SmtpAddress As String, ByRef HasProxyAddresses As Boolean, ByRef ProxyAddresses As Collection)
            Dim RdUser As RDOAddressEntry = Nothing
            Dim ProxyAddr As ProxyAddress = Nothing
            Dim ADL As Object = Nothing
            Name = ""
            Address = ""
            SmtpAddress = ""
            If Not Session Is Nothing Then
                RdUser = Session.CurrentUser
            End If
            If Not RdUser Is Nothing Then
                Try
                    If Not RdUser.Name Is Nothing Then
                        Name = RdUser.Name
                    End If
                Catch ex As System.Exception : PrideTor.Log.WriteMsg(ex)
                End Try
                Try
                    If Not RdUser.Address Is Nothing Then
                        Address = RdUser.Address
                    End If
                Catch ex As System.Exception : PrideTor.Log.WriteMsg(ex)
                End Try
                Try
                    If Not RdUser.SMTPAddress Is Nothing Then
                        SmtpAddress = RdUser.SMTPAddress
                    End If
                Catch ex As System.Exception : PrideTor.Log.WriteMsg(ex)
                End Try

                ' Each array element is parsed into a ProxyAddress. Entries with an empty address
                ' are dropped. The collection is keyed by address, so a second entry with the same
                ' address is skipped; for example, two elements giving the same address after the
                ' colon yield one entry.
                Try
                    ADL = RdUser("http://schemas.microsoft.com/mapi/proptag/0x800F101E")
                    If IsArray(ADL) Then
                        ProxyAddresses = New Collection
                        HasProxyAddresses = True
                        For i As Integer = 0 To UBound(ADL, 1)
                            ProxyAddr = New ProxyAddress(ADL(i))
                            If ProxyAddr.Address.Length > 0 Then
                                If Not ProxyAddresses.Contains(ProxyAddr.Address) Then
                                    ProxyAddresses.Add(ProxyAddr, ProxyAddr.Address, Nothing, Nothing)
                                End If
                            End If
                        Next i
                    End If
                Catch ex As System.Exception : PrideTor.Log.WriteMsg(ex)
                End Try
            End If
        End Sub

#Region "COM to RDO and back"
        ''' <summary>
        ''' Converts an item to its Outlook object-model counterpart by EntryID. The StoreID is read
        ''' from the item's parent folder when there is one, which lets the lookup target a specific
        ''' store. Without a StoreID it looks up by EntryID alone. It returns Nothing when MsSession
        ''' or Item is Nothing, or when the EntryID is empty.
        ''' </summary>
        Friend Shared Function GetOutlookItem(ByVal Item As Object) As Object
            Dim EntryID As String = ""
            Dim StoreID As String = ""
            Dim ParentFolder As Object = Nothing

            If Not MsSession Is Nothing AndAlso Not Item Is Nothing Then
                EntryID = Item.EntryID
                ParentFolder = Item.Parent
                If Not ParentFolder Is Nothing Then
                    StoreID = ParentFolder.StoreID
                End If

                If EntryID.Length > 0 Then
                    If StoreID.Length > 0 Then
                        Return MsSession.GetItemFromID(EntryID, StoreID)
                    Else
                        Return MsSession.GetItemFromID(EntryID)
                    End If
                End If
            End If
            Return Nothing
        End Function
        ''' <summary>
        ''' RDO-to-Outlook counterpart for folders. Unlike GetOutlookItem, the StoreID comes
        ''' straight from the RDOFolder.
        ''' </summary>
        Friend Shared Function GetOutlookFolder(ByVal Item As RDOFolder) As Object
            Dim EntryID As String = ""
            Dim StoreID As String = ""

            If Not MsSession Is Nothing AndAlso Not Item Is Nothing Then
                EntryID = Item.EntryID
                StoreID = Item.StoreID
                If EntryID.Length > 0 Then
                    If StoreID.Length > 0 Then
                        Return MsSession.GetFolderFromID(EntryID, StoreID)
                    Else
                        Return MsSession.GetFolderFromID(EntryID)
                    End If
                End If
            End If

            Return Nothing
        End Function
        ''' <summary>
        ''' The Outlook folder members are read through late binding, so any object exposing EntryId
        ''' and StoreID works here. Both IDs are always passed to the RDO session.
        ''' </summary>
        Friend Shared Function GetRdoFolder(ByVal OLFolder As Object) As RDOFolder
            Dim EntryID As String = ""
            Dim StoreID As String = ""
            If Not OLFolder Is Nothing Then
                With OLFolder
                    EntryID = .EntryId
                    StoreID = .StoreID
                End With
                Return Session.GetFolderFromID(EntryID, StoreID)
            Else
                Return Nothing
            End If
        End Function
        ''' <summary>
        ''' When a StoreId is supplied, the store is opened first and the folder is resolved inside
        ''' it. Otherwise the session resolves the EntryId on its own. An empty EntryId returns
        ''' Nothing.
        ''' </summary>
        Friend Shared Function GetRdoFolder(ByVal EntryId As String, Optional ByVal StoreId As String = "") As RDOFolder
            If Not String.IsNullOrEmpty(EntryId) Then
                If Not String.IsNullOrEmpty(StoreId) Then
                    Dim Store As RDOStore = Session.GetStoreFromID(StoreID:=StoreId)
                    Return Store.GetFolderFromID(EntryId)
                Else
                    Return Session.GetFolderFromID(EntryId:=EntryId)
                End If
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Mirrors GetOutlookItem but resolves through the RDO Session, yielding an RDOMail. The
        ''' StoreID again comes from the item's Parent when available.
        ''' </summary>
        Friend Shared Function GetRdoMessage(ByVal Item As Object) As RDOMail
            Dim EntryID As String = ""
            Dim ParentFolder As Object
            Dim StoreID As String = ""
            If Not Item Is Nothing Then
                EntryID = Item.EntryId
                ParentFolder = Item.Parent
                If Not ParentFolder Is Nothing Then
                    StoreID = ParentFolder.StoreID
                End If

                If EntryID.Length > 0 Then
                    If StoreID.Length > 0 Then
                        Return Session.GetMessageFromID(EntryID, StoreID)
                    Else
                        Return Session.GetMessageFromID(EntryID)
                    End If
                End If
            End If
            Return Nothing
        End Function
        ''' <summary>
        ''' Same store-first resolution as the string overload of GetRdoFolder, but for messages.
        ''' </summary>
        Friend Shared Function GetRdoMessage(ByVal EntryId As String, Optional ByVal StoreID As String = "") As RDOMail
            If Not String.IsNullOrEmpty(EntryId) Then
                If Not String.IsNullOrEmpty(StoreID) Then
                    Dim Store As RDOStore = Session.GetStoreFromID(StoreID)
                    Return Store.GetMessageFromID(EntryId)
                Else
                    Return Session.GetMessageFromID(EntryId)
                End If
            End If
            Return Nothing
        End Function

#End Region

        ''' <summary>
        ''' Returns an empty string for a missing row, a too-short row, the PropDoesNotExist marker
        ''' or Nothing. Any other value is returned as is and converted to String on return.
        ''' </summary>
        Friend Shared Function GetRowValueString(ByVal Row As Object, ByVal Index As Integer) As String
            If Row Is Nothing Then Return String.Empty
            If Row.Length < Index Then Return String.Empty
            If TypeOf (Row(Index)) Is Integer AndAlso Row(Index) = PropDoesNotExist Then Return String.Empty
            If Row(Index) Is Nothing Then Return String.Empty
            Return Row(Index)
        End Function

        ''' <summary>
        ''' A missing-property marker or Nothing in the column becomes a zero-length Object array.
        ''' Callers can then loop over the result without a null check.
        ''' </summary>
        Friend Shared Function GetRowValueArray(ByVal Row As Object, ByVal Index As Integer) As Object
            If Row Is Nothing Then Return String.Empty
            If Row.Length < Index Then Return String.Empty
            If TypeOf Row(Index) Is Integer AndAlso Row(Index) = PropDoesNotExist Then
                Return Array.CreateInstance(GetType(Object), 0)
            ElseIf Row(Index) Is Nothing Then
                Return Array.CreateInstance(GetType(Object), 0)
            End If
            Return Row(Index)
        End Function

        ''' <summary>
        ''' Prefers the EntryID value taken from the table. Only when that is missing or a marker is
        ''' EID tried, because AndAlso stops after the first valid value. If both are invalid the
        ''' result is an empty string. Otherwise the binary value is turned into text by
        ''' Utils.HrArrayToString.
        ''' </summary>
        Friend Shared Function GetValidEntryId(ByVal EIDFromTable As Object, ByVal EID As Object) As String
            Dim BinaryEntryID As Object = Nothing
            If Not TableValueIsValid(EIDFromTable, BinaryEntryID) AndAlso _
                Not TableValueIsValid(EID, BinaryEntryID) Then
                Return String.Empty
            End If
            Return Utils.HrArrayToString(BinaryEntryID)
        End Function

        ''' <summary>
        ''' Probes the address entry by reading its Type. Any exception from that read is treated as
        ''' an unusable entry and gives False rather than being logged.
        ''' </summary>
        Friend Shared Function ValidateAddressEntry(ByVal Ae As Object) As Boolean
            Dim TypeString As String
            Try
                If Not Ae Is Nothing Then
                    TypeString = Ae.Type
                    Return True
                Else
                    Return False
                End If
            Catch ex As System.Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Converts the item to an RDOMail first, then checks the message's store with the RDOStore
        ''' overload. Returns False if the item cannot be resolved.
        ''' </summary>
        Friend Shared Function IsImapStore(ByVal Item As Object) As Boolean
            Dim rdMsg As RDOMail = PrideTor.Dimdo.GetRdoMessage(Item)
            If rdMsg Is Nothing Then Return False
            Dim rdStore As RDOStore = rdMsg.Store
            Return IsImapStore(rdStore)
        End Function
        Friend Shared Function IsImapStore(ByVal Store As RDOStore) As Boolean
            Try
                If Not Store Is Nothing Then
                    Return (Store.StoreKind = TxStoreKind.skIMAP4)
                Else
                    Return False
                End If
            Catch ex As System.Exception
                PrideTor.Log.WriteMsg(ex)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Reads every row of the table into one Object array, each element being a row array.
        ''' Tables of up to 30 rows are read in a single GetRows call. Larger ones are read in
        ''' batches of 30, with the last batch shrunk to the remainder. For example, 75 rows are
        ''' read as 30, 30 and then 15, copied at offsets 0, 30 and 60. A Nothing or empty table
        ''' leaves tbl unset, so Nothing is returned.
        ''' </summary>
        Friend Shared Function GetTableRows(ByVal Table As MAPITable) As Object()
            Dim tbl As Object()
            Dim tblTmp As Object()
            Dim RowsToGet As Integer = 30
            Dim array_index As Integer

            If Not Table Is Nothing AndAlso Table.RowCount > 0 Then
                Dim RemainingRows As Integer = Table.RowCount
                If RemainingRows <= RowsToGet Then
                    tbl = Table.GetRows(RemainingRows)
                Else
                    tbl = Array.CreateInstance(GetType(Object), RemainingRows)
                    Do
                        tblTmp = CType(Table.GetRows(RowsToGet), Object())
                        Array.Copy(tblTmp, 0, tbl, array_index, tblTmp.Length)
                        array_index = array_index + tblTmp.Length
                        RemainingRows = RemainingRows - RowsToGet
                        If RemainingRows < RowsToGet Then RowsToGet = RemainingRows
                    Loop While RemainingRows > 0
                End If
            End If

            'Replace PropDoesNotExist with Nothing
            Try
                ' After loading, every PropDoesNotExist marker in any cell is replaced with
                ' Nothing. Callers of this method can then test cells with a plain null check. A
                ' failure during this pass is logged, and the rows are still returned.
                Dim o As Object
                Dim PropIsMissing As Integer = PropDoesNotExist
                If Not tbl Is Nothing Then
                    For RowIndex As Integer = 0 To tbl.Length - 1
                        Dim r() As Object = CType(tbl(RowIndex), Object())
                        If Not r Is Nothing Then
                            For ColumnIndex As Integer = 0 To r.Length - 1
                                o = r(ColumnIndex)
                                If (Not o Is Nothing AndAlso TypeOf o Is Integer AndAlso o = PropIsMissing) Then
                                    r(ColumnIndex) = Nothing
                                End If
                            Next
                        End If
                    Next
                End If

            Catch ex As System.Exception : PrideTor.Log.WriteMsg(ex)
            End Try

            Return tbl
        End Function

        ''' <summary>
        ''' Out-parameter pattern: Value receives Data only when it is neither Nothing nor the
        ''' missing-property marker. Otherwise Value is set to Nothing, which overwrites whatever
        ''' the caller had passed in.
        ''' </summary>
        Friend Shared Function TableValueIsValid(ByVal Data As Object, ByRef Value As Object) As Boolean
            If (TypeOf Data Is Integer AndAlso Data = PropDoesNotExist) _
                OrElse Data Is Nothing Then
                Value = Nothing
                Return False
            End If
            Value = Data
            Return True
        End Function
#End Region

#Region "ProxyAddress Class"
        ''' <summary>
        ''' Holds one proxy address string split at its first colon into a type and an address.
        ''' </summary>
        Friend Class ProxyAddress
            Private _Type As String = ""
            Private _Address As String = ""
            Private _IsDefaultSmtpAddress As Boolean
            Friend ReadOnly Property AdrType() As String
                Get
                    Return _Type
                End Get
            End Property
            Friend ReadOnly Property Address() As String
                Get
                    Return _Address
                End Get
            End Property
            Friend ReadOnly Property IsDefaultSmtpAddress() As Boolean
                Get
                    Return _IsDefaultSmtpAddress
                End Get
            End Property

            ''' <summary>
            ''' For "x:a:b" the type is "x" and the address is "a:b", since only the first colon
            ''' splits. A string without a colon, or an empty one, leaves both fields empty. The
            ''' default-SMTP flag is set only when the type, lowercased, is smtp wrapped in double
            ''' quotes, and the quotes are then removed from the stored type.
            ''' </summary>
            Friend Sub New(ByVal value As String)
                If value.Length > 0 Then
                    Dim Pos As Integer = value.IndexOf(":")
                    If Pos > -1 Then
                        _Type = value.Substring(0, Pos)
                        If _Type.ToLower = """smtp""" Then
                            _IsDefaultSmtpAddress = True
                            _Type = _Type.Replace("""", "")
                        End If
                        _Address = value.Substring(Pos + 1)
                    End If
                End If
            End Sub
        End Class

#End Region
    End Class

#End Region

#Region "Support class"

    Partial Friend Class Support

#Region "SupportMethods and Constants"
        Private Const ERROR_SUCCESS As Integer = 0
        Private Const BINDF_GETNEWESTVERSION As Integer = &H10
        Private Const INTERNET_FLAG_RELOAD As Integer = &H80000000
        Private Const PR_REPLICA_VERSION As Integer = &H664B0014
        Private Const PR_STORE_OFFLINE As Integer = &H6632000B

        ''' <summary>
        ''' Holds values for the Support instance; they are not set in CreateSupportRequest.
        ''' </summary>
        Private _ExchangePresent As Boolean
        Private _olConnectMode As OL2003ConnectionMode

        ''' <summary>
        ''' These three references are filled at the start of CreateSupportRequest and cleared in
        ''' its Finally block. They therefore hold the Outlook and RDO objects only while a request
        ''' is being built.
        ''' </summary>
        Private _rdSession As RDOSession = Nothing
        Private _MsOutlookApp As Microsoft.Office.Interop.Outlook.Application = Nothing
        Private _MsOutlookNs As Microsoft.Office.Interop.Outlook.NameSpace = Nothing

        ''' <summary>
        ''' Builds a plain-text support body from a tag line, the caller's error description, system
        ''' and Outlook details, and optional AppDetails. It hands the body to CreateEmail with
        ''' subject text from GetResource(2). There is no Catch, so any failure while gathering
        ''' details reaches the caller, but the Finally block still releases the object references.
        ''' </summary>
        Friend Function CreateSupportRequest(Optional ByVal LicenseInfo As String = "",
                                            Optional ByVal CustomerInfo As String = "",
                                            Optional ByVal ErrorDescription As String = "",
                                            Optional ByVal AppDetails As String = "") _
                                            As SupportMail
            Dim SupportMsgTag As String = ""
            Dim SupportMsgTemp As String = ""
            Dim SupportMsgBody As String = ""
            Dim MessageBody As String = ""

            Try
                _MsOutlookApp = PrideTor.Outlook.MsOutlook 'Error if secure connection is rejected, pass this exception on; dont check/enable secure connection here
                _MsOutlookNs = PrideTor.Outlook.MsSession
                _rdSession = PrideTor.Dimdo.Session

                'placeholder for error description
                SupportMsgTag = "-----------------------------" & GetResource(1) & "-----------------------------"
                ' Three blank lines surround the error description, separating it from the tag
                ' line above and the divider below.
                SupportMsgBody = SupportMsgTag & vbCrLf & vbCrLf & vbCrLf
                SupportMsgBody += ErrorDescription & vbCrLf & vbCrLf & vbCrLf
                SupportMsgBody += "------------------------------------------------------------------------------" & vbCrLf

                SupportMsgBody += "System Info:" & vbCrLf
                SupportMsgBody += "Windows User Name: " & PrideTor.App.GetUserName() & vbCrLf
                ' Dereferences CurrentUser directly, so a session without a current user throws
                ' here and aborts the whole request.
                SupportMsgBody += "Outlook User Name: " & _rdSession.CurrentUser.Name & vbCrLf
                SupportMsgBody += CustomerInfo & vbCrLf
                SupportMsgBody += ThisApp.DisplayName & " Version: " & PrideTor.App.GetVersion(True, True) & " (" & LicenseInfo & ")" & vbCrLf
                SupportMsgBody += "Outlook Version: " & OutlookVersion() & vbCrLf
                SupportMsgBody += "STSMAPI Version: " & _rdSession.Version & vbCrLf
                SupportMsgBody += "Windows Version: " & WindowsVersion() & vbCrLf & vbCrLf
                SupportMsgBody += "Loaded stores: " & vbCrLf & LoadedStores() & vbCrLf
                SupportMsgBody += "Outlook Profile: " & _rdSession.ProfileName & vbCrLf
                SupportMsgBody += "Outlook Mode: " & OutlookModeAsString() & vbCrLf
                SupportMsgBody += "Exchange Version: " & GetExchangeVersion() & vbCrLf
                SupportMsgBody += "UI Language ID: " & UILangID() & vbCrLf & vbCrLf
                SupportMsgBody += "Addin Installation Folder: " & My.Application.Info.DirectoryPath & vbCrLf & vbCrLf
                SupportMsgBody += "Outlook Installation Folder: " & GetOutlookInstallationFolder() & vbCrLf & vbCrLf
                SupportMsgBody += "Error Log File Location: " & PrideTor.Log.Fullname & vbCrLf & vbCrLf
                SupportMsgBody += "Connected COM Addins: " & ConnectedAddins() & vbCrLf & vbCrLf
                ' Runs before AppDetails is appended, so the caller-supplied AppDetails text is
                ' not passed through this replacement.
                SupportMsgBody = Replace(SupportMsgBody, Chr(0), "", True)
                ' The divider and AppDetails block appear only when AppDetails is non-empty.
                If Not String.IsNullOrEmpty(AppDetails) Then
                    SupportMsgBody += "------------------------------------------------------------------------------" & vbCrLf
                    SupportMsgBody += AppDetails
                End If

                Return CreateEmail(GetResource(2), SupportMsgBody, True)

            Finally
                ' Cleared whether or not the email was created, so no Outlook or RDO reference
                ' outlives the call through these fields.
                _rdSession = Nothing
                _MsOutlookApp = Nothing
                _MsOutlookNs = Nothing
            End Try
        End Function

#End Region
    End Class


#End Region

End Class

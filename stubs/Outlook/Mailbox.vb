' Part of the Outlook stand-in (host program) for running the add-in without Outlook.
' The in-memory mailbox: stores, folders and items, read from and written back to an XML file.
' The Redemption stand-in works on the same objects (NameSpace.MAPIOBJECT hands this Mailbox over).

Imports System.Globalization
Imports System.Xml.Linq

Namespace Microsoft.Office.Interop.Outlook

#Region "Mailbox"

    ''' <summary>
    ''' The whole mailbox of one profile. Load reads the file given to the host, Save writes it back.
    ''' </summary>
    Public Class Mailbox

        Public Property Path As String = ""
        Public ReadOnly Property Stores As New List(Of Store)
        ''' <summary>Outlook version, e.g. "16.0.0.0"; below 14 means the command-bar Outlook.</summary>
        Public Property Version As String = "16.0.0.0"
        Public Property Offline As Boolean
        ''' <summary>Outlook UI language (LanguageSettings.LanguageID(msoLanguageIDUI)).</summary>
        Public Property LanguageID As Integer = 1033
        Public Property CurrentUserName As String = ""
        Public Property CurrentUserAddress As String = ""

        Private _Session As [NameSpace]

        ''' <summary>
        ''' A view was applied (switched = True) or stored; explorers showing the folder refresh.
        ''' </summary>
        Friend Event ViewChanged(folder As Folder, switched As Boolean)

        Friend Sub RaiseViewChanged(folder As Folder, switched As Boolean)
            RaiseEvent ViewChanged(folder, switched)
        End Sub
        Private ReadOnly _Ids As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        ''' <summary>Comments before the root element, written back by Save.</summary>
        Private ReadOnly _Comments As New List(Of String)
        Private Shared ReadOnly _Rnd As New Random()

        Public ReadOnly Property DefaultStore As Store
            Get
                For Each s As Store In Stores
                    If s.IsDefault Then Return s
                Next
                If Stores.Count > 0 Then Return Stores(0)
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' The MAPI namespace over this mailbox (one per mailbox).
        ''' </summary>
        Public ReadOnly Property Session As [NameSpace]
            Get
                If _Session Is Nothing Then _Session = New [NameSpace](Me)
                Return _Session
            End Get
        End Property

        ''' <summary>
        ''' A new unique entry ID (hex).
        ''' </summary>
        Public Function NewEntryID() As String
            SyncLock _Ids
                Dim id As String
                Do
                    id = "00000000" & Guid.NewGuid().ToString("N").ToUpperInvariant()
                Loop While _Ids.Contains(id)
                _Ids.Add(id)
                Return id
            End SyncLock
        End Function

        Friend Sub RegisterID(id As String)
            If String.IsNullOrEmpty(id) Then Return
            SyncLock _Ids
                _Ids.Add(id)
            End SyncLock
        End Sub

        ''' <summary>
        ''' Item (normal or hidden) of any store by entry ID, Nothing if absent.
        ''' </summary>
        Public Function FindItem(entryID As String) As OutlookItemBase
            If String.IsNullOrEmpty(entryID) Then Return Nothing
            For Each s As Store In Stores
                Dim it As OutlookItemBase = s.FindItem(entryID)
                If it IsNot Nothing Then Return it
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Folder of any store by entry ID, Nothing if absent.
        ''' </summary>
        Public Function FindFolder(entryID As String) As Folder
            If String.IsNullOrEmpty(entryID) Then Return Nothing
            For Each s As Store In Stores
                For Each f As Folder In s.AllFolders()
                    If String.Equals(f.EntryID, entryID, StringComparison.OrdinalIgnoreCase) Then Return f
                Next
            Next
            Return Nothing
        End Function

        Public Function FindStore(storeID As String) As Store
            If String.IsNullOrEmpty(storeID) Then Return Nothing
            For Each s As Store In Stores
                If String.Equals(s.StoreID, storeID, StringComparison.OrdinalIgnoreCase) Then Return s
            Next
            Return Nothing
        End Function

#Region "Load"

        Public Shared Function Load(path As String) As Mailbox
            Dim doc As XDocument = XDocument.Load(path)
            Dim mb As New Mailbox()
            mb.Path = IO.Path.GetFullPath(path)
            mb._Comments.AddRange(doc.Nodes().OfType(Of XComment)().Select(Function(c) c.Value))
            Dim root As XElement = doc.Root
            mb.Version = Attr(root, "version", mb.Version)
            mb.Offline = Attr(root, "offline", "false") = "true"
            mb.LanguageID = CInt(Attr(root, "language", "1033"))
            mb.CurrentUserName = Attr(root, "userName", "")
            mb.CurrentUserAddress = Attr(root, "userAddress", "")
            For Each se As XElement In root.Elements("store")
                Dim st As New Store(mb)
                st.StoreID = Attr(se, "id", "")
                If st.StoreID.Length = 0 Then st.StoreID = mb.NewEntryID() Else mb.RegisterID(st.StoreID)
                st.DisplayName = Attr(se, "name", "Outlook")
                st.Kind = Attr(se, "kind", "PstUnicode")
                st.IsDefault = Attr(se, "default", "false") = "true"
                st.FilePath = Attr(se, "file", "")
                ReadProps(se, st.Props, Nothing)
                Dim fe As XElement = se.Element("folder")
                If fe Is Nothing Then
                    st.RootFolder = New Folder(st, Nothing) With {.Name = st.DisplayName, .EntryID = mb.NewEntryID()}
                Else
                    st.RootFolder = LoadFolder(mb, fe, st, Nothing)
                End If
                For Each re As XElement In se.Elements("rule")
                    st.RuleList.Add(Rule.Load(st, re))
                Next
                mb.Stores.Add(st)
            Next
            Return mb
        End Function

        Private Shared Function LoadFolder(mb As Mailbox, fe As XElement, st As Store, parent As Folder) As Folder
            Dim f As New Folder(st, parent)
            f.EntryID = Attr(fe, "id", "")
            If f.EntryID.Length = 0 Then f.EntryID = mb.NewEntryID() Else mb.RegisterID(f.EntryID)
            f.Name = Attr(fe, "name", "")
            Dim kind As String = Attr(fe, "defaultFolder", "")
            If kind.Length > 0 Then f.DefaultFolderKind = CInt(ParseEnum(GetType(OlDefaultFolders), kind))
            Dim itemType As String = Attr(fe, "itemType", "")
            If itemType.Length > 0 Then
                f.DefaultItemType = CType(ParseEnum(GetType(OlItemType), itemType), OlItemType)
            ElseIf parent IsNot Nothing Then
                f.DefaultItemType = parent.DefaultItemType
            End If
            ReadProps(fe, f.Props, Nothing)
            For Each ve As XElement In fe.Elements("view")
                f.Views.Load(ve)
            Next
            f.Views.EnsureDefault()
            For Each ie As XElement In fe.Elements("item")
                Dim it As OutlookItemBase = LoadItem(mb, ie)
                it.Parent = f
                If it.Hidden Then f.HiddenItems.Add(it) Else f.ItemList.Add(it)
            Next
            For Each ce As XElement In fe.Elements("folder")
                f.FolderList.Add(LoadFolder(mb, ce, st, f))
            Next
            Return f
        End Function

        Private Shared Function LoadItem(mb As Mailbox, ie As XElement) As OutlookItemBase
            Dim it As OutlookItemBase = OutlookItemBase.CreateByTypeName(Attr(ie, "type", "MailItem"))
            it.EntryID = Attr(ie, "id", "")
            If it.EntryID.Length = 0 Then it.EntryID = mb.NewEntryID() Else mb.RegisterID(it.EntryID)
            it.Hidden = Attr(ie, "hidden", "false") = "true"
            it.Loading = True
            Try
                Dim mc As String = Attr(ie, "messageClass", "")
                If mc.Length > 0 Then it.MessageClass = mc
                it.Subject = Attr(ie, "subject", "")
                it.Categories = Attr(ie, "categories", "")
                it.SenderName = Attr(ie, "senderName", "")
                it.SenderEmailAddress = Attr(ie, "senderEmail", "")
                it.CreationTime = ParseDate(Attr(ie, "created", ""), Now)
                it.LastModificationTime = ParseDate(Attr(ie, "modified", ""), it.CreationTime)
                it.ReceivedTime = ParseDate(Attr(ie, "received", ""), it.CreationTime)
                it.UnRead = Attr(ie, "unread", "false") = "true"
                Dim be As XElement = ie.Element("body")
                If be IsNot Nothing Then it.Body = be.Value
                For Each fieldName As String In it.FieldNames()
                    Dim v As String = Attr(ie, LowerFirst(fieldName), Nothing)
                    If v IsNot Nothing Then it.SetField(fieldName, v)
                Next
                ReadProps(ie, it.Props, it.NamedProps)
            Finally
                it.Loading = False
            End Try
            it.Saved = True
            Return it
        End Function

        Private Shared Sub ReadProps(e As XElement, props As Dictionary(Of Integer, Object), named As Dictionary(Of String, Object))
            For Each pe As XElement In e.Elements("prop")
                Dim tag As String = Attr(pe, "tag", "0")
                If tag.StartsWith("0x", StringComparison.OrdinalIgnoreCase) Then tag = tag.Substring(2)
                props(Integer.Parse(tag, NumberStyles.HexNumber)) = ParseValue(Attr(pe, "type", "string"), pe.Value)
            Next
            If named Is Nothing Then Return
            For Each pe As XElement In e.Elements("named")
                named(Attr(pe, "key", "")) = ParseValue(Attr(pe, "type", "string"), pe.Value)
            Next
        End Sub

        Private Shared Function ParseValue(type As String, text As String) As Object
            Select Case type
                Case "int" : Return Integer.Parse(text, CultureInfo.InvariantCulture)
                Case "long" : Return Long.Parse(text, CultureInfo.InvariantCulture)
                Case "double" : Return Double.Parse(text, CultureInfo.InvariantCulture)
                Case "bool" : Return text = "true"
                Case "date" : Return ParseDate(text, Date.MinValue)
                Case "binary" : Return System.Convert.FromBase64String(text.Trim())
                Case "text" : Return New System.Text.UTF8Encoding(False).GetBytes(text)
                Case Else : Return text
            End Select
        End Function

        Friend Shared Function Attr(e As XElement, name As String, def As String) As String
            Dim a As XAttribute = e.Attribute(name)
            If a Is Nothing Then Return def
            Return a.Value
        End Function

        Friend Shared Function ParseEnum(t As Type, text As String) As Object
            Dim n As Integer
            If Integer.TryParse(text, n) Then Return [Enum].ToObject(t, n)
            Return [Enum].Parse(t, text, True)
        End Function

        Friend Shared Function ParseDate(text As String, def As Date) As Date
            If String.IsNullOrEmpty(text) Then Return def
            Return Date.Parse(text, CultureInfo.InvariantCulture, DateTimeStyles.AssumeLocal)
        End Function

        Friend Shared Function FormatDate(d As Date) As String
            Return d.ToString("yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' Attribute name of a field: "Email1Address" -> "email1Address", "CC" -> "cc", "DLName" -> "dlName".
        ''' </summary>
        Private Shared Function LowerFirst(s As String) As String
            Dim run As Integer = 0
            Do While run < s.Length AndAlso Char.IsUpper(s(run))
                run += 1
            Loop
            Dim n As Integer = If(run = s.Length OrElse run <= 1, run, run - 1)
            Return s.Substring(0, n).ToLowerInvariant() & s.Substring(n)
        End Function

#End Region

#Region "Save"

        ''' <summary>
        ''' Writes the mailbox back to Path.
        ''' </summary>
        Public Sub Save()
            Dim root As New XElement("mailbox",
                New XAttribute("version", Version),
                New XAttribute("offline", If(Offline, "true", "false")),
                New XAttribute("language", LanguageID))
            If CurrentUserName.Length > 0 Then root.Add(New XAttribute("userName", CurrentUserName))
            If CurrentUserAddress.Length > 0 Then root.Add(New XAttribute("userAddress", CurrentUserAddress))
            For Each st As Store In Stores
                Dim se As New XElement("store",
                    New XAttribute("id", st.StoreID),
                    New XAttribute("name", st.DisplayName),
                    New XAttribute("kind", st.Kind),
                    New XAttribute("default", If(st.IsDefault, "true", "false")))
                If st.FilePath.Length > 0 Then se.Add(New XAttribute("file", st.FilePath))
                WriteProps(se, st.Props, Nothing)
                For Each r As Rule In st.RuleList
                    se.Add(r.ToXml())
                Next
                se.Add(SaveFolder(st.RootFolder))
                root.Add(se)
            Next
            Dim doc As New XDocument(New XDeclaration("1.0", "utf-8", Nothing))
            For Each c As String In _Comments
                doc.Add(New XComment(c))
            Next
            doc.Add(root)
            Dim settings As New System.Xml.XmlWriterSettings With {.Indent = True, .IndentChars = "    ", .Encoding = New System.Text.UTF8Encoding(False)}
            Using w As System.Xml.XmlWriter = System.Xml.XmlWriter.Create(Path, settings)
                doc.Save(w)
            End Using
        End Sub

        Private Shared Function SaveFolder(f As Folder) As XElement
            Dim fe As New XElement("folder",
                New XAttribute("id", f.EntryID),
                New XAttribute("name", f.Name))
            If f.DefaultFolderKind <> -1 Then fe.Add(New XAttribute("defaultFolder", CType(f.DefaultFolderKind, OlDefaultFolders).ToString()))
            fe.Add(New XAttribute("itemType", f.DefaultItemType.ToString()))
            WriteProps(fe, f.Props, Nothing)
            ' A folder's lone standard view is not written; Load gives it back.
            If f.Views.Count > 1 OrElse f.CurrentView.Filter.Length > 0 Then
                For Each v As View In f.Views
                    fe.Add(v.ToXml(v Is f.CurrentView))
                Next
            End If
            For Each it As OutlookItemBase In f.ItemList.ToArray()
                fe.Add(SaveItem(it))
            Next
            For Each it As OutlookItemBase In f.HiddenItems.ToArray()
                fe.Add(SaveItem(it))
            Next
            For Each c As Folder In f.FolderList.ToArray()
                fe.Add(SaveFolder(c))
            Next
            Return fe
        End Function

        Private Shared Function SaveItem(it As OutlookItemBase) As XElement
            Dim ie As New XElement("item",
                New XAttribute("type", it.GetType().Name),
                New XAttribute("id", it.EntryID))
            If it.Hidden Then ie.Add(New XAttribute("hidden", "true"))
            ie.Add(New XAttribute("messageClass", it.MessageClass))
            If it.Subject.Length > 0 Then ie.Add(New XAttribute("subject", it.Subject))
            If it.Categories.Length > 0 Then ie.Add(New XAttribute("categories", it.Categories))
            If it.SenderName.Length > 0 Then ie.Add(New XAttribute("senderName", it.SenderName))
            If it.SenderEmailAddress.Length > 0 Then ie.Add(New XAttribute("senderEmail", it.SenderEmailAddress))
            ie.Add(New XAttribute("created", FormatDate(it.CreationTime)))
            ie.Add(New XAttribute("modified", FormatDate(it.LastModificationTime)))
            ie.Add(New XAttribute("received", FormatDate(it.ReceivedTime)))
            If it.UnRead Then ie.Add(New XAttribute("unread", "true"))
            For Each fieldName As String In it.FieldNames()
                Dim v As String = it.GetField(fieldName)
                If v IsNot Nothing AndAlso v.Length > 0 Then ie.Add(New XAttribute(LowerFirst(fieldName), v))
            Next
            If it.Body.Length > 0 Then ie.Add(New XElement("body", it.Body))
            WriteProps(ie, it.Props, it.NamedProps)
            Return ie
        End Function

        Private Shared Sub WriteProps(e As XElement, props As Dictionary(Of Integer, Object), named As Dictionary(Of String, Object))
            For Each kv As KeyValuePair(Of Integer, Object) In props.ToArray()
                Dim pe As New XElement("prop", New XAttribute("tag", "0x" & kv.Key.ToString("X8")))
                WriteValue(pe, kv.Value)
                e.Add(pe)
            Next
            If named Is Nothing Then Return
            For Each kv As KeyValuePair(Of String, Object) In named.ToArray()
                Dim pe As New XElement("named", New XAttribute("key", kv.Key))
                WriteValue(pe, kv.Value)
                e.Add(pe)
            Next
        End Sub

        ''' <summary>
        ''' Binary values that are plain UTF-8 text (as the category-list XML) are kept readable in
        ''' a CDATA section; other binaries go as base64.
        ''' </summary>
        Private Shared Sub WriteValue(pe As XElement, value As Object)
            Dim type As String
            Dim text As String
            If TypeOf value Is Integer OrElse TypeOf value Is Short Then
                type = "int" : text = CInt(value).ToString(CultureInfo.InvariantCulture)
            ElseIf TypeOf value Is Long Then
                type = "long" : text = CLng(value).ToString(CultureInfo.InvariantCulture)
            ElseIf TypeOf value Is Double OrElse TypeOf value Is Single Then
                type = "double" : text = CDbl(value).ToString("R", CultureInfo.InvariantCulture)
            ElseIf TypeOf value Is Boolean Then
                type = "bool" : text = If(CBool(value), "true", "false")
            ElseIf TypeOf value Is Date Then
                type = "date" : text = FormatDate(CDate(value))
            ElseIf TypeOf value Is Byte() Then
                Dim bytes As Byte() = CType(value, Byte())
                Dim asText As String = Nothing
                If IsPlainUtf8(bytes, asText) Then
                    pe.Add(New XAttribute("type", "text"))
                    pe.Add(New XCData(asText))
                    Return
                End If
                type = "binary" : text = System.Convert.ToBase64String(bytes)
            Else
                type = "string" : text = If(value Is Nothing, "", value.ToString())
            End If
            pe.Add(New XAttribute("type", type))
            pe.Value = text
        End Sub

        Private Shared Function IsPlainUtf8(bytes As Byte(), ByRef text As String) As Boolean
            If bytes.Length = 0 Then Return False
            If bytes.Length >= 3 AndAlso bytes(0) = &HEF AndAlso bytes(1) = &HBB AndAlso bytes(2) = &HBF Then Return False
            Try
                Dim enc As New System.Text.UTF8Encoding(False, True)
                text = enc.GetString(bytes)
            Catch
                Return False
            End Try
            If text.Contains("]]>") OrElse text.Contains(vbCr) Then Return False
            For Each c As Char In text
                If Char.IsControl(c) AndAlso c <> vbLf AndAlso c <> vbTab Then Return False
            Next
            Return True
        End Function

#End Region

    End Class

#End Region

#Region "Store"

    ''' <summary>
    ''' A message store (mailbox or data file) with its folder tree and rules.
    ''' </summary>
    Public Class Store

        Public Property StoreID As String = ""
        Public Property DisplayName As String = ""
        ''' <summary>PstAnsi, PstUnicode, PrimaryExchangeMailbox, DelegateExchangeMailbox, PublicFolders, IMAP, Hotmail, EAS or Unknown.</summary>
        Public Property Kind As String = "PstUnicode"
        Public Property IsDefault As Boolean
        Public Property FilePath As String = ""
        Public ReadOnly Property Mailbox As Mailbox
        Public ReadOnly Property Props As New Dictionary(Of Integer, Object)
        Friend Property RootFolder As Folder
        Friend ReadOnly RuleList As New List(Of Rule)
        Private _Rules As Rules

        Public Sub New(mailbox As Mailbox)
            Me.Mailbox = mailbox
        End Sub

        Public Function GetRootFolder() As Folder
            Return RootFolder
        End Function

        ''' <summary>
        ''' The store's default folder of that kind, Nothing if the store has none.
        ''' </summary>
        Public Function GetDefaultFolder(FolderType As OlDefaultFolders) As Folder
            For Each f As Folder In AllFolders()
                If f.DefaultFolderKind = CInt(FolderType) Then Return f
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' All folders of the store, the root first, depth-first.
        ''' </summary>
        Public Function AllFolders() As List(Of Folder)
            Dim list As New List(Of Folder)
            If RootFolder IsNot Nothing Then AddFolders(RootFolder, list)
            Return list
        End Function

        Private Shared Sub AddFolders(f As Folder, list As List(Of Folder))
            list.Add(f)
            For Each c As Folder In f.FolderList.ToArray()
                AddFolders(c, list)
            Next
        End Sub

        Public Function FindItem(entryID As String) As OutlookItemBase
            For Each f As Folder In AllFolders()
                For Each it As OutlookItemBase In f.ItemList.ToArray()
                    If String.Equals(it.EntryID, entryID, StringComparison.OrdinalIgnoreCase) Then Return it
                Next
                For Each it As OutlookItemBase In f.HiddenItems.ToArray()
                    If String.Equals(it.EntryID, entryID, StringComparison.OrdinalIgnoreCase) Then Return it
                Next
            Next
            Return Nothing
        End Function

        Public Function GetRules() As Rules
            If _Rules Is Nothing Then _Rules = New Rules(Me)
            Return _Rules
        End Function

        ''' <summary>
        ''' The store's master category list (read from the hidden CategoryList item of its Calendar).
        ''' </summary>
        Public ReadOnly Property Categories As Categories
            Get
                Return New Categories(Me)
            End Get
        End Property

        Public ReadOnly Property ExchangeStoreType As OlExchangeStoreType
            Get
                Select Case Kind
                    Case "PrimaryExchangeMailbox" : Return OlExchangeStoreType.olPrimaryExchangeMailbox
                    Case "DelegateExchangeMailbox" : Return OlExchangeStoreType.olExchangeMailbox
                    Case "PublicFolders" : Return OlExchangeStoreType.olExchangePublicFolder
                    Case Else : Return OlExchangeStoreType.olNotExchange
                End Select
            End Get
        End Property

    End Class

#End Region

#Region "Folder"

    ''' <summary>
    ''' A folder with its items, hidden (associated) items, subfolders and views.
    ''' </summary>
    Public Class Folder

        Public Property Name As String = ""
        Public Property EntryID As String = ""
        Public ReadOnly Property Store As Store
        Public ReadOnly Property ParentFolder As Folder
        Public Property DefaultItemType As OlItemType = OlItemType.olMailItem
        ''' <summary>The OlDefaultFolders value, -1 for none.</summary>
        Public Property DefaultFolderKind As Integer = -1
        Public ReadOnly Property Props As New Dictionary(Of Integer, Object)
        ''' <summary>The folder's normal items.</summary>
        Public ReadOnly Property ItemList As New List(Of OutlookItemBase)
        ''' <summary>Associated (hidden) messages.</summary>
        Public ReadOnly Property HiddenItems As New List(Of OutlookItemBase)
        Friend ReadOnly FolderList As New List(Of Folder)
        Private ReadOnly _Items As Items
        Private ReadOnly _Folders As Folders
        Private ReadOnly _Views As Views

        Public Sub New(store As Store, parentFolder As Folder)
            Me.Store = store
            Me.ParentFolder = parentFolder
            _Items = New Items(Me)
            _Folders = New Folders(Me)
            _Views = New Views(Me)
        End Sub

        Public ReadOnly Property StoreID As String
            Get
                Return Store.StoreID
            End Get
        End Property

        ''' <summary>
        ''' The parent folder, or the NameSpace for a store's root folder.
        ''' </summary>
        Public ReadOnly Property Parent As Object
            Get
                If ParentFolder IsNot Nothing Then Return ParentFolder
                Return Store.Mailbox.Session
            End Get
        End Property

        Public ReadOnly Property Folders As Folders
            Get
                Return _Folders
            End Get
        End Property

        Public ReadOnly Property Items As Items
            Get
                Return _Items
            End Get
        End Property

        Public ReadOnly Property Views As Views
            Get
                Return _Views
            End Get
        End Property

        Public ReadOnly Property CurrentView As View
            Get
                Return _Views.Current
            End Get
        End Property

        ''' <summary>
        ''' "\\Store\Inbox\Sub" as Outlook writes it.
        ''' </summary>
        Public ReadOnly Property FolderPath As String
            Get
                If ParentFolder Is Nothing Then Return "\\" & Name
                Return ParentFolder.FolderPath & "\" & Name
            End Get
        End Property

        Public ReadOnly Property DefaultMessageClass As String
            Get
                Return OutlookItemBase.MessageClassOf(DefaultItemType)
            End Get
        End Property

        Public ReadOnly Property UnReadItemCount As Integer
            Get
                Return ItemList.ToArray().Count(Function(i) i.UnRead)
            End Get
        End Property

        ''' <summary>
        ''' Puts an item into this folder (or among its hidden items when item.Hidden) and raises
        ''' Items.ItemAdd for a normal item.
        ''' </summary>
        Public Sub AddItem(item As OutlookItemBase)
            If item.ParentFolder IsNot Nothing AndAlso item.ParentFolder IsNot Me Then item.ParentFolder.RemoveItem(item)
            If String.IsNullOrEmpty(item.EntryID) Then item.EntryID = Store.Mailbox.NewEntryID()
            item.Parent = Me
            If item.Hidden Then
                If Not HiddenItems.Contains(item) Then HiddenItems.Add(item)
            Else
                If Not ItemList.Contains(item) Then
                    ItemList.Add(item)
                    _Items.RaiseItemAdd(item)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Takes an item out of this folder and raises Items.ItemRemove for a normal item.
        ''' </summary>
        Public Sub RemoveItem(item As OutlookItemBase)
            If HiddenItems.Remove(item) Then
                item.Parent = Nothing
            ElseIf ItemList.Remove(item) Then
                item.Parent = Nothing
                _Items.RaiseItemRemove()
            End If
        End Sub

        Public Overrides Function ToString() As String
            Return Name
        End Function

    End Class

#End Region

End Namespace

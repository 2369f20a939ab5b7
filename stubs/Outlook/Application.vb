' Part of the Outlook stand-in (host program) for running the add-in without Outlook.
' Application, NameSpace, the master category list (Categories/Category) and LanguageSettings.

Imports System.Runtime.InteropServices
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.Outlook

#Region "Application"

    ''' <summary>
    ''' The running Outlook over one mailbox. CreateObject("Outlook.Application") gives the running
    ''' instance's state, as a running Outlook does.
    ''' </summary>
    <ProgId("Outlook.Application")>
    Public Class Application

        Private Shared _Running As Application
        Private ReadOnly _Mailbox As Mailbox
        Private ReadOnly _Explorers As Explorers
        Private ReadOnly _Inspectors As Inspectors
        Private ReadOnly _COMAddIns As COMAddIns
        Private ReadOnly _Ribbons As List(Of RibbonUI)
        Private ReadOnly _Active As ActiveWindows
        Private ReadOnly _Marshal As Control

        ''' <summary>
        ''' Outlook over the given mailbox (the host starts it this way).
        ''' </summary>
        Public Sub New(mailbox As Mailbox)
            _Mailbox = mailbox
            _Explorers = New Explorers(Me)
            _Inspectors = New Inspectors(Me)
            _COMAddIns = New COMAddIns()
            _Ribbons = New List(Of RibbonUI)
            _Active = New ActiveWindows()
            _Marshal = New Control()
            _Marshal.CreateControl()
            Dim handle As IntPtr = _Marshal.Handle
            mailbox.Session.Application = Me
            _Running = Me
        End Sub

        ''' <summary>
        ''' The running Outlook (CreateObject / GetObject of "Outlook.Application").
        ''' </summary>
        Public Sub New()
            If _Running Is Nothing Then Throw New COMException("Outlook is not running.")
            Dim r As Application = _Running
            _Mailbox = r._Mailbox
            _Explorers = r._Explorers
            _Inspectors = r._Inspectors
            _COMAddIns = r._COMAddIns
            _Ribbons = r._Ribbons
            _Active = r._Active
            _Marshal = r._Marshal
        End Sub

        Friend Shared ReadOnly Property Running As Application
            Get
                Return _Running
            End Get
        End Property

        Public ReadOnly Property Mailbox As Mailbox
            Get
                Return _Mailbox
            End Get
        End Property

        ''' <summary>
        ''' The Outlook version of the mailbox file, e.g. "16.0.0.0".
        ''' </summary>
        Public ReadOnly Property Version As String
            Get
                Return _Mailbox.Version
            End Get
        End Property

        ''' <summary>
        ''' 16 for "16.0.0.0"; explorers have command bars below 14, inspectors below 12.
        ''' </summary>
        Friend ReadOnly Property MajorVersion As Integer
            Get
                Dim major As Integer
                Integer.TryParse(Version.Split("."c)(0), major)
                Return major
            End Get
        End Property

        Public Function GetNamespace(Type As String) As [NameSpace]
            If Not String.Equals(Type, "MAPI", StringComparison.OrdinalIgnoreCase) Then Throw New COMException("Unknown namespace type: " & Type)
            Return _Mailbox.Session
        End Function

        Public ReadOnly Property Session As [NameSpace]
            Get
                Return _Mailbox.Session
            End Get
        End Property

        Public ReadOnly Property Explorers As Explorers
            Get
                Return _Explorers
            End Get
        End Property

        Public ReadOnly Property Inspectors As Inspectors
            Get
                Return _Inspectors
            End Get
        End Property

        Public ReadOnly Property COMAddIns As COMAddIns
            Get
                Return _COMAddIns
            End Get
        End Property

        Public ReadOnly Property LanguageSettings As LanguageSettings
            Get
                Return New LanguageSettings(_Mailbox.LanguageID)
            End Get
        End Property

        ''' <summary>
        ''' The explorer activated last (Nothing when no explorer is open).
        ''' </summary>
        Public Function ActiveExplorer() As Explorer
            Return _Active.Last(Of Explorer)()
        End Function

        Public Function ActiveInspector() As Inspector
            Return _Active.Last(Of Inspector)()
        End Function

        ''' <summary>
        ''' The explorer or inspector activated last.
        ''' </summary>
        Public Function ActiveWindow() As Object
            Return _Active.Current
        End Function

        ''' <summary>
        ''' A new, unsaved item; Display opens it, nothing is ever sent anywhere.
        ''' </summary>
        Public Function CreateItem(ItemType As OlItemType) As Object
            Dim it As OutlookItemBase = OutlookItemBase.CreateOfType(ItemType)
            it.CreationTime = Now
            it.LastModificationTime = Now
            it.SenderName = _Mailbox.CurrentUserName
            it.SenderEmailAddress = _Mailbox.CurrentUserAddress
            it.Saved = False
            Return it
        End Function

#Region "Windows and ribbons"

        ''' <summary>
        ''' Runs an action on the thread of the windows (the add-in may call from timer threads).
        ''' </summary>
        Friend Sub UI(action As Action)
            If _Marshal.InvokeRequired Then _Marshal.Invoke(action) Else action()
        End Sub

        ''' <summary>
        ''' A window was activated: the previous one raises Deactivate, this one Activate.
        ''' </summary>
        Friend Sub SetActive(window As Object)
            Dim previous As Object = _Active.Current
            If previous Is window Then Return
            _Active.Touch(window)
            If TypeOf previous Is Explorer Then CType(previous, Explorer).OnDeactivate()
            If TypeOf previous Is Inspector Then CType(previous, Inspector).OnDeactivate()
            If TypeOf window Is Explorer Then CType(window, Explorer).OnActivate()
            If TypeOf window Is Inspector Then CType(window, Inspector).OnActivate()
        End Sub

        ''' <summary>
        ''' A new window is the active one when there is none yet (Outlook's first explorer is active
        ''' before it is shown).
        ''' </summary>
        Friend Sub WindowOpened(window As Object)
            If _Active.Current Is Nothing Then _Active.Touch(window)
        End Sub

        Friend Sub WindowClosed(window As Object)
            _Active.Remove(window)
        End Sub

        ''' <summary>
        ''' Registers the customUI XML that an add-in returned from GetCustomUI for a ribbon ID.
        ''' The returned RibbonUI is handed to the add-in's onLoad callback (RibbonUI.OnLoad names it).
        ''' </summary>
        Public Function LoadRibbon(addIn As Object, ribbonID As String, customUI As String) As RibbonUI
            Dim r As New RibbonUI(addIn, ribbonID, customUI)
            SyncLock _Ribbons
                _Ribbons.Add(r)
            End SyncLock
            Return r
        End Function

        ''' <summary>
        ''' The ribbons for a ribbon ID; an add-in not asked for that ID yet is asked now, as Outlook
        ''' does when the first window of a kind opens.
        ''' </summary>
        Friend Function RibbonsFor(ribbonID As String) As List(Of RibbonUI)
            If ribbonID Is Nothing Then Return New List(Of RibbonUI)
            For Each a As COMAddIn In _COMAddIns
                If Not a.Connect OrElse Not TypeOf a.Object Is IRibbonExtensibility Then Continue For
                Dim known As Boolean
                SyncLock _Ribbons
                    known = _Ribbons.Any(Function(r) r.AddIn Is a.Object AndAlso r.RibbonID = ribbonID)
                End SyncLock
                If Not known Then
                    Dim xml As String = ""
                    Try
                        xml = CType(a.Object, IRibbonExtensibility).GetCustomUI(ribbonID)
                    Catch ex As Exception
                        System.Diagnostics.Trace.WriteLine(ex.ToString())
                    End Try
                    Dim r As RibbonUI = LoadRibbon(a.Object, ribbonID, xml)
                    If r.OnLoad.Length > 0 Then RibbonUI.Invoke(a.Object, r.OnLoad, New Object() {r})
                End If
            Next
            SyncLock _Ribbons
                Return _Ribbons.Where(Function(r) r.RibbonID = ribbonID).ToList()
            End SyncLock
        End Function

        ''' <summary>
        ''' Activation order of the open explorers and inspectors.
        ''' </summary>
        Private Class ActiveWindows
            Private ReadOnly _List As New List(Of Object)

            Friend ReadOnly Property Current As Object
                Get
                    SyncLock _List
                        If _List.Count = 0 Then Return Nothing
                        Return _List(_List.Count - 1)
                    End SyncLock
                End Get
            End Property

            Friend Function Last(Of T As Class)() As T
                SyncLock _List
                    For i As Integer = _List.Count - 1 To 0 Step -1
                        If TypeOf _List(i) Is T Then Return CType(_List(i), T)
                    Next
                End SyncLock
                Return Nothing
            End Function

            Friend Sub Touch(window As Object)
                SyncLock _List
                    _List.Remove(window)
                    _List.Add(window)
                End SyncLock
            End Sub

            Friend Sub Remove(window As Object)
                SyncLock _List
                    _List.Remove(window)
                End SyncLock
            End Sub
        End Class

#End Region

    End Class

#End Region

#Region "NameSpace"

    ''' <summary>
    ''' The MAPI namespace of the mailbox.
    ''' </summary>
    Public Class _NameSpace

        Private ReadOnly _Mailbox As Mailbox
        Private ReadOnly _Folders As Folders
        Private ReadOnly _Stores As Stores

        Friend Sub New(mailbox As Mailbox)
            _Mailbox = mailbox
            _Folders = New Folders(CType(Me, [NameSpace]))
            _Stores = New Stores(mailbox)
        End Sub

        Public Property Application As Application

        Public ReadOnly Property Type As String
            Get
                Return "MAPI"
            End Get
        End Property

        Friend ReadOnly Property Mailbox As Mailbox
            Get
                Return _Mailbox
            End Get
        End Property

        ''' <summary>
        ''' The mailbox itself, for the Redemption stand-in (RDOSession.MAPIOBJECT).
        ''' </summary>
        Public ReadOnly Property MAPIOBJECT As Object
            Get
                Return _Mailbox
            End Get
        End Property

        Public ReadOnly Property Offline As Boolean
            Get
                Return _Mailbox.Offline
            End Get
        End Property

        Public ReadOnly Property Stores As Stores
            Get
                Return _Stores
            End Get
        End Property

        Public ReadOnly Property DefaultStore As Store
            Get
                Return _Mailbox.DefaultStore
            End Get
        End Property

        ''' <summary>
        ''' The root folders of all stores.
        ''' </summary>
        Public ReadOnly Property Folders As Folders
            Get
                Return _Folders
            End Get
        End Property

        ''' <summary>
        ''' The master category list of the default store.
        ''' </summary>
        Public ReadOnly Property Categories As Categories
            Get
                Return New Categories(_Mailbox.DefaultStore)
            End Get
        End Property

        Public Function GetDefaultFolder(FolderType As OlDefaultFolders) As Folder
            Dim f As Folder = _Mailbox.DefaultStore.GetDefaultFolder(FolderType)
            If f Is Nothing Then Throw New COMException("The attempted operation failed. An object could not be found.")
            Return f
        End Function

        Public Function GetFolderFromID(EntryIDFolder As String, Optional EntryIDStore As Object = Nothing) As Folder
            Dim f As Folder = _Mailbox.FindFolder(EntryIDFolder)
            If f Is Nothing OrElse Not StoreMatches(f.Store, EntryIDStore) Then Throw New COMException("The attempted operation failed. An object could not be found.")
            Return f
        End Function

        Public Function GetItemFromID(EntryIDItem As String, Optional EntryIDStore As Object = Nothing) As Object
            Dim it As OutlookItemBase = _Mailbox.FindItem(EntryIDItem)
            If it Is Nothing OrElse Not StoreMatches(it.Store, EntryIDStore) Then Throw New COMException("The attempted operation failed. An object could not be found.")
            Return it
        End Function

        Public Function GetStoreFromID(ID As String) As Store
            Dim s As Store = _Mailbox.FindStore(ID)
            If s Is Nothing Then Throw New COMException("The attempted operation failed. An object could not be found.")
            Return s
        End Function

        Private Shared Function StoreMatches(s As Store, storeID As Object) As Boolean
            If storeID Is Nothing OrElse TypeOf storeID Is System.Reflection.Missing Then Return True
            Dim id As String = CStr(storeID)
            If id.Length = 0 Then Return True
            Return String.Equals(s.StoreID, id, StringComparison.OrdinalIgnoreCase)
        End Function

    End Class

    Public Class [NameSpace]
        Inherits _NameSpace

        Friend Sub New(mailbox As Mailbox)
            MyBase.New(mailbox)
        End Sub
    End Class

#End Region

#Region "Categories"

    ''' <summary>
    ''' The master category list of a store. It is the category-list XML in the hidden
    ''' "IPM.Configuration.CategoryList" item of the store's Calendar (property 0x7C080102): read
    ''' on access, written back by Add, Remove and every property set on a Category.
    ''' </summary>
    Public Class Categories
        Implements IEnumerable

        Friend Const LIST_CLASS As String = "IPM.Configuration.CategoryList"
        Friend Const PR_ROAMING_XMLSTREAM As Integer = &H7C080102
        Private Const DEF_TIME As String = "1601-01-01T00:00:00.000"

        Private ReadOnly _Store As Store
        Private ReadOnly _List As New List(Of Category)

        Friend Sub New(store As Store)
            _Store = store
            Dim doc As Xml.XmlDocument = ReadList(store, Nothing)
            If doc Is Nothing Then Return
            For Each e As Xml.XmlElement In CategoryElements(doc)
                _List.Add(New Category(store, e))
            Next
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _List.Count
            End Get
        End Property

        ''' <summary>
        ''' By 1-based position or by name (Nothing when no category has that name).
        ''' </summary>
        Default Public ReadOnly Property Item(Index As Object) As Category
            Get
                If TypeOf Index Is String Then
                    For Each c As Category In _List
                        If String.Equals(c.Name, CStr(Index), StringComparison.OrdinalIgnoreCase) Then Return c
                    Next
                    Return Nothing
                End If
                Return _List(CInt(Index) - 1)
            End Get
        End Property

        Public Function Add(Name As Object, Optional Color As Object = Nothing, Optional ShortcutKey As Object = Nothing) As Category
            Dim n As String = CStr(Name)
            If Item(n) IsNot Nothing Then Throw New COMException("A category with this name already exists.")
            Dim colorValue As Integer = If(Color Is Nothing OrElse TypeOf Color Is System.Reflection.Missing, 0, CInt(Color))
            Dim keyValue As Integer = If(ShortcutKey Is Nothing OrElse TypeOf ShortcutKey Is System.Reflection.Missing, 0, CInt(ShortcutKey))
            Dim msg As OutlookItemBase = Nothing
            Dim doc As Xml.XmlDocument = ReadList(_Store, msg)
            If doc Is Nothing Then
                doc = New Xml.XmlDocument()
                doc.LoadXml("<?xml version=""1.0""?><categories default="""" lastSavedSession=""0"" lastSavedTime=""" & UtcNow() & """ xmlns=""CategoryList.xsd""></categories>")
            End If
            Dim root As Xml.XmlElement = doc.DocumentElement
            Dim e As Xml.XmlElement = doc.CreateElement("category", root.NamespaceURI)
            e.SetAttribute("name", n)
            e.SetAttribute("color", CStr(colorValue - 1))
            e.SetAttribute("keyboardShortcut", CStr(keyValue))
            e.SetAttribute("usageCount", "0")
            For Each a As String In {"lastTimeUsedNotes", "lastTimeUsedJournal", "lastTimeUsedContacts", "lastTimeUsedTasks", "lastTimeUsedCalendar", "lastTimeUsedMail"}
                e.SetAttribute(a, DEF_TIME)
            Next
            e.SetAttribute("lastTimeUsed", UtcNow())
            e.SetAttribute("lastSessionUsed", If(root.GetAttribute("lastSavedSession"), "0"))
            e.SetAttribute("guid", "{" & Guid.NewGuid().ToString().ToUpperInvariant() & "}")
            e.SetAttribute("renameOnFirstUse", "0")
            root.AppendChild(e)
            WriteList(_Store, doc)
            Dim c As New Category(_Store, e)
            _List.Add(c)
            Return c
        End Function

        Public Sub Remove(Index As Object)
            Dim c As Category = Item(Index)
            If c Is Nothing Then Throw New COMException("The category was not found.")
            Dim doc As Xml.XmlDocument = ReadList(_Store, Nothing)
            Dim e As Xml.XmlElement = FindElement(doc, c.CategoryID, c.Name)
            If e IsNot Nothing Then
                e.ParentNode.RemoveChild(e)
                WriteList(_Store, doc)
            End If
            _List.Remove(c)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _List.GetEnumerator()
        End Function

#Region "The stream"

        Friend Shared Function FindListItem(store As Store) As OutlookItemBase
            If store Is Nothing Then Return Nothing
            Dim cal As Folder = store.GetDefaultFolder(OlDefaultFolders.olFolderCalendar)
            If cal Is Nothing Then Return Nothing
            For Each it As OutlookItemBase In cal.HiddenItems.ToArray()
                If String.Equals(it.MessageClass, LIST_CLASS, StringComparison.OrdinalIgnoreCase) Then Return it
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' The category-list XML of the store, Nothing when there is none or it does not parse.
        ''' </summary>
        Friend Shared Function ReadList(store As Store, ByRef msg As OutlookItemBase) As Xml.XmlDocument
            msg = FindListItem(store)
            If msg Is Nothing Then Return Nothing
            Dim raw As Object = Nothing
            If Not msg.Props.TryGetValue(PR_ROAMING_XMLSTREAM, raw) OrElse Not TypeOf raw Is Byte() Then Return Nothing
            Dim text As String = DecodeStream(CType(raw, Byte()))
            If text.Length = 0 Then Return Nothing
            Dim doc As New Xml.XmlDocument()
            Try
                doc.LoadXml(text)
            Catch ex As Xml.XmlException
                Return Nothing
            End Try
            Return doc
        End Function

        Private Shared Function DecodeStream(bytes As Byte()) As String
            If bytes.Length >= 2 AndAlso bytes(0) = &HFF AndAlso bytes(1) = &HFE Then Return System.Text.Encoding.Unicode.GetString(bytes, 2, bytes.Length - 2)
            If bytes.Length >= 3 AndAlso bytes(0) = &HEF AndAlso bytes(1) = &HBB AndAlso bytes(2) = &HBF Then Return System.Text.Encoding.UTF8.GetString(bytes, 3, bytes.Length - 3)
            Return System.Text.Encoding.UTF8.GetString(bytes).TrimEnd(ChrW(0))
        End Function

        ''' <summary>
        ''' Writes the list back (UTF-8 without BOM) into the hidden item, creating it when missing,
        ''' and saves the item.
        ''' </summary>
        Friend Shared Sub WriteList(store As Store, doc As Xml.XmlDocument)
            Dim msg As OutlookItemBase = FindListItem(store)
            If msg Is Nothing Then
                msg = New StorageItem()
                msg.Hidden = True
                msg.Loading = True
                msg.MessageClass = LIST_CLASS
                msg.Subject = LIST_CLASS
                msg.Loading = False
                store.GetDefaultFolder(OlDefaultFolders.olFolderCalendar).AddItem(msg)
            End If
            doc.DocumentElement.SetAttribute("lastSavedTime", UtcNow())
            msg.Props(PR_ROAMING_XMLSTREAM) = New System.Text.UTF8Encoding(False).GetBytes(doc.OuterXml)
            msg.Save()
        End Sub

        Friend Shared Function CategoryElements(doc As Xml.XmlDocument) As List(Of Xml.XmlElement)
            Dim list As New List(Of Xml.XmlElement)
            If doc.DocumentElement Is Nothing Then Return list
            For Each n As Xml.XmlNode In doc.DocumentElement.ChildNodes
                If TypeOf n Is Xml.XmlElement AndAlso n.LocalName = "category" Then list.Add(CType(n, Xml.XmlElement))
            Next
            Return list
        End Function

        Friend Shared Function FindElement(doc As Xml.XmlDocument, guid As String, name As String) As Xml.XmlElement
            If doc Is Nothing Then Return Nothing
            Dim elements As List(Of Xml.XmlElement) = CategoryElements(doc)
            If guid.Length > 0 Then
                For Each e As Xml.XmlElement In elements
                    If String.Equals(e.GetAttribute("guid"), guid, StringComparison.OrdinalIgnoreCase) Then Return e
                Next
            End If
            For Each e As Xml.XmlElement In elements
                If String.Equals(e.GetAttribute("name"), name, StringComparison.OrdinalIgnoreCase) Then Return e
            Next
            Return Nothing
        End Function

        Private Shared Function UtcNow() As String
            Return Date.UtcNow.ToString("yyyy-MM-ddTHH:mm:ss.fff", Globalization.CultureInfo.InvariantCulture)
        End Function

#End Region

    End Class

    ''' <summary>
    ''' One category of the master list. Setting a property writes the list back.
    ''' </summary>
    Public Class Category

        Private ReadOnly _Store As Store
        Private _Name As String
        Private _Color As Integer
        Private _Shortcut As Integer
        Private ReadOnly _ID As String

        Friend Sub New(store As Store, e As Xml.XmlElement)
            _Store = store
            _Name = e.GetAttribute("name")
            Dim c As Integer
            Integer.TryParse(e.GetAttribute("color"), c)
            _Color = c + 1
            Integer.TryParse(e.GetAttribute("keyboardShortcut"), _Shortcut)
            _ID = e.GetAttribute("guid")
        End Sub

        Public Property Name As String
            Get
                Return _Name
            End Get
            Set(value As String)
                Update("name", value)
                _Name = value
            End Set
        End Property

        Public Property Color As OlCategoryColor
            Get
                Return CType(_Color, OlCategoryColor)
            End Get
            Set(value As OlCategoryColor)
                Update("color", CStr(CInt(value) - 1))
                _Color = CInt(value)
            End Set
        End Property

        Public Property ShortcutKey As OlCategoryShortcutKey
            Get
                Return CType(_Shortcut, OlCategoryShortcutKey)
            End Get
            Set(value As OlCategoryShortcutKey)
                Update("keyboardShortcut", CStr(CInt(value)))
                _Shortcut = CInt(value)
            End Set
        End Property

        Public ReadOnly Property CategoryID As String
            Get
                Return _ID
            End Get
        End Property

        Private Sub Update(attribute As String, value As String)
            Dim doc As Xml.XmlDocument = Categories.ReadList(_Store, Nothing)
            Dim e As Xml.XmlElement = Categories.FindElement(doc, _ID, _Name)
            If e Is Nothing Then Throw New COMException("The category no longer exists.")
            e.SetAttribute(attribute, value)
            Categories.WriteList(_Store, doc)
        End Sub

    End Class

#End Region

#Region "LanguageSettings"

    Public Class LanguageSettings

        Private ReadOnly _ID As Integer

        Friend Sub New(id As Integer)
            _ID = id
        End Sub

        Default Public ReadOnly Property LanguageID(Id As MsoAppLanguageID) As Integer
            Get
                Return _ID
            End Get
        End Property

    End Class

#End Region

End Namespace

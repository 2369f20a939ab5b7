' Part of the Outlook stand-in (host program) for running the add-in without Outlook.
' Explorer and Inspector objects with their collections; their windows are ExplorerWindow and
' InspectorWindow.

Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.Outlook

#Region "Explorer"

    ''' <summary>
    ''' An Outlook main window showing one folder. Its window is created with the object and shown by
    ''' Display.
    ''' </summary>
    Public Class Explorer

        Public Event Activate()
        Public Event Deactivate()
        Public Event Close()
        Public Event BeforeFolderSwitch(ByVal NewFolder As Object, ByRef Cancel As Boolean)
        Public Event FolderSwitch()
        Public Event SelectionChange()
        Public Event ViewSwitch()

        Private ReadOnly _App As Application
        Private _Folder As Folder
        Private _Selection As New List(Of Object)
        Private ReadOnly _CommandBars As CommandBars
        Private ReadOnly _Window As ExplorerWindow
        Private ReadOnly _Navigation As NavigationPane

        Friend Sub New(app As Application, folder As Folder)
            _App = app
            _Folder = folder
            _CommandBars = New CommandBars(Me)
            _Navigation = New NavigationPane(Me)
            _Window = New ExplorerWindow(app, Me)
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return _App
            End Get
        End Property

        Friend ReadOnly Property Window As ExplorerWindow
            Get
                Return _Window
            End Get
        End Property

        ''' <summary>
        ''' The folder shown; setting it switches folders with BeforeFolderSwitch, ViewSwitch and
        ''' FolderSwitch as a click in the folder tree does.
        ''' </summary>
        Public Property CurrentFolder As Folder
            Get
                Return _Folder
            End Get
            Set(value As Folder)
                _App.UI(Sub() _Window.SwitchFolder(value))
            End Set
        End Property

        Public ReadOnly Property Selection As Selection
            Get
                SyncLock _Selection
                    Return New Selection(_Selection)
                End SyncLock
            End Get
        End Property

        Public ReadOnly Property Caption As String
            Get
                If _Folder Is Nothing Then Return "Outlook"
                Return _Folder.Name & " - " & _Folder.Store.DisplayName & " - Outlook"
            End Get
        End Property

        Public ReadOnly Property CommandBars As CommandBars
            Get
                Return _CommandBars
            End Get
        End Property

        Public ReadOnly Property NavigationPane As NavigationPane
            Get
                Return _Navigation
            End Get
        End Property

        Public Function IsPaneVisible(Pane As OlPane) As Boolean
            Select Case Pane
                Case OlPane.olPreview : Return _Window.ReadingPaneVisible
                Case OlPane.olFolderList, OlPane.olNavigationPane : Return True
                Case Else : Return False
            End Select
        End Function

        ''' <summary>
        ''' Shows the window.
        ''' </summary>
        Public Sub Display()
            _App.UI(Sub() _Window.Show())
        End Sub

#Region "Raised by the window"

        ''' <summary>
        ''' True when a BeforeFolderSwitch handler cancelled the switch.
        ''' </summary>
        Friend Function OnBeforeFolderSwitch(newFolder As Folder) As Boolean
            Dim cancel As Boolean = False
            RaiseEvent BeforeFolderSwitch(newFolder, cancel)
            Return cancel
        End Function

        Friend Sub OnFolderSwitch(folder As Folder)
            _Folder = folder
            RaiseEvent ViewSwitch()
            RaiseEvent FolderSwitch()
        End Sub

        Friend Sub OnViewSwitch()
            RaiseEvent ViewSwitch()
        End Sub

        Friend Sub OnSelectionChange(items As List(Of Object))
            SyncLock _Selection
                _Selection = items
            End SyncLock
            RaiseEvent SelectionChange()
        End Sub

        Friend Sub OnActivate()
            RaiseEvent Activate()
        End Sub

        Friend Sub OnDeactivate()
            RaiseEvent Deactivate()
        End Sub

        Friend Sub OnClose()
            _App.Explorers.Remove(Me)
            _App.WindowClosed(Me)
            RaiseEvent Close()
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' The open windows of one kind (Explorers, Inspectors), 1-based as in Outlook; opened and closed
    ''' windows may come from other threads.
    ''' </summary>
    Public MustInherit Class WindowList(Of T As Class)
        Implements IEnumerable

        Protected ReadOnly _App As Application
        Protected ReadOnly _List As New List(Of T)

        Friend Sub New(app As Application)
            _App = app
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                SyncLock _List
                    Return _List.Count
                End SyncLock
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As T
            Get
                SyncLock _List
                    Return _List(CInt(Index) - 1)
                End SyncLock
            End Get
        End Property

        Protected Sub Append(window As T)
            SyncLock _List
                _List.Add(window)
            End SyncLock
        End Sub

        Friend Sub Remove(window As T)
            SyncLock _List
                _List.Remove(window)
            End SyncLock
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            SyncLock _List
                Return _List.ToArray().GetEnumerator()
            End SyncLock
        End Function

    End Class

    Public Class Explorers
        Inherits WindowList(Of Explorer)

        Public Event NewExplorer(ByVal Explorer As Explorer)

        Friend Sub New(app As Application)
            MyBase.New(app)
        End Sub

        ''' <summary>
        ''' A new explorer on a folder (not shown until Display); raises NewExplorer.
        ''' </summary>
        Public Function Add(Folder As Object, Optional DisplayMode As Object = Nothing) As Explorer
            Dim e As Explorer = Nothing
            _App.UI(Sub() e = New Explorer(_App, CType(Folder, Folder)))
            Append(e)
            _App.WindowOpened(e)
            RaiseEvent NewExplorer(e)
            Return e
        End Function

    End Class

#End Region

#Region "Inspector"

    ''' <summary>
    ''' The window of one open item.
    ''' </summary>
    Public Class Inspector

        Public Event Activate()
        Public Event Deactivate()
        Public Event Close()

        Private ReadOnly _App As Application
        Private ReadOnly _Item As OutlookItemBase
        Private _Window As InspectorWindow
        Private ReadOnly _CommandBars As CommandBars

        Friend Sub New(app As Application, item As OutlookItemBase)
            _App = app
            _Item = item
            _CommandBars = New CommandBars(Me)
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return _App
            End Get
        End Property

        Public ReadOnly Property CurrentItem As Object
            Get
                Return _Item
            End Get
        End Property

        ''' <summary>
        ''' "Subject - Message" as Outlook shows it.
        ''' </summary>
        Public ReadOnly Property Caption As String
            Get
                Dim s As String = _Item.Subject
                If s.Length = 0 Then s = "Untitled"
                Return s & " - " & _Item.KindName
            End Get
        End Property

        Public ReadOnly Property CommandBars As CommandBars
            Get
                Return _CommandBars
            End Get
        End Property

        ''' <summary>
        ''' The window, created on first use (a task pane created for a new inspector needs it before
        ''' it is shown).
        ''' </summary>
        Friend ReadOnly Property Window As InspectorWindow
            Get
                If _Window Is Nothing Then _App.UI(Sub() _Window = New InspectorWindow(_App, Me))
                Return _Window
            End Get
        End Property

        Friend Sub OnActivate()
            RaiseEvent Activate()
        End Sub

        Friend Sub OnDeactivate()
            RaiseEvent Deactivate()
        End Sub

        Friend Sub OnClose()
            _App.Inspectors.Remove(Me)
            _App.WindowClosed(Me)
            RaiseEvent Close()
        End Sub

    End Class

    Public Class Inspectors
        Inherits WindowList(Of Inspector)

        Public Event NewInspector(ByVal Inspector As Inspector)

        Friend Sub New(app As Application)
            MyBase.New(app)
        End Sub

        ''' <summary>
        ''' Opens an item in a new inspector window.
        ''' </summary>
        Public Function Add(Item As Object) As Inspector
            Return Open(CType(Item, OutlookItemBase), False)
        End Function

        Friend Function Find(item As OutlookItemBase) As Inspector
            SyncLock _List
                Return _List.FirstOrDefault(Function(i) i.CurrentItem Is item)
            End SyncLock
        End Function

        ''' <summary>
        ''' Shows the item's inspector: an open one is brought to front, otherwise a new one raises
        ''' NewInspector before its window is shown.
        ''' </summary>
        Friend Function Open(item As OutlookItemBase, modal As Boolean) As Inspector
            Dim ins As Inspector = Find(item)
            If ins Is Nothing Then
                ins = New Inspector(_App, item)
                ' The window exists before NewInspector, so a task pane created there can dock.
                Dim created As InspectorWindow = ins.Window
                Append(ins)
                RaiseEvent NewInspector(ins)
            End If
            _App.UI(Sub() ins.Window.ShowWindow(modal))
            Return ins
        End Function

    End Class

#End Region

#Region "Navigation pane"

    ''' <summary>
    ''' The navigation pane of an explorer: its mail module holds the Favorites group, which lists
    ''' the default store's Inbox and Sent Items as Outlook does by default.
    ''' </summary>
    Public Class NavigationPane

        Private ReadOnly _Modules As NavigationModules

        Friend Sub New(explorer As Explorer)
            _Modules = New NavigationModules(explorer)
        End Sub

        Public ReadOnly Property Modules As NavigationModules
            Get
                Return _Modules
            End Get
        End Property

    End Class

    Public Class NavigationModules

        Private ReadOnly _Mail As MailModule

        Friend Sub New(explorer As Explorer)
            _Mail = New MailModule(explorer)
        End Sub

        Public Function GetNavigationModule(ModuleType As OlNavigationModuleType) As NavigationModule
            If ModuleType = OlNavigationModuleType.olModuleMail Then Return _Mail
            Return Nothing
        End Function

    End Class

    Public Class NavigationModule

        Public Property Name As String = ""
        Public Property NavigationModuleType As OlNavigationModuleType

    End Class

    Public Class MailModule
        Inherits NavigationModule

        Private ReadOnly _Groups As NavigationGroups

        Friend Sub New(explorer As Explorer)
            Name = "Mail"
            NavigationModuleType = OlNavigationModuleType.olModuleMail
            _Groups = New NavigationGroups(explorer)
        End Sub

        Public ReadOnly Property NavigationGroups As NavigationGroups
            Get
                Return _Groups
            End Get
        End Property

    End Class

    Public Class NavigationGroups

        Private ReadOnly _Favorites As NavigationGroup

        Friend Sub New(explorer As Explorer)
            _Favorites = New NavigationGroup(explorer, "Favorites", OlGroupType.olFavoriteFoldersGroup)
        End Sub

        Public Function GetDefaultNavigationGroup(DefaultFolderGroup As OlGroupType) As NavigationGroup
            If DefaultFolderGroup = OlGroupType.olFavoriteFoldersGroup Then Return _Favorites
            Return Nothing
        End Function

    End Class

    Public Class NavigationGroup

        Private ReadOnly _Explorer As Explorer

        Friend Sub New(explorer As Explorer, name As String, type As OlGroupType)
            _Explorer = explorer
            Me.Name = name
            GroupType = type
        End Sub

        Public Property Name As String
        Public ReadOnly Property GroupType As OlGroupType

        ''' <summary>
        ''' The folders of the group (Favorites: Inbox and Sent Items of the default store).
        ''' </summary>
        Public ReadOnly Property NavigationFolders As List(Of Folder)
            Get
                Dim s As Store = _Explorer.Application.Session.DefaultStore
                Return New List(Of Folder) From {s.GetDefaultFolder(OlDefaultFolders.olFolderInbox), s.GetDefaultFolder(OlDefaultFolders.olFolderSentMail)}.Where(Function(f) f IsNot Nothing).ToList()
            End Get
        End Property

    End Class

#End Region

End Namespace

' Lets callers choose mail folders through Redemption RDO objects. Each PickFolder overload builds
' a FolderPickerDialog, copies its arguments into the dialog's underscore fields, and returns what
' the dialog's own PickFolder returns. Selection works both ways: it is passed in as the
' preselection and handed back as the result. It holds SelectionItem entries keyed by EntryID.
' Each SelectionItem copies a folder's name, counts and child flag when Init runs. Later it can
' hand back the same RDOFolder, or fetch it again by EntryID and StoreID. StoreList carries store
' IDs for the overload that limits which stores are offered.
Imports System.Windows.Forms

Imports VB = Microsoft.VisualBasic
Imports CategoryManager.PrideTor
Imports Redemption
Imports System.Drawing

Friend Class FolderPicker

#Region "********** PUBLIC **********"

#Region "********** STOREKINDS **********"
    ''' <summary>
    ''' Each value is a distinct power of two, so kinds can be combined with Or and tested with And;
    ''' for example PST Or IMAP4 gives 66, and 66 And IMAP4 is nonzero.
    ''' </summary>
    Friend Enum fpStoreKind As Integer
        Unknown = 1
        PST = 2
        PrimaryExchangeMailbox = 4
        DelegateExchangeMailbox = 8
        PublicFolders = 16
        BCM = 32
        IMAP4 = 64
        Hotmail = 128
        EAS = 256
    End Enum
#End Region

#Region "********** STORELIST **********"
    Friend Class StoreList
        ''' <summary>
        ''' Store IDs are kept in a PrideTor.DataListUnique built with a semicolon separator; this
        ''' class only forwards to it.
        ''' </summary>
        Private _List As New PrideTor.DataListUnique(";")
        Friend Sub Add(StoreId As String)
            _List.Add(StoreId)
        End Sub
        Friend Sub Clear()
            _List.Clear()
            ' Clearing also sets the list's Changed flag back to False, so an emptied list reads
            ' as unchanged afterwards.
            _List.Changed = False
        End Sub
        Friend ReadOnly Property Count As Integer
            Get
                Return _List.Count
            End Get
        End Property
        Friend ReadOnly Property Contains(key As String) As Boolean
            Get
                Return _List.Contains(key)
            End Get
        End Property
        Default Friend ReadOnly Property Item(index As Integer) As String
            Get
                ' Only indexes above Count are turned away. With Count 3, index 4 returns Nothing
                ' and index 3 or lower is passed straight to the underlying list.
                If Not _List.Count < index Then
                    Return _List.Item(index)
                Else
                    Return Nothing
                End If
            End Get
        End Property
    End Class
#End Region

#Region "********** SELECTION **********"
    Friend Class Selection
        ''' <summary>
        ''' Items are stored in a VB Collection under their EntryID. Its string keys compare without
        ''' regard to case.
        ''' </summary>
        Private _List As New Collection
        Private _IncludeSubfolder As Boolean
        Friend Sub Append(child As SelectionItem)
            ' A second item with an EntryID already present is dropped silently, so the first one
            ' appended for that folder is kept.
            If _List.Contains(child.EntryID) = False Then
                _List.Add(item:=child, key:=child.EntryID)
            End If
        End Sub
        Friend ReadOnly Property Count As Integer
            Get
                Return _List.Count
            End Get
        End Property
        Friend ReadOnly Property Contains(key As String) As Boolean
            Get
                Return _List.Contains(key)
            End Get
        End Property
        Default Friend ReadOnly Property Item(index As Integer) As SelectionItem
            Get
                ' VB Collection indexes start at 1. With Count 3, indexes 1 to 3 return items and
                ' index 4 returns Nothing.
                If Not _List.Count < index Then
                    Return DirectCast(_List.Item(index), SelectionItem)
                Else
                    Return Nothing
                End If
            End Get
        End Property
        Default Friend ReadOnly Property Item(key As String) As SelectionItem
            Get
                ' The key is checked first, so a missing EntryID gives Nothing instead of the
                ' exception Collection.Item(key) would raise.
                If _List.Contains(key) Then
                    Return DirectCast(_List.Item(key), SelectionItem)
                Else
                    Return Nothing
                End If
            End Get
        End Property
        ''' <summary>
        ''' A plain flag carried with the selection; nothing in this class reads it.
        ''' </summary>
        Friend Property IncludeSubfolder As Boolean
            Get
                Return _IncludeSubfolder
            End Get
            Set(value As Boolean)
                _IncludeSubfolder = value
            End Set
        End Property
    End Class
#End Region

#Region "********** SELECTIONITEM **********"
    Friend Class SelectionItem
        Private _EntryID As String = ""
        Private _StoreID As String = ""
        Private _Name As String = ""
        Private _ItemsCount As Integer = 0
        Private _UnreadItemsCount As Integer = 0
        Private _HasChilds As Boolean = False
        Private _Level As Integer = 0
        Private _ChildsAreLoaded As Boolean = False
        ''' <summary>
        ''' Set only by Init. An item that never went through Init has no cached folder, so
        ''' GetFolder must look it up.
        ''' </summary>
        Private _Folder As RDOFolder
        Private _Image As Image

        Friend ReadOnly Property EntryID As String
            Get
                Return _EntryID
            End Get
        End Property
        Friend ReadOnly Property StoreID As String
            Get
                Return _StoreID
            End Get
        End Property
        Friend ReadOnly Property Name As String
            Get
                Return _Name
            End Get
        End Property
        Friend ReadOnly Property ItemsCount As Integer
            Get
                Return _ItemsCount
            End Get
        End Property
        Friend ReadOnly Property UnreadItemsCount As Integer
            Get
                Return _UnreadItemsCount
            End Get
        End Property
        Friend ReadOnly Property HasChilds As Boolean
            Get
                Return _HasChilds
            End Get
        End Property
        Friend ReadOnly Property Level As Integer
            Get
                Return _Level
            End Get
        End Property
        Friend Property ChildsAreLoaded As Boolean
            Get
                Return _ChildsAreLoaded
            End Get
            Set(value As Boolean)
                _ChildsAreLoaded = value
            End Set
        End Property
        Friend ReadOnly Property Image As Image
            Get
                Return _Image
            End Get
        End Property

        ''' <summary>
        ''' Returns the cached folder when there is one. Otherwise it asks Dimdo.GetRdoFolder using
        ''' the stored IDs. The fetched folder is not written back to _Folder, so every such call
        ''' repeats the lookup. Errors are logged with the folder name and turned into Nothing.
        ''' </summary>
        Friend Function GetFolder() As RDOFolder
            Try
                If _Folder Is Nothing Then
                    Return Dimdo.GetRdoFolder(EntryID, StoreID)
                Else
                    Return _Folder
                End If
            Catch ex As Exception
                Log.WriteMsg(ex)
                Log.WriteMsg("Folder name", _Name)
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' Returns False and changes nothing when rf is Nothing. Otherwise it copies everything the
        ''' tree needs from rf in one pass.
        ''' </summary>
        Friend Function Init(rf As RDOFolder, Level As Integer, FolderIcon As Image, Optional StoreName As String = "") As Boolean
            Try
                If rf IsNot Nothing Then
                    _Folder = rf
                    _Level = Level
                    ' Reset on every Init, so a reinitialised item counts as having no children
                    ' loaded.
                    _ChildsAreLoaded = False

                    ' A non-empty StoreName replaces the folder's own name, so a store root can be
                    ' shown under its store name.
                    If StoreName.Length > 0 Then
                        _Name = StoreName
                    Else
                        _Name = rf.Name
                    End If
                    _EntryID = rf.EntryID
                    _StoreID = rf.StoreID
                    _Image = FolderIcon

                    Dim rfs As RDOFolders = Nothing
                    Dim rii As RDOItems = Nothing
                    ' Items and Folders are read in separate Try blocks. If one of them fails,
                    ' only its own values fall back to zero or False, and Init still returns True.
                    Try
                        rii = rf.Items
                    Catch ex As Exception
                        Log.WriteMsg(ex)
                    End Try
                    If rii IsNot Nothing Then
                        _ItemsCount = rii.Count
                        ' The unread count is read only when Items could be opened. Otherwise both
                        ' counts stay at zero together.
                        _UnreadItemsCount = rf.UnReadItemCount
                    Else
                        _ItemsCount = 0
                        _UnreadItemsCount = 0
                    End If
                    Try
                        rfs = rf.Folders
                    Catch ex As Exception
                        Log.WriteMsg(ex)
                    End Try
                    If rfs IsNot Nothing Then
                        ' Records only whether subfolders exist, from Folders.Count > 0. The
                        ' subfolders themselves are not read here.
                        _HasChilds = rfs.Count > 0
                    Else
                        _HasChilds = False
                    End If

                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                Log.WriteMsg(ex)
                ' Name holds whatever was assigned before the failure. It stays empty if the error
                ' came before _Name was set.
                Log.WriteMsg("Folder", Name)
                Return False
            End Try
        End Function
    End Class
#End Region

#Region "FolderPicker Function PickFolder"
    ''' <summary>
    ''' Same as the plain PickFolder, except that _DefaultStoreOnly is set to True. Defaults are
    ''' multi-select on, trash shown, junk hidden and hidden folders off.
    ''' </summary>
    Friend Function PickFolderDefaultStore(Optional DefaultSelection As Selection = Nothing,
                           Optional owner As IWin32Window = Nothing,
                           Optional AllowMultiSelection As Boolean = True,
                           Optional Caption As String = "",
                           Optional IgnoreTrashFolder As Boolean = False,
                           Optional IgnoreJunkFolder As Boolean = True,
                           Optional ShowHiddenFolders As Boolean = False) As Selection

        Dim Picker As New FolderPickerDialog

        Picker._DefaultStoreOnly = True
        Picker.Owner = owner
        ' The preselection is assigned only when one is given, so the dialog keeps its own default
        ' otherwise.
        If Not DefaultSelection Is Nothing Then Picker._DefaultSelection = DefaultSelection
        Picker._AllowMultiSelection = AllowMultiSelection
        Picker._Caption = Caption
        Picker._IgnoreTrashFolder = IgnoreTrashFolder
        Picker._IgnoreJunk = IgnoreJunkFolder
        Picker._ShowHiddenFolders = ShowHiddenFolders

        ' The Return inside Using still disposes the dialog once PickFolder has produced its
        ' result, and also when it throws.
        Using Picker
            Return Picker.PickFolder
        End Using
    End Function
    ''' <summary>
    ''' Sets no store restriction of its own; the dialog's defaults decide which stores are listed.
    ''' </summary>
    Friend Function PickFolder(Optional DefaultSelection As Selection = Nothing,
                           Optional owner As IWin32Window = Nothing,
                           Optional AllowMultiSelection As Boolean = True,
                           Optional Caption As String = "",
                           Optional IgnoreTrashFolder As Boolean = False,
                           Optional IgnoreJunkFolder As Boolean = True,
                           Optional ShowHiddenFolders As Boolean = False) As Selection

        Dim Picker As New FolderPickerDialog
        If Not DefaultSelection Is Nothing Then Picker._DefaultSelection = DefaultSelection
        Picker.Owner = owner
        Picker._AllowMultiSelection = AllowMultiSelection
        Picker._Caption = Caption
        Picker._IgnoreTrashFolder = IgnoreTrashFolder
        Picker._IgnoreJunk = IgnoreJunkFolder
        Picker._ShowHiddenFolders = ShowHiddenFolders

        Using Picker
            Return Picker.PickFolder
        End Using
    End Function
    ''' <summary>
    ''' Passes StoreKind through unchanged; combined flag values reach the dialog as the single
    ''' integer.
    ''' </summary>
    Friend Function PickFolder(StoreKind As fpStoreKind,
                           Optional DefaultSelection As Selection = Nothing,
                           Optional owner As IWin32Window = Nothing,
                           Optional AllowMultiSelection As Boolean = True,
                           Optional Caption As String = "",
                           Optional IgnoreTrashFolder As Boolean = False,
                           Optional IgnoreJunkFolder As Boolean = True,
                           Optional ShowHiddenFolders As Boolean = False) As Selection

        Dim Picker As New FolderPickerDialog
        Picker._StoreKind = StoreKind
        If Not DefaultSelection Is Nothing Then Picker._DefaultSelection = DefaultSelection
        Picker.Owner = owner
        Picker._AllowMultiSelection = AllowMultiSelection
        Picker._Caption = Caption
        Picker._IgnoreTrashFolder = IgnoreTrashFolder
        Picker._IgnoreJunk = IgnoreJunkFolder
        Picker._ShowHiddenFolders = ShowHiddenFolders

        Using Picker
            Return Picker.PickFolder
        End Using
    End Function
    Friend Function PickFolder(StoreList As StoreList,
                           Optional DefaultSelection As Selection = Nothing,
                           Optional owner As IWin32Window = Nothing,
                           Optional AllowMultiSelection As Boolean = True,
                           Optional Caption As String = "",
                           Optional IgnoreTrashFolder As Boolean = False,
                           Optional IgnoreJunkFolder As Boolean = True,
                           Optional ShowHiddenFolders As Boolean = False) As Selection

        Dim Picker As New FolderPickerDialog
        ' A Nothing StoreList leaves the dialog's _Stores as it was, which makes this call act
        ' like the plain overload.
        If Not StoreList Is Nothing Then Picker._Stores = StoreList
        If Not DefaultSelection Is Nothing Then Picker._DefaultSelection = DefaultSelection
        Picker.Owner = owner
        Picker._AllowMultiSelection = AllowMultiSelection
        Picker._Caption = Caption
        Picker._IgnoreTrashFolder = IgnoreTrashFolder
        Picker._IgnoreJunk = IgnoreJunkFolder
        Picker._ShowHiddenFolders = ShowHiddenFolders

        Using Picker
            Return Picker.PickFolder
        End Using
    End Function
#End Region

#End Region '********** PUBLIC **********

#Region "Exceptions"
    Friend Class Exceptions
        Friend Class OpenFolderException
            Inherits ApplicationException
            Friend Sub New(Optional inner As Exception = Nothing)
                MyBase.New(GetMsg, inner)
            End Sub
            ''' <summary>
            ''' The message is picked once, when the exception is built. LangId 1031, the Windows
            ''' locale ID for German (Germany), gives the German text, and every other value gives
            ''' English.
            ''' </summary>
            Private Shared Function GetMsg() As String
                Select Case Language.LangId
                    Case 1031
                        Return "Ein oder mehrere Ordner konnten nicht geöffnet werden."
                    Case Else
                        Return "Could not open one ore more folders."
                End Select
            End Function
        End Class
    End Class
#End Region

End Class

' Holds the add-in's settings in memory, loads them from a per-user and a machine-wide
' settings.ini plus a few side text files, and writes them back. The constructor must run before
' Read, because it creates the SyncData object that the readers fill. Read loads the user file,
' then the common file, then the last sync configuration, and also the sync data itself when the
' Ent5 feature is licensed. Values read from disk go through the property setters, so the same
' clamping and validation apply to stored text and to user input. Write saves the common file, the
' per-user server configuration and the user file with its side lists, each only when asked to.
Imports Microsoft.Office.Core
Imports CategoryManager.PrideTor
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports System.Windows.Forms
Imports CategoryManager.PrideTorTask
Imports CategoryManager.SyncHelper


''' <summary>
''' Most members just hold values. The logic sits in the range-checked setters, the lazily resolved
''' Outlook folders and the read and write routines.
''' </summary>
Friend Class Settings

    'Generic, QuickCategories
    Const CATEGORY_SEARCH_FILE As String = "QcFilter.txt"
    ''' <summary>
    ''' These side files live in the user application data folder. Each is read and written as one
    ''' whole text, which becomes the Data of a ";"-separated list.
    ''' </summary>
    Const AUTOCAT_BLACKLIST As String = "AutoCatBlacklist.txt"
    Const AUTOCAT_RULES As String = "AutoCatRules.txt"

    'QuickCategories
    Const CONFIG_FILE As String = "_Config.ini"
    ''' <summary>
    ''' These names are only handed out through the read-only filename properties below; this class
    ''' does not open these files itself.
    ''' </summary>
    Const LAST_CATEGORIES_FILENAME As String = "LastCategories.xml"
    Const PRIVATE_CATEGORY_GROUPS_FILENAME As String = "PrivateGroups.xml"
    Const PUBLIC_CATEGORY_GROUPS_FILENAME As String = "PublicGroups.xml"
    Const QC_DEFAULT_GROUPS As String = "QcDefaultGroups.txt"

    'Generic
    Private _Path As String = PrideTor.Folder.GetFolderCommonAppData()
    ''' <summary>
    ''' The read and write routines set these to the full path of each settings.ini even when the
    ''' file does not exist yet, so the read-only checks test the intended location.
    ''' </summary>
    Private _UserSettingsFullname As String = ""
    Private _CommonSettingsFullname As String = ""

    'Both
    Friend IgnoreUNC As Boolean = False
    ''' <summary>
    ''' Plain fields with no validation, kept in the [Default] section of the user file.
    ''' </summary>
    Friend DisplayQcOnStartupExplorer As Boolean = True
    Friend DisplayQcOnStartupInspector As Boolean = True

    Private _QcWidthExplorer As Integer = 200
    Private _QcHeightExplorer As Integer = 200
    Private _QcDockPosExplorer As MsoCTPDockPosition = MsoCTPDockPosition.msoCTPDockPositionRight
    ''' <summary>
    ''' Field initializers run in declaration order, so the inspector pane starts with the explorer
    ''' defaults of 200 by 200 until the settings override them.
    ''' </summary>
    Private _QcWidthInspector As Integer = _QcWidthExplorer
    Private _QcHeightInspector As Integer = _QcHeightExplorer
    Private _QcDockPosInspector As MsoCTPDockPosition = MsoCTPDockPosition.msoCTPDockPositionRight

    ''' <summary>
    ''' The setters below keep the hit list within 1..500 and the category filter at 1 or more.
    ''' </summary>
    Private _MaxCountHitlist As Integer = 20
    Private _CategorySearchList As New PrideTor.DataListUnique(";")
    Private _MaxCountCategoryFilter As Integer = 15

    'QuickCategories--------------------------------------------------------------------------
    Private _DefaultGroups As New Collection
    ''' <summary>
    ''' One value per Outlook item type; each setter accepts only None, Reminder or Strictly.
    ''' </summary>
    Private _ForceCategoryForAppointmentItem As ForceCategory = ForceCategory.None
    Private _ForceCategoryForContactItem As ForceCategory = ForceCategory.None
    Private _ForceCategoryForDistlistItem As ForceCategory = ForceCategory.None
    Private _ForceCategoryForJournalItem As ForceCategory = ForceCategory.None
    Private _ForceCategoryForMailItem As ForceCategory = ForceCategory.None
    Private _ForceCategoryForMeetingItem As ForceCategory = ForceCategory.None
    Private _ForceCategoryForPostItem As ForceCategory = ForceCategory.None
    Private _ForceCategoryForReportItem As ForceCategory = ForceCategory.None
    Private _ForceCategoryForSharingItem As ForceCategory = ForceCategory.None
    Private _ForceCategoryForTaskItem As ForceCategory = ForceCategory.None
    Private _ForceCategoryForTaskRequestItem As ForceCategory = ForceCategory.None
    ''' <summary>
    ''' Created in the constructor. ReadSettings_User, ReadSettings_Common, the writers and
    ''' ServerConfigIsReadOnly all dereference it without a null check, so it must exist before any
    ''' of them runs.
    ''' </summary>
    Private _SyncData As SyncHelper.Data = Nothing
    Private _OldListItemCategoriesFolder As String = ""
    Friend FileSource As FileSourceEnum = FileSourceEnum.FileSourceLocal

    'QuickFilters-----------------------------------------------------------------------------
    Private _AutoCatForUnknownAddress As New PrideTor.DataListUnique(";")
    ''' <summary>
    ''' When the DoAutoCat setter receives False, it also sets this flag to False.
    ''' </summary>
    Private _DoAutoCat As Boolean = False
    Private _DoNotAutoCatIf As Boolean = False
    Private _AutoCatBlacklist As New PrideTor.DataListUnique(";")
    ''' <summary>
    ''' The ids are the persisted form. The Outlook.Folder fields next to them are caches, resolved
    ''' on the first read of the matching folder property.
    ''' </summary>
    Private _AutoCatFolder1EntryID As String = ""
    Private _AutoCatFolder1StoreID As String = ""
    Private _AutoCatFirstFolder As Outlook.Folder = Nothing
    Private _AutoCatFolder2EntryID As String = ""
    Private _AutoCatFolder2StoreID As String = ""
    Private _AutoCatSecondFolder As Outlook.Folder = Nothing
    ''' <summary>
    ''' Its setter keeps it within 0..60.
    ''' </summary>
    Private _AutoCatItemsReceivedWithin As Integer = 2
    ''' <summary>
    ''' Its setter keeps it within 0..60000.
    ''' </summary>
    Private _DelayAutoCategorize As Integer = 3


    Private _AutoCatRules As New PrideTor.DataListUnique(";")
    Private _ExecuteDisabledRules As Boolean = True
    ''' <summary>
    ''' The path form of the second inbox; it is resolved to a folder through
    ''' PrideTor.Outlook.GetFolderByPath.
    ''' </summary>
    Private _AutoCatInbox2Path As String = ""
    Private _AutoCatInbox2Folder As Outlook.Folder = Nothing

    ''' <summary>
    ''' Created only when the constructor is asked to. While it is Nothing, SkipImapSync returns its
    ''' stored value unchanged.
    ''' </summary>
    Private _Stores As Stores = Nothing

    'QuickTrash-------------------------------------------------------------------------------
    Private _SkipImapSync As Boolean = True
    Private _KeepFoldersOpen As Boolean

    ''' <summary>
    ''' No range check. ReadSettings_Common sets it only when the common file holds a non-empty
    ''' ChunkSize.
    ''' </summary>
    Friend Property ChunkSize() As Integer
        Get
            Return _ChunkSize
        End Get
        Set(ByVal value As Integer)
            _ChunkSize = value
        End Set
    End Property
    Private _ChunkSize As Integer = 100

    ''' <summary>
    ''' Defaults to ";". Any non-empty string in the user file replaces it unchanged.
    ''' </summary>
    Friend Property CSVDelimiter() As String
        Get
            Return _CSVDelimiter
        End Get
        Set(ByVal value As String)
            _CSVDelimiter = value
        End Set
    End Property
    Private _CSVDelimiter As String = ";"

    ''' <summary>
    ''' A fixed minimum, also used as the starting value of ItemsListHeight.
    ''' </summary>
    Friend ReadOnly Property ItemsListMinHeight() As Integer
        Get
            Return 270
        End Get
    End Property
    ''' <summary>
    ''' Applies a fixed look and behaviour to the grid passed in and returns nothing. Cells get
    ''' system window colours, fixed rows get active caption colours, sorting is by single column,
    ''' rows are selected list-box style and scrolling is delayed.
    ''' </summary>
    Friend Sub GetGridDefaultValues(ByVal fg As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic)
        With fg
            .AllowBigSelection = False
            .AllowResizing = C1.Win.C1FlexGrid.AllowResizingEnum.Both
            .AllowSelection = True
            .AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.SingleColumn
            .BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Window)
            .BackColorAlternate = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Window)
            .BackColorBkg = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Window)
            .BackColorFixed = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.ActiveCaption)
            .BackColorSel = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.GradientActiveCaption)
            .ExplorerBar = C1.Win.C1FlexGrid.Classic.ExplorerBarSettings.SortShow
            .FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None
            .ForeColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.WindowText)
            .ForeColorFixed = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.ActiveCaptionText)
            .ForeColorSel = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.WindowText)
            .GridColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Transparent)
            .GridColorFixed = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.SteelBlue)
            .HighLight = C1.Win.C1FlexGrid.HighLightEnum.Always
            .ScrollOptions = C1.Win.C1FlexGrid.ScrollFlags.DelayedScroll
            .SelectionMode = C1.Win.C1FlexGrid.Classic.SelModeSettings.ListBox
            .TabBehavior = C1.Win.C1FlexGrid.Classic.TabBehaviorSettings.Controls
        End With
    End Sub

    ''' <summary>
    ''' Saved as its integer value in the [ForceCategorization] section, so the numbers 0..2 are
    ''' part of the file format.
    ''' </summary>
    Friend Enum ForceCategory
        None = 0
        Reminder = 1
        Strictly = 2
    End Enum

    ''' <summary>
    ''' Saved as 0 or 1 under PrintItems; the setter maps any other number to PrintAllItems.
    ''' </summary>
    Friend Enum PrintItemSettings
        PrintAllItems = 0
        PrintSelectedItems = 1
    End Enum

    ''' <summary>
    ''' Saved as 0 or 1 under PrintWhat; the setter maps any other number to PrintCategories.
    ''' </summary>
    Friend Enum PrintWhatSettings
        PrintCategories = 0
        PrintCategoryItems = 1
    End Enum

    Friend Property ForceCategoryForAppointmentItem() As ForceCategory
        Get
            Return _ForceCategoryForAppointmentItem
        End Get
        Set(ByVal value As ForceCategory)
            ' A value out of range is ignored and the previous value stays, so a stored 5 leaves
            ' None in place. The same test guards each ForceCategoryFor setter below.
            If (value >= ForceCategory.None And value <= ForceCategory.Strictly) Then
                _ForceCategoryForAppointmentItem = value
            End If
        End Set
    End Property

    Friend Property ForceCategoryForContactItem() As ForceCategory
        Get
            Return _ForceCategoryForContactItem
        End Get
        Set(ByVal value As ForceCategory)
            If (value >= ForceCategory.None And value <= ForceCategory.Strictly) Then
                _ForceCategoryForContactItem = value
            End If
        End Set
    End Property

    Friend Property ForceCategoryForDistlistItem() As ForceCategory
        Get
            Return _ForceCategoryForDistlistItem
        End Get
        Set(ByVal value As ForceCategory)
            If (value >= ForceCategory.None And value <= ForceCategory.Strictly) Then
                _ForceCategoryForDistlistItem = value
            End If
        End Set
    End Property

    Friend Property ForceCategoryForJournalItem() As ForceCategory
        Get
            Return _ForceCategoryForJournalItem
        End Get
        Set(ByVal value As ForceCategory)
            If (value >= ForceCategory.None And value <= ForceCategory.Strictly) Then
                _ForceCategoryForJournalItem = value
            End If
        End Set
    End Property

    Friend Property ForceCategoryForMailItem() As ForceCategory
        Get
            Return _ForceCategoryForMailItem
        End Get
        Set(ByVal value As ForceCategory)
            If (value >= ForceCategory.None And value <= ForceCategory.Strictly) Then
                _ForceCategoryForMailItem = value
            End If
        End Set
    End Property

    Friend Property ForceCategoryForMeetingItem() As ForceCategory
        Get
            Return _ForceCategoryForMeetingItem
        End Get
        Set(ByVal value As ForceCategory)
            If (value >= ForceCategory.None And value <= ForceCategory.Strictly) Then
                _ForceCategoryForMeetingItem = value
            End If
        End Set
    End Property

    Friend Property ForceCategoryForPostItem() As ForceCategory
        Get
            Return _ForceCategoryForPostItem
        End Get
        Set(ByVal value As ForceCategory)
            If (value >= ForceCategory.None And value <= ForceCategory.Strictly) Then
                _ForceCategoryForPostItem = value
            End If
        End Set
    End Property

    Friend Property ForceCategoryForReportItem() As ForceCategory
        Get
            Return _ForceCategoryForReportItem
        End Get
        Set(ByVal value As ForceCategory)
            If (value >= ForceCategory.None And value <= ForceCategory.Strictly) Then
                _ForceCategoryForReportItem = value
            End If
        End Set
    End Property

    Friend Property ForceCategoryForSharingItem() As ForceCategory
        Get
            Return _ForceCategoryForSharingItem
        End Get
        Set(ByVal value As ForceCategory)
            If (value >= ForceCategory.None And value <= ForceCategory.Strictly) Then
                _ForceCategoryForSharingItem = value
            End If
        End Set
    End Property

    Friend Property ForceCategoryForTaskItem() As ForceCategory
        Get
            Return _ForceCategoryForTaskItem
        End Get
        Set(ByVal value As ForceCategory)
            If (value >= ForceCategory.None And value <= ForceCategory.Strictly) Then
                _ForceCategoryForTaskItem = value
            End If
        End Set
    End Property

    Friend Property ForceCategoryForTaskRequestItem() As ForceCategory
        Get
            Return _ForceCategoryForTaskRequestItem
        End Get
        Set(ByVal value As ForceCategory)
            If (value >= ForceCategory.None And value <= ForceCategory.Strictly) Then
                _ForceCategoryForTaskRequestItem = value
            End If
        End Set
    End Property

    Friend Property PrintWhat() As PrintWhatSettings
        Get
            Return _PrintWhat
        End Get
        Set(ByVal value As PrintWhatSettings)
            ' Unlike the ForceCategory setters, an invalid value is replaced rather than ignored,
            ' so a stored 7 becomes PrintCategories.
            If (value <> PrintWhatSettings.PrintCategoryItems And value <> PrintWhatSettings.PrintCategories) Then
                value = PrintWhatSettings.PrintCategories
            End If
            _PrintWhat = value
        End Set
    End Property
    Private _PrintWhat As PrintWhatSettings = PrintWhatSettings.PrintCategories

    Friend Property PrintItems() As PrintItemSettings
        Get
            Return _PrintItems
        End Get
        Set(ByVal value As PrintItemSettings)
            ' An unknown number such as -1 is stored as PrintAllItems.
            If (value <> PrintItemSettings.PrintAllItems And value <> PrintItemSettings.PrintSelectedItems) Then
                value = PrintItemSettings.PrintAllItems
            End If
            _PrintItems = value
        End Set
    End Property
    Private _PrintItems As PrintItemSettings = PrintItemSettings.PrintAllItems

    ''' <summary>
    ''' The name of the settings file in both the user and the common application data folder.
    ''' </summary>
    Private Const INI_NAME As String = "settings.ini"
    Private _DebugMode As Boolean = False

    Friend ReadOnly Property UserSettingsFullname() As String
        Get
            Return _UserSettingsFullname
        End Get
    End Property

    Friend ReadOnly Property UserSettingsIsReadOnly() As Boolean
        Get
            ' Checked against the file system on every call. Before Read or Write has run, the
            ' name is empty and IsReadOnly returns False.
            Return IsReadOnly(_UserSettingsFullname)
        End Get
    End Property

    Friend ReadOnly Property CommonSettingsFullname() As String
        Get
            Return _CommonSettingsFullname
        End Get
    End Property

    Friend ReadOnly Property CommonSettingsIsReadOnly() As Boolean
        Get
            Return IsReadOnly(_CommonSettingsFullname)
        End Get
    End Property

    Friend ReadOnly Property ServerConfigIsReadOnly() As Boolean
        Get
            ' Needs SyncData.ServerData to be set; the check is made on its ConfigFullname.
            Dim sd As SyncHelper.Data.Server = Me.SyncData.ServerData
            Return IsReadOnly(sd.ConfigFullname)
        End Get
    End Property

    Friend ReadOnly Property LastCategoriesFilename() As String
        Get
            Return LAST_CATEGORIES_FILENAME
        End Get
    End Property

    Friend ReadOnly Property PrivateCategoryGroupsFilename() As String
        Get
            Return PRIVATE_CATEGORY_GROUPS_FILENAME
        End Get
    End Property

    Friend ReadOnly Property PublicCategoryGroupsFilename() As String
        Get
            Return PUBLIC_CATEGORY_GROUPS_FILENAME
        End Get
    End Property

    Friend Property ExecuteDisabledRules() As Boolean
        Get
            Return _ExecuteDisabledRules
        End Get
        Set(ByVal value As Boolean)
            _ExecuteDisabledRules = value
        End Set
    End Property

    Friend ReadOnly Property AutoCatRules() As PrideTor.DataListUnique
        Get
            Return _AutoCatRules
        End Get
    End Property

    ''' <summary>
    ''' The folder is looked up lazily from the stored ids and then cached. With no entry id the
    ''' result stays Nothing, and later calls retry only once an id has been stored.
    ''' </summary>
    Friend Property AutoCatFirstContactFolder() As Outlook.Folder
        Get
            If _AutoCatFirstFolder Is Nothing Then
                If _AutoCatFolder1EntryID.Length > 0 Then
                    If _AutoCatFolder1StoreID.Length > 0 Then
                        ' With a store id the lookup is bound to that store. Without one,
                        ' System.Type.Missing leaves the optional store argument out.
                        _AutoCatFirstFolder = PrideTor.Outlook.MsSession.GetFolderFromID(_AutoCatFolder1EntryID, _AutoCatFolder1StoreID)
                    Else
                        _AutoCatFirstFolder = PrideTor.Outlook.MsSession.GetFolderFromID(_AutoCatFolder1EntryID, System.Type.Missing)
                    End If
                End If
            End If
            Return _AutoCatFirstFolder
        End Get
        Set(ByVal value As Outlook.Folder)
            If value Is Nothing Then
                _AutoCatFolder1EntryID = ""
                _AutoCatFolder1StoreID = ""
                _AutoCatFirstFolder = Nothing
            Else
                ' Only the ids are kept here, and they are what WriteSettings_User persists. The
                ' folder is looked up again from them.
                _AutoCatFolder1EntryID = value.EntryID
                _AutoCatFolder1StoreID = value.StoreID
                ' Clearing the cache makes the next get resolve the folder from the new ids
                ' instead of returning the old object.
                _AutoCatFirstFolder = Nothing
            End If
        End Set
    End Property

    Friend Property AutoCatSecondContactFolder() As Outlook.Folder
        Get
            ' The same lazy lookup as AutoCatFirstContactFolder, using the second pair of ids.
            If _AutoCatSecondFolder Is Nothing Then
                If _AutoCatFolder2EntryID.Length > 0 Then
                    If _AutoCatFolder2StoreID.Length > 0 Then
                        _AutoCatSecondFolder = PrideTor.Outlook.MsSession.GetFolderFromID(_AutoCatFolder2EntryID, _AutoCatFolder2StoreID)
                    Else
                        _AutoCatSecondFolder = PrideTor.Outlook.MsSession.GetFolderFromID(_AutoCatFolder2EntryID, System.Type.Missing)
                    End If
                End If
            End If
            Return _AutoCatSecondFolder
        End Get
        Set(ByVal value As Outlook.Folder)
            If value Is Nothing Then
                _AutoCatFolder2EntryID = ""
                _AutoCatFolder2StoreID = ""
                _AutoCatSecondFolder = Nothing
            Else
                ' As with the first folder, only the ids are kept and the cache is cleared.
                _AutoCatFolder2EntryID = value.EntryID
                _AutoCatFolder2StoreID = value.StoreID
                _AutoCatSecondFolder = Nothing
            End If
        End Set
    End Property

    Friend Property AutoCatInbox2Folder() As Outlook.Folder
        Get
            ' Resolved from the folder path on first use; an empty path leaves it Nothing.
            If _AutoCatInbox2Folder Is Nothing Then
                If _AutoCatInbox2Path.Length > 0 Then
                    _AutoCatInbox2Folder = PrideTor.Outlook.GetFolderByPath(_AutoCatInbox2Path)
                End If
            End If
            Return _AutoCatInbox2Folder
        End Get
        Set(ByVal value As Outlook.Folder)
            If value Is Nothing Then
                _AutoCatInbox2Path = ""
                _AutoCatInbox2Folder = Nothing
            Else
                _AutoCatInbox2Path = value.FolderPath
                ' Unlike the id-based folders, the setter keeps the given object as the cache, so
                ' no lookup follows.
                _AutoCatInbox2Folder = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' A read-only reference: callers change the list's content in place, and WriteAutoCatBlacklist
    ''' saves it.
    ''' </summary>
    Friend ReadOnly Property AutoCatBlacklist() As PrideTor.DataListUnique
        Get
            Return _AutoCatBlacklist
        End Get
    End Property

    Friend ReadOnly Property AutoCatForUnknownAddress() As PrideTor.DataListUnique
        Get
            Return _AutoCatForUnknownAddress
        End Get
    End Property

    Friend Property DoAutoCat() As Boolean
        Get
            Return _DoAutoCat
        End Get
        Set(ByVal value As Boolean)
            ' Switching auto-categorising off also clears DoNotAutoCatIf; switching it on leaves
            ' that flag as it was.
            _DoAutoCat = value
            If Not _DoAutoCat Then
                _DoNotAutoCatIf = False
            End If
        End Set
    End Property

    Friend Property DoNotAutoCatIf() As Boolean
        Get
            Return _DoNotAutoCatIf
        End Get
        Set(ByVal value As Boolean)
            _DoNotAutoCatIf = value
        End Set
    End Property

    Friend Property AutoCatItemsReceivedWithin() As Integer
        Get
            Return _AutoCatItemsReceivedWithin
        End Get
        Set(ByVal value As Integer)
            ' Clamped into 0..60, so -5 becomes 0 and 90 becomes 60.
            If value < 0 Then
                value = 0
            ElseIf value > 60 Then
                value = 60
            End If
            _AutoCatItemsReceivedWithin = value
        End Set
    End Property

    Friend Property DelayAutoCategorize() As Integer
        Get
            Return _DelayAutoCategorize
        End Get
        Set(ByVal value As Integer)

            ' Clamped into 0..60000, so a stored 75000 becomes 60000.
            If value < 0 Then
                value = 0

            ElseIf value > 60000 Then  ' 1 min : 60000 msecs
                value = 60000
            End If
            _DelayAutoCategorize = value
        End Set
    End Property


    Friend ReadOnly Property CategorySearchList() As PrideTor.DataListUnique
        Get
            Return _CategorySearchList
        End Get
    End Property

    ''' <summary>
    ''' The setter is private, so only ReadSettings_User changes this value. Values below 1 become 1
    ''' and there is no upper limit. WriteCategorySearchFile uses it to cut the search list.
    ''' </summary>
    Friend Property MaxCountCategoryFilter() As Integer
        Get
            Return _MaxCountCategoryFilter
        End Get
        Private Set(ByVal value As Integer)
            If value < 1 Then
                value = 1
            End If
            _MaxCountCategoryFilter = value
        End Set
    End Property

    Friend Property MaxCountHitlist() As Integer
        Get
            Return _MaxCountHitlist
        End Get
        Set(ByVal value As Integer)
            ' Clamped into 1..500, so 0 gives 1 and 900 gives 500.
            If value < 1 Then
                _MaxCountHitlist = 1
            ElseIf value > 500 Then
                _MaxCountHitlist = 500
            Else
                _MaxCountHitlist = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' A default property, so settings(msgClass) reads or sets the default group for an Outlook
    ''' message class. Values are cached in _DefaultGroups under the message class. The backing
    ''' store is QcDefaultGroups.txt, handled as an ini file with the message class as the key under
    ''' "Default".
    ''' </summary>
    Default Friend Property DefaultGroup(ByVal MsgClass As String) As String
        Get

            Try
                Dim fn, folder, key, value As String
                value = ""
                key = "Default"
                ' On a cache miss the value is read from the file but not added to the cache, so
                ' every miss reads the file again. A missing file or key gives "".
                If Not _DefaultGroups.Contains(MsgClass) Then
                    folder = PrideTor.Folder.GetFolderUserAppData()
                    fn = folder & QC_DEFAULT_GROUPS
                    If PrideTor.IniFile.Exists(fn) Then
                        value = PrideTor.IniFile.ReadSetting(fn, key, MsgClass)
                    End If
                Else
                    value = _DefaultGroups(MsgClass)
                End If
                Return value
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
                Return ""
            End Try
        End Get

        Set(ByVal value As String)
            Try
                Dim fn, folder, key As String
                key = "Default"
                ' An empty message class is not written to the file, but it still goes into the
                ' cache below.
                If MsgClass.Length > 0 Then
                    folder = PrideTor.Folder.GetFolderUserAppData()
                    fn = folder & QC_DEFAULT_GROUPS
                    PrideTor.IniFile.WriteSetting(fn, key, MsgClass, value, True)
                End If

                ' Collection.Add raises an error for a key that already exists, so the old entry
                ' is removed first.
                If _DefaultGroups.Contains(MsgClass) Then
                    _DefaultGroups.Remove(MsgClass)
                End If
                _DefaultGroups.Add(value, MsgClass)

            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Set
    End Property

    Friend Property QcWidthExplorer() As Integer
        Get
            Return _QcWidthExplorer
        End Get
        Set(ByVal value As Integer)
            ' Zero or negative sizes are ignored and the previous size stays. The other three pane
            ' sizes follow the same rule.
            If (value > 0) Then
                _QcWidthExplorer = value
            End If
        End Set
    End Property

    Friend Property QcHeightExplorer() As Integer
        Get
            Return _QcHeightExplorer
        End Get
        Set(ByVal value As Integer)
            If (value > 0) Then
                _QcHeightExplorer = value
            End If
        End Set
    End Property

    Friend Property QcDockPosExplorer() As MsoCTPDockPosition
        Get
            Return _QcDockPosExplorer
        End Get
        Set(ByVal value As MsoCTPDockPosition)
            ' Only the five listed positions are kept. Any other number, such as a bad value from
            ' the file, falls back to the right side.
            Select Case value
                Case MsoCTPDockPosition.msoCTPDockPositionBottom, MsoCTPDockPosition.msoCTPDockPositionFloating, MsoCTPDockPosition.msoCTPDockPositionLeft, MsoCTPDockPosition.msoCTPDockPositionRight, MsoCTPDockPosition.msoCTPDockPositionTop
                    _QcDockPosExplorer = value
                Case Else
                    _QcDockPosExplorer = MsoCTPDockPosition.msoCTPDockPositionRight
            End Select
        End Set
    End Property

    Friend Property QcWidthInspector() As Integer
        Get
            Return _QcWidthInspector
        End Get
        Set(ByVal value As Integer)
            If (value > 0) Then
                _QcWidthInspector = value
            End If
        End Set
    End Property

    Friend Property QcHeightInspector() As Integer
        Get
            Return _QcHeightInspector
        End Get
        Set(ByVal value As Integer)
            If (value > 0) Then
                _QcHeightInspector = value
            End If
        End Set
    End Property

    Friend Property QcDockPosInspector() As MsoCTPDockPosition
        Get
            Return _QcDockPosInspector
        End Get
        Set(ByVal value As MsoCTPDockPosition)
            Select Case value
                Case MsoCTPDockPosition.msoCTPDockPositionBottom, MsoCTPDockPosition.msoCTPDockPositionFloating, MsoCTPDockPosition.msoCTPDockPositionLeft, MsoCTPDockPosition.msoCTPDockPositionRight, MsoCTPDockPosition.msoCTPDockPositionTop
                    _QcDockPosInspector = value
                Case Else
                    _QcDockPosInspector = MsoCTPDockPosition.msoCTPDockPositionRight
            End Select
        End Set
    End Property


    Friend Property SkipImapSync() As Boolean
        Get

            ' When a store handler exists and no IMAP store is loaded, the getter reports True
            ' whatever was stored. WriteSettings_User saves the field, not this getter, so the
            ' user's stored choice survives.
            If _Stores IsNot Nothing AndAlso Not _Stores.IsImapStoreLoaded Then
                Return True 'SkipImapSync = TRUE OK
            End If
            Return _SkipImapSync
        End Get
        Set(ByVal value As Boolean)
            _SkipImapSync = value
        End Set
    End Property

    Friend Property KeepFoldersOpen() As Boolean
        Get
            Return _KeepFoldersOpen
        End Get
        Set(ByVal value As Boolean)
            _KeepFoldersOpen = value
        End Set
    End Property

    Friend ReadOnly Property SyncData() As SyncHelper.Data
        Get
            Return _SyncData
        End Get
    End Property

    ''' <summary>
    ''' Maps the license state to 0..3. The checks run in order, so an expired or locked demo
    ''' returns 0 before the demo test can return 1. A license that matches none of the tests also
    ''' returns 0.
    ''' </summary>
    Friend Function GetLicenseInfoForQc() As Integer
        If PrideTorLicense.License.IsDemoExpiredOrLocked Then
            Return 0 'msoFalse
        ElseIf PrideTorLicense.License.IsDemo(True) Then
            Return 1 'vbMsoTrialState
        ElseIf PrideTorLicense.License.IsEnterprise Then
            Return 3 'PrideTorLicense.Edition.License.Enterprise
        ElseIf PrideTorLicense.License.IsProfessional Then
            Return 2 'PrideTorLicense.Edition.License.Professional
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Builds a user id from the current user's default address. It prefers the SMTP address;
    ''' otherwise it uses the mail address with the characters that
    ''' PrideTor.File.ReplaceInvalidChars rejects replaced by "_". Any error is logged and "" is
    ''' returned. WriteSettings_LanServer uses the result as a file name.
    ''' </summary>
    Private Function GetDefaultUserId() As String
        Try
            Dim Mailadr As String = ""
            Dim SmtpCode As String = ""
            Dim Smtp As String = ""
            Dim Multipart As Boolean = False
            Dim Names As Collection = Nothing
            PrideTor.Dimdo.GetCurrentUserDefaultSmtpAdr(SmtpCode, Mailadr, Smtp, Multipart, Names)
            If Smtp.Length > 0 Then
                Return Smtp
            ElseIf Mailadr.Length > 0 Then
                Return PrideTor.File.ReplaceInvalidChars(Mailadr, "_")
            End If
        Catch ex As Exception
            Log.WriteMsg(ex)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Loads everything in a fixed order: the user file, then the common file, then the last sync
    ''' configuration. Each exception is caught and logged here, including the one raised when an
    ''' asynchronous read is already running, so no failure reaches the caller.
    ''' </summary>
    Friend Sub Read(ByVal readAsync As Boolean)
        Try
            ReadSettings_User()
            ReadSettings_Common()
            ' Reads the last sync configuration from SyncData.LocalLastConfigFullname into
            ' SyncData.ConfigOld. This runs whether or not the Ent5 feature is licensed.
            Dim ic As New SyncConfig.IniFile
            ic.Read(Me.SyncData.LocalLastConfigFullname, Me.SyncData.ConfigOld, SyncWorker.SyncConfigType.SyncConfigLastConfig)

            If PrideTorLicense.License.IsFeatureAllowed(PrideTorLicense.LicenseExt.FeaturesEnum.Ent5, False) Then
                If readAsync Then
                    ' Before a new background read starts, the previous read's outcome is checked.
                    ' If ThrowLastException raises an exception, the handler below logs it and no
                    ' new read starts.
                    If Not SyncHelper.Data.Reader.AsyncMethod.IsRunning Then
                        SyncHelper.Data.Reader.AsyncMethod.ThrowLastException()
                        Me.SyncData.ReadAsynchron()
                    Else
                        ' Caught by the handler at the end of Read and only logged.
                        Throw New PrideTor.Exceptions.AsyncRunningException(Nothing)
                    End If
                Else
                    Me.SyncData.ReadSynchron(False)
                End If
            End If

        Catch ex As Exception
            Log.WriteMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the machine-wide settings.ini. When the file is missing, only its path is recorded and
    ''' all common values keep their current values.
    ''' </summary>
    Private Sub ReadSettings_Common()
        Dim Fn As String
        Fn = PrideTor.Folder.GetFolderCommonAppData() & INI_NAME
        Dim ini As New PrideTorTask.IniFile(3, 1000, 3000)
        Dim seg As String = "[Default]"
        Dim v As Object = Nothing
        _CommonSettingsFullname = Fn

        If Not PrideTor.File.Exists(Fn) Then
            Return
        End If

        ini.Read(Fn)
        'Sync
        If PrideTorLicense.License.IsFeatureAllowed(PrideTorLicense.LicenseExt.FeaturesEnum.Ent5, False) Then
            ' Sync timing and the LAN root folder are read only with the Ent5 feature; otherwise
            ' SyncData keeps its own values.
            seg = "[Sync]"
            Me.SyncData.WaitForLockedDataMin = PrideTor.Convert.StringToInteger(ini("WaitForLockedDataMin", seg))
            Me.SyncData.WaitForLockedDataMax = PrideTor.Convert.StringToInteger(ini("WaitForLockedDataMax", seg))
            seg = "[SyncLan]"
            Me.SyncData.Rootfolder = ini("RootFolder", seg)
        End If

        seg = "[Default]"
        v = ini("SupportAddress", seg)
        ' v is an Object, so Length is late-bound. An empty string, meaning the key is absent or
        ' blank, leaves the current value.
        If v.Length Then
            ThisApp.SupportAddress = v
        End If

        v = ini("ChunkSize", seg)
        If v.Length Then
            Me.ChunkSize = PrideTor.Convert.StringToInteger(v)
        End If

    End Sub

    ''' <summary>
    ''' Reads the per-user settings.ini. Each key is applied only when its text is non-empty, so
    ''' absent keys keep their current values. Numbers and flags go through the property setters, so
    ''' stored values out of range are clamped or ignored as those setters decide. A missing file
    ''' skips everything, including the side files read near the end.
    ''' </summary>
    Private Sub ReadSettings_User()
        Dim Fn As String
        Fn = PrideTor.Folder.GetFolderUserAppData() & INI_NAME
        Dim ini As New PrideTorTask.IniFile(3, 1000, 3000)
        Dim seg As String = "[Default]"
        Dim v As Object = Nothing
        _UserSettingsFullname = Fn

        If Not PrideTor.File.Exists(Fn) Then
            Return
        End If

        ini.Read(Fn)
        'Default
        v = ini("UserId", seg)
        ' Replaces the id that the constructor derived from the default address.
        If v.Length Then
            Me.SyncData.UserId = v
        End If

        v = ini("SkipImapSync", seg)
        If v.Length Then
            Me.SkipImapSync = PrideTor.Convert.StringToBool(v)
        End If

        v = ini("KeepFoldersOpen", seg)
        If v.Length Then
            Me.KeepFoldersOpen = PrideTor.Convert.StringToBool(v)
        End If

        v = ini("IgnoreUNC", seg)
        If v.Length Then
            Me.IgnoreUNC = PrideTor.Convert.StringToBool(v)
        End If

        v = ini("DisplayQcOnStartupExplorer", seg)
        If v.Length Then
            Me.DisplayQcOnStartupExplorer = PrideTor.Convert.StringToBool(v)
        End If

        v = ini("DisplayQcOnStartupInspector", seg)
        If v.Length Then
            Me.DisplayQcOnStartupInspector = PrideTor.Convert.StringToBool(v)
        End If

        v = ini("QcDockPosExplorer", seg)
        If v.Length Then
            ' The integer is assigned to the enum-typed property, whose setter turns unknown
            ' positions into the right side.
            Me.QcDockPosExplorer = PrideTor.Convert.StringToInteger(v)
        End If

        v = ini("QcWidthExplorer", seg)
        If v.Length Then
            Me.QcWidthExplorer = PrideTor.Convert.StringToInteger(v)
        End If

        v = ini("QcHeightExplorer", seg)
        If v.Length Then
            Me.QcHeightExplorer = PrideTor.Convert.StringToInteger(v)
        End If

        v = ini("QcDockPosInspector", seg)
        If v.Length Then
            Me.QcDockPosInspector = PrideTor.Convert.StringToInteger(v)
        End If

        v = ini("QcWidthInspector", seg)
        If v.Length Then
            Me.QcWidthInspector = PrideTor.Convert.StringToInteger(v)
        End If

        v = ini("QcHeightInspector", seg)
        If v.Length Then
            Me.QcHeightInspector = PrideTor.Convert.StringToInteger(v)
        End If

        v = ini("PrintWhat", seg)
        If v.Length Then
            Me.PrintWhat = PrideTor.Convert.StringToInteger(v)
        End If

        v = ini("PrintItems", seg)
        If v.Length Then
            Me.PrintItems = PrideTor.Convert.StringToInteger(v)
        End If

        v = ini("MaxCountHitlist", seg)
        If v.Length Then
            Me.MaxCountHitlist = PrideTor.Convert.StringToInteger(v)
        End If

        v = ini("ViewFilter", seg)
        If v.Length Then
            Me.ViewFilter = PrideTor.Convert.StringToBool(v)
        End If

        v = ini("ItemsListHeight", seg)
        If v.Length Then
            ' A public field with no range check, so a stored value below ItemsListMinHeight is
            ' kept as it is.
            Me.ItemsListHeight = PrideTor.Convert.StringToInteger(v)
        End If

        v = ini("CSVDelimiter", seg)
        If v.Length Then
            Me.CSVDelimiter = v
        End If

        'ForceCategorization
        seg = "[ForceCategorization]"

        ' Each item type has its own key. The integer goes to a setter that drops any value
        ' outside 0..2.
        v = ini("ForceCategoryForAppointmentItem", seg)
        If v.Length Then
            Me.ForceCategoryForAppointmentItem = PrideTor.Convert.StringToInteger(v)
        End If

        v = ini("ForceCategoryForContactItem", seg)
        If v.Length Then
            Me.ForceCategoryForContactItem = PrideTor.Convert.StringToInteger(v)
        End If

        v = ini("ForceCategoryForDistlistItem", seg)
        If v.Length Then
            Me.ForceCategoryForDistlistItem = PrideTor.Convert.StringToInteger(v)
        End If

        v = ini("ForceCategoryForJournalItem", seg)
        If v.Length Then
            Me.ForceCategoryForJournalItem = PrideTor.Convert.StringToInteger(v)
        End If

        v = ini("ForceCategoryForMailItem", seg)
        If v.Length Then
            Me.ForceCategoryForMailItem = PrideTor.Convert.StringToInteger(v)
        End If

        v = ini("ForceCategoryForMeetingItem", seg)
        If v.Length Then
            Me.ForceCategoryForMeetingItem = PrideTor.Convert.StringToInteger(v)
        End If

        v = ini("ForceCategoryForPostItem", seg)
        If v.Length Then
            Me.ForceCategoryForPostItem = PrideTor.Convert.StringToInteger(v)
        End If

        v = ini("ForceCategoryForReportItem", seg)
        If v.Length Then
            Me.ForceCategoryForReportItem = PrideTor.Convert.StringToInteger(v)
        End If

        v = ini("ForceCategoryForSharingItem", seg)
        If v.Length Then
            Me.ForceCategoryForSharingItem = PrideTor.Convert.StringToInteger(v)
        End If

        v = ini("ForceCategoryForTaskItem", seg)
        If v.Length Then
            Me.ForceCategoryForTaskItem = PrideTor.Convert.StringToInteger(v)
        End If

        v = ini("ForceCategoryForTaskRequestItem", seg)
        If v.Length Then
            Me.ForceCategoryForTaskRequestItem = PrideTor.Convert.StringToInteger(v)
        End If

        seg = "[AutoCategory]"

        v = ini("AutoCatForUnknownAddress", seg)
        If v.Length Then
            ' The list uses ";" as its separator, so commas in the stored text become separators:
            ' "a,b;c" becomes "a;b;c".
            v = v.Replace(",", ";")
            Me.AutoCatForUnknownAddress.Data = v
        End If

        ' DoNotAutoCatIf is read before DoAutoCat, whose setter clears it on False. With this
        ' order, a stored DoAutoCat of false overrides a stored DoNotAutoCatIf of true.
        v = ini("DoNotAutoCatIf", seg)
        If v.Length Then
            Me.DoNotAutoCatIf = PrideTor.Convert.StringToBool(v)
        End If

        v = ini("DoAutoCat", seg)
        If v.Length Then
            Me.DoAutoCat = PrideTor.Convert.StringToBool(v)
        End If

        ' The folder ids and the path are copied without the non-empty test, so an empty entry in
        ' the file clears an id already held in memory.
        v = ini("AutoCatFolder1EntryID", seg)
        _AutoCatFolder1EntryID = v

        v = ini("AutoCatFolder1StoreID", seg)
        _AutoCatFolder1StoreID = v

        v = ini("AutoCatFolder2EntryID", seg)
        _AutoCatFolder2EntryID = v

        v = ini("AutoCatFolder2StoreID", seg)
        _AutoCatFolder2StoreID = v

        v = ini("AutoCatInbox2Path", seg)
        _AutoCatInbox2Path = v

        v = ini("AutoCatItemsReceivedWithin", seg)
        If v.Length Then
            Me.AutoCatItemsReceivedWithin = PrideTor.Convert.StringToInteger(v)
        End If

        v = ini("DelayAutoCategorize", seg)
        If v.Length Then
            Me.DelayAutoCategorize = PrideTor.Convert.StringToInteger(v)
        End If

        v = ini("ExecuteDisabledRules", seg)
        If v.Length Then
            Me.ExecuteDisabledRules = PrideTor.Convert.StringToBool(v)
        End If

        seg = "[CategoryFilter]"
        v = ini("MaxCountCategoryFilter", seg)
        If v.Length Then
            ' Goes through the private setter, so 0 or a negative number becomes 1.
            Me.MaxCountCategoryFilter = PrideTor.Convert.StringToInteger(v)
        End If

        ' The side files are read only when settings.ini exists, because the method returns early
        ' otherwise.
        ReadAutoCatBlacklist()
        ReadAutoCatRules()
        ReadCategorySearchFile()

        seg = "[Default]"
        v = ini("DebugMode", seg)
        If v.Length Then
            ' DebugMode is a read-only property, so the field is set directly.
            _DebugMode = PrideTor.Convert.StringToBool(v)
        End If

        v = ini("ShowExplorerCommandbar", seg)
        If v.Length Then
            Me.ShowExplorerCommandbar = PrideTor.Convert.StringToBool(v)
        End If

        v = ini("ShowInspectorCommandbar", seg)
        If v.Length Then
            Me.ShowInspectorCommandbar = PrideTor.Convert.StringToBool(v)
        End If

    End Sub

    ''' <summary>
    ''' Replaces the blacklist content with the whole text of AutoCatBlacklist.txt. On any error the
    ''' error is logged and the list keeps what it had.
    ''' </summary>
    Private Sub ReadAutoCatBlacklist()
        Try
            Dim fn, folder As String
            folder = PrideTor.Folder.GetFolderUserAppData()
            fn = folder & AUTOCAT_BLACKLIST
            Dim fc As New PrideTor.File(fn)
            _AutoCatBlacklist.Data = fc.Read()
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The same pattern as ReadAutoCatBlacklist, for AutoCatRules.txt.
    ''' </summary>
    Private Sub ReadAutoCatRules()
        Try
            Dim fn, folder As String
            folder = PrideTor.Folder.GetFolderUserAppData()
            fn = folder & AUTOCAT_RULES
            Dim fc As New PrideTor.File(fn)
            _AutoCatRules.Data = fc.Read()
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Friend, so it can be called again later to reload the search list from QcFilter.txt. Errors
    ''' are logged and leave the list unchanged.
    ''' </summary>
    Friend Sub ReadCategorySearchFile()
        Try
            Dim fn, folder As String
            folder = PrideTor.Folder.GetFolderUserAppData()
            fn = folder & CATEGORY_SEARCH_FILE
            Dim fc As New PrideTor.File(fn)
            _CategorySearchList.Data = fc.Read()
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Each flag selects one target. The common file is written first, then the per-user server
    ''' configuration, then the user file with its side files. There is no exception handling here,
    ''' so failures from the writers reach the caller.
    ''' </summary>
    Friend Sub Write(ByVal SaveUser As Boolean, ByVal SaveCommon As Boolean, ByVal SaveServer As Boolean)
        If SaveCommon Then
            WriteSettings_Common()
        End If
        ' The server write is skipped when no LAN root folder is set, even if it was requested.
        If SaveServer AndAlso Me.SyncData.Rootfolder.Length > 0 Then
            WriteSettings_LanServer()
        End If

        If SaveUser Then
            WriteSettings_User()
        End If
    End Sub


    Private Sub WriteSettings_Common()

        Dim key As String = ""
        Dim Fn As String = ""
        ' The path is recomputed on every write, which also records it for
        ' CommonSettingsIsReadOnly.
        _CommonSettingsFullname = PrideTor.Folder.GetFolderCommonAppData() & INI_NAME
        Fn = _CommonSettingsFullname
        Dim ini As New PrideTorTask.IniFile(3, 1000, 3000)
        ' The existing file is loaded first, so the write starts from its current contents rather
        ' than from an empty file.
        ini.Read(Fn)

        If PrideTorLicense.License.IsFeatureAllowed(PrideTorLicense.LicenseExt.FeaturesEnum.Ent5, False) Then
            'Sync
            key = "[Sync]"
            ' Written only with the Ent5 feature, matching the read side.
            ini("WaitForLockedDataMin", key) = Me.SyncData.WaitForLockedDataMin
            ini("WaitForLockedDataMax", key) = Me.SyncData.WaitForLockedDataMax
            key = "[SyncLan]"
            ini("Rootfolder", key) = Me.SyncData.Rootfolder
        End If

        key = "[Default]"
        ' Written on every save, so default values become explicit entries once the file has been
        ' saved.
        ini("SupportAddress", key) = ThisApp.SupportAddress
        ini("ChunkSize", key) = Me.ChunkSize
        ini.Write()
    End Sub

    ''' <summary>
    ''' Mirrors ReadSettings_User key by key. A key added to one method needs the same section and
    ''' name in the other.
    ''' </summary>
    Private Sub WriteSettings_User()
        Dim key As String = ""
        Dim Fn As String = ""
        _UserSettingsFullname = PrideTor.Folder.GetFolderUserAppData() & INI_NAME
        Fn = _UserSettingsFullname
        Dim ini As New PrideTorTask.IniFile(3, 1000, 3000)
        ini.Read(Fn)

        'Default
        key = "[Default]"
        ini("UserId", key) = Me.SyncData.UserId
        ' The field is written rather than the property, because the getter may report True only
        ' because no IMAP store is loaded.
        ini("SkipImapSync", key) = PrideTor.Misc.Abs(_SkipImapSync)
        ini("KeepFoldersOpen", key) = PrideTor.Misc.Abs(Me.KeepFoldersOpen)
        ini("IgnoreUNC", key) = PrideTor.Misc.Abs(Me.IgnoreUNC)
        ini("DisplayQcOnStartupExplorer", key) = PrideTor.Misc.Abs(Me.DisplayQcOnStartupExplorer)
        ini("DisplayQcOnStartupInspector", key) = PrideTor.Misc.Abs(Me.DisplayQcOnStartupInspector)
        ini("QcDockPosExplorer", key) = Me.QcDockPosExplorer
        ini("QcWidthExplorer", key) = Me.QcWidthExplorer
        ini("QcHeightExplorer", key) = Me.QcHeightExplorer
        ini("QcDockPosInspector", key) = Me.QcDockPosInspector
        ini("QcWidthInspector", key) = Me.QcWidthInspector
        ini("QcHeightInspector", key) = Me.QcHeightInspector
        ini("PrintWhat", key) = Me.PrintWhat
        ini("PrintItems", key) = Me.PrintItems
        ini("MaxCountHitlist", key) = Me.MaxCountHitlist
        ini("ViewFilter", key) = PrideTor.Misc.Abs(Me.ViewFilter)
        ini("ItemsListHeight", key) = Me.ItemsListHeight
        ini("CSVDelimiter", key) = Me.CSVDelimiter

        'ForceCategorization
        key = "[ForceCategorization]"
        ini("ForceCategoryForAppointmentItem", key) = Me.ForceCategoryForAppointmentItem
        ini("ForceCategoryForContactItem", key) = Me.ForceCategoryForContactItem
        ini("ForceCategoryForDistlistItem", key) = Me.ForceCategoryForDistlistItem
        ini("ForceCategoryForJournalItem", key) = Me.ForceCategoryForJournalItem
        ini("ForceCategoryForMailItem", key) = Me.ForceCategoryForMailItem
        ini("ForceCategoryForMeetingItem", key) = Me.ForceCategoryForMeetingItem
        ini("ForceCategoryForPostItem", key) = Me.ForceCategoryForPostItem
        ini("ForceCategoryForReportItem", key) = Me.ForceCategoryForReportItem
        ini("ForceCategoryForSharingItem", key) = Me.ForceCategoryForSharingItem
        ini("ForceCategoryForTaskItem", key) = Me.ForceCategoryForTaskItem
        ini("ForceCategoryForTaskRequestItem", key) = Me.ForceCategoryForTaskRequestItem

        key = "[AutoCategory]"
        ' The trimmed form of the list is saved here; it is read back with commas turned into ";".
        ini("AutoCatForUnknownAddress", key) = Me.AutoCatForUnknownAddress.DataTrimmed

        ini("DoNotAutoCatIf", key) = PrideTor.Misc.Abs(Me.DoNotAutoCatIf)
        ini("DoAutoCat", key) = PrideTor.Misc.Abs(Me.DoAutoCat)

        ' The raw ids and path are written, so saving does not trigger the Outlook folder lookups
        ' in the folder properties.
        ini("AutoCatFolder1EntryID", key) = _AutoCatFolder1EntryID
        ini("AutoCatFolder1StoreID", key) = _AutoCatFolder1StoreID
        ini("AutoCatFolder2EntryID", key) = _AutoCatFolder2EntryID
        ini("AutoCatFolder2StoreID", key) = _AutoCatFolder2StoreID
        ini("AutoCatInbox2Path", key) = _AutoCatInbox2Path

        ini("AutoCatItemsReceivedWithin", key) = Me.AutoCatItemsReceivedWithin
        ini("DelayAutoCategorize", key) = Me.DelayAutoCategorize
        ini("ExecuteDisabledRules", key) = PrideTor.Misc.Abs(Me.ExecuteDisabledRules)

        key = "[CategoryFilter]"
        ini("MaxCountCategoryFilter", key) = Me.MaxCountCategoryFilter

        key = "[Default]"
        ini("DebugMode", key) = PrideTor.Misc.Abs(Me.DebugMode)
        ini("ShowExplorerCommandbar", key) = PrideTor.Misc.Abs(Me.ShowExplorerCommandbar)
        ini("ShowInspectorCommandbar", key) = PrideTor.Misc.Abs(Me.ShowInspectorCommandbar)


        ini.Write()

        ' The side files are written after settings.ini. Each writer clears its list's Changed
        ' flag afterwards, and none of them catches errors.
        WriteAutoCatBlacklist()
        WriteAutoCatRules()
        WriteCategorySearchFile()
    End Sub

    ''' <summary>
    ''' Saves the user's sync configuration to a per-user file on the LAN server, only with the Ent5
    ''' feature and only when it differs from the server default. The file name is the user id plus
    ''' ".ini" inside ListItemConfigFolder, so user id "user1" gives ListItemConfigFolder &amp;
    ''' "user1.ini". An empty user id or folder skips the write.
    ''' </summary>
    Private Sub WriteSettings_LanServer()
        Dim seg As String = ""
        Dim Fn As String = ""
        If PrideTorLicense.License.IsFeatureAllowed(PrideTorLicense.LicenseExt.FeaturesEnum.Ent5, False) Then
            With Me.SyncData.ServerData
                Dim cu As SyncConfig = Me.SyncData.ServerData.ConfigUser
                Dim ini As New SyncConfig.IniFile
                ' Compare is checked against the default configuration. When it returns True,
                ' nothing is written, so a user whose settings match the default gets no file of
                ' their own.
                If Not cu.Compare(.ConfigDefault, False) Then
                    seg = Me.SyncData.UserId
                    If seg.Length > 0 Then
                        If .ListItemConfigFolder.Length > 0 Then
                            Fn = .ListItemConfigFolder & seg & ".ini"
                            ini.Write(Fn, cu)
                        End If
                    End If
                End If
            End With
        End If
    End Sub

    Private Sub WriteAutoCatBlacklist()
        Dim fn, folder As String
        folder = PrideTor.Folder.GetFolderUserAppData()
        fn = folder & AUTOCAT_BLACKLIST
        Dim fc As New PrideTor.File(fn)
        fc.Write(_AutoCatBlacklist.Data(), False)
        ' Marks the list as saved; this line runs only when the write above did not throw.
        _AutoCatBlacklist.Changed = False
    End Sub

    Private Sub WriteAutoCatRules()
        Dim fn, folder As String
        folder = PrideTor.Folder.GetFolderUserAppData()
        fn = folder & AUTOCAT_RULES
        Dim fc As New PrideTor.File(fn)
        fc.Write(_AutoCatRules.Data(), False)
        ' As for the blacklist, the Changed flag is cleared only after a write that did not throw.
        _AutoCatRules.Changed = False
    End Sub

    Friend Sub WriteCategorySearchFile()
        ' The search list is cut to MaxCountCategoryFilter by removing its last, oldest entries.
        ' Example: 18 entries with a maximum of 15 removes the last 3 before saving.
        While _CategorySearchList.Count > _MaxCountCategoryFilter
            _CategorySearchList.Remove(_CategorySearchList.Count)
        End While
        Dim fn, folder As String
        folder = PrideTor.Folder.GetFolderUserAppData()
        fn = folder & CATEGORY_SEARCH_FILE
        Dim fc As New PrideTor.File(fn)
        fc.Write(_CategorySearchList.Data(), False)
        ' After this line the list on disk and in memory hold at most MaxCountCategoryFilter
        ' entries, and the list counts as unchanged.
        _CategorySearchList.Changed = False
    End Sub


    ''' <summary>
    ''' Creates SyncData first, because the readers, the writers and ServerConfigIsReadOnly use it.
    ''' With the Ent5 feature, the user id starts as the default address from GetDefaultUserId, and
    ''' a UserId in the user file replaces it later during Read. The store handler is optional. A
    ''' failure while creating it is logged and leaves _Stores as Nothing.
    ''' </summary>
    Friend Sub New(ByVal InitStoreHandler As Boolean)
        _SyncData = New SyncHelper.Data

        If PrideTorLicense.License.IsFeatureAllowed(PrideTorLicense.LicenseExt.FeaturesEnum.Ent5, False) Then
            Me.SyncData.UserId = GetDefaultUserId()
        End If

        Try
            If InitStoreHandler Then
                _Stores = New Stores
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub

    Friend ReadOnly Property DebugMode() As Boolean
        Get
            Return _DebugMode
        End Get
    End Property

    ''' <summary>
    ''' Checks the user settings.ini in the user application data folder, whether or not Read or
    ''' Write has recorded its path yet.
    ''' </summary>
    Friend Function IsReadOnly() As Boolean
        Return IsReadOnly(PrideTor.Folder.GetFolderUserAppData() & INI_NAME)
    End Function

    ''' <summary>
    ''' Splits the name into its directory and file name, asks
    ''' PrideTor.Folder.UserCanCreateOrEditFile and returns the opposite. For an empty name no
    ''' branch returns a value, so the function yields False, the default Boolean value.
    ''' </summary>
    Friend Function IsReadOnly(ByVal Fullname As String) As Boolean
        Dim Name As String = ""
        Dim Path As String = ""
        ' Length is an Integer used as a condition, so any non-zero length counts as True.
        If Fullname.Length Then
            Dim fi As New PrideTor.File(Fullname)
            Path = fi.Directory.FullName
            Name = fi.Name
            Return Not PrideTor.Folder.UserCanCreateOrEditFile(Path, Name)
        End If
    End Function

    ''' <summary>
    ''' Within this class, only the local value is used, as the starting value of FileSource.
    ''' </summary>
    Friend Enum FileSourceEnum
        FileSourceLocal = 0
        FileSourceFTP = 1
    End Enum

    ''' <summary>
    ''' Public fields read from and written to [Default] in the user file.
    ''' </summary>
    Friend ShowExplorerCommandbar As Boolean = True
    Friend ShowInspectorCommandbar As Boolean = True

    Friend ViewFilter As Boolean
    ''' <summary>
    ''' Starts at ItemsListMinHeight, which is 270, and is replaced by any non-empty ItemsListHeight
    ''' in the user file.
    ''' </summary>
    Friend ItemsListHeight As Integer = Me.ItemsListMinHeight ' Contains Browser plus ListItems plus DescriptionGrid
#Region "Toolbar preselected buttons"
    ''' <summary>
    ''' Not loaded or saved by this class.
    ''' </summary>
    Friend MRUOptions As ToolStripButton = Nothing
#End Region

End Class

' Holds the main window's state: flags for loading, closing and event suppression, the data
' objects it works with, sort and filter settings, and fixed column indexes for two separate
' column layouts. The constructor only builds the designer-defined controls.
Imports Microsoft.Office.Interop
Imports CategoryManager.PrideTor
Imports CategoryManager.PrideTorFlexGrid
Imports C1.Win.C1FlexGrid.Classic

Partial Friend Class frmMain
    Implements PrideTor.IControlResource
    Implements IFormSize

#Region "private variables"
    'form buttons and menus
    Friend WithEvents mnuMapFolders As System.Windows.Forms.ToolStripMenuItem

    'resize
    Private _FrmSize As New PrideTor.FormSize(Me)

    'flags
    Private _isLoading As Boolean = True
    Private _isLoaded As Boolean = False
    Private _isClosing As Boolean = False
    ''' <summary>
    ''' Starts as True, unlike the other two ignore flags, so event suppression is already on from
    ''' construction.
    ''' </summary>
    Private _IgnoreEvent As Boolean = True
    Private _IgnoreChangeEvent As Boolean = False
    Private _IgnoreSortEvent As Boolean = False
    ''' <summary>
    ''' Also starts as True, so splitter moves are ignored from construction.
    ''' </summary>
    Private _ignoreSplitterMove As Boolean = True

    'data objects
    Friend WithEvents _SyncHelper As SyncHelper
    ''' <summary>
    ''' Being WithEvents, assigning an object here hooks up its Handles-clause handlers, and setting
    ''' it back to Nothing unhooks them.
    ''' </summary>
    Private WithEvents _Categories As Categories = Nothing
    Private _MyApp As Application = Nothing
    Private _OutlookItems As OutlookItems = Nothing
    Private _fmFind As frmReplace = Nothing
    Private _Actions As Actions = Nothing
    Private _Position As GridPosition = Nothing
    Private _Folders As FolderPicker.Selection = Nothing
    Private _RestoreFolders As FolderPicker.Selection = Nothing
    Private _SortCategories As PrideTorFlexGrid.SortData = Nothing
    Private _SortItems As PrideTorFlexGrid.SortData = Nothing
    Private _CategoryBeforeSort As Category = Nothing
    Private _FilterSettings As New FilterSettings
    Private _CalledByQc As Boolean
    Private _SelectedTypes As MasterlistPermissions.CategoryType
    Private _MRUExport As New FilePath("")
    Private _MRUImport As New FilePath("")
    Private _BatchModeRuns As Boolean = False
    Private _DragItem As DragDropData = Nothing
    Private _Reading As Boolean
    Private _NoCatSort As Boolean = False
    Private _ContextSenderMouseClick As Boolean = False
    Private _Tooltip As String = ""

    'GridDraw object
    Private _GdSort As PrideTorFlexGrid.GridDraw = Nothing

#End Region

#Region "constants"
    'column constants to use with the indexer (column name)
    'and with column index
    Private Const col_Name As Integer = 0
    Private Const col_Color As Integer = 1
    Private Const col_ML As Integer = 2
    Private Const col_Private As Integer = 3
    Private Const col_Member As Integer = 4

    Private Const idx_NoCat As Integer = 1

    ''' <summary>
    ''' A second set of indexes that starts again at 0, so its values overlap the first set and the
    ''' two must not be mixed.
    ''' </summary>
    Private Const col_Icon As Integer = 0
    Private Const col_Subject As Integer = 1
    Private Const col_Date As Integer = 2
    Private Const col_Cats As Integer = 3
    Private Const col_Folder As Integer = 4


#End Region

    ''' <summary>
    ''' InitializeComponent creates the designer controls, so it must run before anything uses them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class

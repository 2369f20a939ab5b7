' Declares the state of a Windows Forms user control that exposes the interface
' PrideTor.IControlResource: its toolbar and menu items, its FlexGrid controls, and the fields
' that track groups, the masterlist, the selection, search, sorting and filtering. Every field
' starts from a fixed default: flags are False, strings are empty, and object references are
' either Nothing or a fresh instance. The constructor first builds the controls through
' InitializeComponent and then points fg1 at the same grid object as fg. Dispose releases the
' component container before the base control.
Imports CategoryManager.PrideTor

Imports C1.Win.C1FlexGrid.Classic

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class QCCtrl
    Inherits System.Windows.Forms.UserControl
    Implements PrideTor.IControlResource

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure MyBase.Dispose runs even if disposing the component
        ' container throws.
        Try
            ' The container is disposed only on an explicit Dispose call (disposing = True), not
            ' on the finalizer path. The Nothing check covers the case where no components were
            ' ever added.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    Friend WithEvents cboSearch As System.Windows.Forms.ComboBox
    Friend WithEvents Toolbar As System.Windows.Forms.ToolStrip
    Friend WithEvents txtFree As System.Windows.Forms.TextBox
    Friend WithEvents fgNoList As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
    Friend WithEvents fgSort As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
    Friend WithEvents tdEdit As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents tbCopyCategories As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tbPasteCategories As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tdMasterlist As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents tbMasterlistAdd As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tbMasterlistRemove As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tdGroup As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents tbGroupAdd As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tbGroupRemove As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tdFilter As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents tbFilterCondition As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tbFilterCondEqual As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tbFilterCondUnequal As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tbFilterCondContainsNot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tbFilterCondIsEmpty As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tbFilterCondIsNotEmpty As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tbFilterJoin As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tbFilterJoinAnd As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tbFilterJoinOr As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tbFilterApply As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tbFilterReset As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents imlToolbar As System.Windows.Forms.ImageList
    Friend WithEvents imlColor As System.Windows.Forms.ImageList
    Friend WithEvents tbAssignGroup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tbDelFromItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator

#Region "FlexGrid Columns"
    ''' <summary>
    ''' fg is declared through the Classic wrapper type, while fg1 below is declared as the base
    ''' C1FlexGrid type. After construction both refer to one control, so events raised by that grid
    ''' reach handlers attached through either variable.
    ''' </summary>
    Friend WithEvents fg As C1FlexGridClassic
    Private WithEvents fg1 As C1.Win.C1FlexGrid.C1FlexGrid
#End Region
#Region "Members"

    ''' <summary>
    ''' Stays Nothing until a parent window is assigned, so any code using it must allow for that.
    ''' </summary>
    Private _Parent As PrideTor.IOutlookWindow = Nothing

    Private _IsInit As Boolean = False

    Private _IgnoreUpdateEvent As Boolean = False
    Private _IgnoreSelChange As Boolean = False
    Private _IgnoreEvent As Boolean = False
    Private _IgnoreSaveSetting As Boolean = False

    Private _UpdateGroups As Boolean = False

    Private _EditIsRunning As Boolean = False

    Private _LastGroupSelected As String = ""
    Private _LicenseInfo As Integer = 0
    Private _CanEditPublicGroups As Boolean
    Private _CanAddToMasterlist As Boolean

    Private _PublicGroups As CategoryGroups = Nothing
    Private _PrivateGroups As CategoryGroups = Nothing
    Private _Masterlist As CategoryList = Nothing
    ''' <summary>
    ''' The CountedList is created with the argument 20 when the control is constructed, so it never
    ''' starts out as Nothing.
    ''' </summary>
    Private _SelectedCategories As New CountedList(20)
    Private _SelectedItems As New Collection

    Private _DataWriter As New DataWriter

    Private _RowSelection As New Selection '<< current selection in masterlist
    Private _RowSelectionBeforeSearch As New Selection '<< master list selections before search
    ''' <summary>
    ''' This flag decides whether the selection saved in _RowSelectionBeforeSearch should be
    ''' restored. Both selections are created up front, so they are never Nothing.
    ''' </summary>
    Private _RestoreBeforeSearch As Boolean = False

    Private WithEvents License As New PrideTorLicense.License

    Private _ToolTipCategoryName As ToolTip = Nothing

#Region "Default Columns"

    ''' <summary>
    ''' These are default column positions, 0 to 7, one per grid column. Each index is distinct, and
    ''' code that reads grid cells through these fields follows any change made to them.
    ''' </summary>
    Private _ColCheck As Integer = 0
    Private _ColColor As Integer = 1
    Private _ColSearch As Integer = 2
    Private _ColSortCheck As Integer = 3
    Private _ColPrivate As Integer = 4
    Private _ColML As Integer = 5
    Private _ColGroup As Integer = 6
    Private _ColName As Integer = 7

#End Region
#Region "Colors"

    Private FC_IDLE As Color = Color.LightGray
    Private FC_STARTENTER As Color = Color.Black
    ''' <summary>
    ''' Both group background colours start as the system Window colour, so rows look the same until
    ''' one of them is changed.
    ''' </summary>
    Private BC_ThisGroup As Color = Color.FromKnownColor(KnownColor.Window)
    Private BC_NotThisGroup As Color = Color.FromKnownColor(KnownColor.Window)

#End Region
#Region "Search"

    Private _ActiveSearch As Boolean = False
    Private _SearchAllCategories As Boolean = False
    Private _SearchString As String = ""

#End Region

    ''' <summary>
    ''' No sort order, together with column index -1 (which is not a valid column), means that no
    ''' column is sorted yet.
    ''' </summary>
    Private _CurrentSortOrder As SortSettings = SortSettings.flexSortNone
    Private _CurrentColSort As Integer = -1

    Private _FilterIsSet As Boolean = False

    Private _Tooltip As String = ""

#End Region

    ''' <summary>
    ''' The order matters. The assignment copies whatever reference fg holds at that moment, so it
    ''' has to come after InitializeComponent. If it ran earlier, fg1 would be left as Nothing and
    ''' its event handlers would not be attached.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' fg1 is the same grid as fg, so its CellChecked handler is wired from the start.
        fg1 = fg
    End Sub

End Class

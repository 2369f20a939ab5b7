' Turns a chosen set of Outlook folder trees into categories: each folder name becomes a category
' coloured by its depth, and every item gets the names of its folder and all its ancestor folders
' as categories. The user first picks top-level folders in cmdRoot_Click, which fills
' _FirstLevelFolders and enables OK. cmdOK_Click then runs MapFolders, which walks each tree
' through the recursive LoopFolders overload and AssignCategories, and sets up one category group
' per top-level folder. Per-level colours live in _Colors and are shown in the grid. They are
' loaded from and saved to an INI file by ReadSettings and WriteSettings, and the grid's cell
' button edits them.
Imports C1.Win.C1FlexGrid.Classic
Imports Outlook = Microsoft.Office.Interop.Outlook

Friend Class frmMapGalmevio
    Implements PrideTor.IControlResource

    Private _owner As System.Windows.Forms.IWin32Window = Nothing
    Private _parent As Object = Nothing
    Private _isLoaded As Boolean = False
    Private _ignoreEvent As Boolean = False

    Private Const INI_NAME As String = "MapColors.ini"

    Private _FirstLevelFolders As Microsoft.VisualBasic.Collection = Nothing
    Private _Folders As FolderPicker.Selection = Nothing
    ''' <summary>
    ''' One entry per folder level: index 0 to 24 holds levels 1 to 25, matching grid rows 1 to 25.
    ''' Each Color is the colour picker's index plus one.
    ''' </summary>
    Private _Colors(24) As LevelColor
    Private _Categories As Categories = Nothing
    Private _ColorPicker As ColorPickerDialog = Nothing
    Private _Statistic As FolderStatistic = Nothing
    ''' <summary>
    ''' The group being filled during a walk. LoopFolders replaces it at each level-1 folder, so
    ''' deeper folders rely on their top-level folder having been visited first.
    ''' </summary>
    Private _Groups As CategoryGroups
    Private _CurrGroup As CategoryGroup = Nothing

    ''' <summary>
    ''' When True, an item's existing categories are dropped and only the folder-path names are
    ''' written. The value comes from the INI file.
    ''' </summary>
    Private _ReplaceExistingCategories As Boolean = False

    ''' <summary>
    ''' Column indexes assigned in InitGrid: c_Name is 0 and c_Color is 1.
    ''' </summary>
    Private c_Name As Integer
    Private c_Color As Integer

#Region " Display "
    Friend Shadows Function Display( _
            Optional ByVal parent As Object = Nothing, _
            Optional ByVal owner As System.Windows.Forms.IWin32Window = Nothing) _
            As System.Windows.Forms.DialogResult

        Dim DialogResult As System.Windows.Forms.DialogResult = Windows.Forms.DialogResult.None

        Try
            _owner = owner
            _parent = parent

            ' The numbers are resource ids that match the texts returned by GetResource.
            Me.Tag = New PrideTor.ControlsTT.ControlDescription(2000)
            cmdOK.Tag = New PrideTor.ControlsTT.ControlDescription(2001)
            cmdCancel.Tag = New PrideTor.ControlsTT.ControlDescription(2002)
            lblColor.Tag = New PrideTor.ControlsTT.ControlDescription(2003)
            fg.Tag = New PrideTor.ControlsTT.GridColDescription(0, 2004, 2005)
            cmdRoot.Tag = New PrideTor.ControlsTT.ControlDescription(2006)
            lblInfo.Tag = Nothing
            PrideTor.ControlsTT.LabelControls(Me, New ToolTip())

            Dim App As Application = ThisApp.Application
            _Categories = App.Categories
            _ColorPicker = New ColorPickerDialog()
            _Groups = App.PrivateGroups
            lblInfo.Text = ""

            ' Settings must be read before InitGrid, because the grid's colour column is filled
            ' from _Colors.
            ReadSettings()
            InitGrid()
            EnableControls()
            ' Blocks until the dialog closes; the folder picking and mapping run inside the event
            ' handlers during this modal loop.
            DialogResult = Me.ShowDialog(owner)

            If DialogResult = Windows.Forms.DialogResult.OK Then
                Try
                Catch ex As Exception
                    PrideTor.Log.WriteMsg(ex)
                    MsgBox(Err.Description, MsgBoxStyle.Information)
                End Try
            End If

            Return DialogResult

        Catch ex As Exception
            ' The form is closed before the exception is rethrown, so a setup failure leaves no
            ' open dialog behind.
            Me.Close()
            Throw
        Finally
            Try
                If Not _ColorPicker Is Nothing Then
                    _ColorPicker.Close()
                    _ColorPicker = Nothing
                End If
            Catch ex As Exception
            End Try
        End Try

    End Function
#End Region

    Private Sub MapFolders()

        ' The current event and undo flags are saved here so they can be put back exactly after
        ' the bulk update, on both the success path and the error path.
        Dim FireItemEventsSave As Boolean = _Categories.FireItemEvents
        Dim FireMemberEventsSave As Boolean = _Categories.FireMemberEvents
        Dim IsEditLocked As Boolean
        Dim SkipUndoRedo As Boolean = _Categories.SkipUndoRedo
        Dim SkipRefreshAllQC As Boolean = _Categories.SkipRefreshAllQC

        Try
            ' Editing stays locked for the whole run; Finally unlocks it only when LockEdit
            ' reported that a lock was taken.
            IsEditLocked = _Categories.LockEdit(True)
            _Categories.FireItemEvents = False
            _Categories.FireMemberEvents = False
            _Categories.SkipRefreshAllQC = True
            _Categories.SkipUndoRedo = True

            ' An error in one folder tree is logged and the loop goes on with the next top-level
            ' folder. The flags are still restored and Save still runs.
            For i As Integer = 1 To _FirstLevelFolders.Count
                Try
                    ' Each top-level folder starts with an empty name list, so path names never
                    ' carry over from one tree to the next.
                    LoopFolders(_FirstLevelFolders(i), 1, New PrideTor.DataListUnique(";"))
                Catch ex As Exception
                    PrideTor.Log.WriteMsg(ex)
                End Try
            Next

            _Categories.FireItemEvents = FireItemEventsSave
            _Categories.FireMemberEvents = FireMemberEventsSave
            _Categories.SkipRefreshAllQC = SkipRefreshAllQC
            _Categories.SkipUndoRedo = SkipUndoRedo

            _Categories.Save()
            ' Clearing the selection makes EnableControls disable OK, so the same trees cannot be
            ' mapped twice without picking them again.
            _FirstLevelFolders = Nothing
            lblInfo.Text = GetResource(2009)
            EnableControls()

        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            _Categories.FireItemEvents = FireItemEventsSave
            _Categories.FireMemberEvents = FireMemberEventsSave
            _Categories.SkipRefreshAllQC = SkipRefreshAllQC
            _Categories.SkipUndoRedo = SkipUndoRedo
            If IsEditLocked Then IsEditLocked = _Categories.UnlockEdit()
            MsgBox(ex.Message, MsgBoxStyle.Information)

        Finally
            If IsEditLocked Then IsEditLocked = _Categories.UnlockEdit()
        End Try

    End Sub

    ''' <summary>
    ''' Gathers counts for one root into _Statistic, creating it on first use. For a root with two
    ''' children, one of which has its own child, the result is Subfolders 2, Folders 4 and Levels
    ''' 3.
    ''' </summary>
    Private Sub GetFolderStatistic(ByVal Folder As Outlook.Folder)
        Dim Folders As Outlook.Folders = Folder.Folders
        If _Statistic Is Nothing Then
            _Statistic = New FolderStatistic()
            _Statistic.RootName = Folder.Name
        End If
        _Statistic.Subfolders += Folders.Count
        LoopFolders(Folder, 1, _Statistic)
    End Sub

    ''' <summary>
    ''' Counts every folder in the tree, including the root, into Statistic.Folders.
    ''' Statistic.Levels ends up as the greatest depth reached, with the root at the Level passed
    ''' in.
    ''' </summary>
    Private Sub LoopFolders(ByVal Folder As Outlook.Folder, _
                            ByVal Level As Integer, _
                            ByRef Statistic As FolderStatistic)

        Dim Folders As Outlook.Folders = Folder.Folders

        If Level > Statistic.Levels Then Statistic.Levels = Level
        Statistic.Folders += 1
        Level += 1

        For i As Integer = 1 To Folders.Count
            LoopFolders(Folders.Item(i), Level, Statistic)
        Next

    End Sub

    ''' <summary>
    ''' Walks one folder tree. It creates the category for each folder if none exists, adds it to
    ''' the current group, and tags the folder's items with ThisLevelCategories. That list holds the
    ''' names from the top-level folder down to this folder.
    ''' </summary>
    Private Sub LoopFolders(ByVal Folder As Outlook.Folder, _
                            ByVal Level As Integer, _
                            ByVal ThisLevelCategories As PrideTor.DataListUnique)

        Dim Folders As Outlook.Folders = Folder.Folders
        Dim Category As Category = Nothing
        Dim CategoryName As String
        Dim Styles As PrideTor.DataListUnique

        CategoryName = Folder.Name
        Category = _Categories.Item(CategoryName, True)
        If Category Is Nothing Then
            ' Level picks the colour at index Level - 1, so depths 1 to 25 use the 25 configured
            ' colours. The stored value is picker index plus one, hence the subtraction.
            Dim Color As Integer = _Colors(Level - 1).Color
            Category = _Categories.Add(CategoryName, True, False, "", Color - 1, -2)
        End If
        If Level = 1 Then _CurrGroup = _Groups.Add(CategoryName)
        _CurrGroup.Append(Category.GetCategoryListItem)

        ' Example: in Inbox\Projects\Alpha, the items of Alpha receive the names Inbox, Projects
        ' and Alpha as one ";"-separated list.
        ThisLevelCategories.Add(Category.Name)
        AssignCategories(Folder, ThisLevelCategories)

        Level += 1
        For i As Integer = 1 To Folders.Count
            ' Each child gets its own copy of the path list, so one sibling's name never reaches
            ' another sibling's items.
            Styles = New PrideTor.DataListUnique(";")
            Styles.Add(ThisLevelCategories)
            LoopFolders(Folders.Item(i), Level, Styles)
        Next

    End Sub

    ''' <summary>
    ''' Writes the path categories to every item in the folder through Redemption, saving each item.
    ''' An exception stops the remaining items of this folder only: it is caught here, so
    ''' LoopFolders still goes on into the subfolders.
    ''' </summary>
    Private Sub AssignCategories(ByVal Folder As Outlook.Folder, _
                                 ByVal ThisLevelCategories As PrideTor.DataListUnique)

        Dim RDOItem As Redemption.RDOMail = Nothing
        Dim ThisLevelCategoriesItem As PrideTor.DataListUnique

        Try
            If Folder.Items.Count = 0 Then
                Exit Sub        ' Obsolete, da kein 'for each' durchlaufen wird.
            End If

            'Redemption erforderlich!
            Dim rdoFolder As Redemption.RDOFolder = PrideTor.Dimdo.GetRdoFolder(Folder)
            Dim rdoItems As Redemption.RDOItems = rdoFolder.Items
            Dim FolderCategories As PrideTor.DataListUnique = Nothing
            Dim ItemCategories As PrideTor.DataListUnique = Nothing
            Dim AssignedCategories As String = Nothing

            For i As Integer = 1 To rdoItems.Count
                RDOItem = rdoItems.Item(i)

                If Not _ReplaceExistingCategories Then
                    ' Merge mode: a fresh list is built from the path names followed by the item's
                    ' current cleaned categories, so the item keeps its own categories.
                    ThisLevelCategoriesItem = New PrideTor.DataListUnique(";")
                    ThisLevelCategoriesItem.Add(ThisLevelCategories)
                    ItemCategories = New PrideTor.DataListUnique(";")
                    ItemCategories.Data = PrideTor.Outlook.GetCleanCategories(RDOItem.Categories)
                    ThisLevelCategoriesItem.Add(ItemCategories)
                Else
                    ' Replace mode uses the shared path list directly; it is only read here, never
                    ' changed.
                    ThisLevelCategoriesItem = ThisLevelCategories
                End If

                RDOItem.Categories = ThisLevelCategoriesItem.DataTrimmed
                RDOItem.Save()
            Next

        Catch ex As Exception
            ' Logs the folder path and the subject of the item being processed. Each lookup sits
            ' in its own Try, with a fallback text, so a failing lookup cannot hide the original
            ' error.
            PrideTor.Log.WriteMsg(ex)
            Dim Info As String = Nothing
            Try
                Info = Folder.FolderPath
            Catch
            Finally
                If Info Is Nothing Then Info = "error"
                PrideTor.Log.WriteMsg("Folder", Info)
            End Try
            Try
                Info = Nothing
                If Not RDOItem Is Nothing Then Info = RDOItem.Subject
            Catch
            Finally
                If Info Is Nothing Then Info = "unknown"
                PrideTor.Log.WriteMsg("Item", Info)
            End Try
        End Try

    End Sub

    Private Sub InitGrid()

        Try
            Dim Index As Integer
            Dim i As Integer

            ' Suppresses the grid event handlers while the layout and cell values are set.
            _ignoreEvent = True

            fg.Cols = 2
            Index = -1
            Index += 1 : c_Name = Index
            Index += 1 : c_Color = Index

            fg.FixedCols = 0
            ' One fixed header row plus 25 data rows; data row n shows level n and maps to
            ' _Colors(n - 1).
            fg.Rows = 26
            fg.FixedRows = 1

            ThisApp.Settings.GetGridDefaultValues(fg)
            fg.ExtendLastCol = False
            fg.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None

            fg.ColAlignment(c_Name) = AlignmentSettings.flexAlignLeftCenter
            fg.ColAlignment(c_Color) = AlignmentSettings.flexAlignCenterCenter
            fg.Cell(CellPropertySettings.flexcpAlignment, 0, c_Name) = AlignmentSettings.flexAlignLeftCenter
            fg.Cell(CellPropertySettings.flexcpAlignment, 0, c_Color) = AlignmentSettings.flexAlignCenterCenter

            ' The name column takes the grid width minus 86, leaving room for the 60-wide colour
            ' column.
            fg.ColWidth(c_Name) = fg.Width - 86
            fg.ColWidth(c_Color) = 60

            PrideTorFlexGrid.CreateColImageMap(fg, c_Color, imlColor, C1.Win.C1FlexGrid.ImageAlignEnum.CenterCenter, False)

            For i = 0 To _Colors.Length - 1
                Index = i + 1
                ' The row labels are fixed German text and do not go through GetResource.
                fg.TextMatrix(Index, c_Name) = "Ebene " & Index
                fg.TextMatrix(Index, c_Color) = _Colors(i).Color.ToString()
            Next

        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        Finally
            _ignoreEvent = False
        End Try

    End Sub

    ''' <summary>
    ''' Loads the flag and the 25 level colours from MapColors.ini in the common application data
    ''' folder. A level whose value is missing or not an integer gets its own level number as
    ''' colour; for example, a missing Level_3 becomes 3.
    ''' </summary>
    Private Sub ReadSettings()

        Dim ConfigFileFolder As String = PrideTor.Folder.GetFolderCommonAppData
        Dim ConfigFile As String = ConfigFileFolder & INI_NAME
        Dim ini As New PrideTorTask.IniFile(3, 1000, 3000)
        Dim Key As String
        Dim KeyFound As Boolean
        Dim Section As String
        Dim Value As Object
        Dim lColor As Integer

        Section = "[Default]"
        Value = Nothing
        ini.Read(ConfigFile)
        If PrideTor.File.Exists(ConfigFile) Then
            Value = ini.Item("ReplaceExistingCategories", Section)
            ' An empty value leaves the flag at its current value.
            If Value.Length Then _ReplaceExistingCategories = PrideTor.Convert.StringToBool(Value)
            Section = "[Colors]"
            For i As Integer = 1 To 25
                Key = "Level_" & i.ToString()
                Value = ini.Item(Key, Section)
                If Integer.TryParse(Value.ToString(), lColor) Then
                    KeyFound = True
                    _Colors(i - 1) = New LevelColor(lColor, Key)
                Else
                    _Colors(i - 1) = New LevelColor(i, Key)
                End If
            Next
        End If

        ' Runs when the file is absent or when no level value parsed. All 25 levels are reset to
        ' colours 1 to 25, and WriteSettings then stores them.
        If Not KeyFound Then
            Section = "[Colors]"
            For i As Integer = 1 To 25
                Key = "Level_" & i.ToString()
                ini.Item(Key, Section) = i.ToString()
                lColor = i
                _Colors(i - 1) = New LevelColor(lColor, Key)
            Next
            WriteSettings()
        End If

    End Sub

    ''' <summary>
    ''' Reads the existing file first, so that entries not set here keep their values, then writes
    ''' the flag and each level colour under its LevelColor.Key ("Level_1" to "Level_25").
    ''' </summary>
    Private Sub WriteSettings()

        Dim ConfigFileFolder As String = PrideTor.Folder.GetFolderCommonAppData
        Dim ConfigFile As String = ConfigFileFolder & INI_NAME
        Dim ini As New PrideTorTask.IniFile(3, 1000, 3000)
        Dim Key As String
        Dim Section As String

        Section = "[Default]"
        ini.Read(ConfigFile)
        ini.Item("ReplaceExistingCategories", Section) = PrideTor.Misc.Abs(_ReplaceExistingCategories)
        Section = "[Colors]"
        For i As Integer = 1 To 25
            Key = _Colors(i - 1).Key
            ini.Item(Key, Section) = _Colors(i - 1).Color
        Next
        ini.Write()

    End Sub

#Region " Event Handler "
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        Try
            Me.Cursor = Cursors.WaitCursor
            ' All controls are disabled while the mapping runs; Finally re-enables them, with OK
            ' depending on the selection.
            EnableControls(True)

            MapFolders()

            Me.Cursor = Cursors.Default

        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            Me.Cursor = Cursors.Default
            MsgBox(Err.Description, MsgBoxStyle.Information)
        Finally
            EnableControls()
        End Try

    End Sub

    Private Sub cmdRoot_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRoot.Click

        Try

            Try
                Dim FolderPicker As New FolderPicker()
                Dim Folders As FolderPicker.Selection = Nothing
                Dim FolderPickerItem As FolderPicker.SelectionItem = Nothing
                Dim Folder As Outlook.Folder = Nothing

                ' The previous selection is passed in as the starting selection.
                Folders = FolderPicker.PickFolder(_Folders, Me, True, "", False, True, False)


                Me.Cursor = Cursors.WaitCursor

                ' A cancelled or empty pick keeps the earlier selection and folder list unchanged.
                If Not Folders Is Nothing AndAlso Folders.Count > 0 Then
                    _Folders = Folders
                    _Statistic = Nothing
                    _FirstLevelFolders = New Collection

                    For i As Integer = 1 To Folders.Count
                        FolderPickerItem = Folders.Item(i)
                        ' Each picked entry is resolved to a live folder from its entry and store
                        ' ids; _FirstLevelFolders is 1-based like every VB Collection.
                        Folder = PrideTor.Outlook.GetFolderByID(FolderPickerItem.EntryID, FolderPickerItem.StoreID)
                        _FirstLevelFolders.Add(Folder)
                    Next

                    ' The 2008 text has a {0} placeholder that receives the folder count.
                    If _FirstLevelFolders.Count > 0 Then lblInfo.Text = String.Format(GetResource(2008), _FirstLevelFolders.Count) Else lblInfo.Text = GetResource(2007)
                End If

                Me.Cursor = Cursors.Default

            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
                Me.Cursor = Cursors.Default
                MsgBox(Err.Description, MsgBoxStyle.Information)
            End Try

        Finally
            EnableControls()
        End Try

    End Sub

    Private Sub fg_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles fg.BeforeEdit

        If _ignoreEvent Then Exit Sub

        Try
            ' Only the colour column is editable, and only after BeforeRowColChange has set its
            ' combo list.
            If e.Col <> c_Color Then e.Cancel = True Else e.Cancel = (fg.ColComboList(c_Color) = "")

        Catch ex As Exception
        End Try

    End Sub

    Private Sub fg_BeforeRowColChange(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs) Handles fg.BeforeRowColChange

        If _ignoreEvent Then Exit Sub

        Dim R As C1.Win.C1FlexGrid.CellRange

        Try
            R = e.NewRange
            ' In C1FlexGrid a combo list of "..." shows an ellipsis button in the cell, and
            ' clicking it raises CellButtonClick. The header row is excluded.
            If R.r1 >= fg.FixedRows Then fg.ColComboList(c_Color) = "..."

        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Opens the colour picker for a level row and stores the chosen colour in the grid, in _Colors
    ''' and in the INI file at once.
    ''' </summary>
    Private Sub fg_CellButtonClick(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles fg.CellButtonClick

        If _ignoreEvent Then Exit Sub

        Dim Color As Integer
        Dim X As Single
        Dim Y As Single

        Try

            If Integer.TryParse(fg.TextMatrix(e.Row, c_Color), Color) Then
                ' Grid values are picker index plus one: a cell showing 5 opens the picker at 4,
                ' and choosing 7 stores 8.
                Color -= 1
                X = Me.Left + fg.Left + fg.CellLeft
                ' Places the picker below the current cell, two and a half row heights under the
                ' cell's top edge.
                Y = Me.Top + fg.Top + fg.CellTop + 2.5 * fg.RowHeight(e.Row)
                Color = _ColorPicker.Display(Color, CInt(X), CInt(Y), Me)
                ' Only a returned value above -2 is taken; anything else leaves the level
                ' unchanged.
                If Color > -2 Then
                    Color += 1
                    fg.TextMatrix(e.Row, c_Color) = Color.ToString()
                    _Colors(e.Row - 1).Color = Color
                    WriteSettings()
                End If
            End If

        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try

    End Sub

#End Region

    Friend ReadOnly Property IsLoaded() As Boolean
        Get
            Return _isLoaded
        End Get
    End Property

    Friend ReadOnly Property MyParent() As Object
        Get
            Return _parent
        End Get
    End Property

    ''' <summary>
    ''' With disableAll, every direct child control is disabled. Otherwise every control is enabled
    ''' and OK is enabled only while at least one top-level folder is selected. Errors are ignored.
    ''' </summary>
    Private Sub EnableControls(Optional ByVal disableAll As Boolean = False)

        Try
            Dim enable As Boolean

            If disableAll Then
                For Each cntrl As System.Windows.Forms.Control In Me.Controls
                    cntrl.Enabled = False
                Next
            Else
                For Each cntrl As System.Windows.Forms.Control In Me.Controls
                    cntrl.Enabled = True
                Next
                enable = (Not _FirstLevelFolders Is Nothing AndAlso _FirstLevelFolders.Count > 0)
                cmdOK.Enabled = enable
            End If

        Catch
        End Try

    End Sub

    Private Sub Dialog_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        _isLoaded = False
    End Sub

    Private Sub Dialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        _isLoaded = True
    End Sub

    Public ReadOnly Property Formular() As System.Windows.Forms.Form Implements PrideTor.IControlResource.Formular
        Get
            Return Me
        End Get
    End Property

#Region " IControlResource "
    '---------------------------------------------------------
    ' Resource für alle Steuerelemente und andere Bezeichnungen
    '---------------------------------------------------------
    Public Function GetResource(ByVal Tag As Integer) As String Implements PrideTor.IControlResource.GetResource

        Dim id As Integer = 0
        Dim Resource As String = ""
        ' A Tag of 0 returns an empty string, and so does an id with no matching case.
        If Tag Then
            ' Language.Offset picks the text set: an offset of 0 gives the German texts at 2000 to
            ' 2009, and 10000 gives the English texts at 12000 to 12009.
            id = Tag + PrideTor.Language.Offset
            Select Case id
                Case 2000 : Resource = " Mapping von Ordnern zu Kategorien"
                Case 2001 : Resource = "&Kategorien erstellen"
                Case 2002 : Resource = "Beenden"
                Case 2003 : Resource = "&Farben für die Ebenen"
                Case 2004 : Resource = "Ordnerebene"
                Case 2005 : Resource = "Farbe"
                Case 2006 : Resource = "&Ordner der ersten Ebene wählen..."
                Case 2007 : Resource = "Keine Ordner ausgewählt"
                Case 2008 : Resource = "{0} Ordner der ersten Ebene ausgewählt."
                            Resource &= vbNewLine & vbNewLine & "Klicken Sie auf 'Kategorien erstellen', "
                            Resource &= "um das Mapping zu starten."
                Case 2009 : Resource = "Fertig"
                Case 12000 : Resource = " Mapping of folders to categories"
                Case 12001 : Resource = "&Create categories"
                Case 12002 : Resource = "Close"
                Case 12003 : Resource = "Colors for the &levels"
                Case 12004 : Resource = "Folder level"
                Case 12005 : Resource = "Color"
                Case 12006 : Resource = "&Select first level folders..."
                Case 12007 : Resource = "No folders selected"
                Case 12008 : Resource = "{0} first level folders selected."
                            Resource &= vbNewLine & vbNewLine & "Click 'Create categories' to start the mapping."
                Case 12009 : Resource = "Done"
            End Select
        End If
        Return Resource

    End Function
#End Region

    Public Sub New()

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Counters filled by the statistic overload of LoopFolders and by GetFolderStatistic.
    ''' </summary>
    Private Class FolderStatistic
        Friend RootName As String
        Friend Subfolders As Integer
        Friend Levels As Integer
        Friend Folders As Integer
    End Class
    ''' <summary>
    ''' Colour and INI key for one folder level.
    ''' </summary>
    Private Class LevelColor
        Friend Color As Integer
        Friend Key As String
        Public Sub New(ByVal c As Integer, ByVal k As String)
            Me.Color = c
            Me.Key = k
        End Sub

    End Class

End Class

' Shows and refreshes a category panel: a check-box grid of the categories in the chosen group, a
' group combo box, a search-history combo box and toolbar menus for editing, masterlist, group and
' filter actions. Init tags the controls with resource numbers, takes groups, masterlist and
' settings from the application, then styles the controls and loads the search history.
' DisplayGroups fills cboGroups through the hidden sort grid fgSort. DisplayCategories rebuilds fg
' from a group and marks the categories of the selected items as checked or grayed. It then sorts
' the rows, runs any active search again and restores the earlier selection by category name. The
' flags _IgnoreSelChange and _IgnoreSaveSetting hold back event-driven work while rows or the
' combo box are being rebuilt, and AssignCategory writes a single row's check state back to the
' selected items.
Imports CategoryManager.PrideTor
Imports CategoryManager.PrideTorFlexGrid
Imports CategoryManager.PrideTor.ControlsTT
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGrid.Classic
Imports CategoryManager.ThisApp
Imports CategoryManager.QcGlobal
Imports CategoryManager.SyncHelper
Imports CategoryManager.SyncWorker
Imports System.Collections.ObjectModel

Partial Public Class QCCtrl
    Inherits System.Windows.Forms.UserControl

#Region "Initialisation"
    ''' <summary>
    ''' Fills every field before InitControls and the list loaders run, and sets _IsInit last. Until
    ''' then FilterChanged returns at once, so filter events that arrive during setup are ignored.
    ''' </summary>
    Private Sub Init(ByVal owner As IOutlookWindow)
        _Parent = owner
        fg.FixedRows = 1
        fg.FixedCols = 0
        fg.Cols = 8
        ' The eight width entries match fg.Cols = 8; only the last column gets a non-zero value.
        fg.Tag = New GridColDescription(0, New Integer() {0, 0, 0, 0, 0, 0, 0, 2120})

        ' Each ControlDescription carries resource numbers. tdFilter's 3300 is the same resource
        ' that UpdateFilterToolbarButton loads as the default filter tooltip.
        tdEdit.Tag = New ControlDescription(0, 3000)
        tbAssignGroup.Tag = New ControlDescription(3002, 3003)
        tbDelFromItem.Tag = New ControlDescription(3004, 3005)
        tbCopyCategories.Tag = New ControlDescription(3006, 3007)
        tbPasteCategories.Tag = New ControlDescription(3008, 3009)

        tdMasterlist.Tag = New ControlDescription(0, 3100)
        tbMasterlistAdd.Tag = New ControlDescription(3102, 3103)
        tbMasterlistRemove.Tag = New ControlDescription(3104, 3105)

        tdGroup.Tag = New ControlDescription(0, 3200)
        tbGroupAdd.Tag = New ControlDescription(3202, 3203)
        tbGroupRemove.Tag = New ControlDescription(3204, 3205)

        tdFilter.Tag = New ControlDescription(0, 3300)
        tbFilterCondition.Tag = New ControlDescription(0, 3302)
        tbFilterCondEqual.Tag = New ControlDescription(3303)
        tbFilterCondUnequal.Tag = New ControlDescription(3304)
        tbFilterCondContainsNot.Tag = New ControlDescription(3305)
        tbFilterCondIsEmpty.Tag = New ControlDescription(3306)
        tbFilterCondIsNotEmpty.Tag = New ControlDescription(3307)
        tbFilterJoin.Tag = New ControlDescription(0, 3340)
        tbFilterJoinAnd.Tag = New ControlDescription(3341)
        tbFilterJoinOr.Tag = New ControlDescription(3342)

        tbFilterApply.Tag = New ControlDescription(3360, 3361)
        tbFilterReset.Tag = New ControlDescription(3362, 3363)

        ' Runs after all tags are assigned, over the whole Controls collection and with a new
        ' ToolTip.
        LabelUserControl(Me, Controls, New ToolTip)

        With ThisApp.Application
            _PublicGroups = .PublicGroups
            _PrivateGroups = .PrivateGroups
            _Masterlist = .Masterlist
        End With
        With ThisApp.Settings
            _LicenseInfo = .GetLicenseInfoForQc
            _LastGroupSelected = .DefaultGroup(owner.MsgClass)
        End With

        ' Permissions are read once here; MasterlistPermissionsChanged later overwrites these two
        ' flags with the same mapping.
        With New MasterlistPermissions
            _CanEditPublicGroups = .CanEditPublicGroups
            _CanAddToMasterlist = .AnyAddAllowed
        End With


        ' These steps depend on the fields filled above, for example the application settings used
        ' for the grid defaults and the search history.
        InitControls()
        LoadCategorySearchList()
        SetFreeBoxData(False)

        _IsInit = True
    End Sub

    ''' <summary>
    ''' Drops the references to shared application objects and to the selection state; any exception
    ''' during this is swallowed.
    ''' </summary>
    Friend Sub Release()
        Try
            _Parent = Nothing
            _PublicGroups = Nothing
            _PrivateGroups = Nothing
            _Masterlist = Nothing
            _SelectedCategories = Nothing
            _SelectedItems = Nothing
            _DataWriter = Nothing
            _RowSelection = Nothing
            _RowSelectionBeforeSearch = Nothing
            License = Nothing
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Toolbar images are looked up by key in imlToolbar; a missing key gives the item no image.
    ''' </summary>
    Private Sub InitControls()
        tdEdit.Image = imlToolbar.Images("email")
        tbAssignGroup.Image = imlToolbar.Images("cat_assign")
        tbDelFromItem.Image = imlToolbar.Images("cat_unassign")
        tbCopyCategories.Image = imlToolbar.Images("cat_copy")
        tbPasteCategories.Image = imlToolbar.Images("cat_paste")

        tdMasterlist.Image = imlToolbar.Images("masterlist")
        tbMasterlistAdd.Image = imlToolbar.Images("masterlist_add")
        tbMasterlistRemove.Image = imlToolbar.Images("masterlist_remove")

        tdGroup.Image = imlToolbar.Images("group")
        tbGroupAdd.Image = imlToolbar.Images("group_add")
        tbGroupRemove.Image = imlToolbar.Images("group_remove")

        tdFilter.Image = imlToolbar.Images("filter")
        tbFilterApply.Image = imlToolbar.Images("filter_with")
        tbFilterReset.Image = imlToolbar.Images("filter_clear")

        ' Grid
        With ThisApp.Settings
            ' Grid defaults are applied first, so the column widths, types and alignments set
            ' below override them.
            .GetGridDefaultValues(fg)
        End With
        fg.Editable = CType(-1, EditableSettings)
        fg.ExtendLastCol = True

        ' The check and color columns are fixed at 24 pixels, and ExtendLastCol stretches the last
        ' column over the remaining width.
        fg.ColWidth(_ColCheck) = 24
        fg.ColWidth(_ColColor) = 24
        fg.ColDataType(_ColCheck) = GetType(Boolean)
        fg.ColDataType(_ColSearch) = GetType(Boolean)
        fg.ColAlignment(_ColCheck) = AlignmentSettings.flexAlignCenterCenter
        fg.ColAlignment(_ColColor) = AlignmentSettings.flexAlignCenterCenter
        fg.ColAlignment(_ColName) = AlignmentSettings.flexAlignLeftCenter
        ' Row 0 is the only fixed row, so this aligns just the header cells, left and top, across
        ' all columns.
        fg.Cell(CellPropertySettings.flexcpAlignment, 0, 0, 0, fg.Cols - 1) = AlignmentSettings.flexAlignLeftTop

        ' Links the color column to imlColor; DisplayCategories writes GetColorValue results into
        ' that column as text.
        CreateColImageMap(fg, _ColColor, imlColor, C1.Win.C1FlexGrid.ImageAlignEnum.CenterCenter, False)

        ' These hidden columns are filled by DisplayCategories: _ColSortCheck is "1" for checked
        ' or grayed rows, _ColPrivate and _ColML hold 1 or 0 for private and in-masterlist, and
        ' _ColGroup holds 1 when the category belongs to the shown group.
        fg.ColHidden(_ColSearch) = True
        fg.ColHidden(_ColSortCheck) = True
        fg.ColHidden(_ColPrivate) = True
        fg.ColHidden(_ColML) = True
        fg.ColHidden(_ColGroup) = True

        ' No-selction-message
        Dim fnt As Font
        ' fgNoList is a single-cell grid that shows a message in large light-gray text on white;
        ' ShowMsgGrid swaps it with fg.
        With fgNoList
            .Editable = EditableSettings.flexEDNone
            .ExtendLastCol = True
            .Visible = False

            .FixedRows = 0
            .FixedCols = 0
            .Rows = 1
            .Cols = 1

            .ScrollBars = ScrollBars.None
            fnt = CType(.Cell(CellPropertySettings.flexcpFont, 0, 0), Font)
            ' Keeps the cell's font family and changes only the size, to 14.
            .Cell(CellPropertySettings.flexcpFont, 0, 0) = New Font(fnt.FontFamily.Name, 14)
            .BackColor = Color.White
            .BackColorSel = Color.White
            .ForeColor = Color.LightGray
            .ForeColorSel = Color.LightGray
            .TextMatrix(0, 0) = GetResource(2007)
            .Cell(CellPropertySettings.flexcpAlignment, 0, 0) = AlignmentSettings.flexAlignCenterTop
            .WordWrap = True
            .Visible = False
        End With
    End Sub
#End Region
    ''' <summary>
    ''' Only runs EnableControls again; no grid data is reloaded.
    ''' </summary>
    Friend Sub ClipboardChanged()
        EnableControls()
    End Sub


#Region "Toolbar Filter"

    ''' <summary>
    ''' Works like a radio group: all five condition items are cleared, then the given one is
    ''' checked and its text copied to the parent item. With Nothing, all stay unchecked and the
    ''' parent text is left as it was.
    ''' </summary>
    Private Sub CheckFilterConditionMenu(ByVal tb As ToolStripMenuItem)
        tbFilterCondEqual.Checked = False
        tbFilterCondUnequal.Checked = False
        tbFilterCondContainsNot.Checked = False
        tbFilterCondIsEmpty.Checked = False
        tbFilterCondIsNotEmpty.Checked = False

        If tb IsNot Nothing Then
            tb.Checked = True
            tbFilterCondition.Text = tb.Text
        End If
    End Sub

    ''' <summary>
    ''' Works the same way as CheckFilterConditionMenu, for the two join items.
    ''' </summary>
    Private Sub CheckFilterJoinMenu(ByVal tb As ToolStripMenuItem)
        tbFilterJoinAnd.Checked = False
        tbFilterJoinOr.Checked = False

        If tb IsNot Nothing Then
            tb.Checked = True
            tbFilterJoin.Text = tb.Text
        End If
    End Sub

    ''' <summary>
    ''' Mirrors a view filter in the filter menus and the toolbar button. With no argument it uses
    ''' the ViewFilter property instead. If Join is neither AND nor OR, tb stays Nothing and both
    ''' join items end up unchecked.
    ''' </summary>
    Friend Sub FilterChanged(Optional ByVal Filter As ViewFilter = Nothing)
        If Not _IsInit Then Return

        If Filter Is Nothing Then Filter = ViewFilter
        ' Without an explorer there is no view filter; EnableControls switches the filter menu off.
        If Filter Is Nothing Then
            EnableControls()
            Return
        End If
        Dim tb As ToolStripMenuItem = Nothing

        Select Case Filter.Join
            Case ViewFilter.JoinSetting.JoinAND
                tb = tbFilterJoinAnd
            Case ViewFilter.JoinSetting.JoinOR
                tb = tbFilterJoinOr
        End Select
        CheckFilterJoinMenu(tb)

        ' The Case Else resets tb, so the join item picked above is never passed on as a
        ' condition.
        Select Case Filter.Restriction
            Case ViewFilter.RestrictSetting.Equal
                tb = tbFilterCondEqual
            Case ViewFilter.RestrictSetting.Unequal
                tb = tbFilterCondUnequal
            Case ViewFilter.RestrictSetting.ContainsNot
                tb = tbFilterCondContainsNot
            Case ViewFilter.RestrictSetting.Empty
                tb = tbFilterCondIsEmpty
            Case ViewFilter.RestrictSetting.NotEmpty
                tb = tbFilterCondIsNotEmpty
            Case Else
                tb = Nothing
        End Select
        CheckFilterConditionMenu(tb)

        UpdateFilterToolbarButton(Filter)

        EnableControls()
    End Sub

    ''' <summary>
    ''' The clear-filter image, a filter description tooltip and an enabled reset button are used
    ''' only when the filter is both isMyView and isFilterSet. Every other case falls back to the
    ''' default image, resource 3300 and a disabled reset button.
    ''' </summary>
    Private Sub UpdateFilterToolbarButton(ByVal Filter As ViewFilter)
        Dim tbImg As System.Drawing.Image = Nothing
        Dim tt As String = ""

        If (Filter IsNot Nothing) AndAlso (Filter.isMyView AndAlso Filter.isFilterSet) Then
            tbImg = imlToolbar.Images("filter_clear")
            tt = GetCurrentFilterDescription()
            tbFilterReset.Enabled = True
        End If

        ' Because this tests the image and not the filter, a missing "filter_clear" key in
        ' imlToolbar also leads to the default state.
        If tbImg Is Nothing Then
            tbImg = imlToolbar.Images("filter")
            tt = GetResource(3300)
            tbFilterReset.Enabled = False
        End If

        tdFilter.Image = tbImg
        tdFilter.ToolTipText = tt
    End Sub

#End Region
    ''' <summary>
    ''' Uses the same mapping as Init, then updates the enabled states.
    ''' </summary>
    Friend Sub MasterlistPermissionsChanged(ByVal Permissions As MasterlistPermissions)
        _CanEditPublicGroups = Permissions.CanEditPublicGroups
        _CanAddToMasterlist = Permissions.AnyAddAllowed
        EnableControls()
    End Sub

    ''' <summary>
    ''' Redraws the current group and keeps the scroll position. The private flag of categories
    ''' missing from the masterlist depends on the sync direction, as computed in DisplayCategories.
    ''' </summary>
    Friend Sub SyncDirectionChanged()
        DisplayCategories(GetCurrentGroup, True)
        EnableControls()
    End Sub

#Region "Display categories and groups"

    ''' <summary>
    ''' Merges public and private groups into the hidden fgSort: column 0 holds "0" or "1" for
    ''' public or private, column 1 the sort text, and RowData the GroupItem. After sorting, the
    ''' GroupItems go into cboGroups in that order, and the last used group is selected.
    ''' </summary>
    Private Sub DisplayGroups()
        Dim i As Integer
        Dim j As Integer
        Dim tcg As CategoryGroups = Nothing
        Dim cg As CategoryGroup = Nothing
        Dim gi As GroupItem = Nothing

        Try
            ' Lower-cased once, so the match below ignores case.
            Dim lastGroup As String = LastGroupSelected.ToLower
            Dim lst As System.Windows.Forms.ComboBox.ObjectCollection = cboGroups.Items

            lst.Clear()

            fgSort.Rows = 0
            fgSort.Cols = 2
            fgSort.Visible = False

            ' j is one row index that runs on through both loops. It starts at -1 so the first
            ' group lands on row 0, while the group collections are read from index 1.
            j = -1

            ' Public categories
            tcg = _PublicGroups
            fgSort.Rows = tcg.Count
            For i = 1 To tcg.Count
                j += 1
                cg = tcg(i)
                gi = New GroupItem(cg.Name, False)

                fgSort.TextMatrix(j, 0) = "0"
                fgSort.TextMatrix(j, 1) = gi.DisplayName
                fgSort.RowData(j) = gi
            Next

            ' Private categories
            tcg = _PrivateGroups
            ' The grid grows before the private loop, so private rows follow the public ones. For
            ' example, 3 public and 2 private groups fill rows 0 to 2 and then 3 to 4.
            fgSort.Rows = fgSort.Rows + tcg.Count
            For i = 1 To tcg.Count
                j += 1
                cg = tcg(i)

                gi = New GroupItem(cg.Name, True)

                fgSort.TextMatrix(j, 0) = "1"
                ' Public rows sort by DisplayName, private rows by Name.
                fgSort.TextMatrix(j, 1) = gi.Name
                fgSort.RowData(j) = gi
            Next

            ' Sorts only on column 1, so public and private groups are mixed alphabetically.
            SortGrid(fgSort, 1, SortSettings.flexSortGenericAscending)

            Dim setIndex As Integer = -1

            For j = 0 To fgSort.Rows - 1
                gi = CType(fgSort.RowData(j), GroupItem)
                lst.Add(gi)

                ' Only the first match is taken, so when a public and a private group share a name
                ' the one sorted first wins.
                If (setIndex = -1) AndAlso (gi.Name.ToLower = lastGroup) Then
                    setIndex = j
                End If
            Next

            ' Setting SelectedIndex below can raise the combo box's change handling; this flag
            ' keeps it from saving the last group.
            _IgnoreSaveSetting = True   ' Temporarily no save of last Group

            ' With no groups the combo box is left with no selection.
            If lst.Count > 0 Then
                If setIndex = -1 Then setIndex = 0
                cboGroups.SelectedIndex = setIndex
            End If
        Finally
            _IgnoreSaveSetting = False
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds fg for a group. It first writes one row per category, then adds or checks the
    ''' categories of the selected items. After that it sorts, searches again and restores the
    ''' selection. The Finally block turns drawing and the selection-change flag back on even when
    ''' an error occurs.
    ''' </summary>
    Private Sub DisplayCategories(ByVal Cg As CategoryGroup, ByVal RestoreTopRow As Boolean)
        Dim NoContentBar As Boolean
        Dim MoveCat As Boolean
        Dim Cnt As Integer
        Dim i As Integer
        Dim Row As Integer
        Dim gd As New PrideTorFlexGrid.GridDraw
        Dim dl As CountedList.ListItem = Nothing
        Dim AddRestricted As Boolean
        Dim AddML As Boolean
        Dim scg As CategoryList = Nothing
        Dim ci As CategoryListItem = Nothing
        Dim mci As CategoryListItem = Nothing
        Dim CatName As String = ""
        Dim Text As String = ""
        Dim BaseCg As CategoryGroup = Nothing
        Dim state As C1.Win.C1FlexGrid.CheckEnum

        Try
            If Cg Is Nothing Then Return

            ' In search-all mode the rows come from all categories. BaseCg, the group chosen in
            ' the combo box, then decides which of those rows count as group members.
            If _SearchAllCategories AndAlso Not Cg.IsAllCategories Then Cg = _PrivateGroups.AllCategories

            scg = Cg.CategoryList
            _IgnoreSelChange = True
            gd.TurnOff(fg)

            ' Saved before the rows are cleared. The keys are the category names in RowData, so
            ' the selection survives the rebuild and resorting.
            StoreSelectedRows(RestoreTopRow)
            ' Resource 2200 is appended to the names of selected-item categories that are not in
            ' the masterlist.
            Text = GetResource(2200)

            Cnt = scg.Count
            ' Clears the grid down to the header row, then sizes it for Cnt data rows; with Cnt =
            ' 0 only the header is left.
            fg.FixedRows = 1
            fg.Rows = fg.FixedRows
            If Cnt <> 0 Then
                fg.Rows = fg.FixedRows + Cnt
            End If

            If _SearchAllCategories Then BaseCg = GetGroup(cboGroups.SelectedIndex)

            ' Starts on the last fixed row, so the first increment lands on row 1.
            Row = fg.FixedRows - 1
            For i = 1 To Cnt
                Row += 1
                ci = scg(i)

                fg1.SetCellCheck(Row, _ColCheck, CheckEnum.Unchecked)
                fg.TextMatrix(Row, _ColSortCheck) = ""
                fg.TextMatrix(Row, _ColColor) = CStr(GetColorValue(ci.Color))
                fg.TextMatrix(Row, _ColName) = ci.Name
                fg.TextMatrix(Row, _ColSearch) = CStr(False)

                If ci.IsPrivate Then
                    fg.TextMatrix(Row, _ColPrivate) = CStr(1)
                Else
                    fg.TextMatrix(Row, _ColPrivate) = CStr(0)
                End If
                ' Every group category counts as a masterlist entry here; only rows added below
                ' can get 0.
                fg.TextMatrix(Row, _ColML) = CStr(1)

                If Not _SearchAllCategories Then
                    fg.TextMatrix(Row, _ColGroup) = CStr(1)
                    fg.Cell(CellPropertySettings.flexcpFontItalic, Row, 0, Row, fg.Cols - 1) = False
                Else
                    ' A category missing from BaseCg gets _ColGroup 0 and an italic font across
                    ' the whole row.
                    If BaseCg.CategoryList(ci.Name) IsNot Nothing Then
                        fg.TextMatrix(Row, _ColGroup) = CStr(1)
                        fg.Cell(CellPropertySettings.flexcpFontItalic, Row, 0, Row, fg.Cols - 1) = False
                    Else
                        fg.TextMatrix(Row, _ColGroup) = CStr(0)
                        fg.Cell(CellPropertySettings.flexcpFontItalic, Row, 0, Row, fg.Cols - 1) = True
                    End If
                End If

                ' RowData holds the plain name, which AssignCategory and the selection restore use
                ' as the key.
                fg.RowData(Row) = ci.Name
            Next

            NoContentBar = False

            ' MoveCat is True only when the user's sync direction is Import. It becomes the
            ' private flag of rows added for categories that are not in the masterlist.
            With ThisApp.Settings.SyncData.ServerData.ConfigUser
                Select Case .SyncDirection
                    Case SyncDirection.Import
                        MoveCat = True
                    Case Else
                        MoveCat = False
                End Select
            End With

            ' For each category on the selected items there are three cases. If it is not in the
            ' masterlist, a row is added with the suffix, no color and _ColML 0. If it is in the
            ' masterlist but not in the grid, a row is added with the masterlist color and private
            ' flag. If it is already in the grid, that row is checked.
            If Not _SelectedCategories Is Nothing Then
                For Cnt = 0 To _SelectedCategories.Count - 1
                    dl = _SelectedCategories(Cnt)
                    mci = _Masterlist(dl.Name)

                    If mci Is Nothing Then
                        NoContentBar = True
                        AddML = True
                        AddRestricted = True
                    Else
                        AddML = False
                        ' Searches the name column from the first data row with a
                        ' case-insensitive, whole-cell match; -1 means the category is not in the
                        ' grid.
                        Row = fg.FindRow(dl.Name, fg.FixedRows, _ColName, False, True)
                        If Row = -1 Then
                            NoContentBar = True
                        Else
                            fg1.SetCellCheck(Row, _ColCheck, CheckEnum.Checked)
                            fg.TextMatrix(Row, _ColSortCheck) = "1"
                        End If
                    End If

                    ' Added rows are italic and get _ColGroup 0, and NoContentBar is reset so the
                    ' next category starts clean.
                    If NoContentBar Then
                        ' Leereintrag zur Content-Leiste hinzufügen.
                        fg.AddItem("")
                        Row = fg.Rows - 1
                        fg1.SetCellCheck(Row, _ColCheck, CheckEnum.Checked)
                        fg.TextMatrix(Row, _ColSortCheck) = "1"
                        If AddML Then
                            fg.TextMatrix(Row, _ColColor) = ""
                            fg.TextMatrix(Row, _ColName) = dl.Name & Text
                            fg.TextMatrix(Row, _ColPrivate) = CStr(PrideTor.Misc.Abs(MoveCat))
                            fg.TextMatrix(Row, _ColML) = CStr(0)
                            fg.RowData(Row) = dl.Name
                        Else
                            fg.TextMatrix(Row, _ColColor) = CStr(GetColorValue(mci.Color))
                            fg.TextMatrix(Row, _ColName) = dl.Name
                            If mci.IsPrivate Then
                                fg.TextMatrix(Row, _ColPrivate) = CStr(1)
                            Else
                                fg.TextMatrix(Row, _ColPrivate) = CStr(0)
                            End If
                            fg.TextMatrix(Row, _ColML) = CStr(1)
                            fg.RowData(Row) = dl.Name
                        End If
                        fg.TextMatrix(Row, _ColGroup) = CStr(0)
                        fg.TextMatrix(Row, _ColSearch) = CStr(False)
                        fg.Cell(CellPropertySettings.flexcpFontItalic, Row, 0, Row, fg.Cols - 1) = True
                        NoContentBar = False
                    End If

                    ' The state is Checked when every selected item carries the category,
                    ' otherwise Grayed. For example, with 3 items selected and the category on 2
                    ' of them, the row is grayed; both states sort as "1".
                    If dl.Count = _SelectedItems.Count Then
                        state = CheckEnum.Checked
                    Else
                        state = CheckEnum.Grayed
                    End If
                    fg1.SetCellCheck(Row, _ColCheck, state)
                    If state <> CheckEnum.Unchecked Then
                        fg.TextMatrix(Row, _ColSortCheck) = "1"
                    Else
                        fg.TextMatrix(Row, _ColSortCheck) = ""
                    End If
                Next
            End If

            ' Without an earlier sort, rows are ordered by name ascending; otherwise the user's
            ' last column and order are kept.
            If _CurrentSortOrder = SortSettings.flexSortNone Then
                _CurrentSortOrder = SortSettings.flexSortGenericAscending
            End If
            If _CurrentColSort = -1 Then
                _CurrentColSort = _ColName
            End If
            SortGrid(fg, _CurrentColSort, _CurrentSortOrder)

            ' Runs the active search again on the fresh rows.
            If _ActiveSearch Then Search()

            ' Drawing is turned back on before the selection is restored; the Finally block turns
            ' it on again on the error path.
            gd.TurnOn()

            _IgnoreSelChange = True
            RestoreSelectedRows()
            _IgnoreSelChange = False
        Finally
            If gd IsNot Nothing Then gd.TurnOn()
            _IgnoreSelChange = False
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Action 0 shows fg, 1 shows message 2007 and 2 shows message 2008 in fgNoList; other values
    ''' change nothing, and errors are swallowed.
    ''' </summary>
    Private Sub ShowMsgGrid(ByVal Action As Integer)
        Try
            Select Case Action
                Case 0 ' Hide NoList-Grid
                    fgNoList.Visible = False
                    fg.Visible = True
                Case 1 ' Grid anzeigen und fgNoList mit der Nachricht füllen
                    fgNoList.Visible = True
                    fg.Visible = False
                    fgNoList.TextMatrix(0, 0) = GetResource(2007)
                Case 2 ' Grid anzeigen und fgNoList mit der Nachricht füllen
                    fgNoList.Visible = True
                    fg.Visible = False
                    fgNoList.TextMatrix(0, 0) = GetResource(2008)
            End Select
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Acts only when items are selected. It drops both lists, forces a collection, then loads them
    ''' again through GetCurrentCategories for MyParent, so the next display reflects what was just
    ''' written.
    ''' </summary>
    Private Sub ReleaseSelectedItems()
        Try
            If (_SelectedItems IsNot Nothing) AndAlso (_SelectedItems.Count > 0) Then
                _SelectedCategories = Nothing
                _SelectedItems = Nothing

                GC.Collect() ' Enforces the final release.

                GetCurrentCategories(MyParent, _SelectedCategories, _SelectedItems)
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sends the row's name and check state, as a one-entry collection keyed by name, to
    ''' _DataWriter for all selected items. Only a checked row is added to the hitlist. Errors are
    ''' logged and shown, and the selection is always reloaded afterwards.
    ''' </summary>
    Private Sub AssignCategory(ByVal Row As Integer)
        Try
            Dim newCat As New PrideTor.DataListUnique(";")
            Dim Col As New Collection
            Dim Name As String = CStr(fg.RowData(Row))
            Dim DiagId As GridItem = New GridItem
            DiagId.Name = Name
            DiagId.State = fg.GetCellCheck(Row, _ColCheck)

            If DiagId.State = C1.Win.C1FlexGrid.CheckEnum.Checked Then
                newCat.Add(DiagId.Name)
            End If

            Col.Add(DiagId, Name)

            ' Save categories
            _DataWriter.Save(Col, _SelectedItems, MyParent.IsInspector)

            If newCat.Count > 0 Then
                AddToHitlist(newCat)
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        Finally
            ReleaseSelectedItems()
        End Try
    End Sub

    ''' <summary>
    ''' TopRow -1 means no scroll position is kept; a position is stored only when asked for and
    ''' when data rows exist. Rows whose RowData gives Nothing are skipped.
    ''' </summary>
    Private Sub StoreSelectedRows(ByVal RestoreTopRow As Boolean)
        Try
            Dim k As String = ""
            Dim i As Integer

            _RowSelection.Clear()

            If RestoreTopRow Then
                If fg.Rows > fg.FixedRows Then
                    _RowSelection.TopRow = fg.TopRow
                Else
                    _RowSelection.TopRow = -1
                End If
            Else
                _RowSelection.TopRow = -1
            End If

            For i = 0 To fg.SelectedRows - 1
                k = CStr(fg.RowData(fg.SelectedRow(i)))
                If Not k Is Nothing Then
                    _RowSelection.List.Add(k)
                End If
            Next
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Uses _RowSelection when _UpdateGroups is set or no pre-search restore is pending, otherwise
    ''' _RowSelectionBeforeSearch. It clears the current selection, scrolls back and selects each
    ''' stored name it still finds. The cursor goes to the first found row in list order, or to the
    ''' first data row when none is found.
    ''' </summary>
    Private Sub RestoreSelectedRows()
        Try
            Dim i As Integer
            Dim j As Integer
            Dim k As Integer

            ' With only the header row there is nothing to select or scroll.
            If fg.Rows = fg.FixedRows Then Return

            Dim Lst As QCCtrl.Selection = If(_UpdateGroups, _RowSelection, _
                                            If(Not _RestoreBeforeSearch, _RowSelection, _
                                                    _RowSelectionBeforeSearch))

            For i = 0 To fg.SelectedRows - 1
                fg.IsSelected(fg.SelectedRow(i)) = False
            Next

            If Lst.TopRow > -1 Then
                fg.TopRow = Lst.TopRow
            Else
                fg.TopRow = fg.FixedRows
            End If

            k = -1
            ' Bereich auswählen
            For i = 1 To Lst.List.Count
                j = fg.FindRow(Lst.List(i))
                If j > -1 Then
                    If k = -1 Then k = j
                    fg.IsSelected(j) = True
                End If
            Next

            If k = -1 Then
                k = fg.FixedRows
                fg.IsSelected(k) = True
            End If

            fg.Row = k
            fg.Col = _ColCheck
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Copies the stored search history into cboSearch in stored order; the stored list is read
    ''' from index 1, and Nothing leaves the combo box empty.
    ''' </summary>
    Private Sub LoadCategorySearchList()
        Try
            Dim i As Integer
            Dim lst As System.Windows.Forms.ComboBox.ObjectCollection = _
                                    cboSearch.Items
            Dim _Settings As Settings = ThisApp.Settings
            Dim dl As DataListUnique = _Settings.CategorySearchList

            lst.Clear()

            If dl IsNot Nothing Then
                ' The stored list holds the newest search first.
                For i = 1 To dl.Count
                    lst.Add(dl.Item(i))
                Next
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the term to the front of both the combo box and the stored list without duplicates.
    ''' For example, [a, b, c] with "b" becomes [b, a, c]. The combo lookup compares strings
    ''' exactly. If the stored list is Nothing, the error is only logged, after the combo box has
    ''' already changed.
    ''' </summary>
    Private Sub UpdateCategorySearchList(ByVal Search As String)
        Try
            Dim lst As System.Windows.Forms.ComboBox.ObjectCollection = _
                                    cboSearch.Items
            Dim i As Integer = lst.IndexOf(Search)
            If i >= 0 Then
                lst.RemoveAt(i)
                lst.Insert(0, Search)
            Else
                lst.Insert(0, Search)
            End If

            Dim _Settings As Settings = ThisApp.Settings
            Dim dl As DataListUnique = _Settings.CategorySearchList

            dl.Remove(Search)
            dl.InsertFirst(Search)
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub

End Class

Imports C1.Win.C1FlexGrid
Imports CategoryManager.ThisApp.CommonConstants

Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form
    Implements PrideTor.IControlResource
    Implements PrideTor.IFormSize

#Region " Display "

    ''' <summary>
    ''' Opens the dialog modeless. The model is taken from ThisApp.Application, the master list is
    ''' read again, and the Outlook folders kept from the last session (OpenedFolders) are opened
    ''' again; Nothing or an empty selection opens the dialog without Outlook items.
    ''' </summary>
    Friend Sub Display(ByVal Folders As FolderPicker.Selection)
        Try
            _isLoading = True
            _IgnoreEvent = True
            _ignoreSplitterMove = True

            _MyApp = ThisApp.Application
            _Categories = _MyApp.Categories
            _OutlookItems = _MyApp.OutlookItems
            _Actions = _MyApp.Actions
            _SyncHelper = _MyApp.SyncHelper
            If _FilterSettings Is Nothing Then _FilterSettings = New FilterSettings
            _SortCategories = New PrideTorFlexGrid.SortData(CatGrid.Name, SortFlags.Ascending)

            InitGrids()
            LabelForm()
            InitGridColWidths()
            HideProgressbar()

            ' Filter panel: every option on "all", every item type checked.
            optInUseAll.Checked = True
            optInListAll.Checked = True
            For i As Integer = 0 To lstItemFilter.Items.Count - 1
                lstItemFilter.SetItemChecked(i, True)
            Next
            cboCompareCatCount.SelectedIndex = _FilterSettings.AssignedCatIndex
            udFilterCatCount.Value = _FilterSettings.AssignedCatCount

            If Folders IsNot Nothing AndAlso Folders.Count > 0 Then _Folders = Folders
            DisplayMasterlist(DisplayAction.ML, False)
            DisplayFilterControls(ThisApp.Settings.ViewFilter AndAlso isOutlookFolderOpened())
            EnableControls()
            PrintStatus()

            _IgnoreEvent = False
            Me.Show()
            Me.Activate()

            ' The list height is restored once the form has its saved size.
            Try
                If ThisApp.Settings.ItemsListHeight > 0 Then spOuter.SplitterDistance = ThisApp.Settings.ItemsListHeight
            Catch ex As Exception
            End Try
        Finally
            _IgnoreEvent = False
            _ignoreSplitterMove = False
            _isLoading = False
        End Try
    End Sub

    ''' <summary>
    ''' Sets the Tags that PrideTor.ControlsTT reads (form 2002, menus 3000-3316, toolbar
    ''' 3404-3430, ctxCat 3500-3510, ctxItem 3600-3604, ctxDrop 3700/3702, filter panel 2021-2038
    ''' and 2200-2206) and labels the form. The context menus are labelled when they open.
    ''' </summary>
    Private Sub LabelForm()
        Dim tp As New ToolTip

        Me.Tag = New PrideTor.ControlsTT.ControlDescription(2002)

        ' Menu
        mnuFile.Tag = New PrideTor.ControlsTT.ControlDescription(3000)
        mnuFileSave.Tag = New PrideTor.ControlsTT.ControlDescription(3002)
        mnuFileClose.Tag = New PrideTor.ControlsTT.ControlDescription(3004)
        mnuEdit.Tag = New PrideTor.ControlsTT.ControlDescription(3100)
        mnuUndo.Tag = New PrideTor.ControlsTT.ControlDescription(3102)
        mnuRedo.Tag = New PrideTor.ControlsTT.ControlDescription(3104)
        mnuNewCat.Tag = New PrideTor.ControlsTT.ControlDescription(3106)
        mnuEditCat.Tag = New PrideTor.ControlsTT.ControlDescription(3108)
        mnuDelete.Tag = New PrideTor.ControlsTT.ControlDescription(3110)
        mnuDelFromItem.Tag = New PrideTor.ControlsTT.ControlDescription(3112, 3113)
        mnuDelFromML.Tag = New PrideTor.ControlsTT.ControlDescription(3114, 3115)
        mnuFind.Tag = New PrideTor.ControlsTT.ControlDescription(3116)
        mnuAssign.Tag = New PrideTor.ControlsTT.ControlDescription(3118)
        mnuUnassign.Tag = New PrideTor.ControlsTT.ControlDescription(3120)
        mnuView.Tag = New PrideTor.ControlsTT.ControlDescription(3200)
        mnuFilter.Tag = New PrideTor.ControlsTT.ControlDescription(3202)
        mnuFolder.Tag = New PrideTor.ControlsTT.ControlDescription(3204)
        mnuSelectFolder.Tag = New PrideTor.ControlsTT.ControlDescription(3206, 3207)
        mnuEditFolder.Tag = New PrideTor.ControlsTT.ControlDescription(3208, 3209)
        mnuCloseFolder.Tag = New PrideTor.ControlsTT.ControlDescription(3210, 3211)
        mnuRefresh.Tag = New PrideTor.ControlsTT.ControlDescription(3212)
        mnuTools.Tag = New PrideTor.ControlsTT.ControlDescription(3300)
        mnuCatGroups.Tag = New PrideTor.ControlsTT.ControlDescription(3302)
        mnuMapFolders.Tag = New PrideTor.ControlsTT.ControlDescription(3316)
        mnuCatList.Tag = New PrideTor.ControlsTT.ControlDescription(3304)
        mnuPrintCats.Tag = New PrideTor.ControlsTT.ControlDescription(3312)
        mnuExport.Tag = New PrideTor.ControlsTT.ControlDescription(3308)
        mnuImport.Tag = New PrideTor.ControlsTT.ControlDescription(3310)
        mnuCopyList.Tag = New PrideTor.ControlsTT.ControlDescription(3306)
        mnuSettings.Tag = New PrideTor.ControlsTT.ControlDescription(3314)

        ' Toolbar: the buttons show images only, so the text is given as tooltip as well.
        tdFolder.Tag = New PrideTor.ControlsTT.ControlDescription(3424, 3424)
        tbSelectFolder.Tag = New PrideTor.ControlsTT.ControlDescription(3426, 3207)
        tbEditFolder.Tag = New PrideTor.ControlsTT.ControlDescription(3428, 3209)
        tbCloseFolder.Tag = New PrideTor.ControlsTT.ControlDescription(3430, 3211)
        tbRefresh.Tag = New PrideTor.ControlsTT.ControlDescription(3404, 3404)
        tbFileSave.Tag = New PrideTor.ControlsTT.ControlDescription(3406, 3406)
        tbNewCat.Tag = New PrideTor.ControlsTT.ControlDescription(3408, 3408)
        tbEditCat.Tag = New PrideTor.ControlsTT.ControlDescription(3410, 3410)
        tdDelete.Tag = New PrideTor.ControlsTT.ControlDescription(3122, 3122)
        tbDelFromItem.Tag = New PrideTor.ControlsTT.ControlDescription(3112, 3113)
        tbDelFromML.Tag = New PrideTor.ControlsTT.ControlDescription(3114, 3115)
        tbUndo.Tag = New PrideTor.ControlsTT.ControlDescription(3412, 3412)
        tbRedo.Tag = New PrideTor.ControlsTT.ControlDescription(3414, 3414)
        tbAssign.Tag = New PrideTor.ControlsTT.ControlDescription(3416, 3416)
        tbUnassign.Tag = New PrideTor.ControlsTT.ControlDescription(3418, 3418)
        tbFind.Tag = New PrideTor.ControlsTT.ControlDescription(3420, 3420)
        tbFilter.Tag = New PrideTor.ControlsTT.ControlDescription(3422, 3422)

        ' Context menus
        ctxAddML.Tag = New PrideTor.ControlsTT.ControlDescription(3508)
        ctxEdit.Tag = New PrideTor.ControlsTT.ControlDescription(3500)
        ctxDelete.Tag = New PrideTor.ControlsTT.ControlDescription(3502)
        ctxDelFromItem.Tag = New PrideTor.ControlsTT.ControlDescription(3504, 3113)
        ctxDelFromML.Tag = New PrideTor.ControlsTT.ControlDescription(3506, 3115)
        ctxCancelCat.Tag = New PrideTor.ControlsTT.ControlDescription(3510)
        ctxOpenItem.Tag = New PrideTor.ControlsTT.ControlDescription(3600)
        ctxAssign.Tag = New PrideTor.ControlsTT.ControlDescription(3602)
        ctxUnassign.Tag = New PrideTor.ControlsTT.ControlDescription(3604)
        ctxCancelItem.Tag = New PrideTor.ControlsTT.ControlDescription(3510)
        ctxCopyItem.Tag = New PrideTor.ControlsTT.ControlDescription(3700)
        ctxMoveItem.Tag = New PrideTor.ControlsTT.ControlDescription(3702)
        ctxCancelDragDrop.Tag = New PrideTor.ControlsTT.ControlDescription(3510)

        ' Filter panel
        fraViewCat.Tag = New PrideTor.ControlsTT.ControlDescription(2021)
        optInUseAll.Tag = New PrideTor.ControlsTT.ControlDescription(2022)
        optInUse.Tag = New PrideTor.ControlsTT.ControlDescription(2023)
        optNotInUse.Tag = New PrideTor.ControlsTT.ControlDescription(2024)
        optInListAll.Tag = New PrideTor.ControlsTT.ControlDescription(2025)
        optInList.Tag = New PrideTor.ControlsTT.ControlDescription(2026)
        optNotInList.Tag = New PrideTor.ControlsTT.ControlDescription(2027)
        fraViewItem.Tag = New PrideTor.ControlsTT.ControlDescription(2028)
        Label5.Tag = New PrideTor.ControlsTT.ControlDescription(2038)
        ' Entry n of the combo box is the comparison n of FilterSettings.MatchCount; LabelControls
        ' appends the entries.
        cboCompareCatCount.Items.Clear()
        cboCompareCatCount.Tag = New PrideTor.ControlsTT.GridColDescription(0, 2200, 2201, 2202, 2203, 2204, 2205, 2206)

        ' Grid headers, by CatGrid and ItemGrid column
        fgCat.Tag = New PrideTor.ControlsTT.GridColDescription(0, 2010, 2011, 2013, 2014, 2012)
        fgItem.Tag = New PrideTor.ControlsTT.GridColDescription(0, 0, 2017, 2018, 2019, 2020)

        PrideTor.ControlsTT.LabelControls(Me, tp)

        ' LabelControls reads every other Tag as ControlDescription, so the item type list is
        ' labelled on its own. Entry n is FilterSettings.SelectedIndex(n); entry 0 stands for all.
        lstItemFilter.Items.Clear()
        lstItemFilter.Tag = New PrideTor.ControlsTT.GridColDescription(0, 2200, 2030, 2031, 2032, 2033, 2034, 2035, 2036, 2037)
        PrideTor.ControlsTT.LabelCheckedListBox(Me, lstItemFilter, tp)
        lstItemFilter.Tag = Nothing
    End Sub

    Friend ReadOnly Property FlexGrids() As System.Windows.Forms.Control() Implements PrideTor.IFormSize.FlexGrids
        Get
            Return New System.Windows.Forms.Control() {fgCat, fgItem}
        End Get
    End Property

#End Region

#Region " Master list "

    ''' <summary>
    ''' Reloads and shows the master list for the given action. SelectFolder and EditFolder ask for
    ''' the Outlook folders first (without and with the open folders preselected); a cancelled
    ''' picker changes nothing unless Discarded says that unsaved changes were thrown away, which
    ''' then have to be read again. ML, Refresh, CloseFolder and a new folder selection read the
    ''' master list and the folders' items again under LockEdit; Filter only applies the filter.
    ''' </summary>
    Private Sub DisplayMasterlist(ByVal Action As DisplayAction, ByVal Discarded As Boolean)
        Dim IsLocked As Boolean
        Dim Reload As Boolean
        Dim NewFolders As FolderPicker.Selection = Nothing
        Dim Picker As FolderPicker = Nothing

        Select Case Action
            Case DisplayAction.SelectFolder, DisplayAction.EditFolder
                Picker = New FolderPicker
                If Action = DisplayAction.EditFolder Then
                    NewFolders = Picker.PickFolder(_Folders, Me)
                Else
                    NewFolders = Picker.PickFolder(Nothing, Me)
                End If
                If NewFolders IsNot Nothing AndAlso NewFolders.Count > 0 Then
                    _Folders = NewFolders
                    Reload = True
                Else
                    Reload = Discarded
                End If
                If Not Reload Then Exit Sub
            Case DisplayAction.CloseFolder
                _Folders = Nothing
                Reload = True
            Case DisplayAction.ML, DisplayAction.Refresh
                Reload = True
            Case DisplayAction.Filter
                Reload = False
        End Select

        Try
            Me.Cursor = Cursors.WaitCursor
            IsLocked = _Categories.LockEdit(True)
            _Reading = True
            If Reload Then
                _MyApp.ReadMasterlist(Action = DisplayAction.Refresh)
                ReadItems()
            End If
            _Categories.SetFilter(_FilterSettings)
        Finally
            _Reading = False
            If IsLocked Then IsLocked = _Categories.UnlockEdit
            Me.Cursor = Cursors.Default
            ' Shown also after a failed read, so the grid never keeps rows of the old data.
            DisplayMasterlist(True)
        End Try

        If Reload AndAlso Action <> DisplayAction.ML Then
            DisplayFilterControls(ThisApp.Settings.ViewFilter AndAlso isOutlookFolderOpened())
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds fgCat from the (filtered) categories: sorted by _SortCategories, with the "no
    ''' category" row on row 1. With RestorePosition the category (and item) of _Position is
    ''' selected again, otherwise row 1.
    ''' </summary>
    Private Sub DisplayMasterlist(ByVal RestorePosition As Boolean)
        Dim GDraw As New PrideTorFlexGrid.GridDraw
        Dim FltrByDate As Boolean = PrideTorLicense.License.IsFeatureAllowed(PrideTorLicense.LicenseExt.FeaturesEnum.Ent5, False)
        Dim FolderOpen As Boolean = isOutlookFolderOpened()
        Dim Cat As Category
        Dim Row As Integer

        Try
            _Reading = True
            _IgnoreSortEvent = True
            GDraw.TurnOff(fgCat)

            fgCat.Rows = fgCat.FixedRows + _Categories.CountWithoutDefault(False)
            Row = fgCat.FixedRows - 1
            For i As Integer = 1 To _Categories.Count(False)
                Cat = _Categories.Item(i, False)
                If Cat.Key <> Categories.DEFAULT_CATEGORY_KEY Then
                    Row += 1
                    InsertCategory(Cat, Row, FltrByDate, FolderOpen)
                End If
            Next
            PrideTorFlexGrid.SortGrid(fgCat, _SortCategories)
            AddItemNoCat(_Categories.DefaultCategory(True))

            _IgnoreSortEvent = False
            GDraw.TurnOn()
            _Reading = False

            Row = -1
            If RestorePosition AndAlso _Position IsNot Nothing AndAlso _Position.CategoryKey.Length > 0 Then
                Row = fgCat.FindRow(_Position.CategoryKey)
            End If
            If Row < fgCat.FixedRows Then Row = fgCat.FixedRows

            _IgnoreChangeEvent = True
            fgCat.Row = Row
            fgCat.Col = fgCat.FixedCols
            fgCat.ShowCell(Row, fgCat.FixedCols)
            SelectCatRow(Row)
            _IgnoreChangeEvent = False

        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            _IgnoreSortEvent = False
            _IgnoreChangeEvent = False
            _Reading = False
            GDraw.TurnOn()
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one fgCat row: the key as RowData, the name ("(No category)" for the default
    ''' category), the colour key of imlColor, "1" in the master-list column and, with FltrByDate
    ''' (feature Ent5), in the private column, and the member count while folders are open.
    ''' </summary>
    Private Sub InsertCategory(ByVal Cat As Category, ByVal Row As Integer, ByVal FltrByDate As Boolean, ByVal FolderOpen As Boolean)
        With fgCat
            .RowData(Row) = Cat.Key
            If Cat.Key = Categories.DEFAULT_CATEGORY_KEY Then
                .TextMatrix(Row, CatGrid.Name) = ThisApp.GetResource(4018)
            Else
                .TextMatrix(Row, CatGrid.Name) = Cat.Name
            End If
            .TextMatrix(Row, CatGrid.Color) = ThisApp.Globals.GetColorValue(Cat.Color)
            .TextMatrix(Row, CatGrid.ItemDate) = If(Cat.InMasterlist, "1", "")
            .TextMatrix(Row, CatGrid.DateCol) = If(FltrByDate AndAlso Cat.IsPrivate, "1", "")
            If FolderOpen Then
                .TextMatrix(Row, CatGrid.Count) = CStr(Cat.MemberCount(False))
            Else
                .TextMatrix(Row, CatGrid.Count) = ""
            End If
        End With
    End Sub

    ''' <summary>
    ''' Inserts the "no category" row as row 1, above the sorted categories.
    ''' </summary>
    Private Sub AddItemNoCat(ByVal Cat As Category)
        Dim FltrByDate As Boolean = PrideTorLicense.License.IsFeatureAllowed(PrideTorLicense.LicenseExt.FeaturesEnum.Ent5, False)
        If Cat Is Nothing Then Exit Sub
        fgCat.AddItem("", fgCat.FixedRows)
        InsertCategory(Cat, fgCat.FixedRows, FltrByDate, isOutlookFolderOpened())
    End Sub

    ''' <summary>
    ''' Makes Row the current category: lists its items (keeping the item position when the
    ''' category is the one of _Position), remembers the position and updates commands and status.
    ''' </summary>
    Friend Sub SelectCatRow(ByVal Row As Integer)
        Dim Cat As Category = Nothing
        Dim Key As String
        Dim RestorePosition As Boolean

        Try
            If Row >= fgCat.FixedRows AndAlso Row < fgCat.Rows Then
                Key = CStr(fgCat.RowData(Row))
                If Key IsNot Nothing AndAlso Key.Length > 0 Then Cat = _Categories.Item(Key, True)
            End If
            RestorePosition = (Cat IsNot Nothing AndAlso _Position IsNot Nothing AndAlso _Position.CategoryKey = Cat.Key)
            DisplayItems(Cat, RestorePosition)
            UpdateNavigation()
            EnableControls()
            PrintStatus()
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    ''' <summary>
    ''' After a row was removed: selects the row that took its place (or the last one).
    ''' </summary>
    Private Sub CategoriesAfterRemove(ByVal Row As Integer)
        If Row >= fgCat.Rows Then Row = fgCat.Rows - 1
        If Row >= fgCat.FixedRows Then
            _IgnoreChangeEvent = True
            fgCat.Row = Row
            SelectCatRow(Row)
            _IgnoreChangeEvent = False
        Else
            EnableControls()
            PrintStatus()
        End If
    End Sub

    ''' <summary>
    ''' Status bar: number of categories and items (filtered texts when a filter is set) and the
    ''' synchronisation state, which is shown only with feature Ent5.
    ''' </summary>
    Private Sub PrintStatus()
        Dim Filtered As Boolean
        Try
            Filtered = _FilterSettings.FilterIsSet
            If Filtered Then
                stlCategoryCount.Text = String.Format(GetResource(2074), _Categories.CountWithoutDefault(False))
                stlItemCount.Text = String.Format(GetResource(2075), _Categories.CountFilteredMember)
            Else
                stlCategoryCount.Text = String.Format(GetResource(2044), _Categories.CountWithoutDefault(False))
                stlItemCount.Text = String.Format(GetResource(2045), _Categories.CountFilteredMember)
            End If

            If PrideTorLicense.License.IsFeatureAllowed(PrideTorLicense.LicenseExt.FeaturesEnum.Ent5, False) Then
                Select Case _SyncHelper.CurrentSyncState
                    Case SyncWorker.SyncState.Off
                        stlSyncStatus.Text = GetResource(2078)
                    Case SyncWorker.SyncState.IsOn, SyncWorker.SyncState.Waiting, SyncWorker.SyncState.Complete
                        stlSyncStatus.Text = GetResource(2076)
                    Case SyncWorker.SyncState.Running
                        stlSyncStatus.Text = GetResource(2077)
                    Case SyncWorker.SyncState.Halted
                        stlSyncStatus.Text = GetResource(2079)
                    Case Else
                        stlSyncStatus.Text = String.Format(GetResource(2046), _SyncHelper.CurrentSyncState)
                End Select
                stlSyncStatus.Visible = True
            Else
                stlSyncStatus.Visible = False
            End If
        Catch ex As Exception
            ' Ignore errors caused by invisible controls
        End Try
    End Sub

    Private Sub InitProgressBar(ByVal Total As Integer)
        With Progressbar
            .Minimum = 0
            .Maximum = Math.Max(Total, 1)
            .Value = 0
            .Step = 1
            .Visible = True
        End With
        ProgressLabel.Visible = True
        Statusbar.Refresh()
    End Sub

    Private Sub HideProgressbar()
        Progressbar.Visible = False
        ProgressLabel.Visible = False
    End Sub

    ''' <summary>
    ''' Shows or hides the filter panel right of the category list.
    ''' </summary>
    Private Sub DisplayFilterControls(ByVal Show As Boolean)
        spInner.Panel2Collapsed = Not Show
        mnuFilter.Checked = Show
        tbFilter.Checked = Show
        spInner_Resize(spInner, EventArgs.Empty)
    End Sub

#End Region

#Region " Edit "

    ''' <summary>
    ''' Writes the master list (with groups and rules) and the categories of the changed Outlook
    ''' items.
    ''' </summary>
    Private Sub SaveData()
        Dim IsLocked As Boolean
        Try
            IsLocked = _Categories.LockEdit(True)
            Me.Cursor = Cursors.WaitCursor
            _BatchModeRuns = True
            _Categories.Save()
            _OutlookItems.SaveChanges(_Categories)
            _BatchModeRuns = False
            If IsLocked Then IsLocked = _Categories.UnlockEdit
            Me.Cursor = Cursors.Default
            EnableControls()
            PrintStatus()
        Catch ex As Exception
            _BatchModeRuns = False
            PrideTor.Log.WriteMsg(ex)
            If IsLocked Then IsLocked = _Categories.UnlockEdit
            Me.Cursor = Cursors.Default
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Opens frmCategory for a new category (isNew) or for EditList, by default the selected
    ''' categories. With CalledByQc the names are added to the master list the way the task pane
    ''' does it (names fixed, master list forced on, not recorded for undo); frmCategory then takes
    ''' no lock of its own, so it is taken here. The grid follows through the category events.
    ''' </summary>
    Private Sub EditCategories(ByVal isNew As Boolean,
                               ByVal EditList As PrideTor.DataListUnique,
                               ByVal AddList As PrideTor.DataListUnique,
                               ByVal CalledByQc As Boolean)
        Dim IsLocked As Boolean
        Dim Permissions As MasterlistPermissions
        Dim fm As frmCategory

        Try
            _CalledByQc = CalledByQc
            If isNew Then
                _SelectedTypes = MasterlistPermissions.CategoryType.None
            Else
                _SelectedTypes = New SelCatStatistic(fgCat).selectedTypes
                If EditList Is Nothing Then EditList = CurrentCategoryNames
                If EditList.Count = 0 AndAlso (AddList Is Nothing OrElse AddList.Count = 0) Then Exit Sub
            End If
            Permissions = New MasterlistPermissions
            Permissions.SelectedCategoryTypes = _SelectedTypes

            If CalledByQc Then IsLocked = _Categories.LockEdit(True)
            fm = New frmCategory
            fm.Display(CalledByQc, Permissions, EditList, AddList, CalledByQc, Me)
            fm.Dispose()
        Finally
            If IsLocked Then IsLocked = _Categories.UnlockEdit
            _CalledByQc = False
        End Try
        EnableControls()
        PrintStatus()
    End Sub

    ''' <summary>
    ''' Entry of the task pane. AddToMasterlist True: AddList (unknown names) and EditList (known
    ''' names not on the master list) are added to the master list through frmCategory; False:
    ''' the names of EditList are taken off the master list without a dialog. The caller holds the
    ''' edit lock; the result is saved at once. Works whether or not the dialog is open.
    ''' </summary>
    Friend Sub EditCategoriesByQc(ByVal AddList As PrideTor.DataListUnique,
                                  ByVal EditList As PrideTor.DataListUnique,
                                  ByVal AddToMasterlist As Boolean,
                                  ByVal Types As MasterlistPermissions.CategoryType)
        Dim Permissions As New MasterlistPermissions
        Dim fm As New frmCategory
        Dim Names As PrideTor.DataListUnique
        Dim Owner As System.Windows.Forms.IWin32Window = Nothing

        Try
            _CalledByQc = True
            _SelectedTypes = Types
            Permissions.SelectedCategoryTypes = Types
            If IsLoaded Then Owner = Me

            Names = fm.Display(True, Permissions, EditList, AddList, AddToMasterlist, Owner)
            If Names IsNot Nothing AndAlso Names.Count > 0 Then
                ThisApp.Application.Categories.Save()
                If IsLoaded Then
                    EnableControls()
                    PrintStatus()
                End If
            End If
        Finally
            _CalledByQc = False
            fm.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Context menu "add to category list": the selected categories go onto the master list.
    ''' </summary>
    Private Sub AddToMasterlist()
        EditCategories(False, CurrentCategoryNames, Nothing, True)
    End Sub

    ''' <summary>
    ''' fromMasterlist False: removes the selected categories from all their Outlook items.
    ''' fromMasterlist True: deletes them; when they are assigned to items the user chooses between
    ''' deleting them from the items too (Yes) and only taking them off the master list (No).
    ''' One undo step.
    ''' </summary>
    Private Sub DeleteCategories(ByVal FromMasterlist As Boolean)
        Dim Selected As New SelectedCategories(fgCat)
        Dim Cat As Category
        Dim DeleteFromItems As Boolean = True
        Dim Response As MsgBoxResult

        If Selected.Count = 0 Then Exit Sub
        If FromMasterlist AndAlso Selected.HasMember Then
            Response = MsgBox(ThisApp.GetResource(4023), MsgBoxStyle.Question Or MsgBoxStyle.YesNoCancel)
            If Response = MsgBoxResult.Cancel Then Exit Sub
            DeleteFromItems = (Response = MsgBoxResult.Yes)
        ElseIf MsgBox(ThisApp.GetResource(4015), MsgBoxStyle.Question Or MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then
            Exit Sub
        End If

        RunAsOneUndoStep(Sub()
                             For i As Integer = 1 To Selected.Count
                                 Cat = Selected(i)
                                 If Cat IsNot Nothing AndAlso Cat.Key <> Categories.DEFAULT_CATEGORY_KEY Then
                                     If Not FromMasterlist Then
                                         Cat.DeleteFromMember()
                                     ElseIf DeleteFromItems Then
                                         _Categories.Delete(Cat.Key)
                                     Else
                                         Cat.InMasterlist = False
                                     End If
                                 End If
                             Next
                         End Sub)
    End Sub

    ''' <summary>
    ''' Applies a drop of items (_DragItem) on a category: copy adds the category, move makes it
    ''' the only one (OutlookItem.MoveToCategory), a drop on "no category" (DeleteAll) removes all
    ''' categories. One undo step.
    ''' </summary>
    Private Sub EditOutlookItemsCategories(ByVal Move As Boolean)
        If _DragItem Is Nothing OrElse _DragItem.OutlookItems Is Nothing OrElse _DragItem.Category Is Nothing Then Exit Sub
        RunAsOneUndoStep(Sub()
                             For Each Item As OutlookItem In _DragItem.OutlookItems
                                 If _DragItem.DeleteAll Then
                                     For i As Integer = Item.CategoriesCount To 1 Step -1
                                         Item.CategoriesRemove(i)
                                     Next
                                 ElseIf Move Then
                                     Item.MoveToCategory(_DragItem.Category)
                                 Else
                                     Item.CategoriesAdd(_DragItem.Category)
                                 End If
                             Next
                         End Sub)
    End Sub

    ''' <summary>
    ''' Runs a change under the edit lock as one undo step, with the wait cursor and the grid's
    ''' category and member events paused; the master list is shown again afterwards.
    ''' </summary>
    Private Sub RunAsOneUndoStep(ByVal change As System.Action)
        Dim IsLocked As Boolean
        Try
            IsLocked = _Categories.LockEdit(True)
            Me.Cursor = Cursors.WaitCursor
            _BatchModeRuns = True
            _Actions.BatchMode = True
            change()
        Finally
            _Actions.BatchMode = False
            _BatchModeRuns = False
            If IsLocked Then IsLocked = _Categories.UnlockEdit
            Me.Cursor = Cursors.Default
        End Try
        DisplayMasterlist(True)
    End Sub

    ''' <summary>
    ''' Assigns categories to (Assign) or removes them from the selected items through frmAssign.
    ''' </summary>
    Private Sub AssignCategory(ByVal Assign As Boolean)
        Dim Items As Collection = CurrentItems
        Dim fm As New frmAssign
        Dim IsLocked As Boolean

        If Items.Count = 0 Then Exit Sub
        Try
            IsLocked = _Categories.LockEdit(True)
            fm.Display(_Categories, Items, Assign, Me)
        Finally
            If IsLocked Then IsLocked = _Categories.UnlockEdit
        End Try
        If fm.Saved Then DisplayMasterlist(True)
        fm.Dispose()
    End Sub

#End Region

#Region " Import and export "

    ''' <summary>
    ''' Writes the categories of the master list to a .txt or .csv file.
    ''' </summary>
    Private Sub ExportMasterlist()
        Dim IsLocked As Boolean

        FileSaveDlg.Filter = GetSupportedExportFilter(False)
        FileSaveDlg.FilterIndex = 1
        FileSaveDlg.FileName = ""
        FileSaveDlg.InitialDirectory = _MRUExport.Path
        If FileSaveDlg.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
        _MRUExport.Path = System.IO.Path.GetDirectoryName(FileSaveDlg.FileName)

        Try
            IsLocked = _Categories.LockEdit(True)
            Me.Cursor = Cursors.WaitCursor
            _Categories.ExportMasterlist(FileSaveDlg.FileName)
        Finally
            If IsLocked Then IsLocked = _Categories.UnlockEdit
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Adds the categories of a .txt, .csv or .reg file to the list (saved with Save). The trial
    ''' imports up to 10 categories and says how many were left out.
    ''' </summary>
    Private Sub ImportMasterlist()
        Dim IsLocked As Boolean
        Dim NotImported As Integer

        FileOpenDlg.Filter = GetSupportedExportFilter(True)
        FileOpenDlg.FilterIndex = 1
        FileOpenDlg.FileName = ""
        FileOpenDlg.InitialDirectory = _MRUImport.Path
        If FileOpenDlg.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
        _MRUImport.Path = System.IO.Path.GetDirectoryName(FileOpenDlg.FileName)

        Try
            IsLocked = _Categories.LockEdit(True)
            Me.Cursor = Cursors.WaitCursor
            _BatchModeRuns = True
            _Categories.ImportMasterlist(FileOpenDlg.FileName, NotImported)
        Finally
            _BatchModeRuns = False
            If IsLocked Then IsLocked = _Categories.UnlockEdit
            Me.Cursor = Cursors.Default
            DisplayMasterlist(True)
        End Try

        If NotImported > 0 Then
            MsgBox(String.Format(ThisApp.GetResource(2004), NotImported), MsgBoxStyle.Information)
        End If
    End Sub

#End Region

End Class

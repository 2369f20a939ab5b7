' Implements the command side of the category control. It searches and filters the rows of the
' `fg` grid, manages placeholder text in the search and free-tag boxes, and copies and pastes
' categories through `QcGlobal`. It assigns group categories or typed tags to the selected items
' through `_DataWriter`, and maintains the masterlist and category groups. Search state is shared
' through `_ActiveSearch`, `_SearchAllCategories` and the hidden `_ColSearch` cell of each row.
' Masterlist and group changes follow one order: check `EditIsAllowed`, take
' `Categories.LockEdit`, change the data, save, refresh all QCs, then unlock in a Finally or
' Catch. Grid repainting is suspended with `GridDraw.TurnOff` and resumed with `TurnOn` around
' bulk row changes.
Option Strict On
Option Explicit On

Partial Public Class QCCtrl
    Inherits System.Windows.Forms.UserControl
    Implements PrideTor.IControlResource


    ''' <summary>
    ''' Runs a search for the text in `cboSearch` and does nothing when the masterlist is empty.
    ''' Blank or whitespace-only text ends the search and restores the free-tag placeholder instead.
    ''' </summary>
    Private Sub SearchInCategories()
        Dim SearchString As String 'User search string
        Dim CurrentGroup As CategoryGroup = Nothing
        Dim ViewManager As New PrideTorFlexGrid.GridDraw

        SearchString = ""

        Try
            SearchString = Me.cboSearch.Text

            If SearchString.Trim.Length > 0 Then

                ' Kept in a field because `Search` reads `_SearchString` rather than taking a
                ' parameter.
                _SearchString = SearchString

                If _Masterlist.Count > 0 Then

                    ' `_ActiveSearch` is set by `Search` and cleared by `ResetSearch`. Only the
                    ' first search of a session stores the row selection, so refining the text
                    ' does not overwrite the selection taken before searching.
                    If Not _ActiveSearch Then
                        'first search -> save selection
                        StoreSelectedRows(True)
                        _RowSelectionBeforeSearch = _RowSelection.Copy()
                        _RestoreBeforeSearch = True
                    End If

                    CurrentGroup = GetGroup(Me.cboGroups.SelectedIndex)
                    ' A search always runs over the all-categories group. If another group is
                    ' shown, the grid is refilled with all categories first, and the flag records
                    ' that `ResetSearch` or the no-hit branch below must switch back.
                    If Not CurrentGroup.IsAllCategories Then
                        CurrentGroup = _PrivateGroups.AllCategories
                        ViewManager.TurnOff(Me.fg)
                        _SearchAllCategories = True
                        DisplayCategories(CurrentGroup, False)
                    End If

                    ' `Search` returns False when no row matches. In that case the widened view is
                    ' dropped and the user's own group is displayed again, so a failed search
                    ' leaves the group they were looking at.
                    If Not Search() AndAlso _SearchAllCategories Then
                        CurrentGroup = GetGroup(Me.cboGroups.SelectedIndex)
                        _SearchAllCategories = False
                        DisplayCategories(CurrentGroup, False)
                    End If

                    ViewManager.TurnOn()
                    EnableControls()

                End If

            Else
                ' Passing True lets `ResetSearch` redisplay the selected group, but only if this
                ' search had switched to all categories.
                ResetSearch(True)
                EnableControls()

                Me.SetFreeBoxData(False)
            End If

        Finally
            If Not ViewManager Is Nothing Then
                ViewManager.TurnOn()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Ends the current search. Rows are either unhidden in place or the whole selected group is
    ''' redisplayed, and repainting stays off while the rows change.
    ''' </summary>
    Private Sub ResetSearch(ByVal RestoreGroup As Boolean)
        Dim Row As Integer
        Dim IsSearchHit As Boolean
        Dim ViewManager As New PrideTorFlexGrid.GridDraw

        Try
            _ActiveSearch = False

            ViewManager.TurnOff(Me.fg)

            ' Redisplaying the group only makes sense when the search had replaced it with all
            ' categories, so the caller's request is ignored otherwise.
            If Not _SearchAllCategories Then
                RestoreGroup = False
            End If
            _SearchAllCategories = False

            If Not RestoreGroup Then
                'the "allcategories" group was not displayed, simply delete the search settings
                For Row = Me.fg.FixedRows To Me.fg.Rows - 1
                    ' `Search` stored each row's hit state as `CStr(Boolean)`, so `CBool` reads it
                    ' back. Hit rows were never hidden, so they only lose their mark, while every
                    ' other row was hidden and is shown again.
                    IsSearchHit = CBool(Me.fg.TextMatrix(Row, _ColSearch))

                    If IsSearchHit Then
                        Me.fg.TextMatrix(Row, _ColSearch) = CStr(False)
                    Else
                        Me.fg.RowHidden(Row) = False
                    End If

                Next
            Else
                Me.DisplayCategories(Me.GetGroup(Me.cboGroups.SelectedIndex), True)
            End If
            ' Any exception is logged and swallowed, and the Finally still turns repainting back
            ' on.
            _RestoreBeforeSearch = False

        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)

        Finally
            If Not ViewManager Is Nothing Then
                ViewManager.TurnOn()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Looks for `Value` in the name column starting at the first non-fixed row. `FindRow` returns
    ''' -1 when nothing matches, and then nothing changes.
    ''' </summary>
    Private Sub FindFirst(ByVal Value As String)
        Dim Row As Integer

        Row = Me.fg.FindRow(Value, Me.fg.FixedRows, _ColName, False, False)
        If Row > -1 Then
            Me.fg.Row = Row
            ' The cell in the check column is selected, and the row is scrolled to the top only
            ' when it is off screen, so a visible row does not make the grid jump.
            Me.fg.Select(Row, _ColCheck)

            If Not Me.fg.RowIsVisible(Row) Then
                Me.fg.TopRow = Row
            End If
        End If
    End Sub
    ''' <summary>
    ''' Toggles the search box between the grey placeholder and an empty input. `_IgnoreEvent` is
    ''' raised while this code sets the text and is cleared in the Finally, so an exception cannot
    ''' leave it set.
    ''' </summary>
    Private Sub SetSearchBoxData(ByVal StartEnter As Boolean)
        Try
            _IgnoreEvent = True

            If StartEnter Then
                ' The fore colour doubles as the "showing placeholder" marker. Text is cleared
                ' only while it still has the idle colour, so text the user already typed survives
                ' re-entering the box.
                If Me.cboSearch.ForeColor = FC_IDLE Then
                    Me.cboSearch.ForeColor = FC_STARTENTER
                    Me.cboSearch.Text = ""
                End If

            Else
                'Lost Focus
                Me.cboSearch.ForeColor = FC_IDLE
                Me.cboSearch.Text = Me.GetResource(2003)
            End If

        Catch ex As Exception

        Finally
            _IgnoreEvent = False
        End Try
    End Sub
    ''' <summary>
    ''' Applies the same placeholder rule as `SetSearchBoxData` to the free-tag box, but without
    ''' setting `_IgnoreEvent`. Any exception is swallowed.
    ''' </summary>
    Private Sub SetFreeBoxData(ByVal StartEnter As Boolean)
        Try

            If StartEnter Then
                If Me.txtFree.ForeColor = FC_IDLE Then
                    Me.txtFree.ForeColor = FC_STARTENTER
                    Me.txtFree.Text = ""
                End If
            Else
                'Lost Focus
                Me.txtFree.ForeColor = FC_IDLE
                Me.txtFree.Text = Me.GetResource(2116)
            End If

        Catch ex As Exception
        End Try
    End Sub


    Private Sub CopyCategories()
        ' The clipboard is filled from `_SelectedItems`, and then every QC is told so that each
        ' can update its clipboard state.
        QcGlobal.Clipboard.CopyCategories(Me._SelectedItems)

        'inform QC(s) to change the clipboard status
        QcGlobal.ClipboardChanged(Me)
    End Sub
    Private Sub PasteCategories()
        ' Pasting depends on whether the parent is an inspector. Afterwards the control enablement
        ' is recomputed, since the pasted data can change which commands apply.
        QcGlobal.Clipboard.PasteCategories(_SelectedItems, Me.MyParent.IsInspector)

        EnableControls()
    End Sub
    ''' <summary>
    ''' Assigns every category of the group selected in `cboGroups` to the selected items, each
    ''' marked Checked. Errors are logged and shown to the user, and the selected items are released
    ''' in every case.
    ''' </summary>
    Private Sub AssignGroupCategories()

        Dim Cg As CategoryGroup
        Dim IsInspector As Boolean
        Dim NewCc As CategoryList
        Dim NewItems As Microsoft.VisualBasic.Collection
        Dim NewItem As GridItem
        Dim I As Integer

        Try

            Cg = Me.GetGroup(Me.cboGroups.SelectedIndex)

            If Cg Is Nothing Then
                'Invalid group! --> Exit
                Exit Sub
            End If

            'add this group to the selected QC(s)
            IsInspector = Me.MyParent.IsInspector

            NewCc = Cg.CategoryList

            ' An empty group saves nothing, but the Finally below still releases the selected
            ' items.
            If NewCc.Count <> 0 Then
                NewItems = New Microsoft.VisualBasic.Collection

                ' `CategoryList` is indexed from 1 to `Count`, matching the 1-based VB
                ' `Collection` it is copied into.
                For I = 1 To NewCc.Count
                    NewItem = New GridItem
                    NewItem.Name = NewCc.Item(I).Name
                    NewItem.State = C1.Win.C1FlexGrid.CheckEnum.Checked

                    NewItems.Add(NewItem)
                Next

                'Save new data
                _DataWriter.Save(NewItems, _SelectedItems, IsInspector)

                'Inspector: Set check-state
                If IsInspector Then
                    ' Only the inspector updates the grid's check column directly, setting every
                    ' row to Checked.
                    PrideTorFlexGrid.SetCheckedState(Me.fg, _ColCheck, C1.Win.C1FlexGrid.CheckEnum.Checked)

                    Me.EnableControls()
                End If
            End If

        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)

        Finally

            ' Runs on every path, including the early exit for a missing group, so the selection
            ' handed to this command is always given back.
            Me.ReleaseSelectedItems()
        End Try

    End Sub
    ''' <summary>
    ''' Removes all categories from the selected items by saving `Nothing` as the new item list.
    ''' Exceptions are not caught here and pass to the caller.
    ''' </summary>
    Private Sub RemoveAllCategories()
        Dim IsInspector As Boolean = Me.MyParent.IsInspector

        Try

            'Show dialog only for QC --> Look at riskproject #1201
            If Not IsInspector Then
                ' Answering anything but Yes exits inside the Try, so the Finally still releases
                ' the selected items.
                If MsgBox(Me.GetResource(4000), MsgBoxStyle.Question Or MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then
                    Exit Sub
                End If
            End If

            'Remove categories
            _DataWriter.Save(Nothing, Me._SelectedItems, IsInspector)

            'Inspector: Set check-state
            If IsInspector Then
                ' The inspector grid mirrors the removal by unchecking every row.
                PrideTorFlexGrid.SetCheckedState(Me.fg, _ColCheck, C1.Win.C1FlexGrid.CheckEnum.Unchecked)
                EnableControls()
            End If

        Finally
            Me.ReleaseSelectedItems()
        End Try

    End Sub
    Private Sub AddToMasterlist()
        ' Edits are refused while the main form holds unsaved category changes (see
        ' `EditIsAllowed`).
        If Not Me.EditIsAllowed Then
            'Add not allowed -> Exit
            Exit Sub
        End If

        ' True asks the worker to take and release the categories edit lock itself.
        Call AddToMasterlist(Me.GetSelectedNames, Me.GetSelectedCategoryTypes, True)

    End Sub
    ''' <summary>
    ''' Sorts the names into two groups for the main form's category editor and reports whether the
    ''' editor was called. Unknown names go to `ItemsNotInMasterlist`. Names that are known but not
    ''' flagged as in the masterlist go to `ItemsInMasterlist`. Names already on the masterlist are
    ''' skipped. For example, with A unknown, B known but off the list and C on the list, the editor
    ''' gets A and B, and the function returns True. It returns False when the list is empty or
    ''' every name is already on the masterlist.
    ''' </summary>
    Private Function AddToMasterlist(ByVal SelectedNames As PrideTor.DataListUnique, ByVal SelectedTypes As CategoryTypes, ByVal CallLockEdit As Boolean) As Boolean
        Dim Result As Boolean

        Dim Categories As CategoryManager.Categories = Nothing  'categorymanager.categories
        Dim ItemsInMasterlist As PrideTor.DataListUnique    'List with known items which are not on the masterlist
        Dim ItemsNotInMasterlist As PrideTor.DataListUnique 'List with items not found on masterlist
        Dim Item As Category                                'masterlist.category
        Dim I As Integer, Name As String
        Dim LockState As Boolean
        Dim FmMain As frmMain


        Try

            If SelectedNames.Count > 0 Then

                With ThisApp.Application
                    FmMain = .GetFmMain(True)
                    ItemsNotInMasterlist = New PrideTor.DataListUnique(";")
                    ItemsInMasterlist = New PrideTor.DataListUnique(";")
                    Item = Nothing
                    Name = ""
                    Categories = .Categories

                    'Add categories to masterlist
                    'add one category after another
                    For I = 1 To SelectedNames.Count
                        Name = SelectedNames.Item(I)
                        Item = Categories.Item(Name, True)

                        If Item Is Nothing Then
                            'Not in masterlist --> create it
                            ItemsNotInMasterlist.Add(Name)

                        ElseIf Not Item.InMasterlist Then
                            ItemsInMasterlist.Add(Name)
                        End If

                    Next

                    If ItemsInMasterlist.Count > 0 OrElse ItemsNotInMasterlist.Count > 0 Then

                        If CallLockEdit Then
                            ' `CallLockEdit` is False when the caller (`AddToGroup`) already holds
                            ' the lock, so the lock is not taken a second time. `LockState` stays
                            ' False if `LockEdit` returns False, so the Finally does not unlock in
                            ' that case.
                            LockState = Categories.LockEdit(True)
                        End If

                        Call FmMain.EditCategoriesByQc(ItemsNotInMasterlist, ItemsInMasterlist, True, CType(SelectedTypes, MasterlistPermissions.CategoryType))
                        Result = True
                    End If
                End With
            End If

            Return Result

        Catch ex As Exception
            ' A locked-categories error is rethrown as the same exception type, so callers can
            ' still tell it apart. Every other error becomes a plain `Exception` that keeps the
            ' original as its inner exception.
            If TypeOf ex Is ThisApp.Exceptions.CategoriesLockedException Then
                Throw New ThisApp.Exceptions.CategoriesLockedException(ex)
            Else
                Throw New Exception(ex.Message, ex)
            End If

        Finally

            ' `LockState` can only be True after `Categories` has been assigned, so the unlock
            ' runs only for a lock this call took.
            If LockState Then
                LockState = Categories.UnlockEdit
            End If
        End Try

    End Function
    ''' <summary>
    ''' Removes the selected names from the masterlist through the main form's editor. Only names
    ''' that `Categories` knows are passed on, and the lock is released in the Finally even when the
    ''' editor throws.
    ''' </summary>
    Private Sub RemoveFromMasterlist()
        Dim LockState As Boolean
        Dim Categories As CategoryManager.Categories = Nothing
        Dim SelectedCategory As Category          'masterlist.category
        Dim SelectedItems As PrideTor.DataListUnique                     'selected items in master list
        Dim NamesInMasterList As PrideTor.DataListUnique                 'names which are on the masterlist
        Dim FmMain As frmMain
        Dim I As Integer, Name As String

        Try
            If Not Me.EditIsAllowed Then
                Exit Sub
            End If

            SelectedItems = Me.GetSelectedNames

            If SelectedItems.Count > 0 Then
                With ThisApp.Application
                    FmMain = .GetFmMain(True)
                    NamesInMasterList = New PrideTor.DataListUnique(";")
                    SelectedCategory = Nothing
                    Name = ""
                    Categories = .Categories

                    'Loop through selected items and check if they are on the masterlist
                    For I = 1 To SelectedItems.Count
                        Name = SelectedItems.Item(I)
                        SelectedCategory = Categories.Item(Name, True)

                        ' Unlike `AddToMasterlist`, any category that exists is taken, whether or
                        ' not it is flagged as in the masterlist.
                        If Not SelectedCategory Is Nothing Then
                            NamesInMasterList.Add(Name)
                        End If
                    Next

                    If NamesInMasterList.Count > 0 Then
                        ' The lock is taken only when there is something to remove, so an
                        ' all-unknown selection never locks.
                        LockState = Categories.LockEdit(True)
                        FmMain.EditCategoriesByQc(Nothing, NamesInMasterList, False, MasterlistPermissions.CategoryType.None)
                    End If

                End With
            End If

        Finally
            If LockState Then
                LockState = Categories.UnlockEdit
            End If
        End Try

    End Sub
    Private Sub AddToGroup()
        Dim SelectedItems As PrideTor.DataListUnique
        Dim SelectedTypes As CategoryTypes
        Dim Cg As CategoryGroup

        ' Gathers the grid selection and the current group, then delegates. The overload repeats
        ' the edit check itself, because `AddToHitlist` calls it directly.
        If Not EditIsAllowed() Then
            Exit Sub
        End If

        SelectedItems = Me.GetSelectedNames
        SelectedTypes = Me.GetSelectedCategoryTypes
        Cg = Me.GetCurrentGroup

        Me.AddToGroup(Cg, SelectedItems, SelectedTypes)

    End Sub
    ''' <summary>
    ''' Appends the given names to group `Cg`, adding unknown names to the masterlist first. The
    ''' group is saved and all QCs are refreshed only if at least one name was appended. In the
    ''' hitlist the size is capped, and in a public group (neither private nor hitlist) private
    ''' categories are refused. Errors release the lock, clear `SkipRefreshAllQC` and are rethrown
    ''' the same way as in `AddToMasterlist`.
    ''' </summary>
    Private Sub AddToGroup(ByVal Cg As CategoryGroup, ByVal SelectedNames As PrideTor.DataListUnique, ByVal SelectedTypes As CategoryTypes)
        Dim Categories As CategoryManager.Categories = Nothing 'categorymanager.categories
        Dim ThisCategory As Category                           'Masterlist.Category
        Dim AddedToMasterlist As Boolean
        Dim SuccessWrite As Boolean
        Dim AddMasterlistAllowed As Boolean
        Dim Idx As Integer, CategoryName As String
        Dim Item As CategoryListItem
        Dim CategoryList As CategoryList
        Dim MsgText As String
        Dim Ac As CategoryManager.Application
        Dim IsHitlist As Boolean
        Dim IsPrivateDenied As Boolean
        Dim PrivateCategoryFound As Boolean
        Dim Cgs As CategoryGroups
        Dim MaxCountHitlist As Integer
        Dim ISettings As Settings
        Dim Lock As Boolean

        Try
            If Not Me.EditIsAllowed Then
                Exit Sub
            End If

            If SelectedNames.Count > 0 Then

                Ac = ThisApp.Application
                CategoryList = Cg.CategoryList
                Item = Nothing
                ThisCategory = Nothing
                CategoryName = ""
                MsgText = ""

                Categories = Ac.Categories

                ' The hitlist is exempt from the private check. A private group accepts
                ' everything, so both flags stay False for it.
                If Cg.IsHitlist Then
                    IsHitlist = True
                ElseIf Not Cg.IsPrivate Then
                    IsPrivateDenied = True
                End If

                'Lock categories
                Lock = Categories.LockEdit(True)

                'Add all names to the masterlist (if the user specified these names in the input popup)
                Categories.SkipRefreshAllQC = True
                ' This method already holds the lock, so False is passed. `SkipRefreshAllQC`
                ' suppresses refreshes while the masterlist changes, and the single refresh below
                ' then covers both the masterlist and the group.
                AddedToMasterlist = Me.AddToMasterlist(SelectedNames, SelectedTypes, False)
                Categories.SkipRefreshAllQC = False

                'Loop through all input names and generate the final list for the current group
                For Idx = 1 To SelectedNames.Count
                    CategoryName = SelectedNames.Item(Idx)
                    ThisCategory = Categories.Item(CategoryName, True)

                    If Not ThisCategory Is Nothing Then
                        ' A name is appended only if the category exists, is not marked Deleted
                        ' and is not already in the group. Names the masterlist step did not
                        ' create therefore fall out here.
                        If ThisCategory.Status <> CategoryListItem.CategoryStatusEnum.Deleted Then
                            If CategoryList.Item(CategoryName) Is Nothing Then

                                AddMasterlistAllowed = True

                                ' In a public group a private category sets `PrivateCategoryFound`
                                ' and is skipped. The user is told once, after the loop.
                                If IsPrivateDenied Then
                                    If ThisCategory.IsPrivate Then
                                        PrivateCategoryFound = True
                                        AddMasterlistAllowed = False 'Category could not be added
                                    End If
                                End If

                                If AddMasterlistAllowed Then
                                    Item = ThisCategory.GetCategoryListItem
                                    Cg.Append(Item)
                                    SuccessWrite = True
                                End If
                            End If
                        End If

                    End If
                Next

                'Check if max. number of hitlist entries has been reached
                If SuccessWrite Then
                    If IsHitlist Then

                        ISettings = ThisApp.Settings
                        MaxCountHitlist = ISettings.MaxCountHitlist

                        ' The list's count is read after the appends. With `MaxCountHitlist` 20
                        ' and a hitlist grown to 22 entries, `ReduceSize(20)` is called, while 20
                        ' or fewer entries leave it unchanged.
                        If CategoryList.Count > MaxCountHitlist Then
                            Cg.ReduceSize(MaxCountHitlist)
                        End If
                    End If

                    Cgs = Cg.Parent
                    ' Groups are saved through their parent collection. `AddedToMasterlist` tells
                    ' the refresh whether the masterlist also changed.
                    Call Cgs.Save()

                    Call QcGlobal.RefreshAllQc(AddedToMasterlist, True, False, False)

                End If

                ' The lock is released before the message box below, so the modal dialog does not
                ' keep the categories locked.
                If Lock Then
                    Lock = Categories.UnlockEdit
                End If

                If PrivateCategoryFound Then
                    'A private category was found in a public group!
                    MsgText = ThisApp.GetResource(4017)
                    MsgBox(MsgText, MsgBoxStyle.Information)
                End If
            End If

        Catch objEx As System.Exception


            ' There is no Finally, so the error path must undo the lock and the refresh
            ' suppression itself before rethrowing.
            If Lock Then
                Lock = Categories.UnlockEdit
            End If

            If Not Categories Is Nothing Then
                Categories.SkipRefreshAllQC = False
            End If


            If TypeOf objEx Is ThisApp.Exceptions.CategoriesLockedException Then
                Throw New ThisApp.Exceptions.CategoriesLockedException(objEx)
            Else
                Throw New Exception(objEx.Message, objEx)
            End If

        End Try

    End Sub
    ''' <summary>
    ''' Adds names to the private hitlist. Failures, including a refused edit or a locked
    ''' masterlist, are only logged, so a caller such as `AssignFreeTags` is never interrupted.
    ''' </summary>
    Private Sub AddToHitlist(ByVal List As PrideTor.DataListUnique)
        Dim SelectedTypes As CategoryTypes

        Try
            SelectedTypes = Me.GetSelectedCategoryTypes
            Me.AddToGroup(_PrivateGroups.Hitlist, List, SelectedTypes)
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Removes the selected names from the current group. Names not in the group are ignored, and
    ''' nothing is saved or refreshed unless at least one name was removed.
    ''' </summary>
    Private Sub RemoveFromGroup()
        Dim Categories As CategoryManager.Categories = Nothing 'categorymanager.categories
        Dim SelectedNames As PrideTor.DataListUnique
        Dim SelectedGroup As CategoryGroup
        Dim CategoryList As CategoryList
        Dim Index As Integer
        Dim LockState As Boolean
        Dim Name As String
        Dim FinalChange As Boolean
        Dim Cgs As CategoryGroups

        Try

            If Not EditIsAllowed() Then
                Exit Sub
            End If

            SelectedNames = Me.GetSelectedNames

            If SelectedNames.Count > 0 Then
                SelectedGroup = Me.GetCurrentGroup
                CategoryList = SelectedGroup.CategoryList

                With ThisApp.Application
                    Name = ""
                    Categories = .Categories

                    LockState = Categories.LockEdit(True)

                    For Index = 1 To SelectedNames.Count
                        Name = SelectedNames.Item(Index)

                        ' `CategoryList.Item` returns Nothing for names the group does not
                        ' contain.
                        If Not CategoryList.Item(Name) Is Nothing Then
                            SelectedGroup.RemoveCategory(Name, True)
                            FinalChange = True
                        End If
                    Next

                    If FinalChange Then
                        Cgs = SelectedGroup.Parent
                        Call Cgs.Save()
                        Call QcGlobal.RefreshAllQc(False, True, False, False)
                    End If
                End With
            End If

        Catch ex As Exception
            If TypeOf ex Is ThisApp.Exceptions.CategoriesLockedException Then
                Throw New ThisApp.Exceptions.CategoriesLockedException(ex)
            Else
                Throw New Exception(ex.Message, ex)
            End If

        Finally
            If LockState Then
                LockState = Categories.UnlockEdit
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Assigns typed tags to the selected items. Known tags are then also added to the hitlist, and
    ''' unknown tags are either added as private or public or refused, depending on permissions.
    ''' Blank input returns before the Try, so in that case `ReleaseSelectedItems` is not called.
    ''' </summary>
    Private Sub AssignFreeTags(ByVal Names As String)
        Dim I As Integer
        Dim Tags() As String
        Dim Tag As String
        Dim AddList As New Microsoft.VisualBasic.Collection
        Dim CheckList As PrideTor.DataListUnique
        Dim AddItem As GridItem = Nothing
        Dim ViewManager As New PrideTorFlexGrid.GridDraw
        Dim AddTag As Boolean, MakePrivate As Boolean
        Dim Item As CategoryListItem = Nothing
        Dim TagDenied As Boolean
        Dim DenyNotInML As Boolean

        CheckList = New PrideTor.DataListUnique(";")
        Tag = ""
        Names = Names.Trim
        If Names.Length = 0 Then
            Exit Sub
        End If

        Try
            ViewManager.TurnOff(Me.fg)
            ' Users who cannot edit public groups get their new tags marked private.
            MakePrivate = Not Me._CanEditPublicGroups

            ' Unknown tags are refused only when the user can neither edit public groups nor add
            ' to the masterlist.
            If Me._CanEditPublicGroups Then
                DenyNotInML = False

            ElseIf Me._CanAddToMasterlist Then
                DenyNotInML = False

            Else
                DenyNotInML = True
            End If

            'Handle commas and semicolons as delimiters
            Names = Names.Replace(",", ";")
            ' Commas become semicolons so that both can separate tags. For example, "a, b;;c"
            ' splits into "a", " b", "" and "c", which trim to a, b and c, with the empty piece
            ' skipped.
            Tags = Names.Split(CType(";", Char))

            For I = 0 To Tags.Length - 1
                Tag = Tags(I).Trim
                If Tag.Length > 0 Then
                    Item = _Masterlist.Item(Tag)

                    If Item Is Nothing Then
                        'Tag is not on the masterlist
                        AddTag = Not DenyNotInML
                        If Not AddTag Then
                            TagDenied = True
                        End If
                    Else
                        AddTag = True
                    End If

                    If AddTag Then
                        AddItem = New GridItem
                        AddItem.Name = Tag
                        AddItem.State = C1.Win.C1FlexGrid.CheckEnum.Checked
                        ' A tag found in `_Masterlist` takes its private flag from there and
                        ' overrides `MakePrivate`. It is also queued in `CheckList` for the
                        ' hitlist.
                        AddItem.IsPrivate = MakePrivate

                        If Not Item Is Nothing Then
                            CheckList.Add(AddItem.Name)

                            'Take over IsPrivate info
                            AddItem.IsPrivate = Item.IsPrivate
                        End If

                        ' The tag name is the collection key, and keys compare without case, so
                        ' a repeated tag is added once.
                        If Not AddList.Contains(AddItem.Name) Then AddList.Add(AddItem, AddItem.Name)
                    End If
                End If
            Next

            'Save new data
            If AddList.Count <> 0 Then
                ' Nothing is written when every tag was empty or refused.
                _DataWriter.Save(AddList, _SelectedItems, Me.MyParent.IsInspector)
            End If

            If CheckList.Count > 0 Then
                ' The hitlist update runs after the save and only for tags that already existed.
                AddToHitlist(CheckList)
            End If

            If TagDenied Then
                ' A single message covers all refused tags, shown after the accepted ones are
                ' saved.
                MsgBox(Me.GetResource(2119), MsgBoxStyle.Information, ThisApp.DisplayName)
            End If


        Finally
            ' Releases the selection and resumes repainting even if saving throws. The exception
            ' itself still propagates.
            Me.ReleaseSelectedItems()


            If Not ViewManager Is Nothing Then
                ViewManager.TurnOn()
            End If

        End Try

    End Sub

    Private Sub HideToolTipCategoryName()
        If Not _ToolTipCategoryName Is Nothing Then
            'Make the tooltip disappear
            _ToolTipCategoryName.Hide(Me)
        End If
    End Sub
    ''' <summary>
    ''' Returns False only when the main form is loaded and has unsaved category changes, after
    ''' telling the user and bringing that form forward. A main form that is not loaded allows
    ''' editing, and any exception denies it.
    ''' </summary>
    Private Function EditIsAllowed() As Boolean
        Dim Result As Boolean = True
        Dim fmMain As frmMain
        Dim IsLoaded As Boolean

        Try
            With ThisApp.Application
                fmMain = .GetFmMain(False)

                ' `GetFmMain(False)` may return Nothing, and `AndAlso` keeps `IsLoaded` from being
                ' read on it.
                IsLoaded = Not fmMain Is Nothing AndAlso fmMain.IsLoaded

                If IsLoaded Then
                    If .Categories.Changed Then
                        Result = False

                        MsgBox(ThisApp.GetResource(2002), MsgBoxStyle.Information)
                        fmMain.Select()
                    End If
                End If

            End With
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            Result = False
        End Try

        Return Result

    End Function
    ''' <summary>
    ''' Maps a `cboGroups` index to its `CategoryGroup`. Each combo item's private flag decides
    ''' whether `_PrivateGroups` or `_PublicGroups` is searched by name. The index -1 (no selection)
    ''' yields Nothing.
    ''' </summary>
    Private Function GetGroup(ByVal index As Integer) As CategoryGroup
        Dim Group As GroupItem

        If index >= 0 Then
            Group = CType(Me.cboGroups.Items.Item(index), GroupItem)

            If Group.IsPrivate Then
                'Return the private group 
                Return _PrivateGroups.Item(Group.Name)

            Else
                Return _PublicGroups.Item(Group.Name)
            End If
        Else
            Return Nothing
        End If

    End Function
    Private Function GetCurrentGroup() As CategoryGroup
        Return Me.GetGroup(Me.cboGroups.SelectedIndex)
    End Function
    ''' <summary>
    ''' Builds a readable description of `ViewFilter` and returns an empty string when no filter is
    ''' set. Empty and NotEmpty produce only their resource text. Every other restriction produces
    ''' the operator text followed by the selected grid names, each in single quotes.
    ''' </summary>
    Private Function GetCurrentFilterDescription() As String
        Dim Result As String
        Dim VF As ViewFilter = Me.ViewFilter
        Dim CatList As PrideTor.DataListUnique
        Dim Manipulator As String
        Dim Joint As String
        Dim Index As Integer

        Result = ""

        If Not VF Is Nothing Then
            ' Equal and Unequal have their own texts, and every other restriction falls through to
            ' a common one.
            Select Case VF.Restriction
                Case Global.CategoryManager.ViewFilter.RestrictSetting.Empty
                    Result = Me.GetResource(3383)
                Case Global.CategoryManager.ViewFilter.RestrictSetting.NotEmpty
                    Result = Me.GetResource(3384)
                Case Else
                    Select Case VF.Restriction
                        Case Global.CategoryManager.ViewFilter.RestrictSetting.Equal : Result = Me.GetResource(3380)
                        Case Global.CategoryManager.ViewFilter.RestrictSetting.Unequal : Result = Me.GetResource(3381)
                        Case Else : Result = Me.GetResource(3382)
                    End Select

                    'Get list which holds the Category names
                    CatList = Me.GetSelectedNames

                    If CatList.Count > 0 Then
                        Joint = ""
                        'Term 1; join term 2 by adding the second string
                        If CatList.Count > 1 Then
                            If VF.Join = Global.CategoryManager.ViewFilter.JoinSetting.JoinAND Then
                                Joint = Me.GetResource(3390)
                            Else
                                Joint = Me.GetResource(3391)
                            End If
                        End If
                        ' The join text is used only between names. For example, the names X and Y
                        ' under `JoinAND` give "'X'" + AND text + "'Y'", while one name gives just
                        ' "'X'".
                        Manipulator = "'" & CatList.Item(1) & "'"

                        For Index = 2 To CatList.Count
                            Manipulator = Manipulator & Joint & "'" & CatList.Item(Index) & "'"
                        Next

                        'Add it to the overall result
                        Result &= Manipulator
                    End If
            End Select
        End If

        Return Result

    End Function
    ''' <summary>
    ''' Marks and filters every grid row by whether its name contains `_SearchString`, ignoring
    ''' case. It hides non-matches and makes the topmost match the current row. The return value is
    ''' True only if at least one row matched, and errors are logged, shown and reported as False.
    ''' </summary>
    Private Function Search() As Boolean
        Dim ViewManager As New PrideTorFlexGrid.GridDraw
        Dim ScrollUp As Boolean
        Dim FirstHit As Integer
        Dim TmpFirstSearchHit As String
        Dim SearchString As String 'User search string
        Dim FirstHitFound As Boolean
        Dim SearchHit As Boolean
        Dim Row As Integer

        Try
            TmpFirstSearchHit = ""
            SearchString = ""
            FirstHitFound = False
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

            'Turn off ViewManager
            ViewManager.TurnOff(Me.fg)

            'Preparations
            Me._ActiveSearch = True

            'Search
            SearchString = Me._SearchString.ToLower
            ' Starts at the last row and is lowered to the smallest matching row. For example,
            ' with one fixed row and hits on rows 2 and 4, `FirstHit` ends at 2.
            FirstHit = Me.fg.Rows - 1

            'Filter rows
            For Row = Me.fg.FixedRows To Me.fg.Rows - 1
                ' Ordinal, case-insensitive substring test. An empty search string would match
                ' every row, but `SearchInCategories` only calls this with non-blank text.
                SearchHit = (Me.fg.TextMatrix(Row, _ColName).IndexOf(SearchString, 0, StringComparison.OrdinalIgnoreCase) > -1)

                If SearchHit Then
                    FirstHitFound = True
                    If Row < FirstHit Then
                        FirstHit = Row
                    End If
                End If

                ' The hit flag is stored as "True" or "False" text in `_ColSearch`, and
                ' `ResetSearch` later reads it back with `CBool`.
                Me.fg.TextMatrix(Row, _ColSearch) = CStr(SearchHit)
                Me._IgnoreEvent = True
                ' `_IgnoreEvent` brackets each hide or unhide so that events raised by the change
                ' can tell they come from code.
                Me.fg.RowHidden(Row) = Not SearchHit
                Me._IgnoreEvent = False
            Next

            _IgnoreEvent = False


            If FirstHitFound Then
                'Scroll to first searchhit
                If Not Me.fg.RowIsVisible(FirstHit) Then
                    ' `ShowCell` scrolls only when the first hit is off screen.
                    Me.fg.ShowCell(FirstHit, 0)
                End If

                'Activate the row
                Me.fg.Row = FirstHit

                ScrollUp = True
            End If

            Me.Cursor = System.Windows.Forms.Cursors.Default

            Return ScrollUp

        Catch ex As System.Exception
            PrideTor.Log.WriteMsg(ex)
            Me.Cursor = System.Windows.Forms.Cursors.Default

            MsgBox(ex.Message, MsgBoxStyle.Information)
            Me._IgnoreEvent = False

            Return False

        Finally
            If Not ViewManager Is Nothing Then
                ViewManager.TurnOn()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Shifts a colour index by one so that the value 0 stays free for "any". For example, -1 gives
    ''' 0, 0 gives 1 and 5 gives 6.
    ''' </summary>
    Private Function GetColorValue(ByVal Color As Integer) As Integer

        If Color > -1 Then
            Return Color + 1

        Else
            'Affects QC-settings: First entry (ANY)
            Return 0
        End If


    End Function
    ''' <summary>
    ''' Collects the category name kept in `RowData` for each selected grid row. Rows whose
    ''' `RowData` converts to Nothing are skipped.
    ''' </summary>
    Private Function GetSelectedNames() As PrideTor.DataListUnique
        Dim Name As String = ""
        Dim Index As Integer
        Dim Row As Integer

        Dim CatList As PrideTor.DataListUnique

        CatList = New PrideTor.DataListUnique(";")

        For Index = 0 To Me.fg.SelectedRows - 1

            Row = Me.fg.SelectedRow(Index)
            'Get pure name
            Name = CStr(Me.fg.RowData(Row))

            If Not Name Is Nothing Then
                CatList.Add(Name)
            End If

        Next
        Return CatList
    End Function
    ''' <summary>
    ''' ORs `PublicOnly` or `PrivateOnly` into the result, for the selected rows (via `_ColPrivate`,
    ''' where 0 means public) or for the given items. It stops early once the value equals `Mixed`.
    ''' An empty selection or collection returns the enum's default value.
    ''' </summary>
    Private Function GetSelectedCategoryTypes(Optional ByVal CheckThis As Microsoft.VisualBasic.Collection = Nothing) As CategoryTypes
        Dim GridItem As GridItem = Nothing
        Dim Result As CategoryTypes
        Dim Row As Integer
        Dim ItemCount As Integer

        If CheckThis Is Nothing Then
            'Choose all categories from the fg

            If Me.fg.SelectedRows > 0 Then
                For Row = 0 To Me.fg.SelectedRows - 1
                    If Me.fg.ValueMatrix(Me.fg.SelectedRow(Row), _ColPrivate) = 0 Then
                        Result = Result Or CategoryTypes.PublicOnly
                    Else
                        Result = Result Or CategoryTypes.PrivateOnly
                    End If

                    If Result = CategoryTypes.Mixed Then
                        Exit For
                    End If
                Next
            End If

        ElseIf CheckThis.Count <> 0 Then
            For ItemCount = 1 To CheckThis.Count
                GridItem = CType(CheckThis.Item(ItemCount), GridItem)

                If Not GridItem.IsPrivate Then
                    Result = Result Or CategoryTypes.PublicOnly
                Else
                    Result = Result Or CategoryTypes.PrivateOnly
                End If

                If Result = CategoryTypes.Mixed Then
                    Exit For
                End If
            Next
        End If


        Return Result
    End Function
    ''' <summary>
    ''' Looks the name up in `_Masterlist`, and an unknown name counts as not private.
    ''' </summary>
    Private Function GetPrivateStatus(ByVal Name As String) As Boolean
        Dim Result As Boolean

        Dim Item As CategoryListItem

        Item = _Masterlist.Item(Name)

        If Not Item Is Nothing Then
            Result = Item.IsPrivate
        End If

        Return Result

    End Function
    ''' <summary>
    ''' Returns False at the first row whose check cell is Unchecked. A grid with no data rows
    ''' counts as all checked, and so does an exception.
    ''' </summary>
    Private Function IsAllCategoriesChecked() As Boolean
        Dim Result As Boolean
        Dim Index As Integer

        Try
            For Index = Me.fg.FixedRows To Me.fg.Rows - 1
                If Me.fg.GetCellCheck(Index, _ColCheck) = C1.Win.C1FlexGrid.CheckEnum.Unchecked Then
                    Return False
                End If
            Next

            Result = True

        Catch ex As System.Exception
            PrideTor.Log.WriteMsg(ex)
            Result = True
        End Try

        Return Result

    End Function
    ''' <summary>
    ''' Returns True at the first check cell that is not Unchecked, so any other check state also
    ''' counts. No data rows or an exception give False.
    ''' </summary>
    Private Function IsOneCategoryChecked() As Boolean
        Dim Result As Boolean
        Dim Index As Integer

        Try
            For Index = Me.fg.FixedRows To Me.fg.Rows - 1
                If Me.fg.GetCellCheck(Index, _ColCheck) <> C1.Win.C1FlexGrid.CheckEnum.Unchecked Then
                    Return True
                End If
            Next

            Result = False

        Catch ex As System.Exception
            PrideTor.Log.WriteMsg(ex)
            Result = False
        End Try

        Return Result
    End Function
    ''' <summary>
    ''' Checks whether any selected row has `_ColGroup` equal to 1.
    ''' </summary>
    Private Function IsOneGroupCategorySelected() As Boolean
        Dim Index As Integer

        If Me.fg.SelectedRows > 0 Then

            For Index = 0 To Me.fg.SelectedRows - 1
                If Me.fg.ValueMatrix(Me.fg.SelectedRow(Index), _ColGroup) = 1 Then
                    Return True
                End If
            Next
        End If

        Return False
    End Function
    ''' <summary>
    ''' A selected row counts as known when `_ColML` is 1. The next function tests the same column
    ''' for 0, so any other value counts for neither.
    ''' </summary>
    Private Function IsOneKownCategorySelected() As Boolean
        Dim Index As Integer

        If Me.fg.SelectedRows > 0 Then

            For Index = 0 To Me.fg.SelectedRows - 1
                If Me.fg.ValueMatrix(Me.fg.SelectedRow(Index), _ColML) = 1 Then
                    Return True
                End If
            Next
        End If

        Return False
    End Function
    Private Function IsUnkownCategorySelected() As Boolean
        Dim Index As Integer

        If Me.fg.SelectedRows > 0 Then

            For Index = 0 To Me.fg.SelectedRows - 1
                If Me.fg.ValueMatrix(Me.fg.SelectedRow(Index), _ColML) = 0 Then
                    Return True
                End If
            Next
        End If

        Return False
    End Function
End Class

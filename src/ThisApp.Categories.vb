' Keeps the program's categories in a keyed list plus an optional filtered view, and routes edits
' through Add, Append, Delete, RenameCategory and ImportMasterlist, which also record undo actions
' and raise item and member events. Edits are expected to run between LockEdit and UnlockEdit, but
' the methods that check the lock only log when it is missing. Local changes build up as
' per-category status values and in the pending SyncLists. Save turns these into added, edited and
' deleted lists, writes private categories, the masterlist and groups, then resets all statuses.
' SaveSync applies lists from a synchronisation the other way, updating groups and private
' categories first and the local categories last.
Option Explicit On

Friend Class Categories

#Region "EVENTS: EVENTDEFINITION"

    Friend Event ItemAdd(ByVal Item As CategoryManager.Category)

    Friend Event ItemChange(ByVal Item As CategoryManager.Category)

    ''' <summary>
    ''' Carries only the key, because Delete raises it after the category has already left both
    ''' lists.
    ''' </summary>
    Friend Event ItemRemove(ByVal Key As String)

    ''' <summary>
    ''' MemberAdd and MemberRemove go out only through Raise_MemberAdd and Raise_MemberRemove, which
    ''' drop them while FireMemberEvents is False.
    ''' </summary>
    Friend Event MemberAdd(ByVal Item As Category, ByVal Member As CategoryManager.OutlookItem)

    Friend Event MemberRemove(ByVal Item As Category, ByVal Member As CategoryManager.OutlookItem)

#End Region 'EVENTS: EVENTDEFINITION

    ''' <summary>
    ''' Every category, keyed by its Key. This is the list that GetCategoryList, Save,
    ''' RemoveAllMember and ResetChildStatus walk, whatever filter is set.
    ''' </summary>
    Private _List As New Collection
    Private _FilterSettings As New frmMain.FilterSettings
    ''' <summary>
    ''' Subset matching the current filter. Nothing means no filter is active, and GetList then
    ''' falls back to _List. It starts as an empty Collection that Add and Append mirror new items
    ''' into, until SetFilter replaces it.
    ''' </summary>
    Private _FilteredList As New Collection
    ''' <summary>
    ''' Pending added, edited and deleted lists. Only the deleted list is touched outside Save:
    ''' Delete appends to it, and Add and Append remove from it. Save and Clear replace the whole
    ''' object with a fresh instance.
    ''' </summary>
    Private _PendingChanges As New SyncLists
    ''' <summary>
    ''' Private categories removed by a save, filled by UpdateGroupsAndPrivateCats outside sync.
    ''' Save prunes a name again when a category of that name is added as public.
    ''' </summary>
    Private _DeletedPrivateCategories As New CategoryList
    Private _FireItemEvents As Boolean = True
    Private _FireMemberEvents As Boolean = True
    Private _Changed As Boolean = False
    ''' <summary>
    ''' While True, Add neither marks the new category as Added, appends an undo action, nor raises
    ''' ItemAdd.
    ''' </summary>
    Private _IsStart As Boolean = False
    ''' <summary>
    ''' Single flag behind LockEdit and UnlockEdit. It has no owner, so any caller can release it.
    ''' </summary>
    Private _LockEdit As Boolean = False
    Private _SkipUndoRedo As Boolean = False
    ''' <summary>
    ''' Set only while RenameCategory runs, so the Add and Delete it calls append no undo actions of
    ''' their own.
    ''' </summary>
    Private _RenameCategoryRuns As Boolean = False

#Region "CONS: CONSDEFINITION"

    Friend Enum FilterMemberEnum
        All
        MemberOnly
        NoMember
    End Enum

    Friend Enum FilterMasterlistEnum
        All
        MasterlistOnly
        NoMasterlist
    End Enum

    ''' <summary>
    ''' Key used for a category whose name is empty. Add maps an empty name to it, and
    ''' CountWithoutDefault and DefaultCategory look it up.
    ''' </summary>
    Friend Shared ReadOnly DEFAULT_CATEGORY_KEY As String = "#vbo-ohne-cat#"

#End Region 'CONS: CONSDEFINITION

    ''' <summary>
    ''' Acquires the edit lock and returns True. The lock is not reentrant: a second call while it
    ''' is held throws CategoriesLockedException, even from the same caller. With raiseError False
    ''' it returns False instead.
    ''' </summary>
    Friend Function LockEdit(Optional ByVal raiseError As Boolean = True) As Boolean

        If Not _LockEdit Then
            _LockEdit = True
            Return True
        Else
            If raiseError Then
                Throw New ThisApp.Exceptions.CategoriesLockedException(Nothing)
            Else
                Return False
            End If
        End If

    End Function

    ''' <summary>
    ''' Releases the lock unconditionally and always returns False.
    ''' </summary>
    Friend Function UnlockEdit() As Boolean

        _LockEdit = False

        Return False

    End Function

    Friend ReadOnly Property IsLockEdit() As Boolean
        Get
            Return _LockEdit
        End Get
    End Property

    ''' <summary>
    ''' When True, Add and Delete append no undo actions.
    ''' </summary>
    Friend Property SkipUndoRedo() As Boolean
        Get
            Return _SkipUndoRedo
        End Get
        Set(ByVal value As Boolean)
            _SkipUndoRedo = value
        End Set
    End Property

    Friend ReadOnly Property RenameCategoryRuns() As Boolean
        Get
            Return _RenameCategoryRuns
        End Get
    End Property

#Region "COLLECTION"

    Friend Function Add(ByVal sName As String, ByVal bInMasterlist As Boolean, ByVal bIsPrivate As Boolean, Optional ByVal sCategoryID As String = "", Optional ByVal lColor As Integer = -2, Optional ByVal lShortCut As Integer = -2) As Category

        ' The lock check throws only to reach its own Catch, so a missing lock is logged and the
        ' method continues. The same pattern opens every method here that checks the lock.
        Try
            If Not IsLockEdit Then
                Throw New ThisApp.Exceptions.CategoriesLockMissingException(Nothing)
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try


        Dim oItem As Category = Nothing
        Dim sKey As String = ""

        ' An empty name becomes the default key, so the default category is created with an empty
        ' display name and DEFAULT_CATEGORY_KEY as its key.
        If sName.Length = 0 Then
            sKey = Categories.DEFAULT_CATEGORY_KEY
        Else
            sKey = sName
        End If

        ' Adding an existing name is not an error: the existing category is returned unchanged,
        ' and none of the new flags, colour or shortcut are applied. Visual Basic Collection keys
        ' compare without case, so a name of 'Work' finds an existing 'work'.
        oItem = Item(sKey, True)
        If oItem IsNot Nothing Then
            Return oItem
        End If

        oItem = New Category(sKey, sName)

        ' The property assignments are bracketed by IsStart on the category, the same way
        ' UpdateAfterSync brackets its bulk changes.
        oItem.IsStart = True
        oItem.InMasterlist = bInMasterlist
        oItem.IsPrivate = bIsPrivate
        ' A colour or shortcut of -2 is stored as passed. EnsureUniqueShortcuts and
        ' ImportMasterlist treat -2 as keeping the current value.
        oItem.Color = lColor
        oItem.ShortCut = lShortCut
        oItem.CategoryID = sCategoryID
        oItem.IsStart = False

        _List.Add(oItem, sKey, Nothing, Nothing)
        ' The new category also goes into the filtered view, without checking the criteria
        ' SetFilter applied.
        If _FilteredList IsNot Nothing Then
            _FilteredList.Add(oItem, sKey, Nothing, Nothing)
        End If
        Changed = True
        ' Re-adding a name deleted before the last Save takes it out of the pending deletions.
        ' DoUpdateCategory then considers it again.
        DeletedCategories.Remove(sKey)

        If Not IsStart Then

            ' Outside start-up the category is marked Added, which Save turns into an entry in the
            ' pending added list.
            oItem.Status = CategoryListItem.CategoryStatusEnum.Added

            If Not SkipUndoRedo AndAlso Not _RenameCategoryRuns Then
                Dim App As Application = ThisApp.Application
                Dim Actions As Actions = App.Actions
                Actions.Append(New Action(Action.ActionType.Add, oItem.Copy()))
            End If

        End If

        If Not _IsStart Then
            Raise_ItemAdd(oItem)
        End If

        Return oItem

    End Function

    ''' <summary>
    ''' Use this method during start only
    ''' </summary>
    ''' <param name="oNew">Category</param>
    Friend Sub Append(ByVal oNew As Category)

        Try
            If Not IsLockEdit Then
                Throw New ThisApp.Exceptions.CategoriesLockMissingException(Nothing)
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try

        Dim Member As OutlookItem = Nothing
        Dim key As String = oNew.Key

        ' Keys already present are left in place, not replaced. Appending an existing key
        ' therefore only changes oNew's status and the pending deletions.
        If Not _List.Contains(key) Then
            _List.Add(oNew, key, Nothing, Nothing)
        End If
        If _FilteredList IsNot Nothing Then
            If Not _FilteredList.Contains(key) Then
                _FilteredList.Add(oNew, key, Nothing, Nothing)
            End If
        End If
        ' The status is Edited rather than Added, so Save lists the category as edited unless its
        ' name is also pending deletion.
        oNew.Status = CategoryListItem.CategoryStatusEnum.Edited

        DeletedCategories.Remove(key)

        Dim App As Application = ThisApp.Application
        ' Members are re-announced only during undo/redo: each is marked Changed and MemberAdd is
        ' raised for it, subject to FireMemberEvents.
        If App.UndoRedoRuns Then
            For i As Integer = 1 To oNew.MemberCount(True)
                Member = oNew.Member(i, True)
                Member.Changed = True
                Raise_MemberAdd(oNew, Member)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Renames the given category
    ''' </summary>
    ''' <returns>new renamed Category</returns>
    Friend Function RenameCategory(ByVal OldCategory As Category, ByVal NewName As String, ByVal NewInMasterlist As Boolean, ByVal NewIsPrivate As Boolean, ByVal NewColor As Integer) As Category

        Try
            If Not IsLockEdit Then
                Throw New ThisApp.Exceptions.CategoriesLockMissingException(Nothing)
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try

        Dim App As Application = ThisApp.Application
        Dim Actions As Actions = App.Actions
        Dim BatchModeOff As Boolean

        Try

            ' A missing category or an empty name raises before any state changes. The Catch below
            ' rethrows it with the original as the inner exception.
            If OldCategory Is Nothing Then
                Throw New NullReferenceException
            End If
            If OldCategory.Name.Length = 0 Then
                Throw New ArgumentException(ThisApp.GetResource(4801))
            End If
            If NewName.Length = 0 Then
                Throw New ArgumentException(ThisApp.GetResource(4801))
            End If

            Dim oTmp As Category = Nothing
            Dim oNewCategory As Category = Nothing
            Dim Member As OutlookItem = Nothing
            Dim MemberList As Collection = Nothing

            ' Renaming to the same name does nothing and returns Nothing, so callers must handle a
            ' Nothing result.
            If OldCategory.Name <> NewName Then

                ' The new name must be free in the whole list, not just in the filtered view.
                oTmp = Item(NewName, True)
                If oTmp IsNot Nothing Then
                    Throw New ThisApp.Exceptions.CategoryExistsException(NewName, Nothing)
                End If

                _RenameCategoryRuns = True

                ' BatchModeOff records that this call switched batch mode on, so only then is it
                ' switched off again. A batch opened by an outer caller stays active.
                If Not Actions.BatchMode Then
                    BatchModeOff = True
                    Actions.BatchMode = True
                End If

                'Store current members
                MemberList = New Collection
                ' Members are copied out first because Delete detaches them through
                ' DeleteFromMember. They are re-attached to the new category afterwards.
                If OldCategory.MemberCount(True) <> 0 Then
                    For i As Integer = 1 To OldCategory.MemberCount(True)
                        Member = OldCategory.Member(i, True)
                        MemberList.Add(Member)
                    Next
                End If

                ' The shortcut carries over unchanged, while colour, masterlist and private flags
                ' come from the arguments.
                Dim ShortCut As Integer = OldCategory.ShortCut

                ' During undo/redo, the instance stored under the old name is renamed instead of
                ' the passed object, and its absence is an error.
                If App.UndoRedoRuns Then
                    oTmp = Item(OldCategory.Name, False)
                    If oTmp Is Nothing Then
                        Throw New NullReferenceException(String.Format(ThisApp.GetResource(4800), OldCategory.Name))
                    End If
                    oTmp.RenameTo(NewName)
                    oTmp = Nothing
                Else
                    OldCategory.RenameTo(NewName)
                End If

                ' Delete and Add run with _RenameCategoryRuns set, so neither appends an undo
                ' action. Outside undo/redo the rename is instead recorded on the new category as
                ' a Name action holding OldCategory.Name.
                Delete(OldCategory.Name)
                oNewCategory = Add(NewName, NewInMasterlist, NewIsPrivate, "", NewColor, ShortCut)
                If Not App.UndoRedoRuns Then
                    oNewCategory.AddAction("Name", OldCategory.Name)
                End If

                'Restore last known members
                If MemberList.Count Then
                    For i As Integer = 1 To MemberList.Count
                        Member = MemberList.Item(i)
                        Member.CategoriesAdd(oNewCategory)
                    Next
                End If

                If BatchModeOff Then
                    BatchModeOff = False
                    Actions.BatchMode = False
                End If

                Return oNewCategory

            Else

                Return Nothing

            End If

        Catch ex As Exception

            ' Known exception types are rethrown as a new instance of the same type wrapping the
            ' original. Anything else becomes a plain Exception with the same message.
            If TypeOf ex Is NullReferenceException Then
                Throw New NullReferenceException(ex.Message, ex)
            End If
            If TypeOf ex Is ArgumentException Then
                Throw New ArgumentException(ex.Message, ex)
            End If
            If TypeOf ex Is ThisApp.Exceptions.CategoryExistsException Then
                Throw New ThisApp.Exceptions.CategoryExistsException(NewName, ex)
            End If

            Throw New Exception(ex.Message, ex)

        Finally

            ' Runs on every path, so batch mode and the rename flag are reset even when a check
            ' above threw.
            If BatchModeOff Then
                Actions.BatchMode = False
            End If

            _RenameCategoryRuns = False

        End Try

    End Function

    ''' <summary>
    ''' Exposes the deletion list inside _PendingChanges. Save and Clear replace _PendingChanges, so
    ''' a reference kept across those calls points at the old list.
    ''' </summary>
    Friend ReadOnly Property DeletedCategories() As CategoryList
        Get
            Return _PendingChanges.DeletedCategories
        End Get
    End Property

    Friend ReadOnly Property DeletedPrivateCategories() As CategoryList
        Get
            Return _DeletedPrivateCategories
        End Get
    End Property

    Friend Property Changed() As Boolean
        Get
            Return _Changed
        End Get
        Set(ByVal Value As Boolean)
            _Changed = Value
        End Set
    End Property

    ''' <summary>
    ''' Empties both lists and the pending changes, and resets the filter settings. An existing
    ''' filtered list is emptied, not set to Nothing. _Changed and _DeletedPrivateCategories keep
    ''' their values, and any error is swallowed.
    ''' </summary>
    Friend Sub Clear()

        Try

            _List.Clear()
            If _FilteredList IsNot Nothing Then _FilteredList.Clear()
            _PendingChanges = New SyncLists
            _FilterSettings.Reset()

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' IgnoreFilter, or having no active filter, gives the full list; otherwise the filtered view
    ''' is returned. Count and both Item overloads resolve their list through here.
    ''' </summary>
    Private Function GetList(ByVal IgnoreFilter As Boolean) As Collection

        If IgnoreFilter OrElse _FilteredList Is Nothing Then
            Return _List
        Else
            Return _FilteredList
        End If

    End Function

    ''' <summary>
    ''' Returns the count of the currently active list considering if any filter is set.
    ''' </summary>
    ''' <returns>Integer of entries</returns>
    Friend ReadOnly Property Count(Optional ByVal IgnoreFilter As Boolean = False) As Integer
        Get
            Return GetList(IgnoreFilter).Count
        End Get
    End Property

    ''' <summary>
    ''' Looks only at the full list. Entries outside the masterlist are counted and the rest are
    ''' derived: 7 categories with 2 outside give 5 and 2. An empty list leaves both at 0.
    ''' </summary>
    Friend Sub CountDetails(ByRef ItemsInMasterlist As Integer, ByRef ItemsNotInMasterlist As Integer)

        Dim Cat As Category = Nothing
        ItemsInMasterlist = 0
        ItemsNotInMasterlist = 0

        If _List.Count Then
            For i As Integer = 1 To _List.Count
                Cat = _List.Item(i)
                If Not Cat.InMasterlist Then
                    ItemsNotInMasterlist += 1
                End If
            Next
            ItemsInMasterlist = _List.Count - ItemsNotInMasterlist
        End If

    End Sub

    Friend ReadOnly Property CountFilteredMember() As Integer
        Get

            ' Member IDs go into a unique list, so an item in several categories counts once.
            ' Filtered categories with members {A,B} and {B,C} give 3.
            Dim Registry As PrideTor.DataListUnique = New PrideTor.DataListUnique(";")
            Dim Cat As Category
            Dim ColCat As Collection

            Try

                If _FilterSettings.FilterIsSet Then

                    ColCat = GetList(False)
                    Cat = Nothing
                    For i As Integer = 1 To ColCat.Count
                        Cat = ColCat.Item(i)
                        For j As Integer = 1 To Cat.MemberCount(False)
                            Registry.Add(Cat.Member(j, False).ID)
                        Next
                    Next
                    Return Registry.Count

                Else

                    Dim App As Application = ThisApp.Application
                    Return App.OutlookItems.Count

                End If

            Catch ex As Exception

                ' On failure, the number of unique IDs gathered so far is returned.
                PrideTor.Log.WriteMsg(ex)
                Return Registry.Count

            End Try

        End Get
    End Property

    ''' <summary>
    ''' Returns the count of the currently active list considering if any filter is set.
    ''' </summary>
    ''' <returns>Integer of entries</returns>
    Friend ReadOnly Property CountWithoutDefault(Optional ByVal IgnoreFilter As Boolean = False) As Integer
        Get
            ' With IgnoreFilter, the full count minus 1 is returned without checking that the
            ' default category exists. The filtered case subtracts 1 only when the default key is
            ' in the filtered view: 4 filtered entries including it give 3.
            If IgnoreFilter Then
                Return Me.Count(True) - 1
            Else
                If Item(Categories.DEFAULT_CATEGORY_KEY, False) Is Nothing Then
                    Return Me.Count(False)
                Else
                    Return Me.Count(False) - 1
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' Return the default category
    ''' </summary>
    Friend ReadOnly Property DefaultCategory(Optional ByVal IgnoreFilter As Boolean = True) As Category
        Get
            ' Searches the full list by default, unlike Item, so a filter does not hide the
            ' default category from this property.
            Return Item(Categories.DEFAULT_CATEGORY_KEY, IgnoreFilter)
        End Get
    End Property

#End Region 'COLLECTION

    ''' <summary>
    ''' Failures inside are logged, not thrown. An unknown key is ignored and raises no ItemRemove.
    ''' </summary>
    Friend Sub Delete(ByVal key As String)

        Try
            If Not IsLockEdit Then
                Throw New ThisApp.Exceptions.CategoriesLockMissingException(Nothing)
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try

        Try

            Dim oItem As Category = Nothing

            If _List.Contains(key) Then

                oItem = _List(key)
                _List.Remove(key)
                Changed = True
                If _FilteredList IsNot Nothing Then
                    _FilteredList.Remove(key)
                End If
                ' The deleted category's list item joins the pending deletions, which Save passes
                ' on with its sync lists and DoUpdateCategory checks.
                DeletedCategories.Append(oItem.GetCategoryListItem())

                ' Members are detached before ItemRemove is raised, and before the delete is
                ' recorded, so that an undo restores the category before its items.
                oItem.DeleteFromMember()

                Dim App As Application = ThisApp.Application
                Dim Actions As Actions = App.Actions
                ' During undo/redo, no undo action is appended and the status is not set to
                ' Deleted.
                If Not App.UndoRedoRuns Then

                    If Not SkipUndoRedo AndAlso Not RenameCategoryRuns Then
                        Actions.Append(New Action(Action.ActionType.Delete, oItem.Copy()))
                    End If

                    oItem.Status = CategoryListItem.CategoryStatusEnum.Deleted

                End If

                Raise_ItemRemove(key)

            End If

        Catch ex As Exception

            PrideTor.Log.WriteMsg(ex)

        End Try

    End Sub

    ''' <summary>
    ''' Suggestion: Use outside this class just for comparing the categories within the Masterlist
    ''' </summary>
    Friend Function GetCategoryList() As CategoryList

        Try
            If Not IsLockEdit Then
                Throw New ThisApp.Exceptions.CategoriesLockMissingException(Nothing)
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try

        'When building the list, always ignore the _FilteredSettings, even these Categories have not been filtered out!

        Dim List As New CategoryList
        Dim Cat As Category = Nothing
        Dim CatListItem As CategoryListItem = Nothing

        ' The loop starts at index 2, so the first category in _List is never included. Of the
        ' rest, only those flagged InMasterlist are listed.
        For i As Integer = 2 To Me.Count(True)
            Cat = _List.Item(i)
            If Cat.InMasterlist Then
                List.Append(Cat.GetCategoryListItem())
            End If
        Next

        Return List

    End Function

    Friend Sub ExportMasterlist(ByVal Filename As String)

        Try
            If Not IsLockEdit Then
                Throw New ThisApp.Exceptions.CategoriesLockMissingException(Nothing)
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try

        Dim List As CategoryList = GetCategoryList()
        Masterlist.Export(List, Filename)

    End Sub

    ''' <summary>
    ''' Ensures that each shortcut in the list is used only once
    ''' </summary>
    ''' <param name="List"></param>
    Private Sub EnsureUniqueShortcuts(ByVal List As CategoryList)

        ' Works in list order, and any error is swallowed, leaving the list partly processed. For
        ' example, shortcuts 3, 0, 5, 3, -2 become 3, 0, 5, 0, -2.
        Try

            Dim Registry As New PrideTor.DataListUnique(";")
            Dim oCatItem As CategoryListItem = Nothing
            For i As Integer = 1 To List.Count
                oCatItem = List.Item(i)
                ' A shortcut of 0 means none and -2 keeps the current one. The first item that
                ' uses a shortcut keeps it, and later duplicates are set to 0.
                If oCatItem.ShortCut > 0 Then
                    If Not Registry.Add(oCatItem.ShortCut) Then
                        oCatItem.ShortCut = 0
                    End If
                End If
            Next

        Catch ex As Exception

        End Try

    End Sub

    Friend Sub ImportMasterlist(ByVal Filename As String,
        ByRef CountNotImported As Integer)

        Try
            If Not IsLockEdit Then
                Throw New ThisApp.Exceptions.CategoriesLockMissingException(Nothing)
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try

        Dim App As Application = ThisApp.Application
        Dim Actions As Actions = App.Actions

        'Prepare filting the import
        Dim OCatlistItem As CategoryListItem = Nothing
        Dim oCat As Category = Nothing
        ' CountNotImported counts only entries cut off by the demo limit. Private entries skipped
        ' below are not included in it.
        CountNotImported = 0
        Dim file As New PrideTor.File(Filename)
        Dim StrImport As String = file.Read(True)
        ' An empty file imports nothing and leaves CountNotImported at 0.
        If StrImport.Length > 0 Then

            Dim CsvCatList As CategoryList = Nothing

            ' The parser is chosen by file extension. Any other extension throws
            ' FileFormatNotSupportedException before batch mode is switched on.
            Select Case file.Extension
                Case ".txt", ".csv"
                    CsvCatList = MasterlistConverter.FromCsv(StrImport)
                Case ".reg"
                    CsvCatList = MasterlistConverter.FromReg(StrImport)
                Case Else
                    Throw New ThisApp.Exceptions.FileFormatNotSupportedException(Nothing)
            End Select

            'Import categories
            Try

                ' Batch mode groups the whole import. The Finally below switches it off even if it
                ' was already on before the import.
                Actions.BatchMode = True
                Dim ConfigUser As SyncConfig = ThisApp.Settings.SyncData.ServerData.ConfigUser
                Dim CountCat As Integer = CsvCatList.Count

                'Check if the license is DEMO and the import is bigger >10 field > catch it.
                If PrideTorLicense.License.IsDemo(True, False) Then
                    ' A demo licence imports at most the first 10 entries: 25 parsed entries give
                    ' CountCat 10 and CountNotImported 15.
                    If CountCat > 10 Then
                        CountNotImported = CountCat - 10
                        CountCat = 10
                    End If
                End If

                'Check general start prerequisites
                Dim AllowPrivateCategoryCreation As Boolean
                Dim SpecialClearance As Boolean
                ' A professional licence may create private categories, but through
                ' SpecialClearance it adds every new category as public. Other licences follow
                ' ConfigUser and keep each entry's private flag.
                If PrideTorLicense.License.IsProfessional(False) Then
                    AllowPrivateCategoryCreation = True
                    SpecialClearance = True
                Else
                    AllowPrivateCategoryCreation = ConfigUser.AllowPrivateCategories
                    SpecialClearance = False
                End If
                ' Runs over the whole parsed list before the demo cut, so duplicate shortcuts are
                ' resolved in file order.
                EnsureUniqueShortcuts(CsvCatList)

                'Import and check first the categories existence
                For i As Integer = 1 To CountCat
                    OCatlistItem = CsvCatList(i)
                    If OCatlistItem.IsPrivate AndAlso Not AllowPrivateCategoryCreation Then
                        'Do not create categories
                    Else
                        ' An existing category keeps its masterlist and private flags. Only colour
                        ' and shortcut are overwritten, and -2 leaves a value unchanged.
                        oCat = Item(OCatlistItem.Name, True)
                        If oCat IsNot Nothing Then
                            If OCatlistItem.Color <> -2 Then
                                If oCat.Color <> OCatlistItem.Color Then
                                    oCat.Color = OCatlistItem.Color
                                End If
                            End If
                            If OCatlistItem.ShortCut <> -2 Then
                                If oCat.ShortCut <> OCatlistItem.ShortCut Then
                                    oCat.ShortCut = OCatlistItem.ShortCut
                                End If
                            End If
                        Else
                            'include existancy check
                            If SpecialClearance Then
                                ' New categories are always added to the masterlist. Add appends
                                ' an undo action for each unless IsStart, SkipUndoRedo or a
                                ' running rename suppresses it.
                                Add(OCatlistItem.Name, True, False, "", OCatlistItem.Color, OCatlistItem.ShortCut)
                            Else
                                Add(OCatlistItem.Name, True, OCatlistItem.IsPrivate, "", OCatlistItem.Color, OCatlistItem.ShortCut)
                            End If
                        End If
                    End If
                Next

            Catch ex As Exception

                ' FileFormatNotSupportedException keeps its type when rewrapped. Other failures
                ' become a plain Exception with the same message.
                If TypeOf ex Is ThisApp.Exceptions.FileFormatNotSupportedException Then
                    Throw New ThisApp.Exceptions.FileFormatNotSupportedException(ex)
                Else
                    Throw New Exception(ex.Message, ex)
                End If

            Finally
                Actions.BatchMode = False
            End Try

        End If

    End Sub

    ''' <summary>
    ''' While True, Add stays silent: it sets no Added status, appends no undo action and raises no
    ''' ItemAdd. UpdateAfterSync sets it around its own Add calls.
    ''' </summary>
    Friend Property IsStart() As Boolean
        Get
            Return _IsStart
        End Get
        Set(ByVal value As Boolean)
            _IsStart = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the category from the currently active list
    ''' </summary>
    ''' <param name="index">Index value</param>
    Default Friend ReadOnly Property Item(ByVal index As Integer, Optional ByVal IgnoreFilter As Boolean = False) As Category
        Get
            ' Only the upper bound is checked, so an index past the end yields Nothing. Indexes
            ' are 1-based, as in Collection.
            Dim List As Collection = GetList(IgnoreFilter)
            If List.Count >= index Then
                Return List(index)
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns the category from the currently active list
    ''' </summary>
    ''' <param name="key">Name or ID</param>
    Default Friend ReadOnly Property Item(ByVal key As String, Optional ByVal IgnoreFilter As Boolean = False) As Category
        Get
            ' Contains is checked first, so a missing key yields Nothing instead of the Collection
            ' throwing.
            Dim List As Collection = GetList(IgnoreFilter)
            If List.Contains(key) Then
                Return CType(List.Item(key), Category)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Friend ReadOnly Property FilterSettings() As frmMain.FilterSettings
        Get
            Return _FilterSettings
        End Get
    End Property

    Friend Property FireItemEvents() As Boolean
        Get
            Return _FireItemEvents
        End Get
        Set(ByVal value As Boolean)
            _FireItemEvents = value
        End Set
    End Property

    Friend Property FireMemberEvents() As Boolean
        Get
            Return _FireMemberEvents
        End Get
        Set(ByVal value As Boolean)
            _FireMemberEvents = value
        End Set
    End Property

    ''' <summary>
    ''' Exceptions thrown by an event handler are swallowed here and in the other Raise_ helpers, so
    ''' a failing listener does not interrupt the edit that raised the event.
    ''' </summary>
    Friend Sub Raise_ItemAdd(ByVal oItem As Category)
        Try
            RaiseEvent ItemAdd(oItem)
        Catch
        End Try
    End Sub

    Friend Sub Raise_ItemChange(ByVal oItem As Category)
        Try
            RaiseEvent ItemChange(oItem)
        Catch
        End Try
    End Sub

    Private Sub Raise_ItemRemove(ByVal Key As String)
        Try
            RaiseEvent ItemRemove(Key)
        Catch
        End Try
    End Sub

    Friend Sub Raise_MemberAdd(ByVal oItem As Category,
        ByVal Member As CategoryManager.OutlookItem)
        Try
            If FireMemberEvents Then
                RaiseEvent MemberAdd(oItem, Member)
            End If
        Catch
        End Try
    End Sub

    Friend Sub Raise_MemberRemove(ByVal oItem As Category,
        ByVal Member As CategoryManager.OutlookItem)
        Try
            If FireMemberEvents Then
                RaiseEvent MemberRemove(oItem, Member)
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Walks the full list regardless of the filter, and stops quietly at the first failure.
    ''' </summary>
    Friend Sub RemoveAllMember()
        Dim oCat As Category = Nothing
        Try
            For i As Integer = 1 To _List.Count
                oCat = _List.Item(i)
                If oCat IsNot Nothing Then
                    oCat.RemoveAllMember()
                End If
            Next
        Catch
        End Try
    End Sub

    Friend Function Save() As Boolean

        Try
            If Not IsLockEdit Then
                Throw New ThisApp.Exceptions.CategoriesLockMissingException(Nothing)
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try

        Dim Masterlist As Masterlist = Nothing
        Dim oCat As Category = Nothing
        Dim SyncLists As SyncLists = Nothing
        Dim PendingAddedCats As CategoryList = Nothing
        Dim PendingEditedCats As CategoryList = Nothing
        Dim PendingDeletedCats As CategoryList = Nothing
        Dim tItem As CategoryListItem = Nothing

        Dim App As Application = ThisApp.Application
        Dim PrivCats As CategoriesPrivate = App.PrivateCategories

        'Reference temp. changes
        SyncLists = _PendingChanges
        PendingAddedCats = SyncLists.AddedCategories
        PendingEditedCats = SyncLists.EditedCategories
        PendingDeletedCats = SyncLists.DeletedCategories
        Dim GroupsChanged As Boolean = False
        Dim MasterlistChanged As Boolean = False

        'Cycle each Categories
        For i As Integer = 2 To Count(True)
            oCat = Item(i, True)

            'Prep Add/Edit for the MasterList Object
            Select Case oCat.Status
                'case New
                Case CategoryListItem.CategoryStatusEnum.Added
                    PendingAddedCats.Append(oCat.GetCategoryListItem())
                    'Case Modified
                Case CategoryListItem.CategoryStatusEnum.Edited
                    ' An edited category whose name is also pending deletion is reported only as
                    ' deleted.
                    If PendingDeletedCats.Item(oCat.Name) Is Nothing Then
                        PendingEditedCats.Append(oCat.GetCategoryListItem())
                    End If
            End Select

            'Update private and public categories
            If oCat.Status <> CategoryListItem.CategoryStatusEnum.OK Then
                PrivCats.Update(oCat.Name, oCat.IsPrivate)
            End If

        Next

        'Prepare CategoryGroup for a to be deleted private Category
        If PendingDeletedCats.Count Then
            ' Deleted names are removed from groups. A name whose list item is marked Renamed, and
            ' whose new name exists, is renamed there instead.
            UpdateGroupsAndPrivateCats(PendingDeletedCats, True, False)
        End If

        'Prepare CategoryGroup by updating the private/public value
        If PendingEditedCats.Count Then
            ' Edited entries update their values in both group sets, and GroupsChanged reports
            ' whether any group changed.
            UpdateGroupValues(PendingEditedCats, GroupsChanged)
        End If

        'Save the private Categories
        If PrivCats.Changed Then
            PrivCats.Save()
        End If

        'Save the official File
        If SyncLists.HasChangedCategories Then
            Try
                Dim CatList As CategoryList = GetCategoryList()
                Masterlist.BackupCMCategories(CatList)
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try

            Masterlist = New CategoryManager.Masterlist
            Masterlist.Save(SyncLists)
            MasterlistChanged = True
            ' The application's in-memory masterlist is refreshed from the result of the save.
            Dim tMasterlist As CategoryList = App.Masterlist
            tMasterlist.CopyFrom(SyncLists.NewMasterlist)

            ' IDs assigned during the save are copied back to the matching categories by name. A
            ' category added as public drops out of _DeletedPrivateCategories.
            For i As Integer = 1 To PendingAddedCats.Count
                tItem = PendingAddedCats.Item(i)
                oCat = Me.Item(tItem.Name, True)
                If Not oCat Is Nothing Then
                    oCat.CategoryID = tItem.CategoryID
                End If
                If Not tItem.IsPrivate Then
                    Me._DeletedPrivateCategories.Remove(tItem.Name)
                End If
            Next
        End If

        ' Statuses reset to OK and a fresh pending list start the next round. UpdateGroups then
        ' cleans up groups and calls QcGlobal.RefreshAllQc when anything changed.
        ResetChildStatus()
        _PendingChanges = New SyncLists

        UpdateGroups(MasterlistChanged, GroupsChanged)

        ' True only when the masterlist was written.
        Return MasterlistChanged

    End Function

    Friend Function SaveSync(ByVal ImportedSyncLists As SyncLists) As Boolean

        Try
            If Not IsLockEdit Then
                Throw New ThisApp.Exceptions.CategoriesLockMissingException(Nothing)
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try


        Dim Masterlist As Masterlist = Nothing
        Dim SyncLists As SyncLists = Nothing

        Dim App As Application = ThisApp.Application
        Dim PrivCats As CategoriesPrivate = App.PrivateCategories

        Dim PendingAddedCats As CategoryList = Nothing
        Dim PendingEditedCats As CategoryList = Nothing
        Dim PendingDeletedCats As CategoryList = Nothing
        Dim MasterlistChanged As Boolean = False
        Dim StartWaiting As Boolean = False
        Dim fmMain As frmMain = Nothing

        Try

            'Reference temp. changes
            SyncLists = ImportedSyncLists

            ' The imported lists drive everything here; _PendingChanges is neither read nor reset.
            PendingAddedCats = SyncLists.AddedCategories
            PendingEditedCats = SyncLists.EditedCategories
            PendingDeletedCats = SyncLists.DeletedCategories

            ' Deleted entries clear or rename group memberships, while edited and added entries
            ' only touch private categories. Because this is a sync call, every listed name is
            ' removed from the private store, private or not.
            If PendingDeletedCats.Count Then
                UpdateGroupsAndPrivateCats(PendingDeletedCats, True, True)
            End If

            If PendingEditedCats.Count Then
                UpdateGroupsAndPrivateCats(PendingEditedCats, False, True)
            End If

            If PendingAddedCats.Count Then
                UpdateGroupsAndPrivateCats(PendingAddedCats, False, True)
            End If

            If PrivCats.Changed Then
                PrivCats.Save()
            End If

            ' The masterlist is written only when the imported lists contain changes. Refreshing
            ' the in-memory copy may fail without stopping the sync.
            If SyncLists.HasChangedCategories Then

                Masterlist = New Masterlist
                Masterlist.Save(SyncLists)
                MasterlistChanged = True

                Try
                    Dim tMasterlist As CategoryList = App.Masterlist
                    tMasterlist.CopyFrom(SyncLists.NewMasterlist)
                Catch ex As Exception
                    PrideTor.Log.WriteMsg(ex)
                End Try

            End If

            ' The wait cursor is shown only on a loaded main form. StartWaiting makes sure the
            ' Finally restores only a cursor this method set.
            fmMain = App.GetFmMain(False)
            If Not fmMain Is Nothing AndAlso fmMain.IsLoaded Then
                fmMain.Cursor = Cursors.WaitCursor
                StartWaiting = True
            End If

            ' Local categories are updated last, in the order added, edited, deleted, once the
            ' masterlist and groups already reflect the sync.
            If PendingAddedCats.Count Then
                UpdateAfterSync(PendingAddedCats)
            End If

            If PendingEditedCats.Count Then
                UpdateAfterSync(PendingEditedCats)
            End If

            If PendingDeletedCats.Count Then
                UpdateAfterSync(PendingDeletedCats)
            End If

        Catch

        Finally
            If Not fmMain Is Nothing Then
                If StartWaiting AndAlso fmMain.IsLoaded Then
                    fmMain.Cursor = Cursors.Default
                End If
            End If
        End Try

        ' Any failure in the steps above is swallowed silently. The result still tells whether the
        ' masterlist was written before the failure.
        Return MasterlistChanged

    End Function

    ''' <summary>
    ''' Covers the full list. Changed is cleared only if every status was reset without error.
    ''' </summary>
    Friend Sub ResetChildStatus()

        Try
            Dim oCat As Category = Nothing
            For i As Integer = 1 To _List.Count
                oCat = _List.Item(i)
                oCat.Status = CategoryListItem.CategoryStatusEnum.OK
            Next
            _Changed = False
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try

    End Sub

    Friend Sub UpdateDefaultCategoryGroup(ByVal doSave As Boolean)
        Try

            If Not Me.IsLockEdit Then
                Throw New ThisApp.Exceptions.CategoriesLockMissingException(Nothing)
            End If

        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try

        Dim App As Application = ThisApp.Application
        Dim Masterlist As CategoryList = App.Masterlist
        Dim PrivGroups As CategoryGroups = App.PrivateGroups
        Dim DefaultGroup As CategoryGroup = PrivGroups.Item(ThisApp.Globals.Key_DefaultCatGroup)
        Dim ItemCategoryList As CategoryList = Nothing
        Dim ItemDefault As CategoryListItem = Nothing

        ' Without a default group nothing is appended, but doSave may still save other pending
        ' private group changes.
        If Not DefaultGroup Is Nothing Then
            ItemCategoryList = DefaultGroup.CategoryList
            'Add missing categories only. It will not deleted orphane categories
            For i As Integer = 1 To Masterlist.Count
                ItemDefault = Masterlist.Item(i)
                If ItemCategoryList.Item(ItemDefault.Name) Is Nothing Then
                    DefaultGroup.Append(ItemDefault)
                End If
            Next
        End If
        If doSave Then
            If PrivGroups.Changed Then
                PrivGroups.Save()
            End If
        End If

    End Sub

    Friend Sub UpdateGroups(ByVal MasterlistChanged As Boolean, _
        ByVal GroupsChanged As Boolean)

        Dim App As Application = ThisApp.Application
        Dim PrivGroups As CategoryGroups = App.PrivateGroups
        Dim PubGroups As CategoryGroups = App.PublicGroups

        ' After a masterlist change, deleted categories are removed from both group sets and the
        ' default group is filled without saving. Saving is left to CategoryGroups.SaveGroups
        ' below.
        If MasterlistChanged Then
            PrivGroups.RemoveDeletedCategories()
            PubGroups.RemoveDeletedCategories()
            UpdateDefaultCategoryGroup(False)
        End If

        ' GroupsChanged is a ByVal copy, so setting it here only affects the refresh decision
        ' below.
        If CategoryGroups.SaveGroups() Then
            GroupsChanged = True
        End If

        ' SkipRefreshAllQC suppresses only the refresh. The group cleanup and save above have
        ' already happened.
        If SkipRefreshAllQC Then
            Return
        End If

        If MasterlistChanged _
            OrElse GroupsChanged Then
            QcGlobal.RefreshAllQc(MasterlistChanged, GroupsChanged, False, False)
        End If

    End Sub

    ''' <summary>
    ''' Updates group-values and private categories by removing private categories from
    ''' pivate category file and belonging groups. It will work for public groups, too: 
    ''' If the category has been made public it will remove it too if it has not been found in the public masterlist.
    ''' </summary>
    ''' <param name="List">CategoryList</param>
    ''' <param name="ClearCategoryGroups">Boolean: If false do not clear the public category groups</param>
    Private Sub UpdateGroupsAndPrivateCats(ByVal List As CategoryList, _
        ByVal ClearCategoryGroups As Boolean, _
        ByVal CalledBySync As Boolean)

        Try

            If Not IsLockEdit Then
                Throw New ThisApp.Exceptions.CategoriesLockMissingException(Nothing)
            End If

        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try

        Dim App As Application = ThisApp.Application
        Dim OCatListItem As CategoryListItem = Nothing
        Dim oCat As Category = Nothing
        Dim GroupsPrivate As CategoryGroups = Nothing
        Dim GroupsPublic As CategoryGroups = Nothing
        Dim PrivCats As CategoriesPrivate = App.PrivateCategories
        Dim SyncRules As CategoryRulesList = Nothing
        Dim savegroupsprivpub As Boolean = False
        Dim SaveGroups As Boolean = False

        ' Group sets and sync rules are loaded only when groups are to be cleared. They are used
        ' only under that same condition, including the save at the end.
        If ClearCategoryGroups Then

            GroupsPrivate = App.PrivateGroups
            GroupsPublic = App.PublicGroups

            ' If the rule list cannot be created, the failure is logged and rules are left out of
            ' renames and saves.
            Try
                SyncRules = New CategoryRulesList()
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try

        End If

        If Not SyncRules Is Nothing Then
            savegroupsprivpub = True
        End If

        For i As Integer = 1 To List.Count

            OCatListItem = List.Item(i)
            oCat = Nothing
            If ClearCategoryGroups Then
                ' A renamed entry whose new name exists in the full list is renamed in both group
                ' sets and the rules; otherwise the old name is removed from both group sets. For
                ' example, 'A' renamed to 'B' with 'B' present keeps group entries, now under 'B'.
                If OCatListItem.Renamed Then
                    oCat = Item(OCatListItem.RenamedTo, True)
                End If
                If oCat Is Nothing Then
                    GroupsPrivate.RemoveCategory(OCatListItem.Name, CalledBySync)
                    GroupsPublic.RemoveCategory(OCatListItem.Name, CalledBySync)
                Else
                    GroupsPrivate.RenameCategory(OCatListItem.Name, oCat)
                    GroupsPublic.RenameCategory(OCatListItem.Name, oCat)
                    If savegroupsprivpub = True Then
                        'Also the Syncrules should be updated
                        SyncRules.RenameCategory(OCatListItem.Name, oCat.Name)
                    End If
                End If
                SaveGroups = True
            End If

            ' Outside sync, only private entries leave the private store, and they are remembered
            ' in _DeletedPrivateCategories. During sync every listed name is removed from the
            ' store.
            If Not CalledBySync Then
                If OCatListItem.IsPrivate Then
                    PrivCats.Remove(OCatListItem.Name)
                    _DeletedPrivateCategories.Append(OCatListItem)
                End If
            Else
                PrivCats.Remove(OCatListItem.Name)
            End If

        Next

        If SaveGroups Then
            If GroupsPrivate.Changed Then
                GroupsPrivate.Save()
            End If
            If GroupsPublic.Changed Then
                GroupsPublic.Save()
            End If
            If savegroupsprivpub = True Then
                'Also the Syncrules should be updated
                If SyncRules.Changed Then
                    SyncRules.Save()
                End If
            End If
        End If

    End Sub

    Friend Sub UpdateGroupValues(ByVal List As CategoryList, ByRef GroupsUpdated As Boolean)

        Dim App As Application = ThisApp.Application
        Dim GroupsPrivate As CategoryGroups = App.PrivateGroups
        Dim GroupsPublic As CategoryGroups = App.PublicGroups
        Dim ChildStatus As CategoryListItem = Nothing

        ' GroupsUpdated is only ever set to True here, so a True passed in by the caller stays
        ' True. Private groups are updated for every entry; private entries are removed from
        ' public groups, and public entries get their values updated there.
        For i As Integer = 1 To List.Count

            ChildStatus = List.Item(i)

            If GroupsPrivate.UpdateValues(ChildStatus) Then
                GroupsUpdated = True
            End If

            If ChildStatus.IsPrivate Then
                GroupsPublic.RemoveCategory(ChildStatus.Name, False)
                If GroupsPublic.Changed Then
                    GroupsUpdated = True
                End If
            Else
                If GroupsPublic.UpdateValues(ChildStatus) Then
                    GroupsUpdated = True
                End If
            End If

        Next

    End Sub

    Private Sub UpdateAfterSync(ByVal ImportedList As CategoryList)

        Try

            If Not IsLockEdit Then
                Throw New ThisApp.Exceptions.CategoriesLockMissingException(Nothing)
            End If

        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try

        Dim oCat As Category = Nothing
        Dim RefImported As CategoryListItem = Nothing
        Dim IsChanged As Boolean

        For i As Integer = 1 To ImportedList.Count
            RefImported = ImportedList.Item(i)

            ' A synced deletion of a public category with no pending local change only takes it
            ' out of the masterlist; the category stays in the list. Private categories are left
            ' alone.
            If RefImported.Status = CategoryListItem.CategoryStatusEnum.Deleted Then

                oCat = Item(RefImported.Name, True)
                If DoUpdateCategory(oCat) Then
                    If Not oCat.IsPrivate Then
                        oCat.IsStart = True
                        oCat.InMasterlist = False
                        oCat.IsStart = False
                        Raise_ItemChange(oCat)
                    End If
                End If

            Else
                ' Categories with unsaved local changes or a pending deletion are skipped, so
                ' local edits win over synced data.
                oCat = Item(RefImported.Name, True)

                If Not oCat Is Nothing Then
                    If DoUpdateCategory(oCat) Then
                        oCat.IsStart = True
                        ' The IsStart bracket wraps the bulk copy. Masterlist membership and the
                        ' private flag are then forced to the imported values.
                        oCat.CopyFrom(RefImported)
                        oCat.InMasterlist = True
                        oCat.IsPrivate = RefImported.IsPrivate
                        oCat.IsStart = False
                        Raise_ItemChange(oCat)
                    End If
                Else
                    ' A category unknown locally is added as public, with the imported colour and
                    ' shortcut -2, while IsStart is set, so Add creates no Added status, undo
                    ' action or ItemAdd. ItemAdd is raised here instead, and the saved _Changed is
                    ' restored so the import does not count as a local change.
                    IsChanged = _Changed
                    IsStart = True
                    oCat = Add(RefImported.Name, True, False, "", RefImported.Color, -2)
                    Raise_ItemAdd(oCat)
                    IsStart = False
                    _Changed = IsChanged

                End If

            End If

        Next

    End Sub

    Friend Function DoUpdateCategory(ByVal Cat As CategoryManager.Category) As Boolean

        Dim result As Boolean = False

        ' Returns True only for an existing category with status OK or MinorChange whose name is
        ' not pending deletion. Nothing, or a status of Added, Edited or Deleted, gives False.
        If Not Cat Is Nothing Then
            If Cat.Status = CategoryListItem.CategoryStatusEnum.OK _
                OrElse Cat.Status = CategoryListItem.CategoryStatusEnum.MinorChange Then
                result = True
            End If
            If Not DeletedCategories.Item(Cat.Name) Is Nothing Then
                result = False
            End If
        End If

        Return result

    End Function

#Region "CONS: FILTER"

    Friend Sub SetFilter(ByVal FilterSettings As frmMain.FilterSettings)

        Try

            If Not IsLockEdit Then
                Throw New ThisApp.Exceptions.CategoriesLockMissingException(Nothing)
            End If

        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try

        Dim fillMember As Boolean
        Dim fillMasterlist As Boolean
        Dim oItem As Category = Nothing

        ' A copy of the settings is stored, and the filtered list below is built from it.
        _FilterSettings = FilterSettings.Copy()

        'Filter: Set categories for quick compare
        For i As Integer = 1 To _List.Count
            oItem = _List.Item(i)
            oItem.SetFilter(_FilterSettings)
        Next

        'Filter: Apply to filtered list
        fillMember = (_FilterSettings.Member <> FilterMemberEnum.All)
        fillMasterlist = (_FilterSettings.Masterlist <> FilterMasterlistEnum.All)

        ' Both criteria must hold for a category to stay: with MemberOnly and MasterlistOnly, a
        ' category with members but outside the masterlist is dropped. With both set to All, the
        ' filtered list becomes Nothing and GetList returns the full list.
        If fillMember OrElse fillMasterlist Then
            _FilteredList = New Collection
            Dim ToAdd As Boolean
            For i As Integer = 1 To _List.Count

                oItem = _List.Item(i)
                ToAdd = True

                If fillMember Then
                    Select Case _FilterSettings.Member
                        Case FilterMemberEnum.MemberOnly
                            ' The member count is taken with False, the same argument
                            ' CountFilteredMember passes when it gathers members of the filtered
                            ' categories.
                            If oItem.MemberCount(False) = 0 Then
                                ToAdd = False
                            End If
                        Case FilterMemberEnum.NoMember
                            If oItem.MemberCount(False) > 0 Then
                                ToAdd = False
                            End If
                    End Select
                End If

                If ToAdd AndAlso fillMasterlist Then
                    Select Case _FilterSettings.Masterlist
                        Case FilterMasterlistEnum.MasterlistOnly
                            If Not oItem.InMasterlist Then
                                ToAdd = False
                            End If
                        Case FilterMasterlistEnum.NoMasterlist
                            If oItem.InMasterlist Then
                                ToAdd = False
                            End If
                    End Select
                End If

                If ToAdd Then
                    _FilteredList.Add(oItem, oItem.Key, Nothing, Nothing)
                End If

            Next

        Else

            'Empty the FilteredList
            _FilteredList = Nothing

        End If

    End Sub

#End Region 'CONS: FILTER

    ''' <summary>
    ''' When True, UpdateGroups skips QcGlobal.RefreshAllQc; no other step checks it.
    ''' </summary>
    Friend SkipRefreshAllQC As Boolean

End Class 'Categories

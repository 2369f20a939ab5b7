''' <summary>
''' Owns the groups of one scope, private or public, keyed by name in a 1-based Collection, and
''' gathers pending group-level changes in a SyncLists. Removals are recorded at once as snapshots
''' in the deleted list, while added and edited groups are collected from each group's Status only
''' when Save runs. Save writes through the application's SyncHelper, purges soft-deleted items and
''' resets all marks. SaveSync merges an imported SyncLists, replacing only groups without a local
''' pending change. CancelUpdate(True) rolls back to the last saved state, and IsStart suppresses
''' change marking while groups are being loaded.
''' </summary>
Friend Class CategoryGroups
    Private _IsStart As Boolean = False
    Private _Changed As Boolean = False
    Private _Coll As New Collection
    Private _PendingChanges As New SyncLists
    Private _IsPrivate As Boolean = False


#Region "Shared Methods"
    ''' <summary>
    ''' Saves the private set first and then the public set, each only if it reports Changed.
    ''' Returns True when at least one of them was saved.
    ''' </summary>
    Friend Shared Function SaveGroups() As Boolean

        Dim gp As CategoryGroups = ThisApp.Application.PrivateGroups
        Dim gg As CategoryGroups = ThisApp.Application.PublicGroups
        Dim Changed As Boolean
        If gp.Changed Then
            gp.Save()
            Changed = True
        End If
        If gg.Changed Then
            gg.Save()
            Changed = True
        End If
        Return Changed

    End Function

#End Region

#Region "Methods"
    ''' <summary>
    ''' An empty name throws, and an existing group of that name is returned unchanged. A new group
    ''' gets its name under IsStart so it is not marked Edited, is stored with its name as key, and
    ''' is dropped from the pending deleted list, so deleting and then re-adding a name is not saved
    ''' as a deletion. It is marked Added only outside loading, but the set is flagged Changed
    ''' either way.
    ''' </summary>
    Friend Function Add(sName As String) As CategoryGroup
        Dim cg As CategoryGroup
        sName = sName
        If sName.Length = 0 Then
            Throw New ArgumentException(ThisApp.GetResource(4801))
        Else
            cg = Me.Item(sName)
            If cg Is Nothing Then
                cg = New CategoryGroup(Me, sName)
                cg.IsStart = True
                cg.Name = sName
                cg.IsStart = False
                _Coll.Add(cg, sName)
                Me.Changed = True
                Me.DeletedCategoryGroups.Remove(sName)
                If Not Me.IsStart Then
                    cg.Status = CategoryListItem.CategoryStatusEnum.Added
                End If
            End If
        End If
        Return cg
    End Function
    ''' <summary>
    ''' Replaces the contents of the group with the snapshot's name, creating the group if needed,
    ''' with copies of the snapshot's items. The group is marked OK because it now matches its
    ''' source, but creating it through Add still flags the set Changed.
    ''' </summary>
    Friend Sub Append(child As CategoryListItem)
        Dim cg As CategoryGroup = Me.Item(child.Name)
        If cg Is Nothing Then
            cg = Me.Add(child.Name)
        End If
        Dim cll As CategoryList = cg.CategoryList
        cll.Clear()
        Dim fcll As CategoryList = child.CategoryList
        For i As Integer = 1 To fcll.Count
            cll.Append(fcll.Item(i).Copy)
        Next
        cg.Status = CategoryListItem.CategoryStatusEnum.OK
    End Sub

    ''' <summary>
    ''' Rebuilds a group from its deleted-list snapshot only when no group of that name exists now.
    ''' The items are copied so the snapshot stays independent.
    ''' </summary>
    Private Sub RecoverDeletedGroup(cl As CategoryListItem)
        If Me.Item(cl.Name) Is Nothing Then
            Dim cg As CategoryGroup = Me.Add(cl.Name)
            Dim cll As CategoryList = cg.CategoryList
            Dim clfl As CategoryList = cl.CategoryList
            For i As Integer = 1 To clfl.Count
                cll.Append(clfl.Item(i).Copy)
            Next
            ' Add made it Added, which Edited cannot overwrite.
            cg.Status = CategoryListItem.CategoryStatusEnum.OK
            ' For example, an Edited snapshot goes from Added (set by Add) to OK and then to
            ' Edited. A snapshot marked Added ends at Added and is removed again by the second
            ' loop of CancelUpdate.
            cg.Status = cl.Status
        End If
    End Sub

    ''' <summary>
    ''' Applies the same soft or permanent removal to every group; groups without the category are
    ''' not affected. An exception stops the loop for the remaining groups and is only logged.
    ''' </summary>
    Friend Sub RemoveCategory(Name As String, MakePermanent As Boolean)
        Try
            Dim cg As CategoryGroup
            For i As Integer = 1 To _Coll.Count
                cg = _Coll(i)
                cg.RemoveCategory(Name, MakePermanent)
            Next
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' In each group that holds OldName, the old item is replaced by a snapshot of the new
    ''' category. The snapshot lands at the end of the list, so the group's order changes, and the
    ''' group is marked Edited.
    ''' </summary>
    Friend Sub RenameCategory(OldName As String, NewCategory As Category)
        Try
            Dim cg As CategoryGroup
            Dim cll As CategoryList
            For i As Integer = 1 To _Coll.Count
                cg = _Coll(i)
                cll = cg.CategoryList
                If Not cll.Item(OldName) Is Nothing Then
                    cll.Remove(OldName)
                    cll.Append(NewCategory.GetCategoryListItem)
                    cg.Status = CategoryListItem.CategoryStatusEnum.Edited
                End If
            Next
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Public groups are pruned only when the user may edit them. Items whose name no longer
    ''' resolves in the application's categories are removed permanently, walking backwards since
    ''' each removal shifts later indices. Each affected group becomes Edited and the set Changed.
    ''' </summary>
    Friend Sub RemoveDeletedCategories()
        'check if categories in used groups still exist and if not remove them from the groups
        If Not _IsPrivate Then
            Dim p As New MasterlistPermissions
            If Not p.CanEditPublicGroups Then
                Exit Sub
            End If
        End If
        Dim ca As CategoryManager.Categories = ThisApp.Application.Categories
        Dim cg As CategoryGroup = Nothing
        Dim cll As CategoryList = Nothing
        Dim cl As CategoryListItem = Nothing
        For i As Integer = 1 To Me.Count
            cg = Me.Item(i)
            cll = cg.CategoryList
            For j As Integer = cll.Count To 1 Step -1
                cl = cll.Item(j)
                If ca.Item(cl.Name, False) Is Nothing Then
                    cg.RemoveCategory(cl.Name, True)
                End If
            Next
        Next
        'we don't save here as we are only removing deleted (invalid) categories and everything else can still remain as saved
    End Sub

    ''' <summary>
    ''' Copies the new colour and privacy onto the same-named item in every group and returns True
    ''' if any value actually differed. Group status is not touched, so these updates alone do not
    ''' mark the set for saving. Any exception is logged and reported as False.
    ''' </summary>
    Friend Function UpdateValues(NewItem As CategoryListItem) As Boolean
        Try
            Dim flagChanged As Boolean
            Dim cg As CategoryGroup
            Dim cl As CategoryListItem
            For i As Integer = 1 To _Coll.Count
                cg = _Coll(i)
                With cg
                    cl = cg.CategoryList.Item(NewItem.Name)
                    If Not cl Is Nothing Then
                        If cl.Color <> NewItem.Color Then
                            cl.Color = NewItem.Color
                            flagChanged = True
                        End If
                        If cl.IsPrivate <> NewItem.IsPrivate Then
                            cl.IsPrivate = NewItem.IsPrivate
                            flagChanged = True
                        End If
                    End If
                End With
            Next
            Return flagChanged
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds the added and edited lists from group statuses; deleted groups are already listed by
    ''' Remove. After writing, soft-deleted items are purged, every group is reset to OK, and a
    ''' fresh SyncLists replaces the pending one, which also empties DeletedCategoryGroups. The
    ''' missing-lock exception is caught at once and only logged, so saving carries on.
    ''' </summary>
    Friend Sub Save()
        Dim app As Application = ThisApp.Application
        Try
            If Not app.Categories.IsLockEdit Then
                Throw New ThisApp.Exceptions.CategoriesLockMissingException(Nothing)
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try

        Dim grp As CategoryGroup = Nothing
        Dim sl As SyncLists = Nothing
        Dim adg As CategoryList = Nothing
        Dim edg As CategoryList = Nothing
        Dim deg As CategoryList = Nothing
        Dim lcg As CategoryList = Nothing
        Dim lcgc As CategoryList = Nothing
        Dim grm As CategoryListItem = Nothing
        Dim i As Integer
        Dim j As Integer
        sl = _PendingChanges
        adg = sl.AddedCategoryGroups
        edg = sl.EditedCategoryGroups
        deg = sl.DeletedCategoryGroups
        For i = 1 To Me.Count
            grp = Me.Item(i)
            Select Case grp.Status
                Case CategoryListItem.CategoryStatusEnum.Added
                    adg.Append(grp.GetCategoryListItem)
                ' An edited group that is also pending deletion is not reported as edited, so the
                ' deletion takes precedence.
                Case CategoryListItem.CategoryStatusEnum.Edited
                    If deg.Item(grp.Name) Is Nothing Then
                        edg.Append(grp.GetCategoryListItem)
                    End If
            End Select
        Next
        ' The sync helper gets the whole set before Deleted items are purged, so it still sees
        ' them with their Deleted status. The purge runs only when the SyncLists reports changed
        ' groups.
        If sl.HasChangedCategoryGroups Then
            Dim sh As SyncHelper = app.SyncHelper
            sh.SaveLocalCategoryGroups(Me)
            For i = 1 To Me.Count
                grp = Me.Item(i)
                lcg = grp.CategoryList
                For j = lcg.Count To 1 Step -1
                    grm = lcg.Item(j)
                    If grm.Status = CategoryListItem.CategoryStatusEnum.Deleted Then
                        lcg.Remove(grm.Name)
                    End If
                Next
            Next
        End If
        ' Without Undo this accepts all remaining marks as OK and clears Changed.
        Me.CancelUpdate(False)
        _PendingChanges = New SyncLists
    End Sub

    ''' <summary>
    ''' Writes the imported file's groups locally and mirrors them into NewGroups. It then merges
    ''' the added, edited and deleted lists into this set, in that order.
    ''' </summary>
    Friend Sub SaveSync(ImportedSyncLists As SyncLists)
        Dim app As Application = ThisApp.Application
        Try
            If Not app.Categories.IsLockEdit Then
                Throw New ThisApp.Exceptions.CategoriesLockMissingException(Nothing)
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try

        Dim adg As CategoryList = Nothing
        Dim edg As CategoryList = Nothing
        Dim deg As CategoryList = Nothing
        adg = ImportedSyncLists.AddedCategoryGroups
        edg = ImportedSyncLists.EditedCategoryGroups
        deg = ImportedSyncLists.DeletedCategoryGroups
        If ImportedSyncLists.HasChangedCategoryGroups Then
            Dim sh As SyncHelper = app.SyncHelper
            sh.SaveLocalCategoryGroups(ImportedSyncLists.ImportFileCategoryGroups)
            ImportedSyncLists.NewGroups.CopyFrom(ImportedSyncLists.ImportFileCategoryGroups)
        End If
        If adg.Count <> 0 Then
            Me.UpdateAfterSync(adg)
        End If
        If edg.Count <> 0 Then
            Me.UpdateAfterSync(edg)
        End If
        If deg.Count <> 0 Then
            Me.UpdateAfterSync(deg)
        End If
    End Sub

    ''' <summary>
    ''' Deleted entries take the group out of the Collection directly, bypassing Remove, so the
    ''' removal is not recorded as a pending deletion and Changed is not set. Other entries
    ''' overwrite a locally unchanged group or create a missing one.
    ''' </summary>
    Private Sub UpdateAfterSync(ImportedList As CategoryList)
        Dim cg As CategoryGroup = Nothing
        Dim cl As CategoryListItem = Nothing
        Dim changed As Boolean
        Dim app As Application = ThisApp.Application
        Try
            If Not app.Categories.IsLockEdit Then
                Throw New ThisApp.Exceptions.CategoriesLockMissingException(Nothing)
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
        For i As Integer = 1 To ImportedList.Count
            cl = ImportedList.Item(i)
            If cl.Status = CategoryListItem.CategoryStatusEnum.Deleted Then
                cg = Me.Item(cl.Name)
                If Me.DoUpdateGroup(cg) Then
                    _Coll.Remove(cl.Name)
                End If
            Else
                cg = Me.Item(cl.Name)
                If Not cg Is Nothing Then
                    If Me.DoUpdateGroup(cg) Then
                        Me.Append(cl)
                    End If
                Else
                    ' Creation runs under IsStart so the group is not marked Added. Changed is
                    ' restored afterwards because Add sets it, so an imported group does not count
                    ' as a local change.
                    changed = _Changed
                    Me.IsStart = True
                    Me.Append(cl)
                    Me.IsStart = False
                    _Changed = changed
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns True only for an existing group that is OK or MinorChange and not pending deletion.
    ''' Local edits, additions and deletions therefore win over imported data, and Nothing gives
    ''' False.
    ''' </summary>
    Private Function DoUpdateGroup(Cg As CategoryGroup) As Boolean
        Dim flag As Boolean = False
        If Not Cg Is Nothing Then
            Select Case Cg.Status
                Case CategoryListItem.CategoryStatusEnum.OK, CategoryListItem.CategoryStatusEnum.MinorChange
                    flag = True
            End Select
            If Not Me.DeletedCategoryGroups.Item(Cg.Name) Is Nothing Then
                flag = False
            End If
        End If
        Return flag
    End Function

    ''' <summary>
    ''' Undo first restores every pending deleted group, then drops groups still marked Added, then
    ''' undoes item-level marks in each changed group. Without Undo only the item-level marks are
    ''' accepted. Only the Undo branch empties the pending deleted list.
    ''' </summary>
    Friend Sub CancelUpdate(Undo As Boolean)
        Dim cg As CategoryGroup = Nothing
        Dim cl As CategoryList = Nothing
        Dim ci As CategoryListItem = Nothing
        Dim j As Integer
        If Undo Then
            ' Walking backwards keeps j valid. When Add inside RecoverDeletedGroup has already
            ' removed the entry by name, the list is one shorter, so Remove(j) finds j beyond
            ' Count and does nothing.
            For j = Me.DeletedCategoryGroups.Count To 1 Step -1
                Me.RecoverDeletedGroup(Me.DeletedCategoryGroups.Item(j))
                Me.DeletedCategoryGroups.Remove(j)
            Next
            For j = Me.Count To 1 Step -1
                cg = Me.Item(j)
                If cg.Status = CategoryListItem.CategoryStatusEnum.Added Then
                    _Coll.Remove(cg.Name)
                End If
            Next
        End If
        For j = 1 To _Coll.Count
            cg = _Coll.Item(j)
            If cg.Changed Then
                cg.CancelUpdate(Undo)
            End If
        Next
        _Changed = False
    End Sub

#End Region

#Region "Properties"
    ''' <summary>
    ''' Reads through the current SyncLists, so once Save swaps in a new one this returns the new,
    ''' empty list.
    ''' </summary>
    Friend ReadOnly Property DeletedCategoryGroups As CategoryList
        Get
            Return _PendingChanges.DeletedCategoryGroups
        End Get
    End Property
    ''' <summary>
    ''' Only the private set has the all-categories and hitlist groups; for the public set this and
    ''' Hitlist return Nothing.
    ''' </summary>
    Friend ReadOnly Property AllCategories As CategoryGroup
        Get
            If Me.IsPrivate Then
                Return Me.Item(ThisApp.Globals.Key_DefaultCatGroup)
            Else
                Return Nothing
            End If
        End Get
    End Property
    Friend ReadOnly Property Hitlist As CategoryGroup
        Get
            If Me.IsPrivate Then
                Return Me.Item(ThisApp.Globals.Key_LastUsedCatGroup)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Friend ReadOnly Property IsPrivate As Boolean
        Get
            Return _IsPrivate
        End Get
    End Property
    ''' <summary>
    ''' Swaps in an empty Collection without recording deletions or setting Changed.
    ''' </summary>
    Friend Sub Clear()
        If Me._Coll.Count > 0 Then
            Me._Coll = New Collection
        End If
    End Sub
    Friend ReadOnly Property Count As Integer
        Get
            Return _Coll.Count
        End Get
    End Property

    ''' <summary>
    ''' An index above Count gives Nothing; an index below 1 is not checked here and goes straight
    ''' to the Collection.
    ''' </summary>
    Default Friend ReadOnly Property Item(index As Integer) As CategoryGroup
        Get
            If _Coll.Count >= index Then
                Return _Coll.Item(index)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Default Friend ReadOnly Property Item(key As String) As CategoryGroup
        Get
            If _Coll.Contains(key) Then
                Return _Coll.Item(key)
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Takes the group out of the Collection and records its snapshot as a pending deletion. An
    ''' unknown index or key does nothing.
    ''' </summary>
    Friend Sub Remove(index As Integer)
        Dim cg As CategoryGroup = Me.Item(index)
        If Not cg Is Nothing Then
            _Coll.Remove(index)
            Me.Remove(cg)
        End If
    End Sub
    Friend Sub Remove(key As String)
        Dim cg As CategoryGroup = Me.Item(key)
        If Not cg Is Nothing Then
            _Coll.Remove(key)
            Me.Remove(cg)
        End If
    End Sub

    ''' <summary>
    ''' Snapshots the group into the deleted list so CancelUpdate can rebuild it and Save can report
    ''' it.
    ''' </summary>
    Private Sub Remove(Cg As CategoryGroup)
        Dim cl As CategoryListItem
        Me.Changed = True
        cl = Cg.GetCategoryListItem
        Me.DeletedCategoryGroups.Append(cl)
    End Sub
#End Region

#Region "New"
    ''' <summary>
    ''' The scope is fixed here, and groups created later copy it.
    ''' </summary>
    Friend Sub New(bIsPrivate As Boolean)
        Try
            _IsPrivate = bIsPrivate
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub
#End Region

#Region "Backbone"
    Friend Property IsStart As Boolean
        Get
            Return _IsStart
        End Get
        Set(Value As Boolean)
            _IsStart = Value
        End Set
    End Property

    Friend Property Changed As Boolean
        Get
            Return _Changed
        End Get
        Set(value As Boolean)
            _Changed = value
        End Set
    End Property

#End Region

End Class

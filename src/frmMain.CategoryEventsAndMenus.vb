' Keeps the category grid fgCat and the item grid fgItem in step with the _Categories and
' _OutlookItems collections, and handles the filter controls, context menus and grid events that
' act on them. Category collection events redraw single rows and refresh the controls, but they do
' nothing while _BatchModeRuns is set. _IgnoreEvent stops the filter controls from reacting to
' their own programmatic changes. _ContextSenderMouseClick tells each menu-opening handler which
' row to test, and a Finally block always clears it. Category sorting runs as a pair: BeforeSort
' creates _GdSort and takes the default category row out of the grid, and AfterSort puts that row
' back, reselects the category and releases _GdSort.
Imports C1.Win.C1FlexGrid
Imports CategoryManager.PrideTor
Imports Outlook = Microsoft.Office.Interop.Outlook

Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form
    Implements PrideTor.IControlResource, PrideTor.IFormSize

#Region " Windows Form Designer generated code "

#End Region

    ''' <summary>
    ''' Builds an ItemData from one row array whose slots are indexed by TableCol. A mail item with
    ''' an empty MsgDelivery slot but a set Creation slot gets its creation time, converted to local
    ''' time. A non-mail item with an empty Creation slot keeps ItemDate as Nothing.
    ''' </summary>
    Private Function GetItemData(ByVal Data As Object, ByVal ItemType As Outlook.OlItemType) As ItemData
        Dim IsDate As Boolean
        Dim ItemDateColumn As Integer
        Dim ItemDate As Date? = Nothing
        Dim Item As New ItemData

        ' The long entry id is used when present; otherwise the short EntryID slot is converted
        ' instead.
        If Data(TableCol.EntryIDLong) IsNot Nothing Then
            Item.EntryId = Dimdo.Utils.HrArrayToString(Data(TableCol.EntryIDLong))
        Else
            Item.EntryId = Dimdo.Utils.HrArrayToString(Data(TableCol.EntryID))
        End If
        Item.Subject = CStr(Data(TableCol.Subject))
        Item.MsgClass = CStr(Data(TableCol.MsgClass))
        ' Mail and post items are dated by delivery time; every other item type is dated by
        ' creation time.
        Select Case ItemType
            Case Outlook.OlItemType.olMailItem, Outlook.OlItemType.olPostItem
                ItemDateColumn = TableCol.MsgDelivery
            Case Else
                ItemDateColumn = TableCol.Creation
        End Select
        ' The stored value is passed through HrGMTToLocal, so it is treated as GMT. IsDate records
        ' that a date was found, which skips the fallback below.
        If Data(ItemDateColumn) IsNot Nothing Then
            Item.ItemDate = Data(ItemDateColumn)
            Item.ItemDate = Dimdo.Utils.HrGMTToLocal(Item.ItemDate)
            IsDate = True
        End If
        ' The fallback applies only when the delivery column was tried. For other types the
        ' Creation column has already been checked, so there is nothing further to try.
        If Not IsDate Then
            If ItemDateColumn = TableCol.MsgDelivery Then
                If Data(TableCol.Creation) IsNot Nothing Then
                    Item.ItemDate = Data(TableCol.Creation)
                    Item.ItemDate = Dimdo.Utils.HrGMTToLocal(Item.ItemDate)
                End If
            End If
        End If
        Return Item
    End Function

#Region " Import and export "

    ''' <summary>
    ''' Returns a file-dialog filter of description|pattern pairs: text first, then CSV, then the
    ''' registry format only when Import is True. Each later pair adds its own leading bar, so the
    ''' string never ends with a separator. Import=False gives two pairs and Import=True gives
    ''' three.
    ''' </summary>
    Friend Function GetSupportedExportFilter(ByVal Import As Boolean) As String
        Dim Filter As String = ""

        Filter = GetResource(2118) & "(*.txt)|*.txt|"
        Filter = Filter & "Excel Format (*.csv)|*.csv"
        If Import Then
            Filter = Filter & "|Windows Registry Format (*.reg)|*.reg"
        End If
        Return Filter
    End Function

#End Region

    ''' <summary>
    ''' Prompts only when Changed is True; with no changes it returns True and leaves Discarded
    ''' untouched. Yes saves and No throws away child changes and sets Discarded. Only Cancel makes
    ''' it return False, which tells the caller to stop its operation.
    ''' </summary>
    Private Function AskSaveChanges(Optional ByRef Discarded As Boolean = False) As Boolean
        Dim Response As MsgBoxResult = MsgBoxResult.Yes
        Dim ContinueOperation As Boolean = True

        If Changed Then
            Response = MsgBox(ThisApp.GetResource(4020), MsgBoxStyle.Question Or MsgBoxStyle.YesNoCancel)
            Select Case Response
                Case MsgBoxResult.Yes
                    SaveData()
                Case MsgBoxResult.Cancel
                    ContinueOperation = False
                Case MsgBoxResult.No
                    _Categories.ResetChildStatus()
                    Discarded = True
                    EnableControls()
            End Select
        End If
        Return ContinueOperation
    End Function

    ''' <summary>
    ''' Finds the default category's grid row by key and reports whether that row is selected. Any
    ''' exception, such as a missing row, yields False instead of being raised.
    ''' </summary>
    Private Function DefaultCategoryIsSelected() As Boolean
        Dim Cat As Category
        Dim Row As Integer

        Try
            Cat = _Categories.DefaultCategory(True)
            Row = fgCat.FindRow(Cat.Key)
            Return fgCat.IsSelected(Row)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The enabled state of the edit menu entry decides whether editing is allowed here, for
    ''' example on double-click.
    ''' </summary>
    Private Function EditEnabled() As Boolean
        Try
            Return mnuEditCat.Enabled
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Function isOutlookFolderOpened() As Boolean
        ' True only when the folder collection exists and holds at least one folder.
        Return (Not (_Folders Is Nothing)) AndAlso (_Folders.Count > 0)
    End Function

    ''' <summary>
    ''' Any exception thrown during child validation counts as failed validation.
    ''' </summary>
    Private Function ValidateEx() As Boolean
        Try
            Return ValidateChildren()
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private ReadOnly Property Changed() As Boolean
        Get
            ' Or is not short-circuiting, so both collections' Changed flags are always read.
            Return _Categories.Changed Or _OutlookItems.Changed
        End Get
    End Property

    ''' <summary>
    ''' Read by fgCat_AfterRowColChange and fgCat_AfterSelChange, which do nothing while it is set.
    ''' Callers set it around programmatic changes to the category grid.
    ''' </summary>
    Friend Property IgnoreChangeEvent() As Boolean
        Get
            IgnoreChangeEvent = _IgnoreChangeEvent
        End Get
        Set(ByVal NewValue As Boolean)
            _IgnoreChangeEvent = NewValue
        End Set
    End Property

    ''' <summary>
    ''' Maps fgCat's current row to a category through the key stored in RowData. Fixed rows, empty
    ''' keys and any exception (which is logged) all yield Nothing.
    ''' </summary>
    Friend ReadOnly Property CurrentCategory() As Category
        Get
            Dim Key As String
            Dim Cat As Category = Nothing

            Try
                If fgCat.Row >= fgCat.FixedRows Then
                    Key = CStr(fgCat.RowData(fgCat.Row))
                    If ((Key IsNot Nothing) AndAlso (Key.Length > 0)) Then
                        Cat = _Categories(Key)
                    End If
                End If
            Catch ex As Exception
                Log.WriteMsg(ex)
            End Try
            Return Cat
        End Get
    End Property

    ''' <summary>
    ''' Gathers the keys of all selected category rows into a ";"-separated unique list, skipping
    ''' rows without a key. If an exception occurs, it is logged and the keys gathered so far are
    ''' returned.
    ''' </summary>
    Private ReadOnly Property CurrentCategoryNames() As PrideTor.DataListUnique
        Get
            Dim Key As String
            Dim List As New PrideTor.DataListUnique(";")

            Try
                Key = ""
                For i As Integer = 0 To fgCat.SelectedRows - 1
                    Key = CStr(fgCat.RowData(fgCat.SelectedRow(i)))
                    If Key IsNot Nothing AndAlso Key.Length > 0 Then
                        List.Add(Key)
                    End If
                Next
            Catch ex As Exception
                Log.WriteMsg(ex)
            End Try
            Return List
        End Get
    End Property

    ''' <summary>
    ''' Works like CurrentCategoryNames but resolves each selected row's key to its object in
    ''' _OutlookItems. A lookup failure partway through returns only the items added before it.
    ''' </summary>
    Private ReadOnly Property CurrentItems() As Collection
        Get
            Dim Key As String
            Dim Item As Collection = New Collection

            Try
                Key = ""
                For i As Integer = 0 To fgItem.SelectedRows - 1
                    Key = CStr(fgItem.RowData(fgItem.SelectedRow(i)))
                    If Key IsNot Nothing AndAlso Key.Length > 0 Then
                        Item.Add(_OutlookItems(Key))
                    End If
                Next
            Catch ex As Exception
                Log.WriteMsg(ex)
            End Try
            Return Item
        End Get
    End Property

    Friend Property NoCatSort() As Boolean
        Get
            Return _NoCatSort
        End Get
        Set(ByVal NewSetting As Boolean)
            _NoCatSort = NewSetting
        End Set
    End Property

#Region " Public functions "

    Friend ReadOnly Property OpenedFolders() As FolderPicker.Selection
        Get
            Return _RestoreFolders
        End Get
    End Property

    ''' <summary>
    ''' Both the comparison combo and the count up-down raise this handler. The combo's index serves
    ''' as the operator and the up-down value as the count; after both are stored, the master list
    ''' is redisplayed with the Filter action.
    ''' </summary>
    Private Sub FilterCatCount(ByVal sender As Object, ByVal e As EventArgs) Handles cboCompareCatCount.SelectedIndexChanged, udFilterCatCount.ValueChanged
        Dim [Operator] As Integer
        Dim Count As Integer

        Try
            If Not _IgnoreEvent Then
                [Operator] = cboCompareCatCount.SelectedIndex
                Count = System.Convert.ToInt32(udFilterCatCount.Value)
                _FilterSettings.SetCategoryCount([Operator], Count)
                DisplayMasterlist(DisplayAction.Filter, False)
            End If
        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Entry 0 is the "all types" switch, and checking or unchecking it copies that state to every
    ''' other entry. _IgnoreEvent is set first so those SetItemChecked calls do not re-enter this
    ''' handler. ItemCheck fires before the check actually changes, so e.NewValue gives the new
    ''' state.
    ''' </summary>
    Private Sub FilterItemType(ByVal sender As Object, ByVal e As ItemCheckEventArgs) Handles lstItemFilter.ItemCheck
        Dim Selected As Boolean
        Dim i As Integer
        Dim Index As Integer

        Try
            If Not _IgnoreEvent Then
                Index = e.Index
                Selected = e.NewValue <> CheckState.Unchecked
                _IgnoreEvent = True
                If Index = 0 Then
                    For i = 1 To lstItemFilter.Items.Count - 1
                        lstItemFilter.SetItemChecked(i, Selected)
                    Next
                End If
                _FilterSettings(Index) = Selected
                ' After a single type changes, entry 0 is checked only if the settings now cover
                ' all types; unchecking one type therefore unchecks entry 0.
                If Not (Index = 0) Then lstItemFilter.SetItemChecked(0, _FilterSettings.AllItemTypes)
                ' The flag is cleared before the redisplay, and again in Catch, so a failure
                ' cannot leave the list ignoring clicks for good.
                _IgnoreEvent = False
                DisplayMasterlist(DisplayAction.Filter, False)
            End If
        Catch ex As Exception
            Log.WriteMsg(ex)
            _IgnoreEvent = False
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

#Region " Category events "

    ''' <summary>
    ''' Passes True to EditCategories, whereas the change handler passes False, then refreshes the
    ''' controls and the status line.
    ''' </summary>
    Private Sub _Categories_ItemAdd(ByVal Item As Category) Handles _Categories.ItemAdd
        Try
            If Not _BatchModeRuns Then
                EditCategories(Item, True)
                EnableControls()
                PrintStatus()
            End If
        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    Private Sub _Categories_ItemChange(ByVal Item As Category) Handles _Categories.ItemChange
        Dim ixMember As Integer
        Dim Member As OutlookItem

        Try
            Member = Nothing
            If Not _BatchModeRuns Then
                EditCategories(Item, False)
                ' Members are read 1-based up to MemberCount, and each member's row is redrawn
                ' because its category text may have changed.
                For ixMember = 1 To Item.MemberCount
                    UpdateDisplayOutlookItem(Item(ixMember))
                Next
                EnableControls()
            End If
        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    Private Sub _Categories_ItemRemove(ByVal Key As String) Handles _Categories.ItemRemove
        Dim Row As Integer

        Try
            If Not _BatchModeRuns Then
                Row = fgCat.FindRow(Key)
                ' Row indexes of 1 or less are left alone, including the first two grid rows. The
                ' index of the removed row goes to CategoriesAfterRemove.
                If Row > 1 Then
                    fgCat.RemoveItem(Row)
                    CategoriesAfterRemove(Row)
                End If
            End If
        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Adding or removing a member changes both the category's member count and the item's own row,
    ''' so both are redrawn.
    ''' </summary>
    Private Sub _Categories_MemberAdd(ByVal Item As Category, ByVal Member As OutlookItem) Handles _Categories.MemberAdd

        Try
            If Not _BatchModeRuns Then
                UpdateDisplayMemberCount(Item)
                UpdateDisplayOutlookItem(Member)
                EnableControls()
            End If
        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    Private Sub _Categories_MemberRemove(ByVal Item As Category, ByVal Member As OutlookItem) Handles _Categories.MemberRemove
        Try
            If Not _BatchModeRuns Then
                UpdateDisplayMemberCount(Item)
                UpdateDisplayOutlookItem(Member)
                EnableControls()
            End If
        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

#End Region

#Region " Context menus "

    ''' <summary>
    ''' A mouse-opened menu checks the row under the pointer, while a keyboard-opened one checks the
    ''' cursor row. The menu is cancelled with no selection or on rows 0 and 1, the same limit the
    ''' remove handler uses. When opened from the keyboard, it is placed at the bottom-right corner
    ''' of the current cell.
    ''' </summary>
    Private Sub ctxCat_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ctxCat.Opening
        Dim Row As Integer
        Dim Rect As Rectangle

        Try
            If _ContextSenderMouseClick Then
                Row = fgCat.MouseRow
            Else
                Row = fgCat.Row
            End If
            If fgCat.SelectedRows = 0 OrElse Row <= 1 Then
                e.Cancel = True
                Exit Sub
            End If
            PrideTor.ControlsTT.LabelContextMenu(Me, ctxCat)
            If Not _ContextSenderMouseClick Then
                Rect = fgCat.GetCellRect(fgCat.Row, fgCat.Col)
                ctxCat.Show(fgCat, Rect.Right, Rect.Bottom)
            End If
        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        Finally
            ' Cleared on every exit, so the next opening takes the keyboard path unless a mouse
            ' click sets the flag again.
            _ContextSenderMouseClick = False
        End Try

    End Sub

    ''' <summary>
    ''' Copy passes False and move passes True to EditOutlookItemsCategories. The menu actions here
    ''' end any drag operation in Finally, even if they fail.
    ''' </summary>
    Private Sub ctxCopyItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ctxCopyItem.Click
        Try
            EditOutlookItemsCategories(False)
        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        Finally
            ResetDragOperation()
        End Try
    End Sub

    Private Sub ctxDrop_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ctxDrop.Opening
        Try
            PrideTor.ControlsTT.LabelContextMenu(Me, ctxDrop)
        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        Finally
            _ContextSenderMouseClick = False
        End Try
    End Sub

    Private Sub ctxItem_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ctxItem.Opening
        Dim Row As Integer
        Dim Rect As Rectangle

        Try
            If _ContextSenderMouseClick Then
                Row = fgItem.MouseRow
            Else
                Row = fgItem.Row
            End If
            ' The item menu is allowed only when no drag is in progress, something is selected and
            ' the row lies past the fixed rows. Unlike the category menu, the limit here is
            ' FixedRows rather than 1.
            If _DragItem Is Nothing AndAlso fgItem.SelectedRows <> 0 AndAlso (Row >= fgItem.FixedRows) Then
                ' OK
            Else
                e.Cancel = True
                Exit Sub
            End If
            PrideTor.ControlsTT.LabelContextMenu(Me, ctxItem)
            If Not _ContextSenderMouseClick Then
                Rect = fgItem.GetCellRect(fgItem.Row, fgItem.Col)
                ctxItem.Show(fgItem, Rect.Right, Rect.Bottom)
            End If
        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        Finally
            _ContextSenderMouseClick = False
        End Try

    End Sub

    Private Sub ctxMoveItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ctxMoveItem.Click
        Try
            EditOutlookItemsCategories(True)
        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        Finally
            ResetDragOperation()
        End Try
    End Sub

    Private Sub AddToML_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ctxAddML.Click
        Try
            AddToMasterlist()
        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        Finally
            ResetDragOperation()
        End Try
    End Sub

    ''' <summary>
    ''' The menu, toolbar and context entries share this handler; False here and True in
    ''' DelFromML_Click choose what DeleteCategories removes. This handler does not reset a drag
    ''' operation.
    ''' </summary>
    Private Sub DelFromItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuDelFromItem.Click, tbDelFromItem.Click, ctxDelFromItem.Click
        Try
            DeleteCategories(False)
        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    Private Sub DelFromML_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuDelFromML.Click, tbDelFromML.Click, ctxDelFromML.Click
        Try
            DeleteCategories(True)
        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        Finally
            ResetDragOperation()
        End Try
    End Sub

    ''' <summary>
    ''' Restores the tooltip saved when the drop-down opened. Both buttons share the single _Tooltip
    ''' field, and errors are ignored.
    ''' </summary>
    Private Sub DropDownClosed(ByVal sender As Object, ByVal e As EventArgs) Handles tdFolder.DropDownClosed, tdDelete.DropDownClosed
        Try
            With DirectCast(sender, ToolStripDropDownButton)
                .ToolTipText = _Tooltip
            End With
        Catch ex As Exception
        End Try
    End Sub

    Private Sub DropDownOpening(ByVal sender As Object, ByVal e As EventArgs) Handles tdFolder.DropDownOpening, tdDelete.DropDownOpening
        Try
            With DirectCast(sender, ToolStripDropDownButton)
                ' The tooltip text is saved and then blanked while the drop-down is open;
                ' DropDownClosed puts it back.
                _Tooltip = .ToolTipText
                .ToolTipText = ""
            End With
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ctxOpenItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ctxOpenItem.Click
        Try
            OpenOutlookItem()
        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        Finally
            ResetDragOperation()
        End Try
    End Sub

    ''' <summary>
    ''' All three cancel entries only end the drag operation, and any error is ignored.
    ''' </summary>
    Private Sub ctxCancelCat_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ctxCancelCat.Click, ctxCancelDragDrop.Click, ctxCancelItem.Click

        Try

            ResetDragOperation()

        Catch ex As Exception

        End Try

    End Sub

#End Region


#Region " Grid events "

    Private Sub fgCat_AfterRowColChange(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs) Handles fgCat.AfterRowColChange
        Try
            If Not _Reading AndAlso Not _IgnoreChangeEvent Then
                ' Reacts only when the row changes, not on column-only moves, and does nothing
                ' while reading or while IgnoreChangeEvent is set.
                If e.OldRange.r1 <> e.NewRange.r1 Then SelectCatRow(e.NewRange.r1)
            End If
        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Any error while refreshing the controls after a selection change is ignored.
    ''' </summary>
    Private Sub fgCat_AfterSelChange(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs) Handles fgCat.AfterSelChange
        Try
            If Not (_Reading OrElse _IgnoreChangeEvent) Then EnableControls()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Records the new sort column and order in _SortCategories, puts back the default category row
    ''' removed in fgCat_BeforeSort, and reselects the category that was current before the sort.
    ''' </summary>
    Private Sub fgCat_AfterSort(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles fgCat.AfterSort
        Dim Cat As Category

        Try
            If Not _IgnoreSortEvent Then
                _SortCategories = New PrideTorFlexGrid.SortData(e.Col, e.Order)
                Cat = _Categories.DefaultCategory(True)
                AddItemNoCat(Cat)
                SelectCategory(_CategoryBeforeSort, True)
            End If
        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        Finally
            ' Turns drawing back on whether or not the sort succeeded. If BeforeSort already
            ' failed and restored drawing, _GdSort is Nothing here and this does nothing.
            If Not (_GdSort Is Nothing) Then
                _GdSort.TurnOn()
                _GdSort = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Turns off grid drawing and remembers the current category. It then removes the default
    ''' category's row so that row is not sorted with the others. Both steps are skipped while
    ''' _IgnoreSortEvent is set.
    ''' </summary>
    Private Sub fgCat_BeforeSort(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles fgCat.BeforeSort
        Dim Cat As Category

        Try
            If Not _IgnoreSortEvent Then
                _GdSort = New PrideTorFlexGrid.GridDraw
                _GdSort.TurnOff(fgCat)
                _CategoryBeforeSort = CurrentCategory
                Cat = _Categories.DefaultCategory(True)
                fgCat.RemoveItem(fgCat.FindRow(Cat.Key))
            End If
        Catch ex As Exception
            Log.WriteMsg(ex)
            ' On failure, drawing is turned back on at once instead of waiting for AfterSort.
            If Not (_GdSort Is Nothing) Then
                _GdSort.TurnOn()
                _GdSort = Nothing
            End If
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    Private Sub fgCat_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles fgCat.DoubleClick
        Try
            ' Only rows after index 1 open the editor, and only when the edit menu is enabled.
            ' EditCategories is called here with four arguments, unlike the two-argument calls in
            ' the collection event handlers.
            If fgCat.MouseRow > 1 Then
                If EditEnabled() Then
                    EditCategories(False, Nothing, Nothing, False)
                End If
            End If
        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

#End Region

#End Region

End Class

' Routes input from the category grid, the item grid, menus, toolbar buttons, filter options and
' the sync helper to operations defined elsewhere in the form. A drag starts in the item grid's
' MouseMove, which stores the selected items in _DragItem. The category grid's DragOver echoes
' that stored effect, and its DragDrop sets the target category. A move is applied at once; a
' copy-or-move opens a drop menu. Most command handlers call ResetDragOperation in Finally, so a
' stale _DragItem does not carry into later actions. Commands that reload the list first pass
' ValidateEx and AskSaveChanges, and errors are logged and shown as an information message box
' instead of propagating.
Imports CategoryManager.PrideTorFlexGrid
Imports CategoryManager.PrideTor
Imports PrideTorLicense
Imports C1.Win.C1FlexGrid

Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form
    Implements PrideTor.IControlResource
    Implements PrideTor.IFormSize

#Region "Member Variables"

#End Region

#Region "Event Handlers"
    '*********************************************************************************
    '*  Listen for drop events in the Category Grid
    '*--------------------------------------------------------------------------------
    Private Sub fgCat_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles fgCat.DragDrop
        ' Set only when the drag ends here: after a move, or after a drop outside any category.
        ' The copy-or-move path leaves _DragItem in place for the drop menu's handler.
        Dim ResetDrag As Boolean
        Try
            ' _DragItem is set only by fgItem_MouseMove, so drops that did not start in the item
            ' grid are ignored.
            If _DragItem Is Nothing = False Then
                Dim Row As Integer = fgCat.MouseRow
                Dim Cat As Category = Nothing
                ' Rows below 1 carry no category key here, so Cat stays Nothing and the drop is
                ' abandoned below.
                If Row >= 1 Then
                    Dim KEY As String = CStr(fgCat.RowData(Row))
                    Cat = _Categories.Item(KEY, True)
                End If

                If Cat Is Nothing = False Then
                    _DragItem.Category = Cat
                    ' DeleteAll is True only when the target is the default category. The same
                    ' flag disables the Copy entry of the drop menu below.
                    _DragItem.DeleteAll = (Cat.Key = Categories.DEFAULT_CATEGORY_KEY)

                    ' A left-button drag carries Move alone and equals Move, so it is applied at
                    ' once. A right-button drag carries Copy Or Move, which is not equal to Move,
                    ' so the user chooses from ctxDrop.
                    If _DragItem.Effect = DragDropEffects.Move _
                    Then
                        ' shift objects
                        ResetDrag = True
                        ' The reset runs in Finally after this call, so _DragItem is still set
                        ' while the edit runs.
                        EditOutlookItemsCategories(True)

                    Else
                        ' ctxDrop is attached to the grid only around the Show call, and ctxCat is
                        ' put back right after, so ordinary right clicks on the grid keep their
                        ' own menu.
                        fgCat.ContextMenuStrip = Me.ctxDrop
                        ctxCopyItem.Enabled = (_DragItem.DeleteAll <> True)
                        ' DragEventArgs gives X and Y in screen coordinates, which this Show
                        ' overload takes, so the menu opens at the drop point.
                        ctxDrop.Show(e.X, e.Y)
                        fgCat.ContextMenuStrip = Me.ctxCat
                    End If

                Else
                    ' No category is under the pointer, so the drag data is simply cleared.
                    ResetDrag = True
                End If
            End If

        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)

        Finally
            ' Runs even after an exception, so a failed move still clears the drag.
            If ResetDrag Then
                ResetDragOperation()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' The cursor shows the effect chosen when the drag began. Drags not started from the item grid
    ''' show None.
    ''' </summary>
    Private Sub fgCat_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles fgCat.DragOver
        Try
            If _DragItem Is Nothing = False Then
                e.Effect = _DragItem.Effect
            Else
                e.Effect = DragDropEffects.None
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub fgCat_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles fgCat.KeyDown
        Try
            Select Case e.KeyCode
                Case Keys.Enter
                    ' holding enter down may create a lot o edit
                    ' keydown events, therefore display a single
                    ' context menu if possible
                    If EditEnabled() Then
                        ' A False first argument matches the Edit command in mnuEditCat_Click; the
                        ' New command passes True.
                        EditCategories(False, Nothing, Nothing, False)
                    End If

                Case Keys.Escape
                    e.SuppressKeyPress = False

                Case Keys.Delete
                    ' Delete works only when the matching menu item is enabled, so the key follows
                    ' the same rules as the menu.
                    If mnuDelFromML.Enabled = True Then
                        DeleteCategories(True)
                    End If

                Case Keys.A
                    ' Select-all in this grid starts at row 2 and needs more than two rows. For
                    ' example, with fgCat.Rows = 5 it selects rows 2 to 4 across all columns.
                    If e.Control = True AndAlso fgCat.Rows > 2 Then
                        ' select all categories
                        fgCat.Select(2, 0, fgCat.Rows - 1, fgCat.Cols - 1)
                    End If
            End Select

        Catch ex As Exception
            ' On error the key press is swallowed, so the grid does not act on the key after the
            ' message box.
            e.SuppressKeyPress = True
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try

    End Sub

    Private Sub fgCat_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fgCat.MouseDown
        Try
            Dim R As Integer

            If e.Button = Windows.Forms.MouseButtons.Right Then
                Try
                    ' enable context menu
                    _ContextSenderMouseClick = True

                    ' updated context menu items on mouse up event
                    R = fgCat.MouseRow
                    ' get focus 
                    fgCat.Select()

                    ' Right-clicking an unselected row (row 2 or higher) moves the selection to it
                    ' first, so the context menu acts on that row. Right-clicking inside an
                    ' existing selection keeps the whole selection.
                    If R > 1 AndAlso fgCat.IsSelected(R) = False Then
                        ' select row
                        _IgnoreChangeEvent = True
                        fgCat.Row = R
                        SelectCatRow(R)
                        _IgnoreChangeEvent = False
                    End If

                Catch ex As Exception

                End Try

            End If

        Finally
            ' Clears the flag even when an exception was swallowed between setting it and clearing
            ' it.
            _IgnoreChangeEvent = False
        End Try

    End Sub


    '*********************************************************************************
    '*  Listen for grid events in the Item Grid
    '*--------------------------------------------------------------------------------
    Private Sub fgItem_AfterRowColChange(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs) Handles fgItem.AfterRowColChange
        Try
            ' Row changes made while _Reading is set are ignored, so navigation and control state
            ' are not refreshed in the middle of a load.
            If _Reading = True Then Exit Sub

            With e
                ' check for row change here
                If .OldRange.r1 <> .NewRange.r1 Then
                    ' A move within the same row skips this. For example, (3,1) to (3,4) does
                    ' nothing, while (3,1) to (5,1) refreshes.
                    UpdateNavigation()
                    EnableControls()
                End If
            End With

        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try

    End Sub

    Private Sub fgItem_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles fgItem.AfterSort
        Try
            ' Keeps the column and direction of the last user sort in _SortItems.
            _SortItems = New SortData(e.Col, e.Order)

        Catch ex As Exception

        Finally
            ' Pairs with fgItem_BeforeSort: redraw turned off there is turned back on here, even
            ' if recording the sort failed.
            If _GdSort Is Nothing = False Then
                _GdSort.TurnOn()
                _GdSort = Nothing
            End If

        End Try
    End Sub

    Private Sub fgItem_BeforeResizeColumn(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles fgItem.BeforeResizeColumn
        ' cancel resize event for status column
        Try
            ' Cancels user resizing of column 0 only; other columns resize normally.
            If e.Col = 0 Then e.Cancel = True

        Catch ex As Exception

        End Try
    End Sub

    Private Sub fgItem_BeforeSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles fgItem.BeforeSort
        Try
            ' While _IgnoreSortEvent is set no GridDraw is created, so AfterSort finds _GdSort as
            ' Nothing and skips the redraw step.
            If _IgnoreSortEvent = False Then
                ' bug in sort procedure !!
                _GdSort = New GridDraw
                _GdSort.TurnOff(fgItem)
            End If

        Catch ex As Exception
            ' close function and continue
            Log.WriteMsg(ex)
            ' If turning redraw off failed partway, redraw is restored here at once and the
            ' reference is dropped.
            If _GdSort Is Nothing = False Then
                _GdSort.TurnOn()
                _GdSort = Nothing
            End If

            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    Private Sub fgItem_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles fgItem.DoubleClick
        Try
            ' Double clicks on fixed rows are ignored; only data rows open the item.
            If fgItem.MouseRow >= fgItem.FixedRows Then
                ' disable context menu (ie only on items in the grid)
                OpenOutlookItem()
            End If

        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try

    End Sub

    Private Sub fgItem_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles fgItem.DragDrop
        Try
            ' A drop onto the item grid applies nothing; it only clears the drag data.
            ResetDragOperation()

        Catch ex As Exception
        End Try
    End Sub

    Private Sub fgItem_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles fgItem.DragOver
        Try
            ' The item grid refuses every drop, so dragging items back over their own grid shows
            ' the no-drop cursor.
            e.Effect = DragDropEffects.None

        Catch ex As Exception
        End Try
    End Sub

    Private Sub fgItem_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles fgItem.KeyDown
        Try
            Select Case e.KeyCode
                Case Keys.Enter
                    ' Enter opens the current item, the same call used for a double click.
                    OpenOutlookItem()
                Case Keys.A
                    ' Select-all starts at the first data row and needs at least one. For example,
                    ' with FixedRows = 1 and Rows = 10 it selects rows 1 to 9.
                    If e.Control = True AndAlso fgItem.Rows > fgItem.FixedRows Then
                        ' select all items
                        fgItem.Select(fgItem.FixedRows, 0, fgItem.Rows - 1, fgItem.Cols - 1)
                    End If
            End Select

        Catch ex As Exception
            e.SuppressKeyPress = True
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try

    End Sub

    Private Sub fgItem_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles fgItem.LostFocus
        Try
            ' Losing focus clears any pending drag state.
            ResetDragOperation()

        Catch ex As Exception
        End Try
    End Sub

    Private Sub fgItem_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fgItem.MouseDown
        Try
            Dim R As Integer
            ' Right-click selection is skipped while a drag is in progress, so the selection does
            ' not change under the dragged items.
            If _DragItem Is Nothing Then ' disabled during drag event
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    Try
                        ' enable context menu
                        _ContextSenderMouseClick = True
                        R = fgItem.MouseRow
                        ' get fogcus
                        fgItem.Select()

                        ' Only an unselected data row changes the selection. A right click inside
                        ' an existing multi-selection keeps it for the context menu.
                        If R >= fgItem.FixedRows Then
                            If fgItem.IsSelected(R) = False Then
                                ' select row
                                _IgnoreChangeEvent = True
                                fgItem.Row = R
                                ' ShowCell scrolls the new row into view. Navigation and control
                                ' state are then refreshed directly for that row.
                                fgItem.ShowCell(fgItem.Row, fgItem.Col)
                                UpdateNavigation()
                                EnableControls()
                                _IgnoreChangeEvent = False
                            End If
                        End If

                    Catch ex As Exception
                        Log.WriteMsg(ex)
                        MsgBox(ex.Message, MsgBoxStyle.Information)
                    End Try
                End If
            End If

        Finally
            ' Clears the flag even if the inner Catch ran before it could be reset.
            _IgnoreChangeEvent = False
        End Try
    End Sub

    Private Sub fgItem_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fgItem.MouseMove
        Dim Effect As DragDropEffects
        Dim ITEMS As Collection
        Dim Row As Integer

        Try
            ' Any move with neither left nor right button held clears the drag, so releasing the
            ' button ends it.
            If e.Button = Windows.Forms.MouseButtons.Left OrElse e.Button = Windows.Forms.MouseButtons.Right Then
                ' A drag starts only once: while _DragItem is set, further moves do nothing.
                ' MouseRow > 0 skips row 0 and the area outside rows.
                If _DragItem Is Nothing AndAlso fgItem.MouseRow > 0 Then
                    Row = fgItem.MouseRow

                    ' Left drag offers Move alone, which fgCat_DragDrop applies at once. Right
                    ' drag offers Copy Or Move, which opens the drop menu there.
                    If e.Button = Windows.Forms.MouseButtons.Left Then
                        Effect = DragDropEffects.Move
                    Else
                        Effect = DragDropEffects.Copy Or DragDropEffects.Move

                    End If

                    ITEMS = CurrentItems

                    ' A Count of zero converts to False, so no drag starts without selected items.
                    If ITEMS.Count Then
                        _DragItem = New DragDropData(Effect, ITEMS)
                        ' The payload is an empty string; the items travel in _DragItem.
                        ' DoDragDrop blocks until the drop ends, so the target grid's handlers run
                        ' before it returns.
                        fgItem.DoDragDrop("", Effect)
                    End If

                End If

            Else
                ResetDragOperation()
            End If

        Catch ex As Exception
            ' ignore error if data drop object is empty
        End Try
    End Sub

    Private Sub fgItem_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fgItem.MouseUp
        Try
            ResetDragOperation()

        Catch ex As Exception
        End Try
    End Sub

    '*********************************************************************************
    '*  frmMain Menu Items
    '*--------------------------------------------------------------------------------
    Private Sub mnuFileSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFileSave.Click, tbFileSave.Click
        Try
            ' Saving happens only after ValidateEx accepts the pending input.
            If ValidateEx() Then
                SaveData()
            End If

        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        Finally
            ResetDragOperation()
        End Try

    End Sub

    Private Sub SelectFolder_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSelectFolder.Click, tbSelectFolder.Click, mnuEditFolder.Click, tbEditFolder.Click

        Dim bValidate As Boolean
        Try
            ' The steps run in order: validate, offer to save, then open the folder.
            ' AskSaveChanges receives bValidate, whose resulting value is passed on, and its False
            ' result cancels the command.
            If ValidateEx() = False Then
                ' validation erro, exit function
            ElseIf AskSaveChanges(bValidate) = False Then
                ' user requested exit, exit function
            ElseIf sender Is mnuSelectFolder OrElse sender Is tbSelectFolder Then
                DisplayMasterlist(DisplayAction.SelectFolder, bValidate)

            Else
                DisplayMasterlist(DisplayAction.EditFolder, bValidate)
            End If

        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        Finally
            ResetDragOperation()
        End Try

    End Sub

    Private Sub mnuRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRefresh.Click, tbRefresh.Click
        Try
            ' validation not required
            If ValidateEx() AndAlso AskSaveChanges(False) Then
                DisplayMasterlist(DisplayAction.Refresh, False)
            End If

        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        Finally
            ResetDragOperation()
        End Try
    End Sub


    Private Sub mnuCloseFolder_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCloseFolder.Click, tbCloseFolder.Click
        Try
            ' validation not required
            If ValidateEx() AndAlso AskSaveChanges(False) Then
                ' Filter controls are hidden before the list is closed.
                DisplayFilterControls(False)
                DisplayMasterlist(DisplayAction.CloseFolder, False)
            End If

        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        Finally
            ResetDragOperation()
        End Try
    End Sub

    Private Sub mnuCatGroups_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCatGroups.Click
        Dim bValidate As Boolean
        Try
            If ValidateEx() Then
                If AskSaveChanges(bValidate) Then
                    ' If AskSaveChanges set bValidate, the list is reloaded before the group
                    ' dialog opens.
                    If bValidate Then DisplayMasterlist(DisplayAction.Refresh, True)

                    ThisApp.Application.DisplayCategoryGroups(Me)
                End If
            End If

        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        Finally
            ResetDragOperation()
        End Try

    End Sub

    Private Sub mnuMapFolders_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuMapFolders.Click
        Dim Validate As Boolean
        Dim SyncWorker As SyncHelper = Nothing
        Dim SyncEnabled As Boolean

        Try
            If ValidateEx() Then
                If AskSaveChanges(Validate) Then
                    If Validate Then DisplayMasterlist(DisplayAction.Refresh, True)
                    ' Sync is touched only when License allows the Ent5 feature. Otherwise the
                    ' dialog opens with sync left running.
                    SyncEnabled = License.IsFeatureAllowed(LicenseExt.FeaturesEnum.Ent5, False)

                    If SyncEnabled Then
                        ' halt syncronization state
                        SyncWorker = ThisApp.Application.SyncHelper
                        ' Sync stays halted while the mapping dialog is open, and is resumed after
                        ' it returns or fails.
                        SyncWorker.SyncHalt()
                    End If

                    ' Using disposes the dialog even if Display throws, and Finally then resumes
                    ' sync.
                    Using FM As New frmMapGalmevio
                        FM.Display(Me, Me)
                    End Using
                End If
            End If

        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        Finally
            ' resume syncronization
            If SyncEnabled Then SyncWorker.SyncContinue()
            ResetDragOperation()
        End Try

    End Sub

    Private Sub mnuCopyList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCopyList.Click

        Dim bValidate As Boolean
        Dim FM As frmCopyLists
        Try
            If ValidateEx() AndAlso AskSaveChanges(bValidate) Then
                If bValidate Then DisplayMasterlist(DisplayAction.Refresh, True)
                ' The dialog is shown with no owner and disposed once Display returns. Before
                ' that, the list was reloaded if bValidate was set.
                FM = New frmCopyLists
                FM.Display(Nothing)
                FM.Dispose()
            End If
        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        Finally
            ResetDragOperation()
        End Try
    End Sub

    Private Sub mnuSettings_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSettings.Click
        Dim IR As DialogResult
        Try
            IR = ThisApp.Application.DisplaySettings(Nothing)
            ' Controls are re-enabled only when the settings dialog returns OK.
            If IR = DialogResult.OK Then EnableControls()

        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        Finally
            ResetDragOperation()
        End Try

    End Sub

    Private Sub mnuNewCat_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuNewCat.Click, tbNewCat.Click
        Try
            ' True selects the create path of EditCategories; the edit command passes False.
            EditCategories(True, Nothing, Nothing, False)
        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        Finally
            ResetDragOperation()
        End Try
    End Sub

    Private Sub mnuEditCat_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuEditCat.Click, tbEditCat.Click, ctxEdit.Click
        Try
            EditCategories(False, Nothing, Nothing, False)
        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        Finally
            ResetDragOperation()
        End Try
    End Sub

    Private Sub Assign_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAssign.Click, tbAssign.Click, ctxAssign.Click
        Try
            ' Shared by menu, toolbar and context menu items. True assigns, and Unassign_Click
            ' passes False for the opposite action.
            AssignCategory(True)

        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        Finally
            ResetDragOperation()
        End Try
    End Sub

    Private Sub Unassign_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuUnassign.Click, tbUnassign.Click, ctxUnassign.Click
        Try
            AssignCategory(False)

        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        Finally
            ResetDragOperation()
        End Try
    End Sub

    Private Sub mnuFind_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFind.Click, tbFind.Click
        Try
            DisplayReplaceCategories()

        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        Finally
            ResetDragOperation()
        End Try
    End Sub

    Private Sub mnuUndo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuUndo.Click, tbUndo.Click
        Try
            Undo()
        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        Finally
            ResetDragOperation()
        End Try
    End Sub

    Private Sub mnuRedo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRedo.Click, tbRedo.Click
        Try
            Redo()
        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        Finally
            ResetDragOperation()
        End Try
    End Sub

    Private Sub mnuPrintCats_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuPrintCats.Click
        Try
            PrintCategories(True)

        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        Finally
            ResetDragOperation()
        End Try
    End Sub

    Private Sub mnuExport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuExport.Click
        Try
            ExportMasterlist()

        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        Finally
            ResetDragOperation()
        End Try
    End Sub

    Private Sub mnuImport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuImport.Click
        Try
            ImportMasterlist()

        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        Finally
            ResetDragOperation()
        End Try
    End Sub

    Private Sub mnuFileClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFileClose.Click
        Try
            ' Closes through the normal form close path, with no drag reset here.
            Me.Close()
        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    Private Sub optInList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles optInListAll.Click, optInList.Click, optNotInList.Click
        ' A Static flag shared by all calls from the three options. While one call runs, a nested
        ' Click on any of these options returns at once.
        Static Recursive As Boolean

        If Recursive = True _
        Then
            Exit Sub
        Else
            Recursive = True
        End If

        Try
            ' While _IgnoreEvent is set, a click leaves the filter and list unchanged.
            If _IgnoreEvent = False Then
                ' Filter settings are read from the form first, then the list is redisplayed with
                ' them.
                _FilterSettings.SetFilterMasterlist(Me)
                DisplayMasterlist(DisplayAction.Filter, False)
            End If
        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        Finally
            ' Cleared in Finally, so an exception does not leave later clicks blocked.
            Recursive = False
        End Try
    End Sub

    Private Sub optInUse_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles optInUseAll.Click, optInUse.Click, optNotInUse.Click
        ' This Static flag is separate from the one in optInList_Click, so the two option groups
        ' never block each other.
        Static Recursive As Boolean

        If Recursive = True _
        Then
            Exit Sub
        Else
            Recursive = True
        End If

        Try
            If _IgnoreEvent = False Then
                _FilterSettings.SetFilterMember(Me)
                DisplayMasterlist(DisplayAction.Filter, False)
            End If

        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        Finally
            Recursive = False
        End Try
    End Sub

    '*********************************************************************************
    '*  Listen for sync changes
    '*--------------------------------------------------------------------------------
    Private Sub _SyncHelper_DataChange() Handles _SyncHelper.DataChange
        Try
            ' Data changes that arrive before the form is loaded are ignored.
            If IsLoaded Then
                EnableControls()
            End If

        Catch ex As Exception
            ' Unlike the UI handlers, errors here are only logged, with no message box.
            Log.WriteMsg(ex)

        End Try
    End Sub

    Private Sub _SyncHelper_StatusChange(ByVal state As SyncWorker.SyncState) Handles _SyncHelper.SyncStateChange
        Try
            If IsLoaded Then
                ' Status is printed on every state change, but controls are re-enabled only when
                ' sync completes or halts.
                PrintStatus()
                Select Case state
                    Case SyncWorker.SyncState.Complete, SyncWorker.SyncState.Halted
                        ' reset edit controls
                        EnableControls()
                End Select
            End If

        Catch ex As Exception
            Log.WriteMsg(ex)
        End Try
    End Sub

#End Region

End Class

' Event handlers for a user control that lists categories in a grid (fg) and surrounds it with a
' search combo, a free-tag text box, a group combo and toolbar drop-downs for masterlist, group,
' clipboard and view-filter actions. Most handlers first check the shared _IgnoreEvent flag, so
' code that changes these controls itself can raise it to silence every handler at once. The real
' work is passed to other members of the class (DisplayCategories, AssignCategory,
' SearchInCategories, EnableControls and so on), and EnableControls is called again after most
' state changes to bring the toolbar up to date. Failures are either logged and shown in a message
' box or swallowed, so no exception leaves a handler.
Imports C1.Win.C1FlexGrid.Classic

Partial Public Class QCCtrl
    Inherits UserControl
    Implements PrideTor.IControlResource

    ''' <summary>
    ''' Re-entrancy guard for fg_CellChecked: it is set on entry and cleared in that handler's
    ''' Finally block, so a check event raised while a check is still being processed returns at
    ''' once.
    ''' </summary>
    Private m As Boolean

    ''' <summary>
    ''' Returns True as soon as any selected row has 0 in the group column, for example selected
    ''' rows with group values 3 and 0 give True. With no selection it returns False without looking
    ''' at any rows.
    ''' </summary>
    Private Function IsUnkownGroupCategorySelected() As Boolean
        If fg.SelectedRows <= 0 Then Return False

        Dim i As Integer
        For i = 0 To fg.SelectedRows - 1
            If fg.ValueMatrix(fg.SelectedRow(i), _ColGroup) = 0 Then Return True
        Next

        Return False
    End Function

    ''' <summary>
    ''' Within these handlers it is only ever set to True, in fg_CellChecked when the parent is not
    ''' an inspector; while it is True, each later check click is cancelled and nothing else
    ''' happens.
    ''' </summary>
    Friend Property EditIsRunning() As Boolean
        Get
            Return _EditIsRunning
        End Get
        Set(ByVal value As Boolean)
            _EditIsRunning = value
        End Set
    End Property

    ''' <summary>
    ''' When the parent is an explorer it is used directly. When it is an inspector, the explorer of
    ''' the active window is used if there is one. The result is Nothing when neither gives an
    ''' explorer.
    ''' </summary>
    Private ReadOnly Property ViewFilter() As ViewFilter
        Get
            Dim ex As ThisApp.Explorer = Nothing
            If Not _Parent.IsInspector Then
                ex = DirectCast(_Parent, ThisApp.Explorer)
            ElseIf PrideTorOutlook.ActiveWindow.VbExplorer IsNot Nothing Then
                ex = PrideTorOutlook.ActiveWindow.VbExplorer.AppExplorer
            End If
            ' An inspector opened without any explorer has no folder view to filter.
            If ex Is Nothing Then Return Nothing
            Return ex.ViewFilter
        End Get
    End Property

    Friend Property LastGroupSelected() As String
        Get
            Return _LastGroupSelected
        End Get
        Set(ByVal value As String)
            _LastGroupSelected = value
        End Set
    End Property

    ''' <summary>
    ''' Puts back the tooltip saved when the drop-down opened. One _Tooltip field serves all four
    ''' buttons, so this relies on each opening being followed by its own closing.
    ''' </summary>
    Private Sub DropDownClosed(ByVal sender As Object, ByVal e As EventArgs) Handles tdMasterlist.DropDownClosed, tdEdit.DropDownClosed, tdGroup.DropDownClosed, tdFilter.DropDownClosed
        Try
            Dim button As ToolStripDropDownButton = CType(sender, ToolStripDropDownButton)
            button.ToolTipText = _Tooltip
            button = Nothing
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Saves the tooltip and blanks it while the menu is open so the tooltip does not pop up over
    ''' the menu.
    ''' </summary>
    Private Sub DropDownOpening(ByVal sender As Object, ByVal e As EventArgs) Handles tdMasterlist.DropDownOpening, tdEdit.DropDownOpening, tdGroup.DropDownOpening, tdFilter.DropDownOpening
        Try
            Dim button As ToolStripDropDownButton = CType(sender, ToolStripDropDownButton)
            _Tooltip = button.ToolTipText
            button.ToolTipText = ""
            button = Nothing
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Reads the license info again and re-runs EnableControls, so toolbar availability follows the
    ''' new license state.
    ''' </summary>
    Private Sub License_Change() Handles License.Change
        Try
            Dim appSettings As Settings = ThisApp.Settings
            Dim info As Integer = appSettings.GetLicenseInfoForQc()
            _LicenseInfo = info
            EnableControls()
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the grid for the chosen group, passing along _UpdateGroups as it stands. The search
    ''' is reset only for a real user choice, not while the group list is being refilled. The group
    ''' is then saved in the settings under the parent's MsgClass, so each message class remembers
    ''' its own group. If no group results, the previous LastGroupSelected is the value saved.
    ''' </summary>
    Private Sub cboGroups_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboGroups.SelectedIndexChanged
        Try
            If _IgnoreEvent Then Return

            Dim groupName As CategoryGroup = GetCurrentGroup()
            Dim updGroups As Boolean = _UpdateGroups
            DisplayCategories(groupName, updGroups)

            If Not groupName Is Nothing Then
                LastGroupSelected = cboGroups.Text
                If Not _UpdateGroups Then
                    ResetSearch(True)
                    SetSearchBoxData(False)
                End If
            End If
            If Not _IgnoreSaveSetting Then
                Dim appSettings As Settings = ThisApp.Settings
                appSettings(MyParent.MsgClass) = LastGroupSelected
            End If

            EnableControls()
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Each keystroke re-runs the search. On failure, _SearchAllCategories is cleared so the next
    ''' search starts from its normal mode.
    ''' </summary>
    Private Sub cboSearch_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboSearch.TextChanged
        If _IgnoreEvent Then Return
        Try
            SearchInCategories()
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            _SearchAllCategories = False
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    Private Sub cboSearch_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboSearch.GotFocus
        Try
            If _IgnoreEvent Then Return
            SetSearchBoxData(True)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Delete removes the highlighted history entry. The list is closed first when that entry is
    ''' the last one. _IgnoreEvent is raised around RemoveAt so the selection change it causes does
    ''' not start a search. Clearing Text afterwards does raise TextChanged, which searches with
    ''' empty text. Escape only clears the text. The Catch lowers _IgnoreEvent again so that a
    ''' failed removal cannot leave every handler disabled.
    ''' </summary>
    Private Sub cboSearch_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cboSearch.KeyDown
        If _IgnoreEvent Then Return
        Try
            Dim coll As ComboBox.ObjectCollection = cboSearch.Items
            Select Case e.KeyCode
                Case Keys.Delete
                    Dim selIndex As Integer = cboSearch.SelectedIndex
                    If selIndex > -1 Then
                        If coll.Count = 1 Then cboSearch.DroppedDown = False
                        _IgnoreEvent = True
                        coll.RemoveAt(selIndex)
                        _IgnoreEvent = False
                        cboSearch.Text = ""
                    End If
                Case Keys.Escape
                    cboSearch.Text = ""
            End Select
        Catch ex As Exception
            _IgnoreEvent = False
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    ''' <summary>
    ''' With no active search the box returns to its idle display; with an active search, the typed
    ''' text is kept in the search history list instead.
    ''' </summary>
    Private Sub cboSearch_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboSearch.LostFocus
        If _IgnoreEvent Then Return
        Try
            If Not _ActiveSearch Then
                SetSearchBoxData(False)
            Else
                UpdateCategorySearchList(cboSearch.Text)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Skipped while _IgnoreSelChange is set, which fg_CellChecked does before moving the current
    ''' row, so a check does not also count as a user selection.
    ''' </summary>
    Private Sub fg_AfterSelChange(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs) Handles fg.AfterSelChange
        If _IgnoreEvent Then Return
        Try
            If Not _IgnoreSelChange Then
                tbFilterApply.ToolTipText = GetCurrentFilterDescription()
                EnableControls()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the last sort column and order in fields.
    ''' </summary>
    Private Sub fg_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles fg.AfterSort
        If _IgnoreEvent Then Return
        Try
            _CurrentSortOrder = e.Order
            _CurrentColSort = e.Col
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Only the check column can be edited; every other cell edit is cancelled.
    ''' </summary>
    Private Sub fg_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles fg.BeforeEdit
        If _IgnoreEvent Then Return
        Try
            If Not e.Col = _ColCheck Then e.Cancel = True
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' A header click on the check column sorts by the hidden _ColSortCheck column instead. The
    ''' direction flips: descending becomes ascending, and anything else (ascending or not yet
    ''' sorted) becomes descending, so the first click sorts descending.
    ''' </summary>
    Private Sub fg_BeforeSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles fg.BeforeSort
        If _IgnoreEvent Then Return
        Try
            If e.Col = _ColCheck Then
                Dim sortSet As SortSettings
                If fg.ColSort(_ColSortCheck) = SortSettings.flexSortGenericDescending Then
                    sortSet = SortSettings.flexSortGenericAscending
                Else
                    sortSet = SortSettings.flexSortGenericDescending
                End If
                fg.ColSort(_ColSortCheck) = sortSet
                PrideTorFlexGrid.SortGrid(fg, _ColSortCheck, sortSet)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The grid's own toggle is cancelled, and AssignCategory changes the item's categories for the
    ''' clicked row. The grid is then redrawn from the current categories, so the check mark shows
    ''' the real state, not the clicked one.
    ''' </summary>
    Private Sub fg_CellChecked(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles fg1.CellChecked
        If _IgnoreEvent Then Return
        If Not m Then m = True Else Return
        Try
            e.Cancel = True
            If EditIsRunning Then Exit Try
            If Not MyParent.IsInspector Then EditIsRunning = True
            ' Stops fg_AfterSelChange from reacting to the row move on the next line.
            _IgnoreSelChange = True
            fg.Row = e.Row
            AssignCategory(e.Row)
            Dim currentCategories As Collection = Nothing
            QcGlobal.GetCurrentCategories(MyParent, _SelectedCategories, currentCategories)
            DisplayCategories(GetCurrentGroup(), True)
            EnableControls()
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        Finally
            m = False
        End Try
    End Sub

    ''' <summary>
    ''' Header rows are skipped. For a data row, the category name kept in RowData is copied.
    ''' </summary>
    Private Sub fg_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles fg.DoubleClick
        If _IgnoreEvent Then Return
        Try
            Dim row As Integer = fg.Row
            If row >= fg.FixedRows Then QcGlobal.Clipboard.CopyCategory(CStr(fg.RowData(row)))
        Catch ex As Exception
        End Try
    End Sub

    Private Sub fg_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles fg.GotFocus
        If _IgnoreEvent Then Return
        Try
            EnableControls()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Escape here ends the search and free-tag editing in the same way as QCCtrl_KeyDown. Keys.A
    ''' has its own Case, so A without Ctrl does nothing and never reaches the letter jump.
    ''' </summary>
    Private Sub fg_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles fg.KeyDown
        If _IgnoreEvent Then Return
        Try
            Select Case e.KeyCode
                Case Keys.A
                    If e.Control AndAlso fg.Rows > fg.FixedRows Then fg.Select(fg.FixedRows, 0, fg.Rows - 1, fg.Cols - 1)
                Case Keys.Escape
                    If _ActiveSearch Then
                        ResetSearch(True)
                        SetSearchBoxData(False)
                        EnableControls()
                    End If
                    SetFreeBoxData(False)
                ' Enter and Space are listed so that they do nothing and do not fall into Case
                ' Else.
                Case Keys.Enter, Keys.Space
                Case Else
                    ' AndAlso binds tighter than OrElse, so this accepts key codes 48 to 57 and 65
                    ' to 90. FindFirst gets the Keys name, which is "A" for the A key but "D5" for
                    ' the 5 key. The key press is suppressed so the grid does not act on it as
                    ' well.
                    If e.KeyValue >= Asc("0") AndAlso e.KeyValue <= Asc("9") OrElse _
                       e.KeyValue >= Asc("A") AndAlso e.KeyValue <= Asc("Z") Then

                        FindFirst([Enum].GetName(GetType(Keys), e.KeyCode))
                        e.SuppressKeyPress = True
                    End If
            End Select
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
            e.SuppressKeyPress = True
        End Try
    End Sub

    ''' <summary>
    ''' Any earlier category tooltip is hidden first. For a data row, a new tooltip showing the
    ''' row's name is placed one cell height above the hovered cell and lasts 5000 ms. Header rows
    ''' get no tooltip.
    ''' </summary>
    Private Sub fg_MouseEnterCell(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles fg.MouseEnterCell
        If _IgnoreEvent Then Return
        Try
            HideToolTipCategoryName()

            Dim mrow As Integer = fg.MouseRow
            Dim mcol As Integer = fg.MouseCol
            If mrow >= fg.FixedRows Then
                Dim CatTxt As String = fg.TextMatrix(mrow, _ColName)

                Dim aRect As Drawing.Rectangle = fg.GetCellRect(mrow, mcol)
                _ToolTipCategoryName = New ToolTip
                _ToolTipCategoryName.Show(CatTxt, Me, aRect.X, aRect.Y + fg.Top - aRect.Height, 5000)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub fg_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles fg.MouseLeave
        Try
            HideToolTipCategoryName()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub fg_StartEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles fg.StartEdit
    End Sub

    ''' <summary>
    ''' Ctrl+F moves focus to the search box only when it is enabled. Errors here are logged but not
    ''' shown.
    ''' </summary>
    Private Sub QCCtrl_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If _IgnoreEvent Then Return
        Try
            Select Case e.KeyCode
                Case Keys.F
                    If e.Control Then
                        If cboSearch.Enabled Then cboSearch.Select()
                    End If
                Case Keys.Escape
                    If _ActiveSearch Then
                        ResetSearch(True)
                        SetSearchBoxData(False)
                        EnableControls()
                    End If
                    SetFreeBoxData(False)
            End Select
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub

    Private Sub tbAssignGroup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbAssignGroup.Click
        If _IgnoreEvent Then Return
        Try
            AssignGroupCategories()
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    Private Sub tbCopyCategories_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbCopyCategories.Click
        If _IgnoreEvent Then Return
        Try
            CopyCategories()
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    Private Sub tbPasteCategories_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbPasteCategories.Click
        If _IgnoreEvent Then Return
        Try
            PasteCategories()
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    Private Sub tbMasterlistAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbMasterlistAdd.Click
        If _IgnoreEvent Then Return
        Try
            AddToMasterlist()
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    Private Sub tbMasterlistRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbMasterlistRemove.Click
        If _IgnoreEvent Then Return
        Try
            RemoveFromMasterlist()
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    Private Sub tbGroupAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbGroupAdd.Click
        If _IgnoreEvent Then Return
        Try
            AddToGroup()
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    Private Sub tbGroupRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbGroupRemove.Click
        If _IgnoreEvent Then Return
        Try
            RemoveFromGroup()
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    ''' <summary>
    ''' One handler for all condition items. Clicking an item that is not yet checked makes it the
    ''' checked one and sets the matching restriction. Empty and NotEmpty need no category names, so
    ''' they are applied at once. The other conditions, and clicks on an already checked item,
    ''' reopen the drop-down so the user can go on choosing.
    ''' </summary>
    Private Sub tbFilterCondEqual_Click( _
     ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles tbFilterCondEqual.Click, _
            tbFilterCondUnequal.Click, _
            tbFilterCondContainsNot.Click, _
            tbFilterCondIsEmpty.Click, _
            tbFilterCondIsNotEmpty.Click

        If _IgnoreEvent Then Return
        Try
            Dim TsMenuItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
            Dim Checked As Boolean = TsMenuItem.Checked
            Dim applyNow As Boolean

            If Not Checked Then
                CheckFilterConditionMenu(TsMenuItem)

                If tbFilterCondEqual.Checked Then
                    ViewFilter.Restriction = CategoryManager.ViewFilter.RestrictSetting.Equal
                ElseIf tbFilterCondUnequal.Checked Then
                    ViewFilter.Restriction = CategoryManager.ViewFilter.RestrictSetting.Unequal
                ElseIf tbFilterCondContainsNot.Checked Then
                    ViewFilter.Restriction = CategoryManager.ViewFilter.RestrictSetting.ContainsNot
                ElseIf tbFilterCondIsEmpty.Checked Then
                    ViewFilter.Restriction = CategoryManager.ViewFilter.RestrictSetting.Empty
                    applyNow = True
                ElseIf tbFilterCondIsNotEmpty.Checked Then
                    ViewFilter.Restriction = CategoryManager.ViewFilter.RestrictSetting.NotEmpty
                    applyNow = True
                End If
                tbFilterApply.ToolTipText = GetCurrentFilterDescription()
                EnableControls()
            End If
            If Not applyNow Then
                tdFilter.ShowDropDown()
            Else
                tbFilterApply_Click(sender, e)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Sets the filter's join to AND or OR from whichever join item ends up checked, then reopens
    ''' the drop-down so the menu stays in view.
    ''' </summary>
    Private Sub tbFilterJoinAnd_Click( _
        ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles tbFilterJoinAnd.Click, _
                tbFilterJoinOr.Click
        If _IgnoreEvent Then Return
        Try
            Dim TsMenuItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
            Dim Checked As Boolean = TsMenuItem.Checked
            If Not Checked Then
                CheckFilterJoinMenu(TsMenuItem)
                If tbFilterJoinAnd.Checked Then
                    ViewFilter.Join = CategoryManager.ViewFilter.JoinSetting.JoinAND
                Else
                    ViewFilter.Join = CategoryManager.ViewFilter.JoinSetting.JoinOR
                End If
                tbFilterApply.ToolTipText = GetCurrentFilterDescription()
            End If
            tdFilter.ShowDropDown()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Empty and NotEmpty filters carry no names, so the list is cleared. Any other restriction
    ''' takes the names of the selected grid rows. The toolbar button is updated after Apply so it
    ''' shows the filter's new state.
    ''' </summary>
    Private Sub tbFilterApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbFilterApply.Click
        If _IgnoreEvent Then Return
        Try
            Dim filter As ViewFilter = ViewFilter
            If Not filter.Restriction = CategoryManager.ViewFilter.RestrictSetting.Empty AndAlso _
               Not filter.Restriction = CategoryManager.ViewFilter.RestrictSetting.NotEmpty Then

                filter.CategoryNames.Data = GetSelectedNames().DataTrimmed

            Else
                filter.CategoryNames.Clear()
            End If
            filter.Apply()
            UpdateFilterToolbarButton(filter)
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the view filter and updates the toolbar button to match.
    ''' </summary>
    Private Sub tbFilterReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbFilterReset.Click
        If _IgnoreEvent Then Return
        Try
            Dim filter As ViewFilter = ViewFilter
            filter.ResetFilter()
            UpdateFilterToolbarButton(filter)
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    Private Sub tbDelFromItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbDelFromItem.Click
        If _IgnoreEvent Then Return
        Try
            RemoveAllCategories()
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    Private Sub txtFree_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFree.GotFocus
        If _IgnoreEvent Then Return
        Try
            SetFreeBoxData(True)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Enter assigns the typed text as free tags if there is any. An inspector redraws the grid
    ''' right away. Both Enter and Escape suppress the key press, leave the free box and return
    ''' focus to the grid if it is visible and enabled.
    ''' </summary>
    Private Sub txtFree_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtFree.KeyDown
        If _IgnoreEvent Then Return
        Try
            Dim doReset As Boolean
            Select Case e.KeyCode
                Case Keys.Enter
                    e.SuppressKeyPress = True
                    If txtFree.Text.Length > 0 Then
                        AssignFreeTags(txtFree.Text)
                        If MyParent.IsInspector Then DisplayCategories(GetCurrentGroup(), True)
                    End If
                    doReset = True
                Case Keys.Escape
                    e.SuppressKeyPress = True
                    doReset = True
            End Select
            If doReset Then
                SetFreeBoxData(False)
                If fg.Visible AndAlso fg.Enabled Then fg.Select()
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    Private Sub txtFree_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFree.LostFocus
        If _IgnoreEvent Then Return
        Try
            SetFreeBoxData(False)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Lays fgNoList exactly over fg. The Integer row count converts to Boolean, so any non-zero
    ''' count stretches row 0 to the full grid height; with 0 rows it is skipped.
    ''' </summary>
    Private Sub QCCtrl_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Try
            fgNoList.Left = fg.Left
            fgNoList.Top = fg.Top
            fgNoList.Width = fg.Width
            fgNoList.Height = fg.Height
            If fgNoList.Rows Then fgNoList.RowHeight(0) = fgNoList.Height
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The Outlook window hosting this control; its IsInspector and MsgClass decide several
    ''' branches above.
    ''' </summary>
    Friend ReadOnly Property MyParent() As PrideTor.IOutlookWindow
        Get
            Return _Parent
        End Get
    End Property

End Class

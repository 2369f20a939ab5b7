' Modal dialog that lists the mail stores of the current Redemption session as an outline tree in
' a FlexGrid and returns the folders the user picks as a FolderPicker.Selection. The caller sets
' the Friend input fields and then calls PickFolder, which builds the grid, has the nested Looper
' read the stores and their first folder level, applies the default selection and shows the form.
' Deeper folders are read only when needed: each node with children gets an empty placeholder
' child, and expanding that node calls LoadSubfolder, which fetches the folders through the Looper
' and writes them into the grid. Clicking OK turns either the checked rows (multi-select) or the
' current row (single-select) into _Selection, adding all subfolders of checked folders when that
' option is on.
Imports CategoryManager.PrideTor.ControlsTT
Imports C1.Win.C1FlexGrid.Classic
Imports CategoryManager.FolderPicker

Friend Class FolderPickerDialog
    Implements PrideTor.IControlResource, PrideTor.IFormSize

    Private _FrmSize As New PrideTor.FormSize(Me)
    Friend _owner As System.Windows.Forms.IWin32Window = Nothing

    ''' <summary>
    ''' True between the form's Load and FormClosed events; read through IsLoaded.
    ''' </summary>
    Private _IsLoaded As Boolean = False

    'Inputs from Parent form --------------------------------------------------
    Friend _DefaultSelection As New FolderPicker.Selection
    ''' <summary>
    ''' Row index of the topmost default folder found by FindDefaultSelectedFolders; -1 means none
    ''' was found, which leaves the grid without a current row.
    ''' </summary>
    Private _FirstDefaultSelectionRow As Integer = -1
    Friend _DefaultStoreOnly As Boolean = False 'Only the default store will be added to the list
    Friend _Stores As New FolderPicker.StoreList 'when > 0, only the listed stores will be added to the list
    Friend _StoreKind As FolderPicker.fpStoreKind = Nothing 'if not defined or 0, all store kinds will be shown
    Friend _IgnoreTrashFolder As Boolean = False 'when True, the trash folder will not be added to the list
    Friend _IgnoreJunk As Boolean = True 'when True, the junk folder will not be added to the list
    Friend _ShowHiddenFolders As Boolean = False 'when True, all folders will be added to the list regardless of their hidden property
    ''' <summary>
    ''' In multi-select mode rows are chosen by their checkboxes and the subfolder option is
    ''' offered; otherwise the current row alone is the result and the grid is not editable.
    ''' </summary>
    Friend _AllowMultiSelection As Boolean = True
    ''' <summary>
    ''' Replaces the form caption when it is not empty.
    ''' </summary>
    Friend _Caption As String = ""

    'General Variables --------------------------------------------------------
    Private _Looper As Looper = Nothing
    ''' <summary>
    ''' Result returned by PickFolder. It is emptied at the start of each call and rebuilt only by
    ''' the OK handler, so a cancelled dialog returns an empty selection.
    ''' </summary>
    Private _Selection As New FolderPicker.Selection
    ''' <summary>
    ''' Number of checked rows, or 1 or 0 for the current row in single-select mode; it drives the
    ''' count label and whether OK and Reset are enabled.
    ''' </summary>
    Private _CheckedRows As Integer = 0
    ''' <summary>
    ''' Colour painted on the current row by fg_AfterRowColChange; if the caller set none, it is
    ''' taken from the grid's BackColorSel on the first PickFolder call.
    ''' </summary>
    Private _BackColorSel As Color? = Nothing


    ''' <summary>
    ''' Column layout: the checkbox sits in column 0, the outline tree, folder text and image all
    ''' share column 1, and the hidden entry ID sits in column 2, which FindDefaultSelectedFolders
    ''' searches.
    ''' </summary>
    Private Class Cols
        Friend Shared ReadOnly Checkbox As Integer = 0
        Friend Shared ReadOnly Outline As Integer = 1
        Friend Shared ReadOnly Text As Integer = 1
        Friend Shared ReadOnly Image As Integer = 1
        Friend Shared ReadOnly EntryId As Integer = 2
    End Class

    ''' <summary>
    ''' Entry point. It configures the grid, loads stores and top-level folders, applies the default
    ''' selection, shows the form modally and returns _Selection. Load errors are logged and shown
    ''' as a message but do not stop the dialog from opening, so the grid may show only the stores
    ''' and folders that loaded.
    ''' </summary>
    Friend Function PickFolder() As FolderPicker.Selection

        _Looper = New Looper(Me)

        ' The grid starts empty with three non-fixed columns; rows are added only through
        ' AddToGrid.
        fg.Rows = 0
        fg.Cols = 3
        fg.FixedCols = 0
        fg.FixedRows = 0
        fg.ColHidden(Cols.EntryId) = True
        fg.ExtendLastCol = True
        fg.ColAlignment(Cols.Outline) = AlignmentSettings.LeftCenter
        fg.ColAlignment(Cols.Text) = AlignmentSettings.LeftCenter

        ' Column 1 is the outline column; outline merging with subtotals above the data makes
        ' every row a tree node whose children follow it directly.
        fg.OutlineCol = Cols.Outline
        fg.OutlineBar = OutlineBarSettings.SymbolsLeaf
        fg.MergeCells = MergeSettings.Outline
        fg.SubtotalPosition = C1.Win.C1FlexGrid.SubtotalPositionEnum.AboveData
        ' Built-in selection is off; fg_AfterRowColChange paints the current row itself.
        fg.AllowSelection = False
        If _AllowMultiSelection Then
            ' Editing is switched on so that clicks reach fg_StartEdit, which cancels every edit
            ' and toggles the checkbox itself.
            fg.Editable = EditableSettings.KbdMouse
        Else
            fg.Editable = EditableSettings.None
        End If
        If Not (_BackColorSel.HasValue) Then _BackColorSel = fg.BackColorSel

        fg.GridLines = GridStyleSettings.FlatVert

        'Set Tooltips
        Me.Tag = New ControlDescription(2002)
        Me.cmdOK.Tag = New ControlDescription(2001)
        Me.cmdCancel.Tag = New ControlDescription(2000)
        Me.cmdReset.Tag = New ControlDescription(2003)
        Me.chkSubfolder.Tag = New ControlDescription(2004, 2005)
        LabelControls(Me, New ToolTip)

        'Set Caption
        If _Caption.Length > 0 Then Me.Text = _Caption

        ' Reset the count and any earlier result so that a second call on the same form starts
        ' clean.
        ResetCheckedRows()
        If Not (_Selection.Count = 0) Then _Selection = New Selection

        'Load
        Try
            ' Loading raises OpenFolderException after partial loading; the error is reported here
            ' and the dialog still opens with whatever was added.
            LoadStoresAndTopFolder()
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try

        cmdReset.Visible = _AllowMultiSelection
        chkSubfolder.Visible = _AllowMultiSelection

        ' In multi-select mode the default items were already checked while AddToGrid ran. This
        ' call opens the tree down to the deeper default folders and finds the first one to make
        ' current.
        If Not (_DefaultSelection.Count = 0) Then
            If _AllowMultiSelection Then chkSubfolder.Checked = _DefaultSelection.IncludeSubfolder
            FindDefaultSelectedFolders()
        End If
        ' A value of -1 leaves no current row; EnableControls then enables OK only if some rows
        ' were counted.
        fg.Row = _FirstDefaultSelectionRow

        EnableControls()
        ' Blocks until the form closes; by then the OK handler has built _Selection.
        Dim DlgResult As System.Windows.Forms.DialogResult = Me.ShowDialog(Me.Owner)
        If DlgResult = Windows.Forms.DialogResult.OK Then
            Try
                ' The subfolder flag is copied into the result only on OK.
                _Selection.IncludeSubfolder = chkSubfolder.Checked
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
                MsgBox(ex.Message, MsgBoxStyle.Information)
            End Try
        End If

        Return _Selection

    End Function

    ''' <summary>
    ''' Picks the store source in this order of priority: default store only, then an explicit store
    ''' list, then a store-kind mask, and otherwise all stores. After adding the stores as level 0
    ''' rows it loads the first folder level of each store, so level 1 rows exist before the user
    ''' expands anything. Any error is raised once at the end, after the cursor is restored, for
    ''' PickFolder to report.
    ''' </summary>
    Private Sub LoadStoresAndTopFolder()
        Dim SelectedRootFolder As FolderPicker.SelectionItem = Nothing
        Dim SelectedStores As FolderPicker.Selection = Nothing
        Dim ErrorOccured As Boolean = False
        Dim aNode As C1.Win.C1FlexGrid.Node
        fg.Rows = 0
        Me.Cursor = Cursors.WaitCursor
        If _DefaultStoreOnly Then
            SelectedStores = _Looper.GetDefaultStore
        ElseIf _Stores.Count > 0 Then
            SelectedStores = _Looper.GetStores(_Stores)
        ElseIf Not (_StoreKind = Nothing) Then
            SelectedStores = _Looper.GetStores(_StoreKind)
        Else
            SelectedStores = _Looper.GetStores
        End If
        ' GetDefaultStore returns Nothing when it throws; substituting an empty selection keeps
        ' AddToGrid and the Count test working.
        If SelectedStores Is Nothing Then SelectedStores = New FolderPicker.Selection
        If _Looper.ErrorOccured Then ErrorOccured = True
        AddToGrid(SelectedStores)

        If SelectedStores.Count Then
            ' Row 0 is the first store node; NextNode walks its siblings, so each store is visited
            ' once.
            aNode = fg.GetNode(0)
            Do While Not (aNode Is Nothing)
                If Not LoadSubfolder(aNode) Then ErrorOccured = True
                aNode = aNode.NextNode
            Loop
        End If

        Me.Cursor = Cursors.Default
        ' The exception carries no inner exception; PickFolder logs it and shows its message.
        If ErrorOccured Then Throw New FolderPicker.Exceptions.OpenFolderException(Nothing)

    End Sub

    ''' <summary>
    ''' Reads a node's subfolders the first time they are needed and adds them below it. The
    ''' ChildsAreLoaded test keeps repeated expansion from adding duplicates. It returns False when
    ''' the Looper flagged an error, even if some folders were added.
    ''' </summary>
    Private Function LoadSubfolder(ByVal node As C1.Win.C1FlexGrid.Node) As Boolean
        Dim ErrorOccured As Boolean = False
        Dim Key As FolderPicker.SelectionItem = node.Key
        If Key.HasChilds AndAlso Not (Key.ChildsAreLoaded) Then
            Dim result As FolderPicker.Selection = _Looper.GetFolders(Key)
            If _Looper.ErrorOccured Then ErrorOccured = True
            ' An empty result leaves the blank placeholder child under the node.
            If result.Count Then
                AddToGrid(result, node)
            End If
        End If
        Return Not (ErrorOccured)
    End Function


    ''' <summary>
    ''' Adds +1 or -1 to the checked count without letting it drop below zero, then rewrites the
    ''' label from resource 2006, for example "Selection: 3".
    ''' </summary>
    Private Sub UpdateCheckedRows(ByVal AddValue As Integer)
        _CheckedRows += AddValue
        If _CheckedRows < 0 Then _CheckedRows = 0
        lblCount.Text = String.Format(GetResource(2006), _CheckedRows)
    End Sub
    ''' <summary>
    ''' Sets the count to zero and refreshes the label; used at start, on Reset and on each
    ''' single-select row change.
    ''' </summary>
    Private Sub ResetCheckedRows()
        _CheckedRows = 0
        lblCount.Text = String.Format(GetResource(2006), _CheckedRows)
    End Sub


    ''' <summary>
    ''' Adds each item of Result as a chain of siblings. Without root, the items become top-level
    ''' store nodes starting at a new row 0. With root, they become children of root, reusing the
    ''' blank placeholder child that was created when root itself was added. Each row receives the
    ''' item as node Key, its image, its entry ID in the hidden column and its checkbox state. Items
    ''' with children get a new placeholder so the outline shows an expand symbol.
    ''' </summary>
    Private Sub AddToGrid(ByVal Result As FolderPicker.Selection, Optional ByVal root As C1.Win.C1FlexGrid.Node = Nothing)
        Dim item As FolderPicker.SelectionItem = Nothing
        Dim Level0 As C1.Win.C1FlexGrid.Node = Nothing
        Dim aNode As C1.Win.C1FlexGrid.Node = Nothing
        Dim Text As String = ""
        ' Appended to subfolder names only; for example, an Inbox with ItemsCount 12 shows as
        ' "Inbox [12]".
        Dim CountText As String = " [{0}]"
        Dim DoCheckDefault As Boolean = False
        Try
            Dim NoRoot As Boolean = (root Is Nothing)
            ' Collapsing the new nodes below would otherwise raise fg_BeforeCollapse and start
            ' loading their children; the Finally clears the flag even on error.
            _IgnoreCollapseEvent = True
            ' Default items are pre-checked only in multi-select mode; in single-select mode
            ' FindDefaultSelectedFolders makes one of them the current row instead.
            If _AllowMultiSelection AndAlso _DefaultSelection.Count > 0 Then DoCheckDefault = True
            Dim CheckStatus As C1.Win.C1FlexGrid.Classic.CellCheckedSettings
            Dim Row As Integer
            ' Result is indexed from 1.
            For i As Integer = 1 To Result.Count
                item = Result(i)
                Text = item.Name
                If (Not (NoRoot)) AndAlso item.ItemsCount > 0 Then Text &= String.Format(CountText, item.ItemsCount)
                If i = 1 Then
                    If NoRoot Then
                        fg.AddItem("")
                        ' Marking row 0 as a subtotal turns it into an outline node, so GetNode
                        ' and AddNode can build the store siblings from it.
                        fg.IsSubtotal(0) = True
                        Level0 = fg.GetNode(0)
                    Else
                        ' root.FirstChild is the placeholder added when root was created; its text
                        ' is overwritten instead of adding a new node.
                        Level0 = root.FirstChild
                    End If
                    Level0.Data = Text
                Else
                    Level0 = Level0.AddNode(C1.Win.C1FlexGrid.NodeTypeEnum.NextSibling, Text)
                End If
                ' The node's grid row index, used for the cell writes below.
                Row = Level0.Row.SafeIndex
                Level0.Key = item
                Level0.Image = item.Image
                fg.TextMatrix(Row, Cols.EntryId) = item.EntryID
                ' A row is checked only when pre-checking applies and its entry ID is in the
                ' default selection; each such row adds one to the count.
                If Not (DoCheckDefault AndAlso _DefaultSelection.Contains(item.EntryID)) Then
                    CheckStatus = CellCheckedSettings.Unchecked
                Else
                    CheckStatus = CellCheckedSettings.Checked
                    UpdateCheckedRows(1)
                End If
                fg.Cell(CellPropertySettings.Checked, Row, Cols.Checkbox) = CheckStatus
                If item.HasChilds Then
                    ' Empty placeholder child; LoadSubfolder later overwrites it with the first
                    ' real subfolder.
                    aNode = Level0.AddNode(C1.Win.C1FlexGrid.NodeTypeEnum.FirstChild, "")
                    ' Store nodes at level 0 stay expanded so their first folder level shows;
                    ' deeper nodes start collapsed until the user or FindDefaultSelectedFolders
                    ' opens them.
                    If Level0.Level > 0 Then Level0.Collapsed = True
                End If
            Next
            fg.AutoSizeCol(Cols.Checkbox)
            ' Subfolders are sorted ascending by text after insertion; store rows keep the order
            ' the Looper returned them in.
            If Not (root Is Nothing) AndAlso root.Children > 0 Then root.Sort(C1.Win.C1FlexGrid.SortFlags.Ascending)
        Finally
            _IgnoreCollapseEvent = False
        End Try


    End Sub


    ''' <summary>
    ''' Opens the tree down to every default folder deeper than level 1 and records the row of the
    ''' topmost one found in _FirstDefaultSelectionRow. In single-select mode only the first default
    ''' item is considered. Items whose store is not among the loaded stores are skipped. An
    ''' exception is logged without a message and leaves the row at -1.
    ''' </summary>
    Private Sub FindDefaultSelectedFolders()
        Try
            _FirstDefaultSelectionRow = -1
            If fg.Rows = 0 OrElse _DefaultSelection.Count = 0 Then Exit Sub
            Dim aNode As C1.Win.C1FlexGrid.Node = Nothing
            Dim item As FolderPicker.SelectionItem = Nothing
            Dim stores As Microsoft.VisualBasic.Collection = _Looper.LoadedStores
            Dim loadedstore As Redemption.RDOFolder = Nothing
            Dim FirstNode As C1.Win.C1FlexGrid.Node = Nothing

            Dim ItemStack As New Stack(Of String)
            Dim items As Integer = 0
            If _AllowMultiSelection Then
                items = _DefaultSelection.Count
            ElseIf _DefaultSelection.Count Then
                items = 1
            End If
            For i As Integer = 1 To items
                item = _DefaultSelection(i)
                ' LoadedStores is keyed by store entry ID, so only default folders in stores shown
                ' in the grid are searched.
                If stores.Contains(item.StoreID) Then
                    Dim rowidx As Integer
                    'Level <= 1 are handled automatically by the grid itself, but level 2 to n have to be processed manually
                    If item.Level > 1 Then
                        loadedstore = item.GetFolder
                        ' Walks Level - 1 parents and pushes each entry ID. For example, a level 3
                        ' folder pushes its level 2 parent and then its level 1 grandparent.
                        For n As Integer = 1 To item.Level - 1
                            loadedstore = loadedstore.Parent
                            ItemStack.Push(loadedstore.EntryID)
                        Next
                        ' Popping yields the shallowest ancestor first, so the tree is opened
                        ' top-down and each ancestor's children are in the grid before the next
                        ' ancestor is searched for.
                        Do While ItemStack.Count > 0
                            ' FindRow searches column 2, the hidden entry ID column, starting at
                            ' row 0.
                            rowidx = fg.FindRow(ItemStack.Pop, 0, 2)
                            aNode = fg.GetNode(rowidx)
                            aNode.Collapsed = False
                        Loop
                    End If
                    rowidx = fg.FindRow(item.EntryID, 0, 2)
                    ' Keeps the node with the smallest row index among the default folders found.
                    If rowidx > -1 AndAlso (FirstNode Is Nothing OrElse rowidx < FirstNode.Row.SafeIndex) Then FirstNode = fg.GetNode(rowidx)
                End If
            Next
            If Not (FirstNode Is Nothing) Then _FirstDefaultSelectionRow = FirstNode.Row.SafeIndex
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        Finally
            If Me._FirstDefaultSelectionRow < -1 Then Me._FirstDefaultSelectionRow = -1
        End Try

    End Sub


    ''' <summary>
    ''' Single-select result: the current row's item, or an empty selection when there is no current
    ''' row.
    ''' </summary>
    Private Sub CreateResult()
        Dim Result As New FolderPicker.Selection
        If fg.Row > -1 Then
            ' RowData holds the SelectionItem that AddToGrid assigned as the node Key.
            Dim item As FolderPicker.SelectionItem = fg.RowData(fg.Row)
            Result.Append(item)
        End If
        Me._Selection = Result
    End Sub

    ''' <summary>
    ''' Multi-select result. It walks all grid rows in display order, which is depth-first, and
    ''' appends the checked items. With subfolders included, a checked row opens a run in which
    ''' every following deeper row is also added, and unloaded children are loaded on the way. The
    ''' loaded rows are inserted right after the current row, so the loop reaches them too. Load
    ''' errors are reported at the end, but the collected selection is still stored.
    ''' </summary>
    Private Sub CreateResultList()
        Dim Result As New FolderPicker.Selection
        Dim ErrorOccured As Boolean = False
        Dim SelectedParentFolder As FolderPicker.SelectionItem = Nothing
        Dim ParentFolder As Redemption.RDOFolder = Nothing
        Dim Folders As Redemption.RDOFolders = Nothing
        Dim Stores As Microsoft.VisualBasic.Collection = Nothing
        Dim ls As FolderPickerDialog.Looper.LoadedStore = Nothing 'Store container for mapi flags
        Dim GetSubfolders As Boolean
        Dim FilterStores As Boolean = False
        Dim InCheckedFolder As Boolean = False
        Dim CheckedLevel As Integer = 0
        Dim ParentID As String = ""
        'Collect SubFolders to be loaded / SelectedFolders
        Me.Cursor = Cursors.WaitCursor
        ' Store data for the trash and junk filter is needed only when subfolders are added
        ' implicitly.
        GetSubfolders = chkSubfolder.Checked
        If GetSubfolders Then
            FilterStores = (_IgnoreTrashFolder OrElse _IgnoreJunk)
            If FilterStores Then Stores = _Looper.LoadedStores
        End If
        Dim i As Integer = 0
        ' fg.Rows is read on every pass because LoadSubfolder can insert rows during the loop.
        Do While i < fg.Rows
            Dim AddItem As Boolean = False
            ' Nothing for placeholder rows, which therefore never enter the result.
            Dim TopLevelFolder As FolderPicker.SelectionItem = fg.RowData(i)
            Dim Level As Integer = fg.RowOutlineLevel(i)
            Dim IsChecked As Boolean = (fg.Cell(CellPropertySettings.Checked, i, Cols.Checkbox) = CellCheckedSettings.Checked)
            ' Example: a checked row 3 at level 1 starts a run; rows 4 and 5 at level 2 are added;
            ' row 6 at level 1 ends the run and is then judged by its own checkbox.
            If InCheckedFolder Then
                If Level > CheckedLevel Then
                    AddItem = True
                Else
                    InCheckedFolder = False
                End If
            End If
            ' A checked row inside a run is already added and does not restart the run at its own
            ' level.
            If Not (AddItem) AndAlso IsChecked Then
                AddItem = True
                If GetSubfolders Then
                    InCheckedFolder = True
                    CheckedLevel = Level
                End If
            End If
            ' Only implicitly added level 1 rows are filtered, meaning folders reached through a
            ' checked store; a trash or junk folder that is checked directly is kept. The
            ' comparison is by entry ID against the LoadedStore of the row's store.
            If AddItem AndAlso FilterStores AndAlso Not (IsChecked) AndAlso Level = 1 AndAlso Not (TopLevelFolder Is Nothing) Then
                ls = Stores.Item(TopLevelFolder.StoreID)
                If _IgnoreTrashFolder Then AddItem = Not (TopLevelFolder.EntryID = ls.DeletedItemsEntryId)
                If AddItem AndAlso _IgnoreJunk Then AddItem = Not (TopLevelFolder.EntryID = ls.JunkEntryId)
            End If
            If AddItem Then
                If Not (TopLevelFolder Is Nothing) Then
                    Result.Append(TopLevelFolder)
                    ' Loading here inserts the children right after row i, so the next passes
                    ' handle them as deeper rows of the current run.
                    If GetSubfolders AndAlso TopLevelFolder.HasChilds AndAlso Not (TopLevelFolder.ChildsAreLoaded) Then
                        If Not LoadSubfolder(fg.GetNode(i)) Then
                            ErrorOccured = True
                        End If
                    End If
                End If
            End If
            i += 1
        Loop
        Me.Cursor = Cursors.Default
        Try
            ' Thrown and caught in place only so that it is logged and shown; the loop has already
            ' finished.
            If ErrorOccured Then Throw New FolderPicker.Exceptions.OpenFolderException(Nothing)
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
        _Selection = Result
    End Sub


    'Button Events -----------------------------------------------------------------------------
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' Builds _Selection before the form closes. Painting is switched off first because
        ' CreateResultList may add rows while it loads subfolders.
        Try
            fg.Redraw = RedrawSettings.None
            If _AllowMultiSelection Then
                CreateResultList()
            Else
                CreateResult()
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    Private Sub cmdReset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdReset.Click
        Try
            ' Unchecks the checkbox column across all rows in one range assignment; the Finally
            ' resets the count whether or not that succeeded.
            fg.Cell(CellPropertySettings.Checked, 0, Cols.Checkbox, fg.Rows - 1, Cols.Checkbox) = CellCheckedSettings.Unchecked
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        Finally
            ResetCheckedRows()
            EnableControls()
        End Try
    End Sub


    'Flexgrid Events -------------------------------------------------------------------------------------------
    Private Sub fg_AfterRowColChange(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs) Handles fg.AfterRowColChange
        ' Paints the current row by hand because built-in selection is off: the old row range goes
        ' back to white and the new one gets _BackColorSel across all columns. A range bound of -1
        ' means no row and is skipped. In single-select mode the count becomes 1 for a current row
        ' and 0 otherwise, which decides whether OK is enabled.
        Dim R1, R2 As Integer
        Try
            ' no need to handle if no rows
            If fg.Rows < 1 Then Exit Sub
            With e.OldRange
                R1 = .r1 : R2 = .r2
                If R1 > -1 AndAlso R2 > -1 Then fg.Cell(CellPropertySettings.BackColor, R1, 0, R2, fg.Cols - 1) = Color.White
            End With
            With e.NewRange
                R1 = .r1 : R2 = .r2
                If R1 > -1 AndAlso R2 > -1 Then fg.Cell(CellPropertySettings.BackColor, R1, 0, R2, fg.Cols - 1) = _BackColorSel
            End With
            If Not (_AllowMultiSelection) Then
                ResetCheckedRows()
                If fg.Row > -1 Then UpdateCheckedRows(1)
                EnableControls()
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Set by AddToGrid while it adds nodes, so that its own collapse calls do not trigger loading.
    ''' </summary>
    Private _IgnoreCollapseEvent As Boolean = False
    ''' <summary>
    ''' Fires before a node's state changes. A node that is still collapsed is about to expand, and
    ''' that is when its subfolders are loaded; collapsing an expanded node does nothing here. A
    ''' load failure is raised, then logged and shown, and the cursor is restored in the Finally.
    ''' </summary>
    Private Sub fg_BeforeCollapse(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles fg.BeforeCollapse
        If Not (_IgnoreCollapseEvent) Then
            Try
                Dim aNode As C1.Win.C1FlexGrid.Node = fg.GetNode(e.Row)
                If aNode.Collapsed Then
                    Me.Cursor = Cursors.WaitCursor
                    If Not (LoadSubfolder(aNode)) Then Throw New FolderPicker.Exceptions.OpenFolderException(Nothing)
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
                MsgBox(ex.Message, MsgBoxStyle.Information)
            Finally
                Me.Cursor = Cursors.Default
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Before a double click on a node with children, flags the coming StartEdit to be ignored, so
    ''' double-clicking to expand does not also toggle the checkbox. Any exception is swallowed
    ''' without logging.
    ''' </summary>
    Private Sub fg_BeforeDoubleClick(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.BeforeMouseDownEventArgs) Handles fg.BeforeDoubleClick
        Try
            Dim aNode As C1.Win.C1FlexGrid.Node = fg.GetNode(fg.MouseRow)
            If aNode.Children > 0 Then _IgnoreEditEvent = True
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Clears the ignore flag and toggles the current node open or closed.
    ''' </summary>
    Private Sub fg_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles fg.DoubleClick
        Try
            _IgnoreEditEvent = False
            Dim row As Integer = fg.Row
            If row > -1 Then
                Dim aNode As C1.Win.C1FlexGrid.Node = fg.GetNode(row)
                aNode.Collapsed = Not (aNode.Collapsed)
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try

    End Sub


    ''' <summary>
    ''' True between fg_BeforeDoubleClick and fg_DoubleClick for nodes with children.
    ''' </summary>
    Private _IgnoreEditEvent As Boolean = False
    ''' <summary>
    ''' Replaces the grid's editor with a checkbox toggle: Unchecked and TSUnchecked become Checked
    ''' and add one to the count; any other state becomes Unchecked and subtracts one. The outer
    ''' Finally cancels the edit in every case, so no text editor opens.
    ''' </summary>
    Private Sub fg_StartEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles fg.StartEdit
        Try
            Dim row As Integer
            Dim checkstate As Object
            Try
                If Not (_IgnoreEditEvent) Then
                    row = e.Row
                    checkstate = fg.Cell(CellPropertySettings.Checked, row, Cols.Checkbox)
                    If checkstate = CellCheckedSettings.Unchecked OrElse checkstate = CellCheckedSettings.TSUnchecked Then
                        fg.Cell(CellPropertySettings.Checked, row, Cols.Checkbox) = CellCheckedSettings.Checked
                        UpdateCheckedRows(1)
                    Else
                        fg.Cell(CellPropertySettings.Checked, row, Cols.Checkbox) = CellCheckedSettings.Unchecked
                        UpdateCheckedRows(-1)
                    End If
                    EnableControls()
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
                MsgBox(ex.Message, MsgBoxStyle.Information)
            End Try
        Finally
            e.Cancel = True
        End Try
    End Sub



    ''' <summary>
    ''' True while the form is shown, between Load and FormClosed.
    ''' </summary>
    Friend ReadOnly Property IsLoaded() As Boolean
        Get
            Return _IsLoaded
        End Get
    End Property

    ''' <summary>
    ''' OK and Reset are enabled only while at least one row is counted; exceptions are swallowed.
    ''' </summary>
    Private Sub EnableControls()
        Try
            Dim enable As Boolean = (_CheckedRows > 0)
            Me.cmdOK.Enabled = enable
            Me.cmdReset.Enabled = enable
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Dialog_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        _IsLoaded = False
    End Sub

    Private Sub Dialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        _IsLoaded = True
    End Sub

    Public ReadOnly Property Formular() As System.Windows.Forms.Form Implements PrideTor.IFormSize.Formular, PrideTor.IControlResource.Formular
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Reports no grids to the form-size helper.
    ''' </summary>
    Friend ReadOnly Property FlexGrids() As System.Windows.Forms.Control() Implements PrideTor.IFormSize.FlexGrids
        Get
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' Returns the text for a resource number plus PrideTor.Language.Offset: sums from 2000 to 2006
    ''' give German texts and sums from 12000 to 12006 give English ones. A tag of 0, or any other
    ''' sum, gives an empty string. Example: tag 2006 with an offset of 10000 yields "Selection:
    ''' {0}", which UpdateCheckedRows fills with the count.
    ''' </summary>
    Public Function GetResource(ByVal Tag As Integer) As String Implements PrideTor.IControlResource.GetResource
        Dim num As Integer = 0
        Dim erg As String = ""
        If Not Tag = Nothing Then
            num = Tag
            num += PrideTor.Language.Offset
            Select Case num
                Case 2000
                    erg = "&Abbrechen"
                Case 2001
                    erg = "&OK"
                Case 2002
                    erg = " Ordner auswählen"
                Case 2003
                    erg = "&Zurücksetzen"
                Case 2004
                    erg = "&Inklusive Unterordner"
                Case 2005
                    erg = "Wenn die Option aktiviert ist, werden alle Unterordner eines ausgewählten Ordners automatisch in die Auswahl einbezogen"
                Case 2006
                    erg = "Auswahl: {0}"
                Case 12000
                    erg = "&Cancel"
                Case 12001
                    erg = "&OK"
                Case 12002
                    erg = " Select folder"
                Case 12003
                    erg = "&Reset"
                Case 12004
                    erg = "&Include subfolders"
                Case 12005
                    erg = "If this option is activated, all subfolders of a selected folder will be added automatically to the selection"
                Case 12006
                    erg = "Selection: {0}"
                Case Else
            End Select
        End If
        Return erg
    End Function

    ''' <summary>
    ''' Reads stores and folders from the Redemption session and wraps each one as a SelectionItem
    ''' with its icon. Each Get call clears ErrorOccured and sets it on failure, so the dialog
    ''' checks the flag right after every call. The class also keeps one LoadedStore per added
    ''' store, used for default-folder icons and for the trash and junk filter.
    ''' </summary>
    Private Class Looper
        Private _parent As FolderPickerDialog = Nothing
        Private _FolderIcons As System.Windows.Forms.ImageList.ImageCollection = Nothing
        Private _Result As New FolderPicker.Selection
        ''' <summary>
        ''' Keyed by store entry ID; filled by AddStore and read by FindDefaultSelectedFolders,
        ''' CreateResultList and getImage.
        ''' </summary>
        Private _LoadedStores As New Microsoft.VisualBasic.Collection
        Private _Session As Redemption.RDOSession = Nothing
        Private _CurrentStores As Redemption.RDOStores = Nothing
        ''' <summary>
        ''' Stores or folders beyond this count are read in chunks of this size by GetStores and
        ''' GetFolders.
        ''' </summary>
        Private _ChunkSize As Integer = 100
        Private _ShowHiddenFolders As Boolean
        Private _IgnoreTrashFolder As Boolean
        Private _IgnoreJunk As Boolean
        Private _ErrorOccured As Boolean = False
        Private _StoreList As New FolderPicker.StoreList
        ''' <summary>
        ''' Bit mask of fpStoreKind values tested in isStoreOK; 0 means no kind filter.
        ''' </summary>
        Private _StoreKind As FolderPicker.fpStoreKind = Nothing

        ''' <summary>
        ''' Returns only the session's default store, as a level 0 item named after the store, or an
        ''' empty selection when the store has no IPM root folder. On an exception it logs, sets
        ''' ErrorOccured and returns Nothing.
        ''' </summary>
        Friend Function GetDefaultStore() As Selection
            Try
                Dim store As Redemption.RDOStore = _CurrentStores.DefaultStore
                Dim RootFolder As Redemption.RDOFolder = store.IPMRootFolder
                Dim Result As New Selection
                Dim image As Image = Nothing
                _ErrorOccured = False
                If Not (RootFolder Is Nothing) Then
                    AddStore(store)
                    image = getImage(RootFolder, 0)
                    Dim item As New SelectionItem
                    If item.Init(RootFolder, 0, image, store.Name) Then
                        Result.Append(item)
                    Else
                        _ErrorOccured = True
                    End If
                End If
                Return Result
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
                _ErrorOccured = True
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Returns one level 0 item per accepted store; LoopStoresEx applies the _StoreList or
        ''' _StoreKind filter. With no store collection it sets ErrorOccured and returns an empty
        ''' selection.
        ''' </summary>
        Friend Function GetStores() As FolderPicker.Selection
            _Result = New FolderPicker.Selection
            _ErrorOccured = False
            If _CurrentStores Is Nothing Then
                _ErrorOccured = True
                Return _Result
            End If
            Dim last As Integer = _CurrentStores.Count
            ' Example with 250 stores and a chunk size of 100: ranges 1-100 and 101-200 run, then
            ' 50 remain, the chunk size shrinks to 50, and 201-250 finishes with i = 250.
            If last > _ChunkSize AndAlso _ChunkSize >= 1 Then
                Dim from As Integer
                Dim [to] As Integer
                Dim i As Integer
                Do While i < last
                    from = i + 1
                    [to] = i + _ChunkSize
                    LoopStoresEx(from, [to])
                    i = [to]
                    If i = last Then Exit Do
                    If last - i <= _ChunkSize Then _ChunkSize = last - i
                Loop
            Else
                LoopStoresEx(1, last)
            End If
            Return _Result
        End Function

        ''' <summary>
        ''' Sets the kind mask, then reads all stores through it.
        ''' </summary>
        Friend Function GetStores(ByVal StoreKind As FolderPicker.fpStoreKind) As FolderPicker.Selection
            _StoreKind = StoreKind
            Return GetStores()
        End Function

        Friend Function GetStores(ByVal StoreList As FolderPicker.StoreList) As FolderPicker.Selection
            ' The previous list is kept when Nothing is passed.
            If Not (StoreList Is Nothing) Then _StoreList = StoreList
            Return GetStores()
        End Function

        ''' <summary>
        ''' Returns the direct subfolders of Item at level Item.Level + 1 and marks Item as loaded,
        ''' so a second call returns an empty selection. It returns an empty selection without error
        ''' when Item is Nothing, has no children or is already loaded. A folder that cannot be
        ''' opened sets ErrorOccured.
        ''' </summary>
        Friend Function GetFolders(ByVal Item As FolderPicker.SelectionItem) As FolderPicker.Selection
            _Result = New FolderPicker.Selection
            Dim rf As Redemption.RDOFolder
            Dim FoldersInFolder As Redemption.RDOFolders
            Dim level As Integer
            _ErrorOccured = False
            If Not Item Is Nothing AndAlso Item.HasChilds AndAlso Not Item.ChildsAreLoaded Then
                rf = Item.GetFolder
                If Not (rf Is Nothing) Then
                    FoldersInFolder = rf.Folders
                    level = Item.Level + 1
                    Dim last As Integer = FoldersInFolder.Count
                    ' Same chunking as in GetStores.
                    If last > _ChunkSize AndAlso _ChunkSize >= 1 Then
                        Dim from As Integer
                        Dim [to] As Integer
                        Dim i As Integer
                        Do While i < last
                            from = i + 1
                            [to] = i + _ChunkSize
                            LoopFoldersEx(FoldersInFolder, level, from, [to])
                            i = [to]
                            If i = last Then Exit Do
                            If last - i <= _ChunkSize Then _ChunkSize = last - i
                        Loop
                    Else
                        LoopFoldersEx(FoldersInFolder, level, 1, last)
                    End If
                    Item.ChildsAreLoaded = True
                Else
                    _ErrorOccured = True
                End If
            End If
            Return _Result
        End Function

        Friend ReadOnly Property ErrorOccured() As Boolean
            Get
                Return _ErrorOccured
            End Get
        End Property

        Friend ReadOnly Property LoadedStores() As Microsoft.VisualBasic.Collection
            Get
                Return _LoadedStores
            End Get
        End Property

        ''' <summary>
        ''' Adds folders CountFrom to CountTo (1-based) of Folders to _Result, skipping folders
        ''' whose PR_ATTR_HIDDEN property is True unless hidden folders are to be shown. Each folder
        ''' has its own Try, so one failure is logged with the folder name and sets ErrorOccured
        ''' while the remaining folders are still read.
        ''' </summary>
        Private Sub LoopFoldersEx(ByVal Folders As Redemption.RDOFolders, ByVal Level As Integer, ByVal CountFrom As Integer, ByVal CountTo As Integer)
            Dim fld As Redemption.RDOFolder = Nothing
            Dim image As Image = Nothing
            Dim item As FolderPicker.SelectionItem = Nothing
            Dim OkToAdd As Boolean
            Dim HiddenAttr As Object = Nothing
            image = Nothing


            For i As Integer = CountFrom To CountTo
                Try
                    fld = Folders(i)
                    OkToAdd = True
                    If Not (_ShowHiddenFolders) Then
                        HiddenAttr = fld.Fields(Redemption.MAPITags.PR_ATTR_HIDDEN)
                        If Not (HiddenAttr Is Nothing) AndAlso HiddenAttr = True Then OkToAdd = False
                    End If
                    If OkToAdd Then
                        image = getImage(fld, Level)
                        item = New FolderPicker.SelectionItem
                        If item.Init(fld, Level, image, "") Then
                            _Result.Append(item)
                        Else
                            _ErrorOccured = True
                        End If
                    End If
                Catch ex As Exception
                    PrideTor.Log.WriteMsg(ex)
                    Try
                        If Not (fld Is Nothing) Then PrideTor.Log.WriteMsg("Folder", fld.Name)
                    Catch
                    End Try
                    _ErrorOccured = True
                End Try
            Next

        End Sub

        ''' <summary>
        ''' Adds each store in the range that has an IPM root folder, registering it through
        ''' AddStore before getImage so its LoadedStore is already in place. A non-empty store list
        ''' takes precedence over the kind mask; with neither, every store passes. Failures are
        ''' handled per store and logged with the store name.
        ''' </summary>
        Private Sub LoopStoresEx(ByVal CountFrom As Integer, ByVal CountTo As Integer)
            Dim store As Redemption.RDOStore = Nothing
            Dim fld As Redemption.RDOFolder = Nothing
            Dim img As Redemption.RDOAccount = Nothing
            Dim item As FolderPicker.SelectionItem = Nothing
            Dim HasStoreList As Boolean = (_StoreList.Count > 0)
            Dim OkToAdd As Boolean = False
            Dim name As String = ""
            Dim image As Image = Nothing


            For i As Integer = CountFrom To CountTo
                Try
                    store = _CurrentStores.Item(i)
                    OkToAdd = True
                    If HasStoreList Then
                        ' The StoreList indexer, keyed by the store's entry ID, gives the
                        ' decision.
                        OkToAdd = _StoreList(store.EntryID)
                    ElseIf Not (_StoreKind = Nothing) Then
                        OkToAdd = isStoreOK(store.StoreKind)
                    End If
                    If OkToAdd Then
                        fld = store.IPMRootFolder
                        If Not fld Is Nothing Then
                            AddStore(store)
                            image = getImage(fld, 0)
                            item = New FolderPicker.SelectionItem
                            If item.Init(fld, 0, image, store.Name) Then
                                _Result.Append(item)
                            Else
                                _ErrorOccured = True
                            End If
                        End If
                    End If
                Catch ex As Exception
                    PrideTor.Log.WriteMsg(ex)
                    If Not (store Is Nothing) Then
                        Try
                            PrideTor.Log.WriteMsg("Store", store.Name)
                        Catch
                        End Try
                    End If

                    _ErrorOccured = True
                End Try
            Next

        End Sub


        ''' <summary>
        ''' Maps the Redemption store kind to its fpStoreKind flag and tests the flag against the
        ''' mask. For example, a mask containing PST lets both ANSI and Unicode PST stores pass.
        ''' Kinds not listed are treated like Unknown.
        ''' </summary>
        Private Function isStoreOK(ByVal StoreKind As Redemption.TxStoreKind) As Boolean
            Select Case StoreKind
                Case Redemption.TxStoreKind.skPstAnsi, Redemption.TxStoreKind.skPstUnicode
                    Return ((_StoreKind And FolderPicker.fpStoreKind.PST) <> 0)
                Case Redemption.TxStoreKind.skPrimaryExchangeMailbox
                    Return ((_StoreKind And FolderPicker.fpStoreKind.PrimaryExchangeMailbox) <> 0)
                Case Redemption.TxStoreKind.skDelegateExchangeMailbox
                    Return ((_StoreKind And FolderPicker.fpStoreKind.DelegateExchangeMailbox) <> 0)
                Case Redemption.TxStoreKind.skPublicFolders
                    Return ((_StoreKind And FolderPicker.fpStoreKind.PublicFolders) <> 0)
                Case Redemption.TxStoreKind.skBCM
                    Return ((_StoreKind And FolderPicker.fpStoreKind.BCM) <> 0)
                Case Redemption.TxStoreKind.skUnknown
                    Return ((_StoreKind And FolderPicker.fpStoreKind.Unknown) <> 0)
                Case Redemption.TxStoreKind.skIMAP4
                    Return ((_StoreKind And FolderPicker.fpStoreKind.IMAP4) <> 0)
                Case Redemption.TxStoreKind.skHotmail
                    Return ((_StoreKind And FolderPicker.fpStoreKind.Hotmail) <> 0)
                Case Redemption.TxStoreKind.skEAS
                    Return ((_StoreKind And FolderPicker.fpStoreKind.EAS) <> 0)
                Case Else
                    Return ((_StoreKind And FolderPicker.fpStoreKind.Unknown) <> 0)
            End Select
        End Function

        ''' <summary>
        ''' Registers each store once per entry ID, building its LoadedStore with the default folder
        ''' IDs.
        ''' </summary>
        Private Sub AddStore(ByVal Store As Redemption.RDOStore)
            Dim StoreId As String = Store.EntryID
            If Not (_LoadedStores.Contains(StoreId)) Then
                _LoadedStores.Add(New LoadedStore(Store, Me), StoreId)
            End If
        End Sub

        ''' <summary>
        ''' Returns Nothing when the store was never added.
        ''' </summary>
        Friend Function GetLoadedStore(ByVal StoreId As String) As LoadedStore
            If _LoadedStores.Contains(StoreId) Then
                Return _LoadedStores.Item(StoreId)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Chooses an icon key in _FolderIcons. Store roots are keyed by whether the store is the
        ''' default one; other folders by their default item type; the remaining level 1 folders by
        ''' which default folder they are. Keys missing from the image list fall back to "Folder",
        ''' and any exception yields Nothing.
        ''' </summary>
        Private Function getImage(ByVal rf As Redemption.RDOFolder, ByVal Level As Integer) As Image
            Try
                Dim store As Redemption.RDOStore = rf.Store
                Dim image As Image = Nothing
                Dim name As String = ""
                If Level = 0 Then
                    If store.Default Then
                        name = "MainMailboxStore"
                    Else
                        name = "ExtraDataStore"
                    End If
                Else
                    Select Case rf.DefaultItemType
                        Case Microsoft.Office.Interop.Outlook.OlItemType.olAppointmentItem
                            name = "Calendar"
                        Case Microsoft.Office.Interop.Outlook.OlItemType.olContactItem
                            name = "Contacts"
                        Case Microsoft.Office.Interop.Outlook.OlItemType.olJournalItem
                            name = "Journal"
                        Case Microsoft.Office.Interop.Outlook.OlItemType.olNoteItem
                            name = "Notes"
                        Case Microsoft.Office.Interop.Outlook.OlItemType.olTaskItem
                            name = "Tasks"
                        Case Else
                            If Level = 1 Then
                                'begin with "standard" folders: Inbox, Deleted, Drafts, Sent, Search (?)
                                'Usually first level folders in the store
                                Dim FolderType As Redemption.rdoDefaultFolders = Nothing
                                ' Relies on AddStore having already run for this folder's store;
                                ' the lookup is by store entry ID.
                                Dim ls As LoadedStore = GetLoadedStore(rf.StoreID)
                                If ls.isDefaultFolder(rf.EntryID, FolderType) Then
                                    Select Case FolderType
                                        Case Redemption.rdoDefaultFolders.olFolderConflicts
                                            name = "SyncIssuesConflicts"
                                        Case Redemption.rdoDefaultFolders.olFolderDeletedItems
                                            name = "DeletedItems"
                                        Case Redemption.rdoDefaultFolders.olFolderDrafts
                                            name = "Drafts"
                                        Case Redemption.rdoDefaultFolders.olFolderInbox
                                            name = "Inbox"
                                        Case Redemption.rdoDefaultFolders.olFolderJunk
                                            name = "Junk"
                                        Case Redemption.rdoDefaultFolders.olFolderLocalFailures
                                            name = "SyncIssuesFailures"
                                        Case Redemption.rdoDefaultFolders.olFolderOutbox
                                            name = "Outbox"
                                        Case Redemption.rdoDefaultFolders.olFolderRssSubscriptions
                                            name = "RSSFeeds"
                                        Case Redemption.rdoDefaultFolders.olFolderSentMail
                                            name = "SentItems"
                                        Case Redemption.rdoDefaultFolders.olFolderServerFailures
                                            name = "SyncIssuesFailures"
                                        Case Redemption.rdoDefaultFolders.olFolderSyncIssues
                                            name = "SyncIssuesFailures"
                                        Case Else
                                            name = "Folder"
                                    End Select
                                Else
                                    name = "Folder"
                                End If
                            Else
                                name = "Folder"
                            End If
                    End Select
                End If
                If name.Length Then
                    If _FolderIcons.ContainsKey(name) Then
                        image = _FolderIcons.Item(name)
                    Else
                        image = _FolderIcons.Item("Folder")
                    End If
                End If
                Return image
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' Copies the hidden, trash and junk flags from the dialog at construction time and takes
        ''' the stores from the session in PrideTor.Dimdo.Session. Errors are only logged, which can
        ''' leave _CurrentStores as Nothing; GetStores reports that as an error.
        ''' </summary>
        Friend Sub New(ByVal parent As FolderPickerDialog)
            Try
                _parent = parent
                _FolderIcons = _parent.FolderIcons.Images
                _Session = PrideTor.Dimdo.Session
                _CurrentStores = _Session.Stores
                _ShowHiddenFolders = _parent._ShowHiddenFolders
                _IgnoreTrashFolder = _parent._IgnoreTrashFolder
                _IgnoreJunk = _parent._IgnoreJunk
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try

        End Sub

        ''' <summary>
        ''' Snapshot of one store's default folder entry IDs, used to recognise default folders by
        ''' ID.
        ''' </summary>
        Friend Class LoadedStore
            Private _StoreEntryId As String = ""
            Private _CalendarEntryId As String = ""
            Private _ConflictsEntryId As String = ""
            Private _ContactsEntryId As String = ""
            Private _DraftsEntryId As String = ""
            Private _InboxEntryId As String = ""
            Private _DeletedItemsEntryId As String = ""
            Private _JournalEntryId As String = ""
            Private _JunkEntryId As String = ""
            Private _LocalFailures As String = ""
            Private _NotesEntryId As String = ""
            Private _OutboxEntryId As String = ""
            Private _RssEntryId As String = ""
            Private _SentItemsEntryId As String = ""
            Private _ServerFailures As String = ""
            Private _SuggestedContactsEntryId As String = ""
            Private _SyncIssuesEntryId As String = ""
            Private _TasksEntryId As String = ""

            Friend ReadOnly Property StoreEntryId() As String
                Get
                    Return _StoreEntryId
                End Get
            End Property
            Friend ReadOnly Property CalendarEntryId() As String
                Get
                    Return _CalendarEntryId
                End Get

            End Property
            Friend ReadOnly Property ConflictsEntryId() As String
                Get
                    Return _ConflictsEntryId
                End Get
            End Property
            Friend ReadOnly Property ContactsEntryId() As String
                Get
                    Return _ContactsEntryId
                End Get
            End Property
            Friend ReadOnly Property DraftsEntryId() As String
                Get
                    Return _DraftsEntryId
                End Get
            End Property
            Friend ReadOnly Property InboxEntryId() As String
                Get
                    Return _InboxEntryId
                End Get
            End Property
            Friend ReadOnly Property DeletedItemsEntryId() As String
                Get
                    Return _DeletedItemsEntryId
                End Get
            End Property
            Friend ReadOnly Property JournalEntryId() As String
                Get
                    Return _JournalEntryId
                End Get
            End Property

            Friend ReadOnly Property JunkEntryId() As String
                Get
                    Return _JunkEntryId
                End Get
            End Property
            Friend ReadOnly Property LocalFailuresEntryId() As String
                Get
                    Return _LocalFailures
                End Get
            End Property
            Friend ReadOnly Property NotesEntryId() As String
                Get
                    Return _NotesEntryId
                End Get
            End Property
            Friend ReadOnly Property OutboxEntryId() As String
                Get
                    Return _OutboxEntryId
                End Get
            End Property

            Friend ReadOnly Property RssEntryId() As String
                Get
                    Return _RssEntryId
                End Get
            End Property
            Friend ReadOnly Property SentItemsEntryId() As String
                Get
                    Return _SentItemsEntryId
                End Get
            End Property

            Friend ReadOnly Property ServerFailuresEntryId() As String
                Get
                    Return _ServerFailures
                End Get
            End Property
            Friend ReadOnly Property SuggestedContactsEntryId() As String
                Get
                    Return _SuggestedContactsEntryId
                End Get
            End Property
            Friend ReadOnly Property SyncIssuesEntryId() As String
                Get
                    Return _SyncIssuesEntryId
                End Get
            End Property
            Friend ReadOnly Property TasksEntryId() As String
                Get
                    Return _TasksEntryId
                End Get
            End Property

            ''' <summary>
            ''' Returns True and sets FolderType when eid equals one of the captured IDs. The cases
            ''' are tried in the listed order, so the first matching field wins.
            ''' </summary>
            Friend Function isDefaultFolder(ByVal eid As String, ByRef FolderType As Redemption.rdoDefaultFolders) As Boolean
                Select Case eid
                    Case _InboxEntryId
                        FolderType = Redemption.rdoDefaultFolders.olFolderInbox
                        Return True
                    Case _DraftsEntryId
                        FolderType = Redemption.rdoDefaultFolders.olFolderDrafts
                        Return True
                    Case _SentItemsEntryId
                        FolderType = Redemption.rdoDefaultFolders.olFolderSentMail
                        Return True
                    Case _DeletedItemsEntryId
                        FolderType = Redemption.rdoDefaultFolders.olFolderDeletedItems
                        Return True
                    Case _TasksEntryId
                        FolderType = Redemption.rdoDefaultFolders.olFolderTasks
                        Return True
                    Case _JournalEntryId
                        FolderType = Redemption.rdoDefaultFolders.olFolderJournal
                        Return True
                    Case _JunkEntryId
                        FolderType = Redemption.rdoDefaultFolders.olFolderJunk
                        Return True
                    Case _CalendarEntryId
                        FolderType = Redemption.rdoDefaultFolders.olFolderCalendar
                        Return True
                    Case _ContactsEntryId
                        FolderType = Redemption.rdoDefaultFolders.olFolderContacts
                        Return True
                    Case _NotesEntryId
                        FolderType = Redemption.rdoDefaultFolders.olFolderNotes
                        Return True
                    Case _OutboxEntryId
                        FolderType = Redemption.rdoDefaultFolders.olFolderOutbox
                        Return True
                    Case _RssEntryId
                        FolderType = Redemption.rdoDefaultFolders.olFolderRssSubscriptions
                        Return True
                    Case _SuggestedContactsEntryId
                        FolderType = Redemption.rdoDefaultFolders.olFolderSuggestedContacts
                        Return True
                    Case _ConflictsEntryId
                        FolderType = Redemption.rdoDefaultFolders.olFolderConflicts
                        Return True
                    Case _LocalFailures
                        FolderType = Redemption.rdoDefaultFolders.olFolderLocalFailures
                        Return True
                    Case _ServerFailures
                        FolderType = Redemption.rdoDefaultFolders.olFolderServerFailures
                        Return True
                    Case _SyncIssuesEntryId
                        FolderType = Redemption.rdoDefaultFolders.olFolderSyncIssues
                        Return True
                    Case Else
                        Return False
                End Select
            End Function

            ''' <summary>
            ''' Each default folder is read in its own Try, so a folder type the store does not
            ''' provide keeps its ID empty while the remaining IDs still load. The store's own entry
            ''' ID is taken first, before any folder lookup can fail.
            ''' </summary>
            Friend Sub New(ByVal Store As Redemption.RDOStore, ByVal Looper As Looper)
                Dim fld As Redemption.RDOFolder = Nothing
                Try
                    _StoreEntryId = Store.EntryID
                    fld = Store.GetDefaultFolder(Redemption.rdoDefaultFolders.olFolderCalendar)
                    If Not (fld Is Nothing) Then _CalendarEntryId = fld.EntryID
                Catch
                End Try
                Try
                    fld = Store.GetDefaultFolder(Redemption.rdoDefaultFolders.olFolderConflicts)
                    If Not (fld Is Nothing) Then _ConflictsEntryId = fld.EntryID
                Catch

                End Try
                Try
                    fld = Store.GetDefaultFolder(Redemption.rdoDefaultFolders.olFolderDeletedItems)
                    If Not (fld Is Nothing) Then _DeletedItemsEntryId = fld.EntryID
                Catch

                End Try
                Try
                    fld = Store.GetDefaultFolder(Redemption.rdoDefaultFolders.olFolderDrafts)
                    If Not (fld Is Nothing) Then _DraftsEntryId = fld.EntryID
                Catch

                End Try
                Try
                    fld = Store.GetDefaultFolder(Redemption.rdoDefaultFolders.olFolderInbox)
                    If Not (fld Is Nothing) Then _InboxEntryId = fld.EntryID
                Catch

                End Try
                Try
                    fld = Store.GetDefaultFolder(Redemption.rdoDefaultFolders.olFolderJournal)
                    If Not (fld Is Nothing) Then _JournalEntryId = fld.EntryID
                Catch

                End Try
                Try
                    fld = Store.GetDefaultFolder(Redemption.rdoDefaultFolders.olFolderJunk)
                    If Not (fld Is Nothing) Then _JunkEntryId = fld.EntryID
                Catch

                End Try
                Try
                    fld = Store.GetDefaultFolder(Redemption.rdoDefaultFolders.olFolderLocalFailures)
                    If Not (fld Is Nothing) Then _LocalFailures = fld.EntryID
                Catch

                End Try
                Try
                    fld = Store.GetDefaultFolder(Redemption.rdoDefaultFolders.olFolderNotes)
                    If Not (fld Is Nothing) Then _NotesEntryId = fld.EntryID
                Catch

                End Try
                Try
                    fld = Store.GetDefaultFolder(Redemption.rdoDefaultFolders.olFolderOutbox)
                    If Not (fld Is Nothing) Then _OutboxEntryId = fld.EntryID
                Catch

                End Try
                Try
                    fld = Store.GetDefaultFolder(Redemption.rdoDefaultFolders.olFolderRssSubscriptions)
                    If Not (fld Is Nothing) Then _RssEntryId = fld.EntryID
                Catch

                End Try
                Try
                    fld = Store.GetDefaultFolder(Redemption.rdoDefaultFolders.olFolderSentMail)
                    If Not (fld Is Nothing) Then _SentItemsEntryId = fld.EntryID
                Catch

                End Try
                Try
                    fld = Store.GetDefaultFolder(Redemption.rdoDefaultFolders.olFolderServerFailures)
                    If Not (fld Is Nothing) Then _ServerFailures = fld.EntryID
                Catch

                End Try
                Try
                    fld = Store.GetDefaultFolder(Redemption.rdoDefaultFolders.olFolderSuggestedContacts)
                    If Not (fld Is Nothing) Then _SuggestedContactsEntryId = fld.EntryID
                Catch

                End Try
                Try
                    fld = Store.GetDefaultFolder(Redemption.rdoDefaultFolders.olFolderSyncIssues)
                    If Not (fld Is Nothing) Then _SyncIssuesEntryId = fld.EntryID
                Catch

                End Try
                Try
                    fld = Store.GetDefaultFolder(Redemption.rdoDefaultFolders.olFolderTasks)
                    If Not (fld Is Nothing) Then _TasksEntryId = fld.EntryID
                Catch

                End Try

            End Sub
        End Class
    End Class

End Class

' Drives the main form's two grids: a category list (fgCat) and the Outlook items of the selected
' category (fgItem). It also holds the undo, redo, print, open and replace commands, and loads
' items and categories from the chosen Outlook folders through Redemption MAPI tables. Loading
' runs ReadItems, then LoopFolders, then LoopFoldersEx, then ReadItemsEx, with GetMapiTable
' choosing the columns each table returns. The _IgnoreChangeEvent, _Reading and _BatchModeRuns
' flags are raised around programmatic grid changes and batch work, then lowered again. Most edits
' of the category collection expect its edit lock to be held.
Imports Microsoft.Office.Interop
Imports OlItemType = Microsoft.Office.Interop.Outlook.OlItemType
Imports Microsoft.Office.Core
Imports CategoryManager.PrideTor
Imports C1.Win.C1FlexGrid.Classic
Imports C1.Win.C1FlexGrid
Imports CategoryManager.PrideTorFlexGrid
Imports CategoryManager.ThisApp.CommonConstants
Imports Redemption
Partial Friend Class frmMain
   Inherits System.Windows.Forms.Form
   Implements PrideTor.IControlResource
   Implements PrideTor.IFormSize
#Region " Friend Controls "
#End Region

#Region " Members "

#End Region

#Region " IControlResource members "
   ''' <summary>
   ''' Both grids start with only their header row and five columns. Shared defaults are applied
   ''' first, so the column settings that follow override them.
   ''' </summary>
   Private Sub InitGrids()
      ' CATEGORIES
      With Me.fgCat
         .Rows = 1
         .Cols = 5
         .FixedRows = 1
      End With

      ThisApp.Settings.GetGridDefaultValues(Me.fgCat)
      With Me.fgCat
         .ContextMenuStrip = Me.ctxCat
         .Editable = EditableSettings.flexEDNone
         .ExtendLastCol = False
         .ColAlignment(CatGrid.Name) = AlignmentSettings.flexAlignLeftCenter
         .ColAlignment(CatGrid.Color) = AlignmentSettings.flexAlignCenterCenter
         .ColAlignment(CatGrid.Count) = AlignmentSettings.flexAlignRightCenter
         .ColAlignment(CatGrid.ItemDate) = AlignmentSettings.flexAlignCenterCenter
         .ColAlignment(CatGrid.DateCol) = AlignmentSettings.flexAlignCenterCenter
         ' Header cells get their own alignment, separate from the data alignment of each column,
         ' so captions can differ from cell contents (the Count header is centred, its data
         ' right-aligned).
         .Cell(CellPropertySettings.flexcpAlignment, 0, CatGrid.Name) = AlignmentSettings.flexAlignLeftCenter
         .Cell(CellPropertySettings.flexcpAlignment, 0, CatGrid.Color) = AlignmentSettings.flexAlignCenterCenter
         .Cell(CellPropertySettings.flexcpAlignment, 0, CatGrid.Count) = AlignmentSettings.flexAlignCenterCenter
         .Cell(CellPropertySettings.flexcpAlignment, 0, CatGrid.ItemDate) = AlignmentSettings.flexAlignCenterCenter
         .Cell(CellPropertySettings.flexcpAlignment, 0, CatGrid.DateCol) = AlignmentSettings.flexAlignCenterCenter
         .ColDataType(CatGrid.Count) = GetType(System.Int32)
         ' The DateCol column is shown only when the licence allows the Ent5 feature, which is the
         ' same check EditCategories uses to decide date filtering.
         If PrideTorLicense.License.IsFeatureAllowed(PrideTorLicense.LicenseExt.FeaturesEnum.Ent5, False) Then
            .ColHidden(CatGrid.DateCol) = False
         Else
            .ColHidden(CatGrid.DateCol) = True
         End If
      End With

      ' Image maps show these columns as pictures from the image lists instead of raw cell values.
      PrideTorFlexGrid.CreateColImageMap(Me.fgCat, New Integer() {CatGrid.ItemDate, CatGrid.DateCol}, Me.imlCheckMark, ImageAlignEnum.CenterCenter, False)
      PrideTorFlexGrid.CreateColImageMap(Me.fgCat, CatGrid.Color, Me.imlColor, ImageAlignEnum.CenterCenter, False)

      ' ITEMS
      With Me.fgItem
         .Rows = 1
         .Cols = 5
         .FixedRows = 1
      End With

      ThisApp.Settings.GetGridDefaultValues(Me.fgItem)
      With Me.fgItem
         .ContextMenuStrip = Me.ctxItem
         .Editable = EditableSettings.flexEDNone
         .ExtendLastCol = False
         .ColAlignment(ItemGrid.ImageKey) = AlignmentSettings.flexAlignLeftCenter
         .ColAlignment(ItemGrid.Subject) = AlignmentSettings.flexAlignLeftCenter
         .ColAlignment(ItemGrid.Lastmodify) = AlignmentSettings.flexAlignCenterCenter
         .ColAlignment(ItemGrid.Categories) = AlignmentSettings.flexAlignLeftCenter
         .ColAlignment(ItemGrid.Folder) = AlignmentSettings.flexAlignLeftCenter
         .Cell(CellPropertySettings.flexcpAlignment, 0, ItemGrid.ImageKey) = AlignmentSettings.flexAlignLeftCenter
         .Cell(CellPropertySettings.flexcpAlignment, 0, ItemGrid.Subject) = AlignmentSettings.flexAlignLeftCenter
         .Cell(CellPropertySettings.flexcpAlignment, 0, ItemGrid.Lastmodify) = AlignmentSettings.flexAlignLeftCenter
         .Cell(CellPropertySettings.flexcpAlignment, 0, ItemGrid.Categories) = AlignmentSettings.flexAlignLeftCenter
         .Cell(CellPropertySettings.flexcpAlignment, 0, ItemGrid.Folder) = AlignmentSettings.flexAlignLeftCenter
         .ColDataType(ItemGrid.ImageKey) = GetType(Object)
         .ColDataType(ItemGrid.Subject) = GetType(String)
         .ColDataType(ItemGrid.Lastmodify) = GetType(Date)
         .ColDataType(ItemGrid.Categories) = GetType(String)
         .ColDataType(ItemGrid.Folder) = GetType(String)
      End With
      PrideTorFlexGrid.CreateColImageMap(Me.fgItem, ItemGrid.ImageKey, Me.imlOutlookItems, ImageAlignEnum.CenterCenter, False)
   End Sub

   Private Sub InitGridColWidths()
      With Me.fgCat  ' Title
         ' Auto-sizing runs first so every column fits its content, then the Name column is fixed
         ' at 300 and overrides the computed width.
         .AutoSizeCols()
         .ColWidth(CatGrid.Name) = 300
      End With

      With Me.fgItem
         .ColWidth(ItemGrid.ImageKey) = 24
         .ColWidth(ItemGrid.Subject) = 260
         .ColWidth(ItemGrid.Lastmodify) = 120
         .ColWidth(ItemGrid.Categories) = 140
         .ColWidth(ItemGrid.Folder) = 120
      End With
   End Sub

   ''' <summary>
   ''' Selection happens when the key's row exists and either RefreshSel is set or the row differs
   ''' from the current one. For example, if the category is already on row 3 and RefreshSel is
   ''' False, nothing is reselected.
   ''' </summary>
   Private Sub SelectCategory(ByVal Cat As Category, ByVal RefreshSel As Boolean)
      '------------------------------------------------------------------------
      ' PURPOSE: Select the given category in the grid
      '
      ' RefreshSel As Boolean: If True, force the selection
      '------------------------------------------------------------------------
      Dim Row As Integer
      Dim Sel As Boolean
      Try
         ' FindRow returns -1 for an unknown key. Row 0 is the header, so only rows of 1 or more
         ' count as found.
         Row = Me.fgCat.FindRow(Cat.Key)
         If RefreshSel AndAlso Row >= 1 Then
            Sel = True
         ElseIf Not RefreshSel AndAlso Row >= 1 AndAlso Row <> Me.fgCat.Row Then
            Sel = True
         Else
            Sel = False
         End If

         If Sel Then
            ' Raising the flag lets the grid's change handlers ignore this programmatic row
            ' change. It is cleared afterwards, and also in the Catch, so an error cannot leave
            ' events muted.
            Me._IgnoreChangeEvent = True
            Me.fgCat.Row = Row
            ' 5.1.11
            SelectCatRow(Row)
            Me._IgnoreChangeEvent = False
         End If
      Catch ex As Exception
         Me._IgnoreChangeEvent = False
      End Try
   End Sub

#End Region

#Region " Methods "

   ''' <summary>
   ''' Undo holds the category edit lock while the application undoes its last batch, then rebuilds
   ''' both grids from the restored data.
   ''' </summary>
   Private Sub Undo()
      Dim IsLocked As Boolean
      Try
         ' LockEdit's result decides whether this call unlocks at the end. That happens both on
         ' success and in the Catch, so the lock is released only when this call obtained it.
         IsLocked = Me._Categories.LockEdit(True)
         Me.Cursor = Cursors.WaitCursor
         Me._BatchModeRuns = True
         Me._MyApp.Undo()
         Me._BatchModeRuns = False
         Me._Reading = True
         ' Item rows are cut back to the header before the master list is redrawn, so no stale
         ' items from the old state remain visible.
         Me.fgItem.Rows = Me.fgItem.FixedRows
         DisplayMasterlist(True)  ' 5.1.11
         PrintStatus()
         Me._Reading = False
         Me.Cursor = Cursors.Default
         If IsLocked Then IsLocked = Me._Categories.UnlockEdit
      Catch ex As Exception
         Me._BatchModeRuns = False
         Me._Reading = False
         Log.WriteMsg(ex)
         If IsLocked Then IsLocked = Me._Categories.UnlockEdit
         Me.Cursor = Cursors.Default
         MsgBox(ex.Message, MsgBoxStyle.Information)
      End Try
   End Sub

   ''' <summary>
   ''' Redo mirrors Undo step for step, including the lock, the flags, clearing the item rows and
   ''' redrawing, but replays the batch through _MyApp.Redo.
   ''' </summary>
   Private Sub Redo()
      Dim IsLocked As Boolean
      Try
         IsLocked = Me._Categories.LockEdit(True)
         Me.Cursor = Cursors.WaitCursor
         Me._BatchModeRuns = True
         Me._MyApp.Redo()
         Me._BatchModeRuns = False
         Me._Reading = True
         Me.fgItem.Rows = Me.fgItem.FixedRows
         DisplayMasterlist(True)  ' 5.1.11
         PrintStatus()
         Me._Reading = False
         Me.Cursor = Cursors.Default
         If IsLocked Then IsLocked = Me._Categories.UnlockEdit
      Catch ex As Exception
         Me._BatchModeRuns = False
         Me._Reading = False
         Log.WriteMsg(ex)
         If IsLocked Then IsLocked = Me._Categories.UnlockEdit
         Me.Cursor = Cursors.Default
         MsgBox(ex.Message, MsgBoxStyle.Information)
      End Try
   End Sub

   ''' <summary>
   ''' The snapshot in _Position is what DisplayItems uses when RestorePosition is True. An empty
   ''' string stands for "no row selected" in either grid. Any error leaves the previous snapshot in
   ''' place.
   ''' </summary>
   Private Sub UpdateNavigation()
      '------------------------------------------------------------------------
      ' PURPOSE: Remember the current position of both grids
      '------------------------------------------------------------------------
      Dim CatKey As String
      Dim ItemID As String
      Try
         CatKey = ""
         ItemID = ""

         With Me.fgCat
            If .Row >= 1 Then
               ' RowData holds the category key, and for fgItem the item ID, as written when the
               ' rows were filled.
               CatKey = CStr(.RowData(.Row))
            End If
         End With

         With Me.fgItem
            If .Row >= .FixedRows Then
               ItemID = CStr(.RowData(.Row))
            End If
         End With
         _Position = New GridPosition(CatKey, ItemID)
      Catch ex As Exception
      End Try
   End Sub

   ''' <summary>
   ''' Any category edit ends with the edited category selected again. When the change can affect
   ''' sort order, the grid is re-sorted while the default "no category" row is kept apart from the
   ''' sort.
   ''' </summary>
   Private Sub EditCategories(ByVal Cat As Category, _
                              ByVal isNew As Boolean)
      '------------------------------------------------------------------------
      ' PURPOSE: Add or update the category in MasterList (fgCat)
      '          Note: Make the inserted line visible
      '
      ' PARAMETERS:
      '   Category: Object Category
      '   isNew: If True, a new row is added for the category
      '------------------------------------------------------------------------

      Dim Row As Integer
      Dim InsertNoCat As Boolean = False
      Dim oCatNoCat As Category = Nothing   ' 5.0.5
      Dim Key As String = Cat.Key
      Dim FltrByDate As Boolean = PrideTorLicense.License.IsFeatureAllowed(PrideTorLicense.LicenseExt.FeaturesEnum.Ent5, False)

      If isNew Then
         ' For a new category, one row is appended at the end. The sort below, or the later
         ' FindRow, places and locates it.
         Row = Me.fgCat.Rows
         Me.fgCat.Rows = Row + 1
      Else
         Try
            ' FindRow is asked to search column 0 from row 1 onward. A missing key (-1) or a
            ' failed lookup ends the method without changes.
            Row = Me.fgCat.FindRow(Key, 1, 0)
         Catch ex As NullReferenceException   ' In case GetRowData returns an invalid row
            Exit Sub
         End Try

         If Row = -1 Then
            Exit Sub
         End If

         ' An unchanged name means only counts changed, so the sort order cannot move and the
         ' re-sort is skipped.
         If fgCat.TextMatrix(Row, CatGrid.Name) = Cat.Name Then  ' Update counting
            InsertNoCat = True
         End If
      End If

      InsertCategory(Cat, Row, FltrByDate, isOutlookFolderOpened)
      If Me.NoCatSort Then  ' No reorder of NoCategory
         InsertNoCat = True
      End If

      ' The default category row is removed, the grid is sorted, and the row is added back through
      ' AddItemNoCat, so the sort cannot move it.
      If Not InsertNoCat Then  ' Sort the grid again and move the (changed) 'No Category' to 1st pos.
         oCatNoCat = Me._Categories.DefaultCategory(True)
         Me.fgCat.RemoveItem(Me.fgCat.FindRow(oCatNoCat.Key))
         PrideTorFlexGrid.SortGrid(Me.fgCat, Me._SortCategories)
         AddItemNoCat(oCatNoCat)
      End If

      ' The row is looked up again because sorting may have moved the category.
      Row = Me.fgCat.FindRow(Key)
      Me.fgCat.Col = Me.fgCat.FixedCols 'Anchor column
      Me._IgnoreChangeEvent = True
      Me.fgCat.Row = Row    ' Sets Me.grdCategories_EnterCell
      SelectCatRow(Row)  ' 5.1.11
      Me._IgnoreChangeEvent = False
   End Sub

   Private Sub ResetDragOperation()
      _DragItem = Nothing
   End Sub

   Private Sub PrintCategories(ByVal ShowDialog As Boolean)
      '------------------------------------------------------------------------
      ' PURPOSE: Print current view
      '
      ' PARAMETERS:
      '   ShowDialog as Boolean
      '------------------------------------------------------------------------
      Try
         ' Using disposes the print form once Display returns, so a new one is created each time.
         Using fm As New frmPrint
            fm.Display(ShowDialog, Me, Nothing)
         End Using
      Catch ex As Exception
         Log.WriteMsg(ex)
         MsgBox(ex.Message, MsgBoxStyle.Information)
      End Try
   End Sub

#Region " Open Outlook items "
   ''' <summary>
   ''' Opens every item returned by CurrentItems, not only the focused row, and does so only when a
   ''' data row is current. The collection is 1-based. Nothing entries are skipped.
   ''' </summary>
   Private Sub OpenOutlookItem()
      Dim Index As Integer
      Dim oItem As OutlookItem = Nothing
      Dim oOLItem As Object = Nothing
      Dim oCats As Collection      ' 5.0.5

      Try
         ' 5.0.5 27.01.09
         If Me.fgItem.Row >= Me.fgItem.FixedRows Then
            oCats = Me.CurrentItems
            For Index = 1 To oCats.Count
               oItem = CType(oCats(Index), OutlookItem)
               If Not (oItem Is Nothing) Then
                  oOLItem = oItem.GetOutlookItem
                  oOLItem.Display()
               End If
            Next Index
         End If
      Catch ex As Exception
         Log.WriteMsg(ex)
         MsgBox(ex.Message, MsgBoxStyle.Information)
      End Try
   End Sub

   ''' <summary>
   ''' Rebuilds fgItem from the members of Cat, sorts it and places the cursor. A Nothing Cat leaves
   ''' only the header row.
   ''' </summary>
   Private Sub DisplayItems(ByVal Cat As Category, _
                            ByVal RestorePosition As Boolean)
      '------------------------------------------------------------------------
      ' PURPOSE: Display items relative to selected category
      '
      ' PARAMETERS:
      '   RestorePosition: If True, restore the last grid position
      '------------------------------------------------------------------------
      Dim GDraw As New GridDraw
      Dim dtOLI As Date? = Nothing
      ' Item dates equal to this fixed value, or with no value at all, are shown as blank in the
      ' grid.
      Dim dtItem As New Date(1419747264000000000)  ' System.DateTime

      Dim Index As Integer
      Dim oItem As OutlookItem
      Dim RowIndex As Integer

      Try
         ' FILL ITEMS TABLE
         If Cat IsNot Nothing Then
            ' Redraw is suspended while rows are filled and turned back on before the cursor is
            ' placed. The Catch also turns it back on, so the grid cannot stay frozen.
            GDraw.TurnOff(Me.fgItem)

            ' The grid is sized once up front. RowIndex starts one above the first data row and is
            ' incremented before each write. For example, with one fixed row and three members,
            ' Rows becomes 4 and rows 1 to 3 are filled.
            Me.fgItem.Rows = Me.fgItem.FixedRows + Cat.MemberCount(False)

            RowIndex = Me.fgItem.FixedRows - 1
            For Index = 1 To Cat.MemberCount(False)
               oItem = Cat(Index, False)
               RowIndex = RowIndex + 1
               ' The item ID goes into RowData so that FindRow, position restore and
               ' UpdateDisplayOutlookItem can find the row again.
               Me.fgItem.RowData(RowIndex) = oItem.ID
               Me.fgItem.TextMatrix(RowIndex, ItemGrid.ImageKey) = oItem.IconKey
               Me.fgItem.TextMatrix(RowIndex, ItemGrid.Subject) = oItem.Subject
               dtOLI = oItem.DateTime
               If Not dtOLI.HasValue OrElse dtOLI = dtItem Then
                  ' for messages with category but no flag is set
                  ' during testing dates are not valid
                  Me.fgItem.TextMatrix(RowIndex, ItemGrid.Lastmodify) = ""
               Else
                  Me.fgItem.TextMatrix(RowIndex, ItemGrid.Lastmodify) = CStr(dtOLI.Value)
               End If
               Me.fgItem.TextMatrix(RowIndex, ItemGrid.Categories) = oItem.CategoriesString()
               Me.fgItem.TextMatrix(RowIndex, ItemGrid.Folder) = oItem.Folder
            Next
         Else
            Me.fgItem.Rows = Me.fgItem.FixedRows
         End If

         ' Sorting happens before the position is restored, so FindRow sees the final row order.
         PrideTorFlexGrid.SortGrid(Me.fgItem, Me._SortItems)

         ' Set position
         If _Position Is Nothing Then   ' In case the selection is hidden
            RestorePosition = False
         End If

         ' If the saved item is gone, the first data row is used. With no items, RowIndex equals
         ' Rows and the check below leaves the cursor where it is.
         If Not RestorePosition Then
            RowIndex = Me.fgItem.FixedRows
         Else     ' Restore position
            RowIndex = Me.fgItem.FindRow(_Position.ItemID)
            If RowIndex = -1 Then
               RowIndex = Me.fgItem.FixedRows
            End If
         End If

         GDraw.TurnOn()
         If RowIndex < Me.fgItem.Rows Then
            Me.fgItem.Row = RowIndex
            Me.fgItem.Col = Me.fgItem.FixedCols
            If RowIndex >= Me.fgItem.FixedRows Then
               Me.fgItem.ShowCell(RowIndex, Me.fgItem.Col)
            End If
         End If

      Catch ex As Exception
         Log.WriteMsg(ex)
         GDraw.TurnOn()
         MsgBox(ex.Message, MsgBoxStyle.Information)
      End Try
   End Sub

   ''' <summary>
   ''' Refreshes only the count cell of the category's row. Row 0 (the header) and -1 (not found)
   ''' are skipped, and errors are ignored.
   ''' </summary>
   Private Sub UpdateDisplayMemberCount(ByVal oCat As Category)
      '------------------------------------------------------------------------
      ' PURPOSE: Update fgCat memberCount
      '
      ' PARAMETERS:
      '   oCat As Category
      '------------------------------------------------------------------------
      Dim Row As Integer
      Try
         Row = Me.fgCat.FindRow(oCat.Key)
         If Row > 0 Then
            Me.fgCat.TextMatrix(Row, CatGrid.Count) = CStr(oCat.MemberCount(False))
         End If
      Catch ex As Exception
      End Try
   End Sub

   ''' <summary>
   ''' Keeps fgItem consistent after one item changes. If the row is shown and the item is still a
   ''' member, only its categories text is updated. If it is shown but no longer a member, the row
   ''' is removed. If it is not shown but is a member, the whole list is rebuilt with the position
   ''' restored. Otherwise nothing happens.
   ''' </summary>
   Private Sub UpdateDisplayOutlookItem(ByVal oItem As OutlookItem)
      '------------------------------------------------------------------------
      ' PURPOSE: Update fgItem
      '          -  Check whether item is member/not member of currently
      '             selected Category -> Edit or delete item in fgItem
      '
      ' PARAMETERS:
      '   oItem As OutlookItem
      '------------------------------------------------------------------------
      Dim Member As Boolean
      Dim EntryID As String
      Dim Row As Integer
      Try
         EntryID = oItem.ID      ' Fill key
         Member = (Me.CurrentCategory(EntryID, False) IsNot Nothing) ' 5.0.5
         Row = Me.fgItem.FindRow(oItem.ID)

         If Row > 0 Then
            If Member Then
               Me.fgItem.TextMatrix(Row, ItemGrid.Categories) = oItem.CategoriesString()
            Else
               Me.fgItem.RemoveItem(Row)
            End If
         Else
            If Member Then
               DisplayItems(Me.CurrentCategory, True) 'Add
            End If
         End If

      Catch ex As Exception
      End Try
   End Sub

#End Region

#Region " Display Grid Toggles "
   ''' <summary>
   ''' _IgnoreEvent stops this handler from reacting to clicks raised while the form sets its
   ''' controls itself.
   ''' </summary>
   Private Sub DisplayFilterSettings_Click( _
      ByVal sender As Object, _
      ByVal e As System.EventArgs) Handles mnuFilter.Click, tbFilter.Click
      '------------------------------------------------------------------------
      ' PURPOSE: Toggle Display Settings on/off
      '
      ' PARAMETERS:
      '------------------------------------------------------------------------
      Try
         If _IgnoreEvent Then Exit Sub

         ' Passing the current collapsed state makes the call a toggle. The setting is then read
         ' back from the new state and saved.
         DisplayFilterControls(Me.spInner.Panel2Collapsed)

         With ThisApp.Settings
            .ViewFilter = Not Me.spInner.Panel2Collapsed
            .Write(True, False, False)
         End With
      Catch ex As Exception
         Log.WriteMsg(ex)
         MsgBox(ex.Message, MsgBoxStyle.Information)
      End Try
   End Sub
#End Region

#End Region

   Private Sub DisplayReplaceCategories()
      Try
         ' One replace form is created on first use and reused afterwards. A missing current
         ' category raises an error, which is caught and shown.
         If _fmFind Is Nothing Then _fmFind = New frmReplace
         _fmFind.Display(Me, Me.CurrentCategory.Name)
      Catch ex As Exception
         Log.WriteMsg(ex)
         MsgBox(ex.Message, MsgBoxStyle.Information)
      End Try
   End Sub


#Region " Read Items "
   ''' <summary>
   ''' Reads MAPI table with current itens of
   ''' </summary>
   ''' <remarks>The big deal is to read categories once too.
   ''' Therefore MAPI Columns are defined for outlook item and category 
   ''' subject and body of
   ''' </remarks>
   Friend Sub ReadItems()
      ' A missing edit lock is only logged here. Reading goes on either way.
      Try
         If Not Me._Categories.IsLockEdit Then Throw New ThisApp.Exceptions.CategoriesLockMissingException(Nothing)
      Catch ex As Exception
         Log.WriteMsg(ex)
      End Try
      Try
         ' 5.1.15
         Dim oSession As RDOSession = Dimdo.Session

         ' Erase old data and clear structures
         _Actions.Clear()
         ' Items, category memberships and pending actions are all cleared before reloading. The
         ' IsStart flags mark the bulk load while it runs.
         _OutlookItems.Clear()
         _OutlookItems.IsStart = True


         _Categories.RemoveAllMember()
         _Categories.IsStart = True

         ' Folders are read only when isOutlookFolderOpened is True. Otherwise the collections
         ' stay empty.
         If isOutlookFolderOpened() Then     ' 5.0.5
            ' load categories from outlook folders
            LoopFolders()        ' 5.0.5
         End If

      Finally
         ' The Finally resets the load flags and the Changed markers even if reading fails, so the
         ' load is not left recorded as a change. Exceptions still reach the caller, because there
         ' is no Catch.
         HideProgressbar()
         _OutlookItems.IsStart = False
         _OutlookItems.Changed = False
         _Categories.IsStart = False
         _Categories.Changed = False
      End Try
   End Sub


   ''' <summary>
   ''' Splits the selected folders into chunks of ChunkSize. For example, with 10 folders and size 4
   ''' the passes are 1–4 and 5–8, then the last chunk shrinks to 2 and covers 9–10, and the loop
   ''' exits when the end reaches 10.
   ''' </summary>
   Private Sub LoopFolders()
      '------------------------------------------------------------------------
      ' PURPOSE: Execute items loop into smaller parts. This avoids items to
      '          be duplicated when "special characters" are used which will
      '          be processed into a smaller part.
      '
      ' PARAMETERS:
      '------------------------------------------------------------------------
      Dim Cnt8191To As Integer
      Dim IterationSize As Integer
      Dim CountFoldersTotal As Integer
      Dim CountFoldersFrom As Integer
      Dim CountFoldersTo As Integer
      Try
         If Not Me._Categories.IsLockEdit Then Throw New ThisApp.Exceptions.CategoriesLockMissingException(Nothing)
      Catch ex As Exception
         Log.WriteMsg(ex)
      End Try

      IterationSize = ThisApp.Settings.ChunkSize
      CountFoldersTotal = Me._Folders.Count
      ' A chunk size below 1, or not more folders than one chunk holds, means a single pass over
      ' all folders.
      If CountFoldersTotal <= IterationSize OrElse IterationSize < 1 Then
         LoopFoldersEx(1, CountFoldersTotal)
      Else
         While (Cnt8191To < CountFoldersTotal)
            CountFoldersFrom = Cnt8191To + 1
            CountFoldersTo = Cnt8191To + IterationSize
            LoopFoldersEx(CountFoldersFrom, CountFoldersTo)

            Cnt8191To = CountFoldersTo
            If Cnt8191To = CountFoldersTotal Then Exit Sub
            ' The last chunk is shortened so that CountFoldersTo never goes past
            ' CountFoldersTotal.
            If CountFoldersTotal - Cnt8191To <= IterationSize Then IterationSize = CountFoldersTotal - Cnt8191To
         End While
      End If
   End Sub

   ''' <summary>
   ''' Reads each selected folder from CountFrom to CountTo using the 1-based indexes of _Folders.
   ''' Entries that are Nothing, or whose ItemsCount is zero, are skipped.
   ''' </summary>
   Private Sub LoopFoldersEx(ByVal CountFrom As Integer, ByVal CountTo As Integer)
      '------------------------------------------------------------------------
      ' PURPOSE: Loop the folders. 
      ' PARAMETERS:
      '   CountFrom As Integer, CountTo As Integer
      '------------------------------------------------------------------------
      Dim oSession As RDOSession = Dimdo.Session   ' 5.1.15
      Dim oStore As RDOStore = Nothing ' 5.1.15
      Dim oSelected As RDOFolder = Nothing
      Dim Cnt8191 As Integer
      Dim oSelection As FolderPicker.SelectionItem = Nothing

      For Cnt8191 = CountFrom To CountTo
         oSelection = Me._Folders(Cnt8191)
         If oSelection IsNot Nothing Then
            If oSelection.ItemsCount Then
               ' The folder is resolved through its store ID first and then its entry ID, both
               ' taken from the folder picker selection.
               oStore = oSession.GetStoreFromID(oSelection.StoreID)
               oSelected = oStore.GetFolderFromID(oSelection.EntryID)
               ReadItemsEx(oSelected)
            End If
         End If
      Next
   End Sub

   ''' <summary>
   ''' Reads one folder's MAPI table row by row. For each row it adds an OutlookItem and links it to
   ''' its categories, or to the default category if it has none. The progress bar advances once per
   ''' non-empty row.
   ''' </summary>
   Private Sub ReadItemsEx(ByVal rdFolder As RDOFolder)
      '------------------------------------------------------------------------
      ' PURPOSE: Read Items
      '
      ' PARAMETERS:
      '   rdFolder As RDOFolder
      '------------------------------------------------------------------------

      Dim CategoryColumnExist As Boolean
      Dim oCategory As Category
      Dim CategoryName As String = ""

      Dim Prev As Integer
      Dim index As Integer
      Dim Total As Integer
      Dim ItemData As ItemData = Nothing

      Dim FolderName As String = ""
      Dim ItemType As OlItemType
      Dim oItem As OutlookItem = Nothing

      Dim rdsession As RDOSession = Nothing      ' 5.1.15
      Dim rdItem As RDOMail = Nothing      ' 5.1.15
      oCategory = Nothing
      Dim rdTable As MAPITable = Nothing   ' 5.1.15
      Dim FolderID As String = ""

      Dim arrTable() As Object = Nothing  ' 5.1.15
      Dim arrRow() As Object = Nothing  ' 5.1.15
      Dim arrCats As Object = Nothing ' 5.1.15

      Try
         If Not Me._Categories.IsLockEdit Then Throw New ThisApp.Exceptions.CategoriesLockMissingException(Nothing)
      Catch ex As Exception
         Log.WriteMsg(ex)
      End Try
      Try
         ' 5.1.15
         rdsession = rdFolder.Session

         ' CategoryColumnExist comes back ByRef and says whether the table includes the keywords
         ' column that holds categories.
         rdTable = GetMapiTable(rdFolder, CategoryColumnExist)
         If Not rdTable Is Nothing Then
            ItemType = CType(rdFolder.DefaultItemType, OlItemType)
            FolderID = rdFolder.StoreID

            arrTable = Dimdo.GetTableRows(rdTable)
            If Not arrTable Is Nothing Then
               Total = arrTable.Length      ' Count of items for progressbar
               InitProgressBar(Total)
               For index = 0 To Total - 1
                  ' Read table row by row
                  arrRow = CType(arrTable(index), Object())

                  If Not arrRow Is Nothing Then
                     If CategoryColumnExist Then
                        ' The categories cell is used only when it holds an array. Any other value
                        ' is treated as no categories, so the item falls into the default
                        ' category.
                        If IsArray(arrRow(frmMain.TableCol.Cats)) Then
                           arrCats = arrRow(frmMain.TableCol.Cats)
                        Else
                           arrCats = Nothing
                        End If
                     End If

                     ' From the MAPI Table, read Subject, Last modify and flag status.
                     ItemData = GetItemData(arrRow, ItemType) ' 5.1.15
                     FolderName = rdFolder.Name

                     ' Entry ID, subject, message class and date come from the row through
                     ' GetItemData. The store ID and folder name come from the folder itself.
                     oItem = _OutlookItems.Add(ItemData.EntryId, FolderID, ItemData.Subject, FolderName, ItemData.MsgClass, ItemData.ItemDate)
                     ' IsStart is set while memberships are added and cleared afterwards. The
                     ' Catch clears it too, so an item is never left in load mode.
                     oItem.IsStart = True
                     If CategoryColumnExist AndAlso Not arrCats Is Nothing Then
                        For Prev = 0 To UBound(arrCats)
                           CategoryName = CStr(arrCats(Prev))
                           ' Empty category names are skipped. Names are trimmed before
                           ' _Categories.Add, which returns the category for that name.
                           If CategoryName.Length Then
                              ' 5.1.8 Do not read categories twice, check count
                              oCategory = _Categories.Add(CategoryName.Trim, False, False, "", -2, -2) ' 5.1.15 'V5.6 26.06.2023
                              oItem.CategoriesAdd(oCategory)  ' 5.1.17
                              oItem.Changed = False
                           End If
                        Next Prev
                     Else    ' No categories in the whole message store
                        oCategory = _Categories.DefaultCategory(True)
                        oCategory.MemberAdd(oItem)
                     End If
                     oItem.IsStart = False
                     Progressbar.PerformStep()
                  End If
               Next
            End If
         End If
      Catch ex As Exception
         If Not oItem Is Nothing Then oItem.IsStart = False
         ' The error is rethrown wrapped, with the original kept as the inner exception, so
         ' ReadItems' Finally still runs and the caller sees the failure.
         Throw New Exception(ex.Message, ex)
      End Try
   End Sub

   ''' <summary>
   ''' Returns a MAPI table over the folder's items with a fixed column set, or Nothing for an empty
   ''' folder. The first item is used to resolve named properties.
   ''' </summary>
   Private Function GetMapiTable(ByVal rdFolder As RDOFolder2, _
                                 ByRef CategoryColumnExist As Boolean) As MAPITable

      Dim intKeywordsProperty As Integer
      Dim intTitelColumnID As Integer
      Dim arrColumns() As Object
      Dim rdItems As RDOItems = Nothing ' 5.1.15
      Dim rdTable As MAPITable = Nothing   ' 5.1.15
      Dim rdItem As RDOMail = Nothing      ' 5.1.15
      rdItems = rdFolder.Items
      If rdItems.Count > 0 Then
         rdTable = Dimdo.CreateMapiTable(rdItems.RawTable)
         rdItem = rdItems.GetFirst
         Try
            ' If the keywords named property cannot be resolved, the error is logged and the table
            ' is built without the categories column, using a column array one slot shorter.
            intKeywordsProperty = rdItem.GetIDsFromNames( _
               "{00020329-0000-0000-C000-000000000046}", _
               "Keywords")
            intKeywordsProperty = intKeywordsProperty Or &H101F ' PT_MV_UNICODE
            CategoryColumnExist = True
            ReDim arrColumns(7)
         Catch ex As Exception
            Log.WriteMsg(ex)
            CategoryColumnExist = False
            ReDim arrColumns(6)
         End Try

         ' Get subject, if summary length is not defined take PR_SUBECT
         intTitelColumnID = rdItem.GetIDsFromNames( _
             "{00062004-0000-0000-C000-000000000046}", 32773)
         ' The resolved tag is given a Unicode string type so the column returns text. For
         ' contacts and distribution lists it replaces PR_SUBJECT as the title column.
         intTitelColumnID = intTitelColumnID Or &H1F ' PT_UNICODE

         arrColumns(frmMain.TableCol.EntryID) = MAPITags.PR_ENTRYID
         arrColumns(frmMain.TableCol.EntryIDLong) = MAPITags.PR_LONGTERM_ENTRYID_FROM_TABLE
         Select Case rdFolder.DefaultItemType      ' 2 = contacts, 7 = distribution lists
            Case OlItemType.olContactItem, OlItemType.olDistributionListItem
               arrColumns(frmMain.TableCol.Subject) = intTitelColumnID
            Case Else
               arrColumns(frmMain.TableCol.Subject) = MAPITags.PR_SUBJECT
         End Select


         arrColumns(frmMain.TableCol.Lastmodify) = MAPITags.PR_FtCn
         arrColumns(frmMain.TableCol.MsgClass) = MAPITags.PR_MESSAGE_CLASS
         arrColumns(frmMain.TableCol.MsgDelivery) = MAPITags.PR_MESSAGE_DELIVERY_TIME
         arrColumns(frmMain.TableCol.Creation) = MAPITags.PR_CREATION_TIME  ' V5.6
         If CategoryColumnExist Then
            arrColumns(frmMain.TableCol.Cats) = intKeywordsProperty
         End If

         ' Column positions follow TableCol, which is the same enum ReadItemsEx and GetItemData
         ' use to index each row array. The two must stay in step.
         rdTable.Columns = arrColumns
         ' The table cursor is moved to the first row before it is returned, ready for
         ' GetTableRows.
         rdTable.GoToFirst()
         Return rdTable

      Else
         Return Nothing
      End If
   End Function

#End Region

End Class

' A find-and-replace dialog over category names. A search walks the main form's category grid in
' its displayed order, keeps the matching IDs in a 1-based result list with a cursor and a per-hit
' "handled" flag, and moves the grid selection to hits as the user steps through them. Replace
' renames one hit, then advances; Replace All renames every unhandled hit and reports how many
' occurrences changed. Display must run first, because it binds the category store that every
' search and rename uses. A user close only hides the form, so the result list and combo history
' survive until the next Display.
Option Strict On
Option Explicit On

Imports CategoryManager.PrideTor

Class frmReplace
    Implements IControlResource


#Region "Fields"

    ' options
    Private _owner As IWin32Window = Nothing
    ''' <summary>
    ''' Set by the Load handler and cleared only in FormClosed; a user close never clears it,
    ''' because that close is cancelled and turned into Hide.
    ''' </summary>
    Private _isLoaded As Boolean = False
    Private _ignoreEvent As Boolean = False

    ''' <summary>
    ''' Bound by Display from the application; FindString, CurrentItem, NextItem and ReplaceName all
    ''' dereference it, so they need Display to have run first.
    ''' </summary>
    Private _Categories As Categories = Nothing
    ''' <summary>
    ''' Rebuilt by every new search from the grid rows, so it follows the grid's current sort order
    ''' rather than the store's order.
    ''' </summary>
    Private _SortedCategories As Collection = Nothing

    ''' <summary>
    ''' Hits of the last search, kept between clicks so that Find and Replace can step through them
    ''' and skip hits already replaced.
    ''' </summary>
    Private _Results As New Results
    ''' <summary>
    ''' Lower-cased text of the last search; FindString compares it with the combo text to decide
    ''' whether to search again, and Display sets it to empty to force a new search.
    ''' </summary>
    Private _Find As String = ""
    Private _Replace As String = ""

#End Region

#Region "shared Methods"


#End Region


#Region "Methods"

    ''' <summary>
    ''' One entry per category, holding its ID and, for the grid snapshot only, its name.
    ''' </summary>
    Private Class ResultItem
        ' ----------------------------------------------------------------------

        Friend ID As String
        ''' <summary>
        ''' True once ReplaceName has processed this hit; the non-endless walks in CurrentItem and
        ''' NextItem treat such a hit as no result.
        ''' </summary>
        Friend Status As Boolean
        Friend Name As String

        Friend Sub New(ByVal sID As String, Optional ByVal bStatus As Boolean = False, Optional ByVal sName As String = "")
            Try
                ID = sID
                Status = bStatus
                Name = sName
            Catch ex As Exception
                Log.WriteMsg(ex)
            End Try
        End Sub

    End Class

    ''' <summary>
    ''' Wraps a VB Collection, so indexes run from 1 to Count.
    ''' </summary>
    Private Class Results
        Private _List As New Collection
        ''' <summary>
        ''' 1-based cursor into the list; 0 means no current hit, which makes CurrentItem return
        ''' Nothing and the next NextItem start at 1.
        ''' </summary>
        Friend Position As Integer = 0
        ' ----------------------------------------------------------------------

        Friend Sub Append(ByVal child As ResultItem)
            _List.Add(child)
        End Sub

        ''' <summary>
        ''' Resetting Position as well keeps the cursor from pointing past an emptied list.
        ''' </summary>
        Friend Sub Clear()
            If _List.Count > 0 Then _List.Clear()
            Me.Position = 0
        End Sub

        Friend ReadOnly Property Count() As Integer
            Get
                Return _List.Count
            End Get
        End Property

        ''' <summary>
        ''' Returns Nothing for an index above Count instead of throwing.
        ''' </summary>
        Default Friend ReadOnly Property Item(ByVal index As Integer) As ResultItem
            Get
                If _List.Count >= index Then
                    Item = DirectCast(_List.Item(index), ResultItem)
                Else
                    Item = Nothing
                End If
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Stores the owner and category store, assigns the tooltip and caption IDs, seeds the find box
    ''' and shows the form modeless. If anything fails, the form is closed and the error is rethrown
    ''' wrapped, with its message kept.
    ''' </summary>
    Friend Sub Display(Optional ByVal owner As IWin32Window = Nothing, Optional ByVal Find As String = "")
        Try
            _owner = owner
            _Categories = ThisApp.Application.Categories
            ' An empty last-search text guarantees the next Find or Replace rebuilds the result
            ' list, even if the find box still holds the same text.
            _Find = ""


            ' Tt
            Me.Tag = New PrideTor.ControlsTT.ControlDescription(2000)
            Me.cmdFind.Tag = New PrideTor.ControlsTT.ControlDescription(2001)
            Me.cmdCancel.Tag = New PrideTor.ControlsTT.ControlDescription(2002)
            Me.cmdReplace.Tag = New PrideTor.ControlsTT.ControlDescription(2003)
            Me.cmdReplaceAll.Tag = New PrideTor.ControlsTT.ControlDescription(2004)
            Me.lbl.Tag = New PrideTor.ControlsTT.ControlDescription(2005)
            Me.Label1.Tag = New PrideTor.ControlsTT.ControlDescription(2006)
            ' The IDs 2000 to 2006 in the tags above are the same numbers that GetResource maps to
            ' caption text.
            ControlsTT.LabelControls(Me, New ToolTip)

            ' Fields
            If Find.Length <> 0 Then
                ' A find text passed in goes to the top of the history and becomes the selected
                ' entry.
                Me.AddValue(cboFind, Find)
            End If
            Me.cboReplace.Text = ""

            ' controls
            EnableControls()

            ' Show with an owner keeps the dialog modeless, so the main grid stays usable while
            ' hits are selected in it.
            Me.Show(owner)
            Me.cboFind.Select()
        Catch ex As Exception
            ' The form is closed before rethrowing, so a half-set-up dialog is not left open.
            Me.Close()
            Throw New Exception(ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps each text at most once in the combo's history: an existing match, found by
    ''' FindStringExact without regard to case, is removed, and the text is inserted at index 0 and
    ''' selected. Example: with items "b" and "a", adding "A" gives "A" followed by "b".
    ''' </summary>
    Private Sub AddValue(ByVal cbo As ComboBox, ByVal Text As String)
        Dim col As ComboBox.ObjectCollection = cbo.Items
        Dim index As Integer = cbo.FindStringExact(Text)

        If index > -1 Then
            col.RemoveAt(index)
        End If
        col.Insert(0, Text)
        cbo.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Moves the main grid to the row whose key is the category's key and lets the main form react
    ''' to the new row. Every error here is swallowed, so a failed selection never stops a find or
    ''' replace.
    ''' </summary>
    Private Sub SelectEntry(ByVal obj As Category)
        Dim msg As String = ""
        Dim oMain As frmMain = Nothing

        Try
            ' get the form
            msg = ""
            oMain = Nothing

            If obj IsNot Nothing Then
                msg = obj.Key
                oMain = ThisApp.Application.GetFmMain(False)

                ' FindRow returns -1 when the key is not in the grid, and in that case nothing
                ' changes.
                Dim iRow As Integer = oMain.fgCat.FindRow(msg)
                If iRow > -1 Then
                    Try
                        ' The flag is raised while the row is set and always lowered again in
                        ' Finally, even if SelectCatRow throws.
                        oMain.IgnoreChangeEvent = True
                        oMain.fgCat.Row = iRow
                        oMain.SelectCatRow(iRow)
                    Catch ex As Exception
                    Finally
                        oMain.IgnoreChangeEvent = False
                    End Try
                End If
            End If
        Catch ex As Exception
            ' do nothing
        End Try
    End Sub


    ''' <summary>
    ''' Each grid row's RowData holds a category ID. A row whose ID is not in _Categories is
    ''' skipped, so the snapshot holds ID and name pairs for known categories only, in grid order.
    ''' </summary>
    Private Sub GetSortedList()
        '---------------------------------------------------------------------------------------
        ' Purpose   : get the sorted values as they appear in list
        '             NOT the normal sequence
        '---------------------------------------------------------------------------------------
        Dim oMain As frmMain = ThisApp.Application.GetFmMain(False)
        Dim ocat As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic = oMain.fgCat
        Dim i As Integer
        Dim rsDefault As ResultItem = Nothing
        Dim oCategory As Category = Nothing
        Dim sID As String = ""

        ' init
        ' -------------------------------
        _SortedCategories = New Collection

        ' In der Tabelle einfügen
        ' ===============================
        For i = ocat.FixedRows + 1 To ocat.Rows - 1
            ' add name and id of each category sequencially
            sID = CStr(ocat.RowData(i))
            ' The Name stored here is what FindString matches, so a search sees names as they are
            ' at the moment the search runs.
            oCategory = _Categories(sID)
            If oCategory IsNot Nothing Then
                rsDefault = New ResultItem(sID, False, oCategory.Name)
                _SortedCategories.Add(rsDefault)
            End If
        Next i

    End Sub

    ''' <summary>
    ''' Searches again only when the find text differs from the last one, ignoring case. Otherwise
    ''' the old results, cursor and handled flags are kept, which is what lets repeated clicks step
    ''' onward. Errors are swallowed, and the wait cursor is always reset.
    ''' </summary>
    Private Sub FindString()
        Try
            Me.Cursor = Cursors.WaitCursor
            Dim oMain As frmMain = Nothing
            Dim oCategory As Category = Nothing
            Dim oItem As ResultItem = Nothing
            Dim rsDefault As ResultItem = Nothing
            Dim sName As String = ""
            Dim bHasSelection As Boolean

            ' Example: a last search of "abc" and a box text of "ABC" count as the same text, so
            ' nothing is searched and the cursor stays where it was.
            If _Find.ToLower <> cboFind.Text.ToLower Then
                ' something changed
                ' search again
                _Results.Clear()

                ' The snapshot is rebuilt on each new search so that categories renamed or
                ' re-sorted since the last search are seen.
                GetSortedList()
                ' activated none of the items
                oMain = ThisApp.Application.GetFmMain(False)
                ' The currently selected category decides where the cursor starts, so that the
                ' next Find moves to the hit after it.
                oCategory = oMain.CurrentCategory
                If oCategory IsNot Nothing Then
                    sName = oCategory.Name.ToLower
                End If
                _Find = cboFind.Text.ToLower

                For i As Integer = 1 To _SortedCategories.Count
                    oItem = DirectCast(_SortedCategories(i), ResultItem)
                    ' A case-insensitive substring test. Hits store only the ID and start with
                    ' Status False.
                    If oItem.Name.IndexOf(_Find, StringComparison.OrdinalIgnoreCase) > -1 Then
                        rsDefault = New ResultItem(oItem.ID)

                        _Results.Append(rsDefault)
                        ' Example: hits A, B and C in grid order, with B selected, leave Position
                        ' at 2, so the next NextItem goes to C. With no hit selected, Position
                        ' stays 0 and the walk starts at A.
                        If Not bHasSelection Then
                            If sName = oItem.Name.ToLower Then
                                bHasSelection = True
                                _Results.Position = _Results.Count
                            End If
                        End If
                    End If
                Next i
            End If
        Catch ex As Exception
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Returns the category at the cursor, or Nothing when there are no hits or the cursor is 0.
    ''' With bEndless False, a hit already handled also yields Nothing, and any lookup error is
    ''' swallowed into Nothing.
    ''' </summary>
    Private Function CurrentItem(ByVal bEndless As Boolean) As Category
        Dim obj As Category = Nothing
        Dim oItem As ResultItem = Nothing

        Try
            If _Results.Count <> 0 AndAlso _Results.Position > 0 Then
                oItem = _Results(_Results.Position)
                If Not bEndless Then
                    ' no a second time - only unhandled values
                    If Not oItem.Status Then
                        obj = _Categories.Item(oItem.ID)
                    End If
                Else
                    obj = _Categories.Item(oItem.ID)
                End If
            End If
        Catch ex As Exception
        End Try
        Return obj
    End Function

    ''' <summary>
    ''' Advances the cursor with wrap-around and returns that hit's category. Example: with Count 3,
    ''' Position 3 becomes 1, and Position 0 becomes 1.
    ''' </summary>
    Private Function NextItem(ByVal bEndless As Boolean) As Category
        Dim obj As Category = Nothing
        Dim oItem As ResultItem = Nothing

        Try
            If _Results.Count <> 0 Then
                ' new Search
                If _Results.Position < _Results.Count Then
                    _Results.Position += 1
                Else
                    _Results.Position = 1
                End If

                oItem = _Results(_Results.Position)
                If Not bEndless Then
                    ' no a second time - only unhandled values
                    If Not oItem.Status Then
                        obj = _Categories.Item(oItem.ID)
                    Else
                        ' With bEndless False, a handled hit moves the cursor back and returns
                        ' Nothing, so the caller sees the walk as finished.
                        _Results.Position -= 1
                    End If
                Else
                    obj = _Categories.Item(oItem.ID)
                End If
            End If
        Catch ex As Exception
        End Try
        Return obj
    End Function

    ''' <summary>
    ''' Renames one category and marks the hit at the cursor as handled. It returns the number of
    ''' occurrences counted when WithCount is True, and 0 otherwise.
    ''' </summary>
    Private Function ReplaceName(ByVal obj As Category, ByVal WithCount As Boolean) As Integer
        ' replace
        ' -----------------------------------------
        Dim i As Integer
        Dim newObj As Category = Nothing
        ' sText, built by Replace from the name, _Find and _Replace, becomes the new name, which
        ' is passed to RenameCategory together with the category's other settings unchanged.
        Dim sText As String = Replace(obj.Name, _Find, _Replace, True)

        ' changed value
        ' ----------------------------------------------
        If WithCount Then
            ' Each search restarts after the end of the previous hit. For the name "aaa" and
            ' the search text "aa", the count is 1.
            i = obj.Name.IndexOf(_Find, StringComparison.OrdinalIgnoreCase)

            While i > -1
                ReplaceName = ReplaceName + 1
                i = obj.Name.IndexOf(_Find, i + _Find.Length, StringComparison.OrdinalIgnoreCase)
            End While
            ' With counting on, a name that no longer contains the text is not renamed, yet its
            ' hit is still marked handled below.
            If ReplaceName <> 0 Then
                newObj = _Categories.RenameCategory(obj, sText, obj.InMasterlist, obj.IsPrivate, obj.Color)
            End If
        Else
            ' Without counting, the rename is done unconditionally, whether or not the name still
            ' contains the text.
            newObj = _Categories.RenameCategory(obj, sText, obj.InMasterlist, obj.IsPrivate, obj.Color)
        End If

        ' The flag goes to whatever hit Position points at, not to obj, so callers must keep the
        ' cursor on the item being renamed.
        _Results.Item(_Results.Position).Status = True
    End Function

#End Region

#Region "Events handled by this form"


    ''' <summary>
    ''' Hiding rather than closing keeps the results and history for the next use.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            Me.Hide()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Re-searches if the text changed, then jumps to the next hit with wrap-around, so repeated
    ''' clicks cycle through all hits, handled ones included.
    ''' </summary>
    Private Sub cmdFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFind.Click
        Try
            FindString()
            If _Results.Count <> 0 Then
                SelectEntry(NextItem(True))
            Else
                _Results.Clear()
                ' No hits at all shows resource message 4021.
                MsgBox(ThisApp.GetResource(4021), MsgBoxStyle.Information)
            End If
            Me.cboFind.SelectAll()
        Catch ex As Exception
            Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Shared by both combos, so focus always selects their whole text.
    ''' </summary>
    Private Sub cboFind_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboFind.GotFocus, cboReplace.GotFocus
        Try
            DirectCast(sender, ComboBox).SelectAll()
        Catch ex As Exception
        End Try
    End Sub
    Private Sub cboFind_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboFind.TextChanged
        Try
            EnableControls()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Shared by both combos: leaving either one records its text at the top of its history.
    ''' </summary>
    Private Sub cboFind_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cboFind.Validating, cboReplace.Validating
        Try
            AddValue(DirectCast(sender, ComboBox), DirectCast(sender, ComboBox).Text)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Each click renames the hit at the cursor if it is not yet handled, then moves to the next
    ''' unhandled hit. After a new search with no selected hit the cursor is 0, so the first click
    ''' only selects hit 1 and the second click replaces it.
    ''' </summary>
    Private Sub cmdReplace_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReplace.Click
        ' replace
        Dim bEdit As Boolean
        Dim oMain As frmMain = Nothing
        Dim oCat As Category = Nothing
        Dim bNoFind As Boolean

        Try
            ' refresh index
            oMain = ThisApp.Application.GetFmMain(False)

            ' text to replace
            FindString()

            If _Results.Count <> 0 Then
                ' The store stays locked only around the single rename; the Catch unlocks it only
                ' while bEdit is still True.
                bEdit = _Categories.LockEdit(True)

                ' flag
                oMain.NoCatSort = True

                ' first time
                _Replace = Me.cboReplace.Text
                ' The replacement text is read at each click, so it can change between single
                ' replacements.
                oCat = CurrentItem(False)

                If oCat IsNot Nothing Then
                    ReplaceName(oCat, False)
                End If

                ' unlock list
                bEdit = _Categories.UnlockEdit

                ' try it again
                oCat = NextItem(False)

                If oCat IsNot Nothing Then
                    ' activate this item
                    SelectEntry(oCat)
                Else
                    ' A next hit that is already handled ends the walk the same way as having no
                    ' hits: results are cleared and message 4021 is shown.
                    bNoFind = True
                End If
            Else
                bNoFind = True
            End If

            ' kein Eintrag mehr
            If bNoFind Then
                _Results.Clear()
                MsgBox(ThisApp.GetResource(4021), MsgBoxStyle.Information)
            End If

            ' done
        Catch ex As Exception
            Log.WriteMsg(ex)
            If bEdit Then bEdit = _Categories.UnlockEdit

            MsgBox(ex.Message, MsgBoxStyle.Information)
        Finally
            ' NoCatSort is reset in Finally on every path that got as far as fetching the main
            ' form.
            If oMain IsNot Nothing Then
                oMain.NoCatSort = False
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Renames every unhandled hit in one locked batch and reports the total number of occurrences.
    ''' Example: hits named "abab" and "xab", searched for "ab", report 3.
    ''' </summary>
    Private Sub cmdReplaceAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReplaceAll.Click
        ' replace all
        Dim oMain As frmMain = Nothing
        Dim oActions As Actions = Nothing
        Dim i As Integer
        Dim iUsePos As Integer
        Dim iCount As Integer
        Dim bEdit As Boolean
        Dim oCat As Category = Nothing
        Dim oItem As ResultItem = Nothing
        Dim bNoFind As Boolean

        Try
            ' refresh index
            oMain = ThisApp.Application.GetFmMain(False)
            oActions = ThisApp.Application.Actions

            ' text to replace
            ' look out for that the record pointer is not changed
            ' when the user is active
            FindString()
            ' The cursor is saved because the loop drives it; Finally puts it back.
            iUsePos = _Results.Position
            ' The cursor starts at 1 and moves by one on each pass, so it equals i whenever
            ' ReplaceName marks the current hit as handled.
            _Results.Position = 1

            If _Results.Count <> 0 Then
                bEdit = _Categories.LockEdit(True)

                ' flag
                oMain.NoCatSort = True
                oActions.BatchMode = True

                ' first time
                _Replace = Me.cboReplace.Text

                For i = 1 To _Results.Count
                    oItem = _Results.Item(i)
                    If Not oItem.Status Then
                        ' if not
                        oCat = _Categories.Item(oItem.ID)
                        iCount += ReplaceName(oCat, True)
                    End If
                    ' The cursor is advanced for handled hits too, so it stays in step with i.
                    _Results.Position += 1
                Next i
                oActions.BatchMode = False
                ' unlock list
                bEdit = _Categories.UnlockEdit

                _Results.Clear()
                ' Resource message 4022 gets the occurrence count as its {0} argument; the results
                ' are then cleared, so a further click starts a fresh search.
                MsgBox(String.Format(ThisApp.GetResource(4022), iCount), MsgBoxStyle.Information)
            Else
                bNoFind = True
            End If
            ' kein Eintrag mehr
            If bNoFind Then
                _Results.Clear()
                MsgBox(ThisApp.GetResource(4021), MsgBoxStyle.Information)
            End If

            ' done
        Catch ex As Exception
            Log.WriteMsg(ex)
            If bEdit Then bEdit = _Categories.UnlockEdit
            If oActions IsNot Nothing Then oActions.BatchMode = False

            MsgBox(ex.Message, MsgBoxStyle.Information)
            ' After a failure, the count of renames already done is still reported.
            If iCount <> 0 Then MsgBox(String.Format(ThisApp.GetResource(4022), iCount), MsgBoxStyle.Information)
        Finally
            ' Restoring the cursor depends on the same check as NoCatSort, so it is skipped when
            ' the main form could not be obtained.
            If oMain IsNot Nothing Then
                oMain.NoCatSort = False
                ' restore 
                _Results.Position = iUsePos
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Lets callers tell whether the form is loaded; it stays True while the form is only hidden.
    ''' </summary>
    Friend ReadOnly Property IsLoaded() As Boolean
        Get
            Return _isLoaded
        End Get
    End Property

    ''' <summary>
    ''' All three action buttons depend only on whether the find box has text, so an empty search
    ''' can never start.
    ''' </summary>
    Private Sub EnableControls(Optional ByVal disableAll As Boolean = False)
        ' ----------------------------------------------------------------------
        ' enable and disable controls according to current settings
        ' ----------------------------------------------------------------------
        Try
            Dim b As Boolean = (cboFind.Text.Length > 0)

            cmdFind.Enabled = b
            cmdReplace.Enabled = b
            cmdReplaceAll.Enabled = b
        Catch
            ' error occurs when function is called before form is loaded
            ' -> igonore
        End Try
    End Sub


    ''' <summary>
    ''' Reached only for closes that the FormClosing handler does not cancel.
    ''' </summary>
    Private Sub Dialog_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' ----------------------------------------------------------------------
        ' the form is unloaded when it is closed
        ' ----------------------------------------------------------------------
        _isLoaded = False
    End Sub

    ''' <summary>
    ''' Turns a user close into Hide, so the same instance and its state can be shown again; closes
    ''' for any other reason go ahead.
    ''' </summary>
    Private Sub frmReplace_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' ----------------------------------------------------------------------
        ' the form is only hidden when the user closes it
        ' ----------------------------------------------------------------------
        Try
            If e.CloseReason = CloseReason.UserClosing Then
                e.Cancel = True
                Me.Hide()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Paired with FormClosed to track whether the form is currently loaded.
    ''' </summary>
    Private Sub Dialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        _isLoaded = True
    End Sub

#End Region

#Region "Functions"


    Public ReadOnly Property Formular() As System.Windows.Forms.Form Implements PrideTor.IControlResource.Formular
        Get
            ' ----------------------------------------------------------------------
            ' returns the form itself
            ' ----------------------------------------------------------------------
            Formular = Me
        End Get
    End Property

    ''' <summary>
    ''' Maps a control's tag to caption text. The language offset is added first, so a tag maps to
    ''' the German text at offset 0 and to the English text at offset 10000. Example: tag 2003 with
    ''' offset 10000 gives 12003, "&amp;Replace". A tag of 0, or a total not listed, yields an empty
    ''' string.
    ''' </summary>
    Public Function GetResource(ByVal Tag As Integer) As String Implements PrideTor.IControlResource.GetResource
        Dim iTag As Integer = 0
        Dim sText As String = ""

        If Tag <> 0 Then
            iTag = Tag + PrideTor.Language.Offset

            Select Case iTag
                Case 2000
                    sText = " Suchen und Ersetzen"
                Case 2001
                    sText = "&Weitersuchen"
                Case 2002
                    sText = "Abbrechen"
                Case 2003
                    sText = "E&rsetzen"
                Case 2004
                    sText = "&Alle ersetzen"
                Case 2005
                    sText = "&Suchen nach:"
                Case 2006
                    sText = "&Ersetzen durch:"

                Case 12000
                    sText = " Find and replace"
                Case 12001
                    sText = "&Find more"
                Case 12002
                    sText = "Cancel"
                Case 12003
                    sText = "&Replace"
                Case 12004
                    sText = "Replace &all"
                Case 12005
                    sText = "&Search:"
                Case 12006
                    sText = "Replace &by:"

            End Select
        End If
        GetResource = sText
    End Function

#End Region
End Class

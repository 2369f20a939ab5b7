' Part of QCCtrl that writes category edits to the selected mail items, sets which toolbar buttons
' and controls are enabled, and supplies the control's German and English texts. Save runs inside
' Try/Finally, keeping the selection's change set in _New and _IgnoreUpdate set to True while it
' loops. For each item it either clears the categories or lets AppendCats merge the changes into
' what the item already holds. EnableControls works from license, filter, selection and group
' state. GetResource maps a tag plus the language offset to a fixed string.
Imports System.Resources
Imports C1.Win.C1FlexGrid

Partial Public Class QCCtrl
    Inherits System.Windows.Forms.UserControl
    Implements PrideTor.IControlResource

#Region " Enumerationen "

#End Region

#Region " Steuerelemente "
#End Region

#Region " Interne Variablen "
#End Region

#Region " Interner Klassen "
    Partial Private Class DataWriter
        ''' <summary>
        ''' Change set passed to Save, holding GridItem entries that carry a Name and a State; it
        ''' exists only while Save runs and is set back to Nothing in its Finally block.
        ''' </summary>
        Private _New As Collection = Nothing
        ''' <summary>
        ''' Per-item set of category names keyed by name. AppendCats rebuilds it for each item, and
        ''' Save's Finally clears it.
        ''' </summary>
        Private _Existing As Collection = Nothing
        ''' <summary>
        ''' True only from the start of Save until its Finally block, including while an exception
        ''' is unwinding.
        ''' </summary>
        Private _IgnoreUpdate As Boolean = False

        ''' <summary>
        ''' Read-only view of whether a Save is currently in progress.
        ''' </summary>
        Friend ReadOnly Property IgnoreUpdate() As Boolean
            Get
                Return _IgnoreUpdate
            End Get
        End Property

        ''' <summary>
        ''' SelectedItems is a 1-based Collection of late-bound items that expose Categories,
        ''' EntryID and Save(). IsInspector decides whether items whose EntryID is empty are still
        ''' saved.
        ''' </summary>
        Friend Sub Save(ByVal colCats As Collection, ByVal SelectedItems As Collection, ByVal IsInspector As Boolean)
            Dim MailItem As Object = Nothing

            Try
                _New = colCats
                _IgnoreUpdate = True

                Dim intIndex As Integer

                Select Case True
                    ' True when colCats is Nothing or has Count 0, because True <> (Count <> 0)
                    ' reduces to Count = 0. A missing or empty change set therefore wipes all
                    ' categories from every selected item rather than leaving them untouched.
                    Case (colCats Is Nothing OrElse True <> (colCats.Count <> 0))
                        For intIndex = 1 To SelectedItems.Count
                            MailItem = SelectedItems.Item(intIndex)
                            MailItem.Categories = ""

                            If IsInspector = False Then
                                SetSubjectForImap(MailItem)
                                MailItem.Save()
                            Else
                                ' In inspector mode an item with an empty EntryID has not been
                                ' stored yet. Its Categories are cleared in memory but it is not
                                ' saved here.
                                If MailItem.EntryID.length > 0 Then
                                    SetSubjectForImap(MailItem)
                                    MailItem.Save()
                                End If
                            End If
                        Next
                    ' A non-empty change set is merged item by item, so each item keeps its own
                    ' categories apart from the Added and Removed entries.
                    Case Else
                        For intIndex = 1 To SelectedItems.Count
                            MailItem = SelectedItems.Item(intIndex)
                            Me.AppendCats(MailItem, IsInspector)
                        Next
                End Select

            Finally
                ' Runs even when an item's save throws, so IgnoreUpdate never stays True and no
                ' stale collections carry over into the next Save.
                _New = Nothing
                _Existing = Nothing
                _IgnoreUpdate = False
            End Try
        End Sub

        ''' <summary>
        ''' Needs _New to be set, so it is called only from Save. For an item holding "A; B" and a
        ''' change set with C Added and A Removed, _Existing goes A,B → A,B,C → B,C, and those names
        ''' are written back. Entries in any other state are ignored.
        ''' </summary>
        Private Sub AppendCats(ByVal obj As Object, ByVal IsInspector As Boolean)
            Dim items() As String
            Dim Item As QCCtrl.GridItem = Nothing
            Dim i As Integer
            Dim strName As String = ""
            Dim strCaptions As String = ""
            Dim Temp As String = ""

            _Existing = New Collection

            Temp = CStr(obj.Categories)
            If Temp.Length > 0 Then
                ' Commas are treated like semicolons before splitting. Names are trimmed and empty
                ' pieces and repeats skipped, so "A, B;;C, a" yields A, B and C.
                Temp = CStr(obj.Categories).Replace(",", ";")
                ' Split on an empty string would still return one empty piece, but the Length
                ' check above skips the loop entirely.
                items = Split(Temp, ";")
                For i = 0 To UBound(items)
                    strName = items(i).Trim
                    ' Only the first spelling of a repeated name is kept, since later repeats
                    ' match its key.
                    If strName.Length > 0 AndAlso _Existing.Contains(strName) = False Then
                        Item = New QCCtrl.GridItem
                        Item.Name = strName
                        _Existing.Add(Item, strName)
                    End If
                Next
            End If

            ' Added names go to the end of the collection, so the item's own order is kept and new
            ' names follow in change-set order. Names already present are not added twice, and
            ' removing a name the item lacks does nothing.
            For i = 1 To _New.Count
                Item = _New.Item(i)
                Select Case Item.State
                    Case ItemState.Added
                        If _Existing.Contains(Item.Name) = False Then
                            _Existing.Add(Item, Item.Name)
                        End If
                    Case ItemState.Removed
                        If _Existing.Contains(Item.Name) = True Then
                            _Existing.Remove(Item.Name)
                        End If
                End Select
            Next


            ' Names are joined in the collection's order. Categories is then overwritten with the
            ' merged list, not appended to.
            strCaptions = NamesToString(_Existing)
            ' Both branches assign the same string. They differ only in that inspector mode saves
            ' just items that already have an EntryID.
            If IsInspector = True Then
                obj.Categories = strCaptions
                If obj.EntryID.Length > 0 Then
                    SetSubjectForImap(obj)
                    obj.Save()
                End If
            Else
                obj.Categories = strCaptions
                SetSubjectForImap(obj)
                obj.Save()
            End If
        End Sub

    End Class
#End Region

#Region " EventProzeduren "

#End Region

#Region " Eigenschaften "
    ''' <summary>
    ''' The control supplies no form for this interface member and always returns Nothing.
    ''' </summary>
    Friend ReadOnly Property Formular() As System.Windows.Forms.Form Implements PrideTor.IControlResource.Formular
        Get
            Return Nothing
        End Get
    End Property
#End Region

#Region " Interne Prozeduren "
    ''' <summary>
    ''' Does nothing until _IsInit is set. The checks run in order: license, base controls,
    ''' selection-dependent buttons, then masterlist and group buttons. Each later stage can return
    ''' early and leave the buttons after it in their previous state.
    ''' </summary>
    Private Sub EnableControls()
        If Not _IsInit Then Return

        Dim grp As CategoryGroup = Nothing
        Dim Item As Object = Nothing
        Dim blnIsUnknown As Boolean = IsUnkownCategorySelected()

        ' A license value of zero or below disables every interactive control and shows message 2
        ' in the grid in place of the list.
        If _LicenseInfo <= 0 Then
            Me.fg.Enabled = False
            Me.cboGroups.Enabled = False
            Me.cboSearch.Enabled = False
            Toolbar.Enabled = False
            txtFree.Enabled = False
            tdEdit.Enabled = False
            tdMasterlist.Enabled = False
            tdGroup.Enabled = False
            tdFilter.Enabled = False

            tbAssignGroup.Enabled = False
            tbDelFromItem.Enabled = False
            tbCopyCategories.Enabled = False
            tbPasteCategories.Enabled = False
            tbMasterlistAdd.Enabled = False
            tbMasterlistRemove.Enabled = False
            tbGroupAdd.Enabled = False
            tbGroupRemove.Enabled = False
            tbFilterCondition.Enabled = False
            tbFilterJoin.Enabled = False
            tbFilterApply.Enabled = False
            tbFilterReset.Enabled = False
            ShowMsgGrid(2)
            Return
        End If

        fg.Enabled = True
        ShowMsgGrid(0)
        Toolbar.Enabled = True

        tdEdit.Enabled = True
        tdMasterlist.Enabled = True
        tdGroup.Enabled = True
        ' Without an explorer (ViewFilter Nothing) there is no folder view to filter.
        tdFilter.Enabled = (ViewFilter IsNot Nothing)

        tbFilterCondition.Enabled = True
        ' Empty and NotEmpty restrictions disable the join button and every other restriction
        ' enables it. Without a ViewFilter the join button keeps whatever state it had.
        If ViewFilter IsNot Nothing Then
            Select Case ViewFilter.Restriction
                Case ViewFilter.RestrictSetting.Empty, ViewFilter.RestrictSetting.NotEmpty
                    tbFilterJoin.Enabled = False
                Case Else
                    tbFilterJoin.Enabled = True
            End Select
        End If
        tbFilterApply.Enabled = True

        cboGroups.Enabled = True
        cboSearch.Enabled = True

        ' Buttons that act on Outlook items need at least one selected item. With none, the grid
        ' text is greyed and those buttons and the free-text box are off.
        If (_SelectedItems IsNot Nothing AndAlso _SelectedItems.Count > 0) Then
            fg.ForeColor = Color.Black

            ' Assigning a group makes sense only if some category is still unchecked. Deleting
            ' needs at least one checked category.
            tbAssignGroup.Enabled = Not IsAllCategoriesChecked()
            tbDelFromItem.Enabled = IsOneCategoryChecked()
            tbCopyCategories.Enabled = True
            ' Paste depends on the shared clipboard holding at least one copied category.
            tbPasteCategories.Enabled = (QcGlobal.Clipboard.Content.Count > 0)
            txtFree.Enabled = True
        Else
            fg.ForeColor = Color.Gray

            tbAssignGroup.Enabled = False
            tbDelFromItem.Enabled = False
            tbCopyCategories.Enabled = False
            tbPasteCategories.Enabled = False
            txtFree.Enabled = False
        End If

        ' With no grid row selected the method stops here, leaving the masterlist and group
        ' buttons as they were.
        If fg.SelectedRows <= 0 Then Return
        ' Masterlist add needs an unknown category in the selection, and remove needs a known one.
        ' Both also need _CanAddToMasterlist.
        If _CanAddToMasterlist = True Then
            tbMasterlistAdd.Enabled = IsUnkownCategorySelected()
            tbMasterlistRemove.Enabled = IsOneKownCategorySelected()
        Else
            tbMasterlistAdd.Enabled = False
            tbMasterlistRemove.Enabled = False
        End If

        grp = GetGroup(cboGroups.SelectedIndex)

        ' No group, or the all-categories pseudo-group, cannot be edited, so both group buttons
        ' are disabled.
        If grp Is Nothing OrElse grp.IsAllCategories = True Then
            tbGroupAdd.Enabled = False
            tbGroupRemove.Enabled = False
            Return
        End If

        ' Rights matrix: _CanEditPublicGroups allows editing any group. Otherwise only a private
        ' group can be edited, and only with _CanAddToMasterlist. In both allowed cases each
        ' button follows the selected categories.
        If _CanEditPublicGroups = True Then
            tbGroupAdd.Enabled = IsUnkownGroupCategorySelected()
            tbGroupRemove.Enabled = IsOneGroupCategorySelected()
        Else
            If grp.IsPrivate = True Then
                If _CanAddToMasterlist = True Then
                    tbGroupAdd.Enabled = IsUnkownGroupCategorySelected()
                    tbGroupRemove.Enabled = IsOneGroupCategorySelected()
                Else
                    tbGroupAdd.Enabled = False
                    tbGroupRemove.Enabled = False
                End If
            Else
                tbGroupAdd.Enabled = False
                tbGroupRemove.Enabled = False
            End If
        End If
    End Sub
#End Region

#Region " Interface Implementations "
    ''' <summary>
    ''' A tag of 0, or any sum without a case, returns an empty string. Each English key is its
    ''' German key plus 10000, so tag 3002 gives "Gruppe zuweisen" when the offset is 0 and "Assign
    ''' group" when the offset is 10000.
    ''' </summary>
    Friend Function GetResource(ByVal Tag As Integer) As String Implements PrideTor.IControlResource.GetResource
        Dim intTag As Integer = 0
        Dim strText As String = ""

        If Tag <> 0 Then
            intTag = Tag + PrideTor.Language.Offset
            Select Case intTag
                Case 2003 : strText = "Liste durchsuchen (ESC)"
                Case 2007 : strText = "Die Liste kann nicht angezeigt werden."
                Case 2008 : strText = "Die Demo ist abgelaufen."
                Case 2116 : strText = " Freie Kategorieeingabe"
                Case 2117 : strText = "Freien Text zuweisen (geben Sie beliebige Begriffe ein und drücken Sie dann Enter)"
                Case 2118 : strText = "Untenstehende Liste filtern"
                Case 2119 : strText = "Wenn Sie Kategorien eingeben möchten, die es noch nicht in der Kategorienliste gibt, müssen Sie in den Optionen festlegen, dass private Kategorien erlaubt sind."
                Case 2120 : strText = "Kategorie"
                Case 2200 : strText = " (Nicht in der Hauptkategorieliste)"
                Case 3000 : strText = "Outlookelemente bearbeiten"
                Case 3002 : strText = "Gruppe zuweisen"
                Case 3003 : strText = "Speichert die ganze Kategoriengruppe in den ausgewählten Outlookelementen."
                Case 3004 : strText = "Kategorien entfernen"
                Case 3005 : strText = "Entfernt alle Kategorien aus den ausgewählten Outlookelementen."
                Case 3006 : strText = "Kopieren"
                Case 3007 : strText = "Kopiert alle Kategorien der ausgewählten Outlookelemente in die Zwischenablage."
                Case 3008 : strText = "Einfügen"
                Case 3009 : strText = "Speichert die kopierten Kategorien in den ausgewählten Outlookelemente."
                Case 3100 : strText = "Kategorienliste bearbeiten"
                Case 3102 : strText = "Zur Kategorienliste hinzufügen"
                Case 3103 : strText = "Fügt ausgewählte Kategorien zur Kategorienliste hinzu."
                Case 3104 : strText = "Aus Kategorienliste löschen"
                Case 3105 : strText = "Löscht ausgewählte Kategorien und Farben aus der Kategorienliste."
                Case 3200 : strText = "Kategoriengruppe bearbeiten"
                Case 3202 : strText = "Zur Gruppe hinzufügen"
                Case 3203 : strText = "Fügt ausgewählte Kategorien zur Gruppe hinzu."
                Case 3204 : strText = "Aus Gruppe löschen"
                Case 3205 : strText = "Löscht ausgewählte Kategorien aus der Gruppe."
                Case 3300 : strText = "Outlookordner filtern"
                Case 3302 : strText = "Filterbedingung festlegen"
                Case 3303 : strText = "Ist gleich"
                Case 3304 : strText = "Ist ungleich"
                Case 3305 : strText = "Enthält nicht"
                Case 3306 : strText = "Ist leer"
                Case 3307 : strText = "Ist nicht leer"
                Case 3340 : strText = "Festlegen, wie die Bedingungen für mehrere Kategorien verknüpft werden"
                Case 3341 : strText = "UND"
                Case 3342 : strText = "ODER"
                Case 3360 : strText = "Filter jetzt anwenden"
                Case 3361 : strText = "Filtert die Ansicht entsprechend der gewählten Einstellungen und Kategorien."
                Case 3362 : strText = "Filter zurücksetzen"
                Case 3363 : strText = "Löscht den Filter auf den Outlookordner."
                Case 3380 : strText = "Kategorie ist gleich "
                Case 3381 : strText = "Kategorie ist ungleich "
                Case 3382 : strText = "Kategorie enthält nicht "
                Case 3383 : strText = "Kategorie ist leer"
                Case 3384 : strText = "Kategorie ist nicht leer"
                Case 3390 : strText = " und "
                Case 3391 : strText = " oder "
                ' This confirmation text is built in two parts, with a blank line (two vbCrLf)
                ' between the statement and the question.
                Case 4000
                    strText = "Es werden alle Kategorien aus allen ausgewählten Outlookelementen gelöscht."
                    strText &= vbCrLf & vbCrLf & "Möchten Sie fortfahren?"
                Case 12003 : strText = "Search List (ESC)"
                Case 12007 : strText = "The list cannot be displayed."
                Case 12008 : strText = "The trial has expired."
                Case 12116 : strText = " Assign free keywords"
                Case 12117 : strText = "Assign free keywords (type anything, and press Enter to assign the text)"
                Case 12118 : strText = "Filter the list below"
                Case 12119 : strText = "If you want to add new categories that don´t already exist in the category list, you need to goto the options dialog and allow private categories."
                Case 12120 : strText = "Category"
                Case 12200 : strText = " (Not in Master Category List)"
                Case 13000 : strText = "Edit Outlook items"
                Case 13002 : strText = "Assign group"
                Case 13003 : strText = "Adds the entire category group to the selected items."
                Case 13004 : strText = "Remove categories"
                Case 13005 : strText = "Removes all categories from selected Outlook items."
                Case 13006 : strText = "Copy"
                Case 13007 : strText = "Copies all categories of the selected items to the clipboard."
                Case 13008 : strText = "Paste"
                Case 13009 : strText = "Adds the copied categories to all selected items."
                Case 13100 : strText = "Edit Master Category List"
                Case 13102 : strText = "Add to Category List"
                Case 13103 : strText = "Adds selected categories to the Master Category List."
                Case 13104 : strText = "Delete from Category List"
                Case 13105 : strText = "Deletes selected categories and colors from the Master Category List."
                Case 13200 : strText = "Edit category group"
                Case 13202 : strText = "Add to group"
                Case 13203 : strText = "Adds selected categories to the group."
                Case 13204 : strText = "Delete from group"
                Case 13205 : strText = "Deletes selected categories from the group."
                Case 13300 : strText = "Filter Outlook folder"
                Case 13302 : strText = "Set filter conditions"
                Case 13303 : strText = "Is equal"
                Case 13304 : strText = "Is unequal"
                Case 13305 : strText = "Doesn´t contain"
                Case 13306 : strText = "Is empty"
                Case 13307 : strText = "Isn´t empty"
                Case 13340 : strText = "How to join the conditions for multiple categories"
                Case 13341 : strText = "AND"
                Case 13342 : strText = "OR"
                Case 13360 : strText = "Apply filter now"
                Case 13361 : strText = "Filters the view according to the selected categories and settings."
                Case 13362 : strText = "Reset filter"
                Case 13363 : strText = "Resets the filter on the Outlook folder."
                Case 13380 : strText = "Category equals "
                Case 13381 : strText = "Category unequals "
                Case 13382 : strText = "Category does not contain "
                Case 13383 : strText = "Category is empty"
                Case 13384 : strText = "Category is not empty"
                Case 13390 : strText = " and "
                Case 13391 : strText = " or "
                ' English counterpart of the two-part confirmation text, joined the same way.
                Case 14000
                    strText = "This command removes all categories from all selected Outlook items."
                    strText &= vbCrLf & vbCrLf & "Do you want to continue?"
            End Select
        End If

        Return strText
    End Function
#End Region

End Class

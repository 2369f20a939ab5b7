' Prompts the user to give a category to an Outlook item that has none, from two entry points:
' explorer events (ExecuteForExplorer) and an inspector opening an item (ExecuteForInspector). The
' explorer path runs one selection behind: it checks the item that was selected at the previous
' event, found again by its stored entry and store IDs, and then in its Finally block stores the
' current selection for the next call. Per-item-type settings decide whether to prompt and in
' which mode. The dialog result either opens the item, marks it with a named property so
' Reminder-mode prompts stop, or does nothing. IgnoreFolders holds default-folder IDs captured
' once, and a timer defers opening an item when the answer came before a folder switch.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports System.Windows.Forms
Friend Class CategoryReminder

    ''' <summary>
    ''' Named property written by FlagItem and read by ItemIsFlagged. A Cancel answer sets it, and
    ''' in Reminder mode an item carrying it is not prompted again.
    ''' </summary>
    Private Const PROP_NAME = "vboNeverCategorize"

    ''' <summary>
    ''' Assigned only when an OK answer arrives with BeforeFolderSwitch set; each such answer
    ''' replaces it with a new instance whose Elapsed event opens _LastItemForDisplay.
    ''' </summary>
    Private WithEvents Timer As PrideTorTask.Timer = Nothing
    ''' <summary>
    ''' Remembers an item or folder by entry ID and store ID rather than holding the COM object, so
    ''' it can be looked up again through the session later.
    ''' </summary>
    Private Class ReminderItem

        Friend EntryID As String
        Friend StoreID As String
        Private _IsFolder As Boolean = False

        ''' <summary>
        ''' Returns Nothing when either ID is empty (or Nothing, which throws here and is caught) or
        ''' when the session lookup fails, so callers must treat Nothing as "item gone".
        ''' </summary>
        Friend Function GetMsItem() As Object
            Try
                If EntryID.Length > 0 AndAlso StoreID.Length > 0 Then
                    If _IsFolder = False Then
                        Return PrideTor.Outlook.MsSession.GetItemFromID(EntryID, StoreID)
                    Else
                        Return PrideTor.Outlook.MsSession.GetFolderFromID(EntryID, StoreID)
                    End If
                End If
            Catch ex As Exception
                'ignore
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' IsFolder chooses whether GetMsItem looks the IDs up with GetFolderFromID or with
        ''' GetItemFromID.
        ''' </summary>
        Friend Sub New(ByVal eid As String, ByVal sid As String, Optional ByVal IsFolder As Boolean = False)
            Try
                EntryID = eid
                StoreID = sid
                _IsFolder = IsFolder
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
    End Class
    ''' <summary>
    ''' Entry IDs of the session's default Deleted Items, Junk, Outbox, Conflicts, Local Failures,
    ''' Server Failures and Sync Issues folders, read once at construction. A folder that cannot be
    ''' fetched leaves its field Nothing and is then never matched.
    ''' </summary>
    Private Class IgnoreFolders
        Private _DeletedItems As ReminderItem
        Private _Junk As ReminderItem
        Private _Outbox As ReminderItem
        Private _Conflicts As ReminderItem
        Private _LocalFailures As ReminderItem
        Private _ServerFailures As ReminderItem
        Private _SyncIssues As ReminderItem

        ''' <summary>
        ''' Matches on entry ID only, as an exact case-sensitive string comparison; store IDs are
        ''' not compared.
        ''' </summary>
        Friend Function ignoreThisFolder(ByVal Folder As Outlook.Folder) As Boolean

            Dim FoldEID As String = Folder.EntryID

            If (_DeletedItems IsNot Nothing) AndAlso (FoldEID = _DeletedItems.EntryID) Then Return True
            If (_Junk IsNot Nothing) AndAlso (FoldEID = _Junk.EntryID) Then Return True

            If (_Outbox IsNot Nothing) AndAlso (FoldEID = _Outbox.EntryID) Then Return True
            If (_Conflicts IsNot Nothing) AndAlso (FoldEID = _Conflicts.EntryID) Then Return True
            If (_LocalFailures IsNot Nothing) AndAlso (FoldEID = _LocalFailures.EntryID) Then Return True
            If (_ServerFailures IsNot Nothing) AndAlso (FoldEID = _ServerFailures.EntryID) Then Return True
            If (_SyncIssues IsNot Nothing) AndAlso (FoldEID = _SyncIssues.EntryID) Then Return True
            Return False
        End Function

        ''' <summary>
        ''' Each folder is fetched in its own Try, so one missing default folder does not stop the
        ''' others from being recorded.
        ''' </summary>
        Friend Sub New()
            Dim Folder As Outlook.Folder = Nothing
            Try
                Dim ns As Outlook.NameSpace = PrideTor.Outlook.MsSession
                Try
                    Folder = ns.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderDeletedItems)
                    If Folder IsNot Nothing Then _DeletedItems = New ReminderItem(Folder.EntryID, Folder.StoreID, True)
                Catch
                End Try
                Try
                    Folder = ns.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderJunk)
                    If Folder IsNot Nothing Then _Junk = New ReminderItem(Folder.EntryID, Folder.StoreID, True)
                Catch
                End Try

                Try
                    Folder = ns.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderOutbox)
                    If Folder IsNot Nothing Then _Outbox = New ReminderItem(Folder.EntryID, Folder.StoreID, True)
                Catch
                End Try
                Try
                    Folder = ns.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderConflicts)
                    If Folder IsNot Nothing Then _Conflicts = New ReminderItem(Folder.EntryID, Folder.StoreID, True)
                Catch
                End Try

                Try
                    Folder = ns.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderLocalFailures)
                    If Folder IsNot Nothing Then _LocalFailures = New ReminderItem(Folder.EntryID, Folder.StoreID, True)
                Catch
                End Try

                Try
                    Folder = ns.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderServerFailures)
                    If Folder IsNot Nothing Then _ServerFailures = New ReminderItem(Folder.EntryID, Folder.StoreID, True)
                Catch
                End Try

                Try
                    Folder = ns.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderSyncIssues)
                    If Folder IsNot Nothing Then _SyncIssues = New ReminderItem(Folder.EntryID, Folder.StoreID, True)
                Catch
                End Try
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Built when CategoryReminder itself is constructed, so the ignored folders are those that
    ''' were default at that moment.
    ''' </summary>
    Private _IgnoreFolder As New IgnoreFolders
    Private _CurrentSelectedItem As ReminderItem = Nothing
    ''' <summary>
    ''' Together with _LastSelectedItemFolder, this holds the item selected at the previous explorer
    ''' event and its parent folder. StoreLastSelectedItem always writes or clears the pair
    ''' together.
    ''' </summary>
    Private _LastSelectedItem As ReminderItem = Nothing
    Private _LastSelectedItemFolder As ReminderItem = Nothing
    ''' <summary>
    ''' Item waiting to be opened by Timer_Elapsed; DoOpenItemAfterFolderSwitch clears it after
    ''' every attempt.
    ''' </summary>
    Private _LastItemForDisplay As Object = Nothing
    Private _DlgCaption As String = ""

    Private Sub Timer_Elapsed() Handles Timer.Elapsed
        Try
            DoOpenItemAfterFolderSwitch()
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The Finally clears the reference even if Display throws, so a later tick cannot open the
    ''' same item twice.
    ''' </summary>
    Private Sub DoOpenItemAfterFolderSwitch()

        Try
            If _LastItemForDisplay IsNot Nothing Then _LastItemForDisplay.Display()
        Finally
            _LastItemForDisplay = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Records obj for the next ExecuteForExplorer call. If obj is Nothing or its Parent cannot be
    ''' read, both fields are cleared and the next call prompts for nothing.
    ''' </summary>
    Private Sub StoreLastSelectedItem(ByVal obj As Object)
        Try
            Dim objParent As Outlook.Folder = Nothing
            Try
                If obj IsNot Nothing Then
                    objParent = obj.Parent
                End If
            Catch ex As Exception
                'ignore
            End Try
            If objParent IsNot Nothing Then
                ' The item's store ID is taken from its parent folder.
                _LastSelectedItem = New ReminderItem(obj.EntryID, objParent.StoreID)
                _LastSelectedItemFolder = New ReminderItem(objParent.EntryID, objParent.StoreID, True)
            Else
                _LastSelectedItem = Nothing
                _LastSelectedItemFolder = Nothing
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Flags tell whether the call comes before a folder switch, after a selection change, or after
    ''' an item removal. Example: the user selects A, then B; on the B event, A is checked and may
    ''' be prompted for, and B is stored.
    ''' </summary>
    Friend Sub ExecuteForExplorer(ByVal Exp As Outlook.Explorer, ByVal BeforeFolderSwitch As Boolean, ByVal SelectionChange As Boolean, ByVal ItemRemoved As Boolean)

        Dim SelectedItem As Object = Nothing
        Dim frm As frmCategoryReminder = Nothing
        Dim convclassint As Integer

        Try
            ' Any Exit Sub before SelectedItem is assigned still runs the Finally with Nothing,
            ' which clears the stored previous item.
            If UseIsAllowed() = False Then Exit Sub
            If Exp.IsPaneVisible(Outlook.OlPane.olPreview) = False Then Exit Sub

            'remember current selected item...
            Try
                Dim fold As Outlook.Folder = Exp.CurrentFolder
                If fold IsNot Nothing Then
                    Dim ols As Outlook.Items = fold.Items
                    ' An empty current folder ends the call, and the stored item is cleared by the
                    ' Finally.
                    If ols.Count = 0 Then Exit Sub
                    ' In an ignored folder SelectedItem stays Nothing, so a selection there is
                    ' never remembered and never prompted for.
                    If _IgnoreFolder.ignoreThisFolder(fold) = False Then
                        Dim sele As Outlook.Selection = Exp.Selection
                        If sele Is Nothing Then Exit Sub
                        ' Only the first item of a multiple selection is used.
                        If sele.Count <> 0 Then SelectedItem = sele(1)
                    End If
                End If
            Catch ex As Exception
            End Try


            If _LastSelectedItem IsNot Nothing Then

                ' Looked up again from its IDs; if the previous item can no longer be resolved,
                ' there is no prompt.
                Dim oSelectedItem As Object = _LastSelectedItem.GetMsItem
                If oSelectedItem Is Nothing Then Exit Sub

                Dim ACT As Settings.ForceCategory = GetAction(oSelectedItem)
                If ACT = Settings.ForceCategory.None Then Exit Sub
                ' Items that already have any category need no prompt.
                If oSelectedItem.Categories.Length > 0 Then Exit Sub
                If ItemIsOk(oSelectedItem) = False Then Exit Sub

                Dim oSelectedItemFolder As Object = _LastSelectedItemFolder.GetMsItem
                Dim isignored As Boolean
                Dim IsUnchanged As Boolean
                ' isignored comes back True for Deleted Items, Junk, or an error. IsUnchanged
                ' comes back True when the item's current parent has the same entry ID as the
                ' folder recorded with it.
                FolderIsOk(oSelectedItem, oSelectedItemFolder, isignored, IsUnchanged)


                'skip ignored folder 
                'or 
                'skip @ same folder when selection changed & not removed = false (duplicate event)
                If isignored = True OrElse (SelectionChange = True AndAlso IsUnchanged = True AndAlso ItemRemoved = True) Then
                    Exit Sub
                End If

                'skip identically selected item
                If SelectedItem IsNot Nothing AndAlso BeforeFolderSwitch = False Then

                    ' If the current selection is still the stored item, no prompt is shown; this
                    ' check is made only when the call is not before a folder switch.
                    If PrideTor.Outlook.CompareItems(SelectedItem, oSelectedItem) = True Then
                        Exit Sub
                    End If
                End If

                'skip when item is open
                If PrideTor.Outlook.ItemIsOpened(oSelectedItem) = True Then Exit Sub

                ' Reminder mode skips items already marked by a Cancel answer, and its caption
                ' falls back to the inspector caption when Subject is empty.
                If ACT = Settings.ForceCategory.Reminder Then
                    If ItemIsFlagged(oSelectedItem) Then Exit Sub
                    _DlgCaption = GetSubject(oSelectedItem)
                    ' Explorer calls pass 3000 or 3002 to Display, while ExecuteForInspector
                    ' passes 3001 or 3003 for the same two modes.
                    convclassint = 3000
                Else
                    _DlgCaption = oSelectedItem.Subject
                    convclassint = 3002
                End If
                frm = New frmCategoryReminder
                Dim Result As DialogResult = frm.Display(convclassint, _DlgCaption, oSelectedItem.Class, ACT, Nothing, Nothing)

                ' Before a folder switch the current selection is dropped, so the Finally clears
                ' the stored item instead of keeping one from the old folder.
                If BeforeFolderSwitch Then SelectedItem = Nothing

                Select Case Result
                    ' Retry leaves the item unmarked; it is prompted for again only if it is
                    ' selected and then left once more.
                    Case Windows.Forms.DialogResult.Retry

                    Case Windows.Forms.DialogResult.Cancel
                        ' Marks the item and saves it, so a Reminder-mode prompt does not repeat
                        ' for it.
                        FlagItem(oSelectedItem, True)

                    Case Windows.Forms.DialogResult.OK
                        If BeforeFolderSwitch = False Then
                            oSelectedItem.Display()
                        Else
                            ' Display is deferred to Timer_Elapsed instead of being called during
                            ' the folder switch.
                            _LastItemForDisplay = oSelectedItem
                            SelectedItem = Nothing
                            Timer = New PrideTorTask.Timer
                            Timer.Start(200, False, False)
                        End If

                End Select

            End If

            'end proc
        Finally
            StoreLastSelectedItem(SelectedItem)
            GC.Collect()
        End Try
    End Sub

    ''' <summary>
    ''' Returns False when the master list is corrupt, when the license check reports an expired or
    ''' locked demo, or when either check throws.
    ''' </summary>
    Private Function UseIsAllowed() As Boolean
        Try
            If Masterlist.IsCorrupt = True Then Return False

            If PrideTorLicense.License.IsDemoExpiredOrLocked(False, False) = True Then Return False

            Return True
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Returns False for a read-only parent folder or a read-only item, and for recurring
    ''' appointments other than the series master, such as occurrences and exceptions. Other item
    ''' types pass, and any error gives False.
    ''' </summary>
    Private Function ItemIsOk(ByVal Item As Object) As Boolean
        Try
            If Item Is Nothing Then Return False
            'return false for ...
            'appointments which are not the first item in the series

            'http://msdn.microsoft.com/en-us/library/office/ff855089(v=office.14).aspx
            Dim IF1 As Outlook.Folder = CType(Item.Parent, Outlook.Folder)
            If IF1 IsNot Nothing AndAlso PrideTor.Dimdo.FolderIsReadOnly(IF1) Then
                Return False
            End If
            If PrideTor.Dimdo.ItemIsReadOnly(Item) Then Return False
            If TypeOf Item Is Outlook.AppointmentItem Then
                Dim ai As Outlook.AppointmentItem = CType(Item, Outlook.AppointmentItem)

                Select Case ai.RecurrenceState
                    Case Outlook.OlRecurrenceState.olApptMaster, Outlook.OlRecurrenceState.olApptNotRecurring
                        Return True

                    Case Else
                        Return False

                End Select
            End If
            Return True
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Results come back through the ByRef flags, which callers pass in as False. Unlike
    ''' ignoreThisFolder, entry IDs are compared here ignoring case. An error reading the item's
    ''' parent marks the folder as ignored.
    ''' </summary>
    Private Sub FolderIsOk(ByVal Item As Object, ByVal ItemFolder As Outlook.Folder, ByRef IgnoreFolder As Boolean, ByRef FolderIsUnchanged As Boolean)

        Try
            Dim IF1 As Outlook.Folder = CType(Item.Parent, Outlook.Folder)
            If PrideTor.Outlook.FolderIsDefaultFolder(IF1, Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderDeletedItems) = True Then
                IgnoreFolder = True : Exit Sub
            End If
            If PrideTor.Outlook.FolderIsDefaultFolder(IF1, Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderJunk) = True Then
                IgnoreFolder = True : Exit Sub
            End If
            If ItemFolder IsNot Nothing Then
                If IF1.EntryID.ToLower = ItemFolder.EntryID.ToLower Then
                    FolderIsUnchanged = True
                End If
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            IgnoreFolder = True
        End Try
    End Sub

    ''' <summary>
    ''' Writes PROP_NAME through the object from CreateSafeObject, using the tag returned by
    ''' GetIDsFromNames combined with 30 by Or. ItemIsFlagged builds the same tag, so the two must
    ''' stay in step.
    ''' </summary>
    Private Sub FlagItem(ByVal Item As Object, ByVal CallSave As Boolean)

        Try
            If Item Is Nothing Then Exit Sub

            Dim sli As Object = PrideTor.Dimdo.CreateSafeObject(Item)
            Dim p As Integer = sli.GetIDsFromNames("{00020329-0000-0000-C000-000000000046}", PROP_NAME)
            p = (p Or 30)
            sli.Fields(p) = "1"

            If CallSave Then
                Item.Subject = Item.Subject
                Item.Save()
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False when Item is Nothing or when reading the property fails.
    ''' </summary>
    Private Function ItemIsFlagged(ByVal Item As Object) As Boolean

        Try
            If Item Is Nothing Then Return False
            Dim sli As Object = PrideTor.Dimdo.CreateSafeObject(Item)
            Dim p As Integer = sli.GetIDsFromNames("{00020329-0000-0000-C000-000000000046}", PROP_NAME)
            p = (p Or 30)
            Dim outL As Object = sli.Fields(p)
            Return outL = 1
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Runs the same category, ItemIsOk and Reminder-mark checks as the explorer path, with no
    ''' folder or selection tests. Cancel goes back to the caller and is True only after an OK
    ''' answer when the license check passes.
    ''' </summary>
    Friend Sub ExecuteForInspector(ByVal VbIns As PrideTorOutlook.Inspector, ByRef Cancel As Boolean)

        Dim objCurrent As Object
        Dim ACT As Settings.ForceCategory
        Dim frm As frmCategoryReminder = Nothing
        Dim NewCatEntered As Object = Nothing
        Dim convclassint As Integer
        Try

            Cancel = False
            If VbIns Is Nothing Then Exit Sub
            If UseIsAllowed() = False Then Exit Sub

            objCurrent = VbIns.MsInspector.CurrentItem
            ACT = Settings.ForceCategory.None
            NewCatEntered = Nothing

            ACT = GetAction(objCurrent)
            If ACT = Settings.ForceCategory.None Then Exit Sub
            If objCurrent.Categories.Length > 0 Then Exit Sub
            If ItemIsOk(objCurrent) = False Then Exit Sub

            If ACT = Settings.ForceCategory.Reminder Then
                If ItemIsFlagged(objCurrent) Then Exit Sub
                _DlgCaption = GetSubject(objCurrent)
                convclassint = 3001
            Else
                _DlgCaption = objCurrent.Subject
                convclassint = 3003
            End If
            frm = New frmCategoryReminder
            Dim Result As DialogResult = frm.Display(convclassint, _DlgCaption, objCurrent.Class, ACT, Nothing, Nothing)

            Select Case Result

                Case Windows.Forms.DialogResult.Retry

                Case Windows.Forms.DialogResult.Cancel
                    ' An empty EntryID means the item has never been saved, so it is marked
                    ' without calling Save.
                    If DirectCast(objCurrent.EntryID, String).Length > 0 Then
                        FlagItem(objCurrent, True)
                    Else
                        FlagItem(objCurrent, False)
                    End If

                Case Windows.Forms.DialogResult.OK
                    Dim ItemPane As Microsoft.Office.Core.CustomTaskPane = Nothing
                    Dim ThisIns As ThisApp.Inspector = VbIns.AppInspector
                    ItemPane = ThisIns.TaskPane
                    ' When the task pane is hidden, ShowData is called on QcCtrl instead of
                    ' showing the pane.
                    If ItemPane IsNot Nothing AndAlso ItemPane.Visible = False Then
                        'only show data in ticket pane
                        ThisIns.QcCtrl.ShowData(ThisIns, False, False, False, False)
                    End If
                    If PrideTorLicense.License.IsDemoExpiredOrLocked(False, False) = False Then
                        'cancel & revert back to normal inspector, to view same item - if licensed.
                        'old inspector wiring code will handle the remaining work to close this & open normal singleton inspector
                        Cancel = True
                    End If

            End Select

        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            ' Any error resets Cancel to False, so the inspector opens as usual.
            Cancel = False
        End Try

    End Sub

    ''' <summary>
    ''' Maps the item's OlObjectClass to its per-type setting; the meeting variants share one
    ''' setting, and so do the task-request variants. Unlisted classes, Nothing and errors return
    ''' None, which turns the prompt off.
    ''' </summary>
    Private Function GetAction(ByVal Item As Object) As Settings.ForceCategory

        Try
            If Item IsNot Nothing Then
                With ThisApp.Settings
                    Select Case CType(Item.Class, Outlook.OlObjectClass)
                        Case Outlook.OlObjectClass.olAppointment
                            Return .ForceCategoryForAppointmentItem
                        Case Outlook.OlObjectClass.olContact
                            Return .ForceCategoryForContactItem
                        Case Outlook.OlObjectClass.olDistributionList
                            Return .ForceCategoryForDistlistItem
                        Case Outlook.OlObjectClass.olJournal
                            Return .ForceCategoryForJournalItem
                        Case Outlook.OlObjectClass.olMail
                            Return .ForceCategoryForMailItem
                        Case Outlook.OlObjectClass.olMeetingCancellation, Outlook.OlObjectClass.olMeetingRequest, Outlook.OlObjectClass.olMeetingResponseNegative, Outlook.OlObjectClass.olMeetingResponsePositive, Outlook.OlObjectClass.olMeetingResponseTentative
                            Return .ForceCategoryForMeetingItem
                        Case Outlook.OlObjectClass.olPost
                            Return .ForceCategoryForPostItem
                        Case Outlook.OlObjectClass.olReport
                            Return .ForceCategoryForReportItem
                        Case Outlook.OlObjectClass.olSharing
                            Return .ForceCategoryForSharingItem
                        Case Outlook.OlObjectClass.olTask
                            Return .ForceCategoryForTaskItem
                        Case Outlook.OlObjectClass.olTaskRequest, Outlook.OlObjectClass.olTaskRequestAccept, Outlook.OlObjectClass.olTaskRequestDecline, Outlook.OlObjectClass.olTaskRequestUpdate
                            Return .ForceCategoryForTaskRequestItem
                    End Select
                End With
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try

        Return Settings.ForceCategory.None

    End Function

    ''' <summary>
    ''' Uses the inspector caption when Subject is empty, and returns "" for Nothing or on any
    ''' error.
    ''' </summary>
    Private Function GetSubject(ByVal obj As Object) As String

        Try
            If obj Is Nothing Then Return ""
            Dim R As String = obj.Subject
            If R.Length = 0 Then
                R = obj.GetInspector.Caption
            End If
            Return R
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            Return ""
        End Try

    End Function

    Friend Shared ignoreCatReminderFromSelectionChange As Boolean

End Class

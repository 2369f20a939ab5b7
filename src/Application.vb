' Holds the shared category state (masterlist, categories, Outlook items, private and public
' groups, private categories, action history and the sync helper) and drives it from startup to
' shutdown. InitBeforeOutlookWindows loads private categories, the masterlist and group data in a
' fixed order under edit locks. InitAfterOutlookWindows then starts auto-categorizing and sync,
' and Release tears down sync and the main window. Undo and Redo replay recorded action steps
' against the same collections, and UndoRedoRuns is raised while they do. The dialog methods pause
' sync around their forms, and a single main window is reused, with its opened folders remembered
' between openings.
Imports CategoryManager.PrideTor

Friend Class Application

#Region "Fields"


#Region "PropApp"
  ''' <summary>
  ''' Filled by ReadMasterlist through CopyFrom, so this instance stays the same object that
  ''' InitBeforeOutlookWindows later hands to the sync helper.
  ''' </summary>
  Private _Masterlist As New CategoryList
  Private _Categories As New Categories
  Private _OutlookItems As New OutlookItems
  ''' <summary>
  ''' The Boolean passed in is the only difference between this field and _PublicGroups.
  ''' </summary>
  Private _PrivateGroups As New CategoryGroups(True)
  Private _PublicGroups As New CategoryGroups(False)
  Private _PrivateCategories As New CategoriesPrivate
  Private _Actions As New Actions
  ''' <summary>
  ''' Built with this instance so the helper can reach the shared collections; the Release method
  ''' disposes it and sets it to Nothing.
  ''' </summary>
  Private WithEvents _SyncHelper As New SyncHelper(Me)
#End Region

#Region "Frm"
  Private WithEvents _fmMain As frmMain
  ''' <summary>
  ''' Saved from the main form in its FormClosing handler and passed back to Display, so a reopened
  ''' main window gets the same folders again.
  ''' </summary>
  Private _RestoreFolders As FolderPicker.Selection
#End Region

  Private _AutoCategorizer As AutoCategorizer

  ''' <summary>
  ''' True only while Undo or Redo is replaying actions, and reset in their Finally blocks even if a
  ''' step throws; exposed read-only through UndoRedoRuns.
  ''' </summary>
  Private _UndoRedoRuns As Boolean

#End Region

#Region "Masterlist"

#Region "Read"
  ''' <summary>
  ''' Rebuilds the category collection from the stored masterlist. The caller must hold the
  ''' categories edit lock, but a missing lock is only logged here and the method goes on.
  ''' </summary>
  Friend Sub ReadMasterlist(ByVal doUpdateGroups As Boolean)
    Try
      If _Categories.IsLockEdit = False Then Throw New ThisApp.Exceptions.CategoriesLockMissingException(Nothing)
    Catch ex As Exception
      Log.WriteMsg(ex)
    End Try

    Dim session As Redemption.RDOSession
    Dim oCatTemp As CategoryListItem = Nothing
    Dim oMasterlistTemp As Masterlist = Nothing

    Try
      session = PrideTor.Dimdo.Session
      oCatTemp = Nothing
      oMasterlistTemp = Nothing
      oMasterlistTemp = New Masterlist
      ' Copied into the existing list rather than replacing the reference, so holders of
      ' _Masterlist see the new contents.
      _Masterlist.CopyFrom(oMasterlistTemp.Load())

      ' Recorded actions refer to the old category objects, so the history is emptied before they
      ' are rebuilt.
      _Actions.Clear()

      _Categories.Clear()
      _Categories.IsStart = True
      ' An entry with an empty name goes in first, ahead of every masterlist category.
      _Categories.Add("", False, False, "", -2, -2)
      ' The masterlist is indexed from 1. Entries with an empty name are skipped, so they cannot
      ' clash with the entry added above.
      For index As Integer = 1 To _Masterlist.Count
        oCatTemp = _Masterlist(index)
        If oCatTemp.Name.Length > 0 Then
          _Categories.Add(oCatTemp.Name, True, oCatTemp.IsPrivate, oCatTemp.CategoryID, oCatTemp.Color, oCatTemp.ShortCut)
        End If
      Next

      If doUpdateGroups = True Then _Categories.UpdateGroups(True, False)
    Finally
      _Categories.IsStart = False
      _Categories.Changed = False
    End Try
  End Sub
#End Region

#End Region

#Region "Undo / Redo"
  ''' <summary>
  ''' Replays the next step from the action history in recorded order. An action with no Category
  ''' works on a single Outlook item's category assignment; one with a Category works on the
  ''' category collection itself.
  ''' </summary>
  Friend Sub Redo()
    Try
      If Categories.IsLockEdit = False Then Throw New ThisApp.Exceptions.CategoriesLockMissingException(Nothing)
    Catch ex As Exception
      Log.WriteMsg(ex)
    End Try
    Try
      Dim action As CategoryManager.Action
      Dim rdosToRedo As Microsoft.VisualBasic.Collection = Nothing
      Dim cat As Category = Nothing
      Dim oldCat As Category = Nothing
      Dim newCat As Category = Nothing
      Dim oli As OutlookItem = Nothing
      Dim oldValue As Object = Nothing
      Dim type As Action.ActionType
      Dim cmd As String

      rdosToRedo = _Actions.Redo
      action = Nothing
      cat = Nothing
      oldCat = Nothing
      newCat = Nothing
      oli = Nothing
      oldValue = Nothing

      If rdosToRedo IsNot Nothing Then
        ' Raised before any change so code reacting to the changes can tell a replay from a user
        ' edit.
        _UndoRedoRuns = True

        For index As Integer = 1 To rdosToRedo.Count
          action = rdosToRedo(index)
          cat = action.Category
          Select Case action.Type
            Case Action.ActionType.ADD
              If cat Is Nothing Then
                oli = _OutlookItems.Item(action.OutlookItemId)
                newCat = _Categories.Item(action.CategoryKey, True)
                oli.CategoriesAdd(newCat)

              Else
                newCat = cat.Copy
                _Categories.Append(newCat)
                _Categories.Raise_ItemAdd(newCat)
              End If
            Case Action.ActionType.EDIT
              If cat IsNot Nothing Then
                ' A rename replaces the category object, so only the other edits look up the live
                ' category by key.
                If action.EditName <> "Name" Then
                  newCat = _Categories.Item(cat.Key, True)
                End If
                Select Case action.EditName
                  Case "Name"
                    ' RenameCategory returns the renamed object. The action is pointed at it, and
                    ' the old name is stored as EditValue so the same action can be replayed in
                    ' the other direction.
                    newCat = _Categories.RenameCategory(cat, action.EditValue, cat.InMasterlist, cat.IsPrivate, cat.Color)
                    action.Category = newCat
                    action.EditValue = cat.Name
                  Case "InMasterlist"
                    oldValue = newCat.InMasterlist
                    ' The current value is swapped with the stored one, so each replay leaves the
                    ' action holding the value needed to reverse it. For example, a Color of 3 set
                    ' to 5 leaves EditValue at 3.
                    newCat.InMasterlist = action.EditValue
                    action.EditValue = oldValue
                  Case "IsPrivate"
                    oldValue = newCat.IsPrivate
                    newCat.IsPrivate = action.EditValue
                    action.EditValue = oldValue
                  Case "Color"
                    oldValue = newCat.Color
                    newCat.Color = action.EditValue
                    action.EditValue = oldValue
                End Select
              End If

            Case Action.ActionType.DELETE
              If cat Is Nothing Then
                oli = _OutlookItems.Item(action.OutlookItemId)
                oli.CategoriesRemove(action.CategoryKey)
              Else
                _Categories.Delete(cat.Key)
              End If
          End Select

        Next 'index
      End If

    Finally
      _UndoRedoRuns = False
    End Try
  End Sub


  ''' <summary>
  ''' Mirror of Redo: ADD becomes a removal, DELETE a restore, and EDIT uses the same value swap, so
  ''' an action undone here can be redone unchanged.
  ''' </summary>
  Friend Sub Undo()
    Try
      If Categories.IsLockEdit = False Then Throw New ThisApp.Exceptions.CategoriesLockMissingException(Nothing)
    Catch ex As Exception
      Log.WriteMsg(ex)
    End Try
    Try
      Dim action As CategoryManager.Action
      Dim rdosToUndo As Microsoft.VisualBasic.Collection = Nothing
      Dim cat As Category = Nothing
      Dim oldCat As Category = Nothing
      Dim newCat As Category = Nothing
      Dim oli As OutlookItem = Nothing
      Dim oldValue As Object = Nothing
      Dim type As Action.ActionType
      Dim cmd As String

      rdosToUndo = _Actions.Undo
      action = Nothing
      cat = Nothing
      oldCat = Nothing
      newCat = Nothing
      oli = Nothing
      oldValue = Nothing

      If rdosToUndo IsNot Nothing Then
        _UndoRedoRuns = True

        ' A step is undone from its last action to its first.
        For index As Integer = rdosToUndo.Count To 1 Step -1
          action = rdosToUndo(index)
          cat = action.Category
          Select Case action.Type
            Case Action.ActionType.ADD
              If cat Is Nothing Then
                oli = _OutlookItems.Item(action.OutlookItemId)
                ' Removing by key undoes the earlier assignment without needing the category
                ' object.
                oli.CategoriesRemove(action.CategoryKey)
              Else
                ' Categories returns the same collection as _Categories.
                Categories.Delete(cat.Key)
              End If
            Case Action.ActionType.EDIT
              If cat IsNot Nothing Then
                If action.EditName <> "Name" Then
                  newCat = _Categories.Item(cat.Key, True)
                End If
                Select Case action.EditName
                  Case "Name"
                    newCat = _Categories.RenameCategory(cat, action.EditValue, cat.InMasterlist, cat.IsPrivate, cat.Color)
                    action.Category = newCat
                    action.EditValue = cat.Name
                  Case "InMasterlist"
                    oldValue = newCat.InMasterlist
                    newCat.InMasterlist = action.EditValue
                    action.EditValue = oldValue
                  Case "IsPrivate"
                    oldValue = newCat.IsPrivate
                    newCat.IsPrivate = action.EditValue
                    action.EditValue = oldValue
                  Case "Color"
                    oldValue = newCat.Color
                    newCat.Color = action.EditValue
                    action.EditValue = oldValue
                End Select
              End If

            Case Action.ActionType.DELETE
              If cat Is Nothing Then
                oli = _OutlookItems.Item(action.OutlookItemId)
                newCat = _Categories.Item(action.CategoryKey, True)
                oli.CategoriesAdd(newCat)
              Else
                newCat = cat.Copy
                ' A restored copy is also reassigned to its members before it rejoins the
                ' collection and the add event is raised.
                newCat.AssignToMembers()
                _Categories.Append(newCat)
                _Categories.Raise_ItemAdd(newCat)
              End If
          End Select

        Next 'index
      End If

    Finally
      _UndoRedoRuns = False
    End Try
  End Sub
#End Region

#Region "Dialoge anzeigen"

  ''' <summary>
  ''' Shows the category groups dialog only when the license check passes. Sync is halted for the
  ''' dialog only when the feature is allowed, and the same flag decides whether it is continued in
  ''' Finally.
  ''' </summary>
  Friend Sub DisplayCategoryGroups(Optional ByVal Owner As System.Windows.Forms.Form = Nothing)
    Dim restartSync As Boolean
    Dim fmCatGroups As frmCatGroups = Nothing
    Try
      If PrideTorLicense.License.IsDemoStillExpiredOrLocked(True, False, True) = False Then
        restartSync = PrideTorLicense.License.IsFeatureAllowed(PrideTorLicense.LicenseExt.FeaturesEnum.Ent5, False)
        If restartSync = True Then SyncHelper.SyncHalt()

        fmCatGroups = New frmCatGroups
        fmCatGroups.Display(Owner, Nothing)
      End If
    Catch ex As Exception
      Log.WriteMsg(ex)
      ' The error is reported to the user and the form closed; Finally still disposes it and
      ' resumes sync.
      MsgBox(ex.Message, MsgBoxStyle.Information)
      If fmCatGroups IsNot Nothing Then
        fmCatGroups.Close()
      End If

    Finally
      If fmCatGroups IsNot Nothing Then fmCatGroups.Dispose()
      If restartSync = True Then
        SyncHelper.SyncContinue()
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Keeps at most one main window. A failed license check closes and drops it. Otherwise an
  ''' already loaded window is brought forward and restored from a minimized or maximized state, and
  ''' a new one is shown with the remembered folders.
  ''' </summary>
  Friend Sub DisplayManageCategories()
    Try
      If PrideTorLicense.License.IsDemoStillExpiredOrLocked(True, False, True) = True Then
        If _fmMain IsNot Nothing Then
          _fmMain.Close()
          _fmMain = Nothing
        End If
      Else
        If _fmMain Is Nothing Then
          _fmMain = New frmMain
        End If
        If _fmMain.IsLoaded = True Then
          _fmMain.BringToFront()
          _fmMain.WindowState = System.Windows.Forms.FormWindowState.Normal
        Else
          _fmMain.Display(_RestoreFolders)
        End If
      End If
    Catch ex As Exception
      Log.WriteMsg(ex)
      MsgBox(ex.Message, MsgBoxStyle.Information)
    End Try

  End Sub

  ''' <summary>
  ''' Does nothing when an auto-categorizer already exists. When the configured folder is not set,
  ''' the constructor without a folder is used.
  ''' </summary>
  Friend Sub AutoCategorizeTurnOn()
    If _AutoCategorizer Is Nothing Then
      Dim fInbox As Microsoft.Office.Interop.Outlook.Folder = ThisApp.Settings.AutoCatInbox2Folder
      If fInbox Is Nothing Then
        _AutoCategorizer = New AutoCategorizer()
      Else
        _AutoCategorizer = New AutoCategorizer(fInbox)
      End If
    End If
  End Sub
  ''' <summary>
  ''' Disposes the auto-categorizer and clears it, which makes IsAutoCategorizeTurnedOn False.
  ''' Errors here are ignored.
  ''' </summary>
  Friend Sub AutoCategorizeTurnOff()
    Try
      If _AutoCategorizer IsNot Nothing Then
        _AutoCategorizer.Dispose()
        _AutoCategorizer = Nothing
      End If
    Catch ex As Exception

    End Try
  End Sub

  ''' <summary>
  ''' Returns DialogResult.None when the license check fails or the dialog throws before returning.
  ''' Settings values are captured before the options dialog and compared with the re-read settings
  ''' only after OK, so the dependent updates run only for values that really changed.
  ''' </summary>
  Friend Function DisplaySettings(Optional ByVal Owner As System.Windows.Forms.Form = Nothing) As System.Windows.Forms.DialogResult
    Dim fmOption As frmOption = Nothing
    Dim s As Settings = ThisApp.Settings
    Dim oldMaxCountHitlist As Integer
    Dim oldPublicPermsission As MasterlistPermissions = Nothing
    Dim newPublicPermsission As MasterlistPermissions = Nothing
    Dim configUser As SyncConfig = s.SyncData.ServerData.ConfigUser
    ' Read from the config object captured here, before the dialog opens.
    Dim oldSyncDir As SyncWorker.SyncDirection = configUser.SyncDirection
    Dim restartSync As Boolean
    Dim result As System.Windows.Forms.DialogResult = Windows.Forms.DialogResult.None

    Try
      If PrideTorLicense.License.IsDemoStillExpiredOrLocked(True, False, True) = False Then
        restartSync = PrideTorLicense.License.IsFeatureAllowed(PrideTorLicense.LicenseExt.FeaturesEnum.Ent5, False)
        If restartSync = True Then SyncHelper.SyncHalt()

        oldPublicPermsission = New MasterlistPermissions
        ' Taken before the dialog, because frmOption writes into these same settings.
        oldMaxCountHitlist = s.MaxCountHitlist
        fmOption = New frmOption
        result = fmOption.Display(Owner)
        If result = DialogResult.OK Then
          s.Read(False)

          newPublicPermsission = New MasterlistPermissions
          If newPublicPermsission.Compare(oldPublicPermsission) = False Then
            QcGlobal.NewPermissions(newPublicPermsission)
          End If

          If oldSyncDir <> configUser.SyncDirection Then
            QcGlobal.NewSyncInfo()
          End If

          ' The hitlist is only pushed a new maximum when it shrank. For example, going from 20 to
          ' 10 triggers the update, while going from 10 to 20 does not.
          If s.MaxCountHitlist < oldMaxCountHitlist Then
            QcGlobal.SetHitlistMaxCount(s.MaxCountHitlist)
          End If

          ' The auto-categorizer is switched only when its current state differs from the setting,
          ' so the calls never repeat.
          If s.DoAutoCat = True Then
            If IsAutoCategorizeTurnedOn = False Then
              AutoCategorizeTurnOn()
            End If
          Else
            If IsAutoCategorizeTurnedOn = True Then
              AutoCategorizeTurnOff()
            End If
          End If
        End If

        If restartSync = True Then
          ' Cleared first so the Catch block cannot resume sync a second time. The form decides
          ' between a full restart and continuing the halted sync.
          restartSync = False
          If fmOption.RestartSync = True Then
            SyncHelper.SyncStart()
          Else
            SyncHelper.SyncContinue()
          End If
        End If

      End If
      Return result

    Catch ex As Exception
      Log.WriteMsg(ex)
      MsgBox(ex.Message, MsgBoxStyle.Information)
      If fmOption IsNot Nothing Then
        fmOption.Close()
      End If
      If restartSync = True Then SyncHelper.SyncContinue()
      Return result
    Finally
      If fmOption IsNot Nothing Then fmOption.Dispose()
    End Try

  End Function

  Friend Sub DisplayHelp()
    Try
      Dim docPath As String = PrideTor.Folder.GetFolderCommonAppData()
      ' The file name is appended with no separator, so the folder string must already end with
      ' one.
      docPath &= "Category-Manager Documentation (en).pdf"
      PrideTor.Process.OpenFile(docPath, ProcessWindowStyle.Normal)

    Catch ex As Exception
      Log.WriteMsg(ex)
      MsgBox(ex.Message, MsgBoxStyle.OkOnly, Nothing)
    End Try
  End Sub

  ''' <summary>
  ''' With create False this can return Nothing when no main window exists.
  ''' </summary>
  Friend Function GetFmMain(ByVal create As Boolean) As frmMain
    If create = True AndAlso _fmMain Is Nothing Then
      _fmMain = New frmMain
    End If
    Return _fmMain
  End Function

#End Region

#Region "Readonly Properties"


  Friend ReadOnly Property Masterlist() As CategoryList
    Get
      Return _Masterlist
    End Get
  End Property
  Friend ReadOnly Property Categories() As Categories
    Get
      Return _Categories
    End Get
  End Property
  Friend ReadOnly Property OutlookItems() As OutlookItems
    Get
      Return _OutlookItems
    End Get
  End Property
  Friend ReadOnly Property PrivateGroups() As CategoryGroups
    Get
      Return _PrivateGroups
    End Get
  End Property
  Friend ReadOnly Property PublicGroups() As CategoryGroups
    Get
      Return _PublicGroups
    End Get
  End Property

  Friend ReadOnly Property PrivateCategories() As CategoriesPrivate
    Get
      Return _PrivateCategories
    End Get
  End Property

  Friend ReadOnly Property Actions() As Actions
    Get
      Return _Actions
    End Get
  End Property

  Friend ReadOnly Property UndoRedoRuns() As Boolean
    Get
      Return _UndoRedoRuns
    End Get
  End Property

  Friend ReadOnly Property SyncHelper() As SyncHelper
    Get
      Return _SyncHelper
    End Get
  End Property

  Friend ReadOnly Property IsAutoCategorizeTurnedOn() As Boolean
    Get
      Return _AutoCategorizer IsNot Nothing
    End Get
  End Property

#End Region

#Region "Ereignisse"
  ''' <summary>
  ''' Dropping the reference makes the next DisplayManageCategories build a fresh form.
  ''' </summary>
  Private Sub _fmMain_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles _fmMain.FormClosed
    Try
      _fmMain = Nothing
      GC.Collect()
    Catch ex As Exception

    End Try
  End Sub

  ''' <summary>
  ''' FormClosing fires before FormClosed, so the opened folders are read while _fmMain is still
  ''' set.
  ''' </summary>
  Private Sub _fmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles _fmMain.FormClosing
    Try
      _RestoreFolders = _fmMain.OpenedFolders
    Catch ex As Exception

    End Try
  End Sub


#End Region

#Region "Allgemein"
  Friend Sub New()
    _fmMain = Nothing
    _RestoreFolders = Nothing
    _AutoCategorizer = Nothing
    _UndoRedoRuns = False
  End Sub

  ''' <summary>
  ''' The order matters: the masterlist is read before the sync helper is initialized with it, and
  ''' group data is loaded before UpdateGroups runs. Each step that changes categories is wrapped in
  ''' its own LockEdit and UnlockEdit pair.
  ''' </summary>
  Friend Sub InitBeforeOutlookWindows()
    Dim oldEditLockCategories As Boolean
    Try
      _PrivateCategories.Load()

      oldEditLockCategories = _Categories.LockEdit(True)
      ReadMasterlist(False)
      oldEditLockCategories = _Categories.UnlockEdit()

      _SyncHelper.Init(_Masterlist)

      oldEditLockCategories = _Categories.LockEdit(True)
      _SyncHelper.UpdatePrivateCategories(True, False)
      oldEditLockCategories = _Categories.UnlockEdit()

      'Lade lokale Gruppendaten
      _SyncHelper.LoadLocalCategoryGroups(_PrivateGroups)

      ' Public group data is loaded only when the feature is licensed; private groups always are.
      Dim isAllowed As Boolean = PrideTorLicense.License.IsFeatureAllowed(PrideTorLicense.LicenseExt.FeaturesEnum.Ent5, False)
      If isAllowed = True Then
        _SyncHelper.LoadLocalCategoryGroups(_PublicGroups)
      End If
      _SyncHelper.setLastGroups()

      ' Set only around this UpdateGroups call and cleared right after it, and also in the Catch
      ' block.
      _Categories.SkipRefreshAllQC = True
      oldEditLockCategories = _Categories.LockEdit(True)
      _Categories.UpdateGroups(True, False)
      oldEditLockCategories = _Categories.UnlockEdit()
      _Categories.SkipRefreshAllQC = False

      QcGlobal.Clipboard.Clear()

    Catch ex As Exception
      ' Unlocks only when the last LockEdit or UnlockEdit result held True, then rethrows with the
      ' same message and the original exception as inner exception.
      If oldEditLockCategories = True Then
        oldEditLockCategories = _Categories.UnlockEdit()
      End If
      If _Categories IsNot Nothing Then
        _Categories.SkipRefreshAllQC = False
      End If
      Throw New Exception(ex.Message, ex)
    End Try
  End Sub
  Friend Sub InitAfterOutlookWindows()
    ' Returns early when the application reports an error, so neither auto-categorizing nor sync
    ' is started.
    If ThisApp.AppError(False) = True Then Return

    Dim s As Settings = ThisApp.Settings
    If s.DoAutoCat = True Then
      AutoCategorizeTurnOn()
      _AutoCategorizer.Startup(60000)
    End If

    ' A failed backup is only logged, so sync can still start below.
    Try
      CategoryManager.Masterlist.BackupOutlookCategories()
    Catch ex As Exception
      Log.WriteMsg(ex)
    End Try

    If PrideTorLicense.License.IsFeatureAllowed(PrideTorLicense.LicenseExt.FeaturesEnum.Ent5, False) = True Then
      _SyncHelper.SyncStart()
    End If

  End Sub

  ''' <summary>
  ''' Errors while disposing sync or closing the main window are swallowed, so shutdown always
  ''' completes.
  ''' </summary>
  Friend Sub Release()
    Try
      If _SyncHelper IsNot Nothing Then
        _SyncHelper.Dispose()
        _SyncHelper = Nothing
      End If
      If _fmMain IsNot Nothing Then
        _fmMain.Close()
        _fmMain = Nothing
      End If
    Catch ex As Exception

    End Try
  End Sub
#End Region

End Class

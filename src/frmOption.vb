Imports CategoryManager.PrideTor.ControlsTT
Imports Outlook = Microsoft.Office.Interop.Outlook

''' <summary>
''' The settings dialog. The controls are filled from ThisApp.Settings; only OK writes them back
''' and saves them with Settings.Write. Application.DisplaySettings then re-reads the settings and
''' acts on what changed.
''' </summary>
Friend Class frmOption
    Implements PrideTor.IControlResource

#Region " Declarations "

    Private _owner As IWin32Window = Nothing
    Private _ignoreEvent As Boolean = False
    Private _RestartSync As Boolean = False

    Private _Settings As Settings = Nothing
    Private _ForceCombos() As ComboBox
    ''' <summary>
    ''' SkipImapSync reads True while no IMAP store is loaded, so the stored choice is replaced
    ''' only when the user changes the box.
    ''' </summary>
    Private _SkipImapSyncShown As Boolean
    ''' <summary>
    ''' Copies, so that Cancel leaves the settings' lists as they are.
    ''' </summary>
    Private _AutoCatRules As New PrideTor.DataListUnique(";")
    Private _AutoCatForUnknownAddress As New PrideTor.DataListUnique(";")
    Private _AutoCatBlacklist As New PrideTor.DataListUnique(";")
    Private _Folder1 As Outlook.Folder = Nothing
    Private _Folder2 As Outlook.Folder = Nothing
    Private _Inbox2 As Outlook.Folder = Nothing

#End Region

    ''' <summary>
    ''' Returns OK when the settings were saved.
    ''' </summary>
    Friend Function Display(Optional ByVal owner As IWin32Window = Nothing) As DialogResult
        Dim result As DialogResult = DialogResult.None

        _owner = owner
        _RestartSync = False
        _Settings = ThisApp.Settings

        ' Caption "Settings" from the menu texts; the other texts are the designer's.
        Me.Tag = New ControlDescription(2006)
        PrideTor.ControlsTT.LabelControls(Me, New ToolTip())

        _ForceCombos = New ComboBox() {cboForceMail, cboForceAppointment, cboForceMeeting, cboForceTask, cboForceTaskRequest, cboForceContact, cboForceDistlist, cboForceJournal, cboForcePost, cboForceReport, cboForceSharing}

        ShowSettings()
        EnableControls()

        result = ShowDialog(owner)

        Return result
    End Function

    ''' <summary>
    ''' True after the shared folder was switched with frmDirectory; DisplaySettings then starts the
    ''' synchronization anew instead of resuming it.
    ''' </summary>
    Friend ReadOnly Property RestartSync() As Boolean
        Get
            Return _RestartSync
        End Get
    End Property

#Region " Private Functions "

    Private Sub ShowSettings()
        Dim s As Settings = _Settings

        _ignoreEvent = True
        Try
            'General
            chkQcExplorer.Checked = s.DisplayQcOnStartupExplorer
            chkQcInspector.Checked = s.DisplayQcOnStartupInspector
            chkExplorerCommandbar.Checked = s.ShowExplorerCommandbar
            chkInspectorCommandbar.Checked = s.ShowInspectorCommandbar
            chkKeepFoldersOpen.Checked = s.KeepFoldersOpen
            _SkipImapSyncShown = s.SkipImapSync
            chkSkipImapSync.Checked = _SkipImapSyncShown
            SetValue(udMaxCountHitlist, s.MaxCountHitlist)
            SetValue(udMaxCountCategoryFilter, s.MaxCountCategoryFilter)
            txtCSVDelimiter.Text = s.CSVDelimiter
            SetValue(udChunkSize, s.ChunkSize)

            'ForceCategorization, in the order of _ForceCombos
            Dim force() As Settings.ForceCategory = {s.ForceCategoryForMailItem, s.ForceCategoryForAppointmentItem, s.ForceCategoryForMeetingItem, s.ForceCategoryForTaskItem, s.ForceCategoryForTaskRequestItem, s.ForceCategoryForContactItem, s.ForceCategoryForDistlistItem, s.ForceCategoryForJournalItem, s.ForceCategoryForPostItem, s.ForceCategoryForReportItem, s.ForceCategoryForSharingItem}
            For i As Integer = 0 To _ForceCombos.Length - 1
                ' The list holds None, Reminder and Strictly in the order of their values.
                _ForceCombos(i).SelectedIndex = CInt(force(i))
            Next

            'AutoCategory
            chkDoAutoCat.Checked = s.DoAutoCat
            chkDoNotAutoCatIf.Checked = s.DoNotAutoCatIf
            chkExecuteDisabledRules.Checked = s.ExecuteDisabledRules
            SetValue(udItemsReceivedWithin, s.AutoCatItemsReceivedWithin)
            SetValue(udDelayAutoCategorize, s.DelayAutoCategorize)
            _AutoCatRules.Data = s.AutoCatRules.Data
            _AutoCatForUnknownAddress.Data = s.AutoCatForUnknownAddress.Data
            _AutoCatBlacklist.Data = s.AutoCatBlacklist.Data
            txtUnknownAddress.Text = _AutoCatForUnknownAddress.DataTrimmed
            txtBlacklist.Text = _AutoCatBlacklist.DataTrimmed
            _Folder1 = GetFolder(1)
            _Folder2 = GetFolder(2)
            _Inbox2 = GetFolder(3)
            ShowFolders()

            'Sync
            ShowSyncFolder()
        Finally
            _ignoreEvent = False
        End Try
    End Sub

    ''' <summary>
    ''' A stored folder that cannot be opened any more shows as empty.
    ''' </summary>
    Private Function GetFolder(ByVal Index As Integer) As Outlook.Folder
        Try
            Select Case Index
                Case 1
                    Return _Settings.AutoCatFirstContactFolder
                Case 2
                    Return _Settings.AutoCatSecondContactFolder
                Case Else
                    Return _Settings.AutoCatInbox2Folder
            End Select
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            Return Nothing
        End Try
    End Function

    Private Sub ShowFolders()
        txtFolder1.Text = GetFolderPath(_Folder1)
        txtFolder2.Text = GetFolderPath(_Folder2)
        txtInbox2.Text = GetFolderPath(_Inbox2)
    End Sub

    Private Function GetFolderPath(ByVal Folder As Outlook.Folder) As String
        Try
            If Folder IsNot Nothing Then Return Folder.FolderPath
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
        Return ""
    End Function

    Private Sub ShowSyncFolder()
        Try
            Dim sync As SyncHelper.Data = _Settings.SyncData
            txtSyncRoot.Text = sync.Rootfolder
            lblSyncListName.Text = sync.ServerData.CurrentListName
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Values outside the control's range are shown at the nearest limit.
    ''' </summary>
    Private Sub SetValue(ByVal ud As NumericUpDown, ByVal Value As Integer)
        ud.Value = Math.Max(ud.Minimum, Math.Min(ud.Maximum, CDec(Value)))
    End Sub

    Private Sub EnableControls()
        Try
            chkDoNotAutoCatIf.Enabled = chkDoAutoCat.Checked
            ' ChunkSize is kept in the common settings, which the user may not be allowed to write.
            udChunkSize.Enabled = Not _Settings.CommonSettingsIsReadOnly
            ' The shared folder belongs to the synchronised lists (Ent5).
            tabSync.Enabled = PrideTorLicense.License.IsFeatureAllowed(PrideTorLicense.LicenseExt.FeaturesEnum.Ent5, False)
        Catch 'Ignore
        End Try
    End Sub

    ''' <summary>
    ''' Returns the folder picked, or Nothing when the picker was cancelled.
    ''' </summary>
    Private Function PickFolder() As Outlook.Folder
        Dim picker As New FolderPicker
        Dim sel As FolderPicker.Selection = picker.PickFolder(owner:=Me, AllowMultiSelection:=False)
        If sel IsNot Nothing AndAlso sel.Count > 0 Then
            Dim item As FolderPicker.SelectionItem = sel.Item(1)
            Return PrideTor.Outlook.GetFolderByID(item.EntryID, item.StoreID)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Checks the categories of List in the category picker and shows the result in Box.
    ''' </summary>
    Private Sub PickCategories(ByVal List As PrideTor.DataListUnique, ByVal Box As TextBox)
        Dim picker As New CategoryPicker
        If picker.PickCategories(ThisApp.Application.Masterlist, List, Me) Then
            Box.Text = List.DataTrimmed
        End If
    End Sub

    ''' <summary>
    ''' Copies the controls into the settings and saves them: user settings always, common settings
    ''' (ChunkSize) only when they may be written.
    ''' </summary>
    Private Sub SaveSettings()
        Dim s As Settings = _Settings
        Dim saveCommon As Boolean = Not s.CommonSettingsIsReadOnly

        'General
        s.DisplayQcOnStartupExplorer = chkQcExplorer.Checked
        s.DisplayQcOnStartupInspector = chkQcInspector.Checked
        s.ShowExplorerCommandbar = chkExplorerCommandbar.Checked
        s.ShowInspectorCommandbar = chkInspectorCommandbar.Checked
        s.KeepFoldersOpen = chkKeepFoldersOpen.Checked
        If chkSkipImapSync.Checked <> _SkipImapSyncShown Then
            s.SkipImapSync = chkSkipImapSync.Checked
        End If
        s.MaxCountHitlist = CInt(udMaxCountHitlist.Value)
        ' An empty delimiter is not taken; the current one stays.
        If txtCSVDelimiter.Text.Length > 0 Then
            s.CSVDelimiter = txtCSVDelimiter.Text
        End If
        If saveCommon Then
            s.ChunkSize = CInt(udChunkSize.Value)
        End If

        'ForceCategorization
        s.ForceCategoryForMailItem = CType(cboForceMail.SelectedIndex, Settings.ForceCategory)
        s.ForceCategoryForAppointmentItem = CType(cboForceAppointment.SelectedIndex, Settings.ForceCategory)
        s.ForceCategoryForMeetingItem = CType(cboForceMeeting.SelectedIndex, Settings.ForceCategory)
        s.ForceCategoryForTaskItem = CType(cboForceTask.SelectedIndex, Settings.ForceCategory)
        s.ForceCategoryForTaskRequestItem = CType(cboForceTaskRequest.SelectedIndex, Settings.ForceCategory)
        s.ForceCategoryForContactItem = CType(cboForceContact.SelectedIndex, Settings.ForceCategory)
        s.ForceCategoryForDistlistItem = CType(cboForceDistlist.SelectedIndex, Settings.ForceCategory)
        s.ForceCategoryForJournalItem = CType(cboForceJournal.SelectedIndex, Settings.ForceCategory)
        s.ForceCategoryForPostItem = CType(cboForcePost.SelectedIndex, Settings.ForceCategory)
        s.ForceCategoryForReportItem = CType(cboForceReport.SelectedIndex, Settings.ForceCategory)
        s.ForceCategoryForSharingItem = CType(cboForceSharing.SelectedIndex, Settings.ForceCategory)

        'AutoCategory. DoAutoCat comes last, because switching it off also clears DoNotAutoCatIf.
        s.DoNotAutoCatIf = chkDoNotAutoCatIf.Checked
        s.DoAutoCat = chkDoAutoCat.Checked
        s.ExecuteDisabledRules = chkExecuteDisabledRules.Checked
        s.AutoCatItemsReceivedWithin = CInt(udItemsReceivedWithin.Value)
        s.DelayAutoCategorize = CInt(udDelayAutoCategorize.Value)
        s.AutoCatRules.Data = _AutoCatRules.Data
        s.AutoCatForUnknownAddress.Data = _AutoCatForUnknownAddress.Data
        s.AutoCatBlacklist.Data = _AutoCatBlacklist.Data
        s.AutoCatFirstContactFolder = _Folder1
        s.AutoCatSecondContactFolder = _Folder2
        s.AutoCatInbox2Folder = _Inbox2

        s.Write(True, saveCommon, False)

        ' MaxCountCategoryFilter has no public setter; the settings take it only from the user ini
        ' file, which DisplaySettings reads again after OK.
        If CInt(udMaxCountCategoryFilter.Value) <> s.MaxCountCategoryFilter Then
            Dim ini As New PrideTorTask.IniFile(3, 1000, 3000)
            ini.Read(s.UserSettingsFullname)
            ini("MaxCountCategoryFilter", "[CategoryFilter]") = CStr(CInt(udMaxCountCategoryFilter.Value))
            ini.Write()
        End If
    End Sub

#End Region

#Region " EventHandler "

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            SaveSettings()
            Me.Cursor = System.Windows.Forms.Cursors.Default
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            Me.Cursor = System.Windows.Forms.Cursors.Default
            MsgBox(ex.Message, MsgBoxStyle.Information)
            ' cmdOK has DialogResult OK; None keeps the dialog open after a failed save.
            DialogResult = DialogResult.None
        End Try
    End Sub

    Private Sub chkDoAutoCat_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkDoAutoCat.CheckedChanged
        If _ignoreEvent Then Exit Sub
        EnableControls()
    End Sub

    Private Sub cmdAutoCatRules_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAutoCatRules.Click
        Try
            Using fmRules As New frmAutoCatRules
                fmRules.Display(_AutoCatRules, Me)
            End Using
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    Private Sub cmdUnknownAddress_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUnknownAddress.Click
        Try
            PickCategories(_AutoCatForUnknownAddress, txtUnknownAddress)
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    Private Sub cmdBlacklist_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBlacklist.Click
        Try
            PickCategories(_AutoCatBlacklist, txtBlacklist)
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    Private Sub cmdFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFolder1.Click, cmdFolder2.Click, cmdInbox2.Click
        Try
            Dim f As Outlook.Folder = PickFolder()
            If f Is Nothing Then Exit Sub
            If sender Is cmdFolder1 Then
                _Folder1 = f
            ElseIf sender Is cmdFolder2 Then
                _Folder2 = f
            Else
                _Inbox2 = f
            End If
            ShowFolders()
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    Private Sub cmdClearFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClearFolder1.Click, cmdClearFolder2.Click, cmdClearInbox2.Click
        If sender Is cmdClearFolder1 Then
            _Folder1 = Nothing
        ElseIf sender Is cmdClearFolder2 Then
            _Folder2 = Nothing
        Else
            _Inbox2 = Nothing
        End If
        ShowFolders()
    End Sub

    ''' <summary>
    ''' frmDirectory switches the shared folder itself when closed with OK (SyncHelper.switchDb),
    ''' so the synchronization has to start again afterwards.
    ''' </summary>
    Private Sub cmdSyncRoot_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSyncRoot.Click
        Try
            Using fmDirectory As New frmDirectory
                If fmDirectory.Display(_Settings, Me) = DialogResult.OK Then
                    _RestartSync = True
                    ShowSyncFolder()
                End If
            End Using
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

#End Region

#Region " PrideTor.IControlResource implementation "

    Public ReadOnly Property Formular() As System.Windows.Forms.Form Implements PrideTor.IControlResource.Formular
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Only the caption has a text id (the menu's "Settings"); the other controls keep their
    ''' designer texts.
    ''' </summary>
    Public Function GetResource(ByVal Tag As Integer) As String Implements PrideTor.IControlResource.GetResource
        Return ThisApp.Menu.GetResource(Tag)
    End Function

#End Region

End Class

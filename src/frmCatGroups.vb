Imports CategoryManager.PrideTor.ControlsTT

''' <summary>
''' Manages the private and public category groups: create, rename and delete groups and choose
''' their categories. Changes stay in memory until OK saves them (PrivateGroups.xml,
''' PublicGroups.xml); Cancel drops them again.
''' </summary>
Friend Class frmCatGroups
    Implements PrideTor.IControlResource
    Implements PrideTor.IFormSize

#Region " Declarations "

    Private _FrmSize As New PrideTor.FormSize(Me)
    Private _owner As IWin32Window = Nothing
    Private _ignoreEvent As Boolean = False

    Private _PrivateGroups As CategoryGroups = Nothing
    Private _PublicGroups As CategoryGroups = Nothing
    ''' <summary>
    ''' Public groups exist only with Ent5 and may be changed only when the sync direction allows
    ''' it (MasterlistPermissions.CanEditPublicGroups).
    ''' </summary>
    Private _PublicAllowed As Boolean = False
    Private _CanEditPublicGroups As Boolean = False

#End Region

    ''' <summary>
    ''' SelectedGroup, when given, is the name of the group shown first.
    ''' </summary>
    Friend Function Display(Optional ByVal owner As IWin32Window = Nothing, Optional ByVal SelectedGroup As String = Nothing) As DialogResult
        Dim result As DialogResult = DialogResult.None
        Dim app As Application = ThisApp.Application

        _owner = owner

        ' Caption "Manage Category Groups" from the menu texts; the other texts are the designer's.
        Me.Tag = New ControlDescription(2008)
        PrideTor.ControlsTT.LabelControls(Me, New ToolTip())

        _PrivateGroups = app.PrivateGroups
        _PublicGroups = app.PublicGroups
        _PublicAllowed = PrideTorLicense.License.IsFeatureAllowed(PrideTorLicense.LicenseExt.FeaturesEnum.Ent5, False)
        If _PublicAllowed Then
            _CanEditPublicGroups = New MasterlistPermissions().CanEditPublicGroups
        End If

        _ignoreEvent = True
        optPublic.Enabled = _PublicAllowed
        If _PublicAllowed AndAlso SelectedGroup IsNot Nothing AndAlso _PrivateGroups.Item(SelectedGroup) Is Nothing _
            AndAlso _PublicGroups.Item(SelectedGroup) IsNot Nothing Then
            optPublic.Checked = True
        Else
            optPrivate.Checked = True
        End If
        _ignoreEvent = False

        ShowGroups(SelectedGroup)

        result = ShowDialog(owner)

        ' OK has saved in cmdOK_Click. Anything else, including closing the window, drops the
        ' changes made in this dialog.
        If result <> DialogResult.OK Then
            CancelChanges()
        End If

        Return result
    End Function

#Region " Private Functions "

    Private ReadOnly Property CurrentGroups() As CategoryGroups
        Get
            If optPublic.Checked Then
                Return _PublicGroups
            Else
                Return _PrivateGroups
            End If
        End Get
    End Property

    Private ReadOnly Property CurrentGroup() As CategoryGroup
        Get
            If lstGroups.SelectedIndex < 0 Then Return Nothing
            Return CurrentGroups.Item(CStr(lstGroups.SelectedItem))
        End Get
    End Property

    Private ReadOnly Property CurrentIsEditable() As Boolean
        Get
            Return optPrivate.Checked OrElse _CanEditPublicGroups
        End Get
    End Property

    ''' <summary>
    ''' Lists the groups of the chosen set. The default groups (all categories, last used) are
    ''' kept up to date by the program and are not shown.
    ''' </summary>
    Private Sub ShowGroups(Optional ByVal SelectName As String = Nothing)
        Dim groups As CategoryGroups = CurrentGroups
        Dim cg As CategoryGroup

        _ignoreEvent = True
        Try
            lstGroups.BeginUpdate()
            lstGroups.Items.Clear()
            For i As Integer = 1 To groups.Count
                cg = groups.Item(i)
                If Not cg.IsDefaultGroup Then
                    lstGroups.Items.Add(cg.Name)
                End If
            Next
            lstGroups.EndUpdate()

            Dim index As Integer = -1
            If SelectName IsNot Nothing Then
                For i As Integer = 0 To lstGroups.Items.Count - 1
                    If String.Compare(CStr(lstGroups.Items(i)), SelectName, True) = 0 Then
                        index = i
                        Exit For
                    End If
                Next
            End If
            If index < 0 AndAlso lstGroups.Items.Count > 0 Then index = 0
            lstGroups.SelectedIndex = index
        Finally
            _ignoreEvent = False
        End Try

        ShowCategories()
    End Sub

    ''' <summary>
    ''' Lists the categories of the selected group. Members marked Deleted (removed in this dialog)
    ''' are left out.
    ''' </summary>
    Private Sub ShowCategories()
        Dim cg As CategoryGroup = CurrentGroup
        Dim cl As CategoryListItem

        lstCategories.BeginUpdate()
        lstCategories.Items.Clear()
        If cg IsNot Nothing Then
            For i As Integer = 1 To cg.CategoryList.Count
                cl = cg.CategoryList.Item(i)
                If cl.Status <> CategoryListItem.CategoryStatusEnum.Deleted Then
                    lstCategories.Items.Add(cl.Name)
                End If
            Next
            txtName.Text = cg.Name
        Else
            txtName.Text = ""
        End If
        lstCategories.EndUpdate()

        EnableControls()
    End Sub

    Private Sub EnableControls()
        Try
            Dim editable As Boolean = CurrentIsEditable
            Dim hasGroup As Boolean = (CurrentGroup IsNot Nothing)

            cmdNew.Enabled = editable
            cmdDelete.Enabled = editable AndAlso hasGroup
            txtName.Enabled = editable AndAlso hasGroup
            cmdRename.Enabled = editable AndAlso hasGroup AndAlso txtName.Text.Trim.Length > 0
            cmdAdd.Enabled = editable AndAlso hasGroup
            cmdRemove.Enabled = editable AndAlso hasGroup AndAlso lstCategories.SelectedIndices.Count > 0
            lblReadOnly.Visible = Not editable
        Catch 'Ignore
        End Try
    End Sub

    ''' <summary>
    ''' Creates a group. The name is trimmed; an empty name makes CategoryGroups.Add throw with
    ''' message 4801, and an existing name is refused.
    ''' </summary>
    Private Function CreateGroup(ByVal groups As CategoryGroups, ByVal Name As String) As CategoryGroup
        Name = Name.Trim
        If Name.Length > 0 AndAlso groups.Item(Name) IsNot Nothing Then
            Throw New ThisApp.Exceptions.CategoryExistsException(Name)
        End If
        Return groups.Add(Name)
    End Function

    ''' <summary>
    ''' Adds a master list category. Returns False for a private category in a public group.
    ''' </summary>
    Private Function AddToGroup(ByVal cg As CategoryGroup, ByVal Name As String) As Boolean
        Dim ml As CategoryListItem = ThisApp.Application.Masterlist.Item(Name)

        If ml Is Nothing Then Return True
        If ml.IsPrivate AndAlso Not cg.IsPrivate Then Return False
        cg.Append(ml.Copy)
        Return True
    End Function

    ''' <summary>
    ''' Saves both sets under the category lock and refreshes the task panes.
    ''' </summary>
    Private Sub SaveChanges()
        Dim cats As Categories = ThisApp.Application.Categories
        Dim lockState As Boolean
        Try
            lockState = cats.LockEdit(True)
            If CategoryGroups.SaveGroups() Then
                QcGlobal.RefreshAllQc(False, True, False, False)
            End If
        Finally
            If lockState Then
                lockState = cats.UnlockEdit()
            End If
        End Try
    End Sub

    Private Sub CancelChanges()
        CancelChanges(_PrivateGroups)
        CancelChanges(_PublicGroups)
    End Sub

    ''' <summary>
    ''' CancelUpdate drops the pending changes. It cannot bring back every group (one deleted after
    ''' its members were changed, or one whose name was used again), so the groups are then read
    ''' again from their file, which holds the state from before the dialog.
    ''' </summary>
    Private Sub CancelChanges(ByVal groups As CategoryGroups)
        Try
            If groups IsNot Nothing AndAlso groups.Changed Then
                groups.CancelUpdate(True)
                ThisApp.Application.SyncHelper.LoadLocalCategoryGroups(groups)
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub

#End Region

#Region " EventHandler "

    Private Sub optGroups_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPrivate.CheckedChanged, optPublic.CheckedChanged
        If _ignoreEvent Then Exit Sub
        Try
            If DirectCast(sender, RadioButton).Checked Then
                ShowGroups()
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub

    Private Sub lstGroups_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstGroups.SelectedIndexChanged
        If _ignoreEvent Then Exit Sub
        Try
            ShowCategories()
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub

    Private Sub lstCategories_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstCategories.SelectedIndexChanged
        EnableControls()
    End Sub

    Private Sub txtName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtName.TextChanged
        EnableControls()
    End Sub

    Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNew.Click
        Try
            ' frmCatGroup returns "" when cancelled.
            Dim fmName As New frmCatGroup
            Dim name As String = fmName.Display(Me)
            If name.Length = 0 Then Exit Sub

            Dim cg As CategoryGroup = CreateGroup(CurrentGroups, name)
            ShowGroups(cg.Name)
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    ''' <summary>
    ''' The group name is the collection key, so a rename creates the group under the new name,
    ''' moves the members and removes the old group. A rename that only changes case is ignored.
    ''' </summary>
    Private Sub cmdRename_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRename.Click
        Try
            Dim groups As CategoryGroups = CurrentGroups
            Dim oldGroup As CategoryGroup = CurrentGroup
            Dim newName As String = txtName.Text.Trim
            Dim cl As CategoryListItem

            If oldGroup Is Nothing Then Exit Sub
            If String.Compare(oldGroup.Name, newName, True) = 0 Then Exit Sub

            Dim newGroup As CategoryGroup = CreateGroup(groups, newName)
            For i As Integer = 1 To oldGroup.CategoryList.Count
                cl = oldGroup.CategoryList.Item(i)
                If cl.Status <> CategoryListItem.CategoryStatusEnum.Deleted Then
                    newGroup.Append(cl.Copy)
                End If
            Next
            groups.Remove(oldGroup.Name)
            ShowGroups(newGroup.Name)
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        Try
            Dim cg As CategoryGroup = CurrentGroup
            If cg Is Nothing Then Exit Sub
            Dim index As Integer = lstGroups.SelectedIndex
            CurrentGroups.Remove(cg.Name)
            ShowGroups()
            ' Selects the group that followed the deleted one.
            If lstGroups.Items.Count > 0 Then
                lstGroups.SelectedIndex = Math.Min(index, lstGroups.Items.Count - 1)
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the category picker with the group's members checked. Newly checked categories are
    ''' added, unchecked ones removed.
    ''' </summary>
    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        Try
            Dim cg As CategoryGroup = CurrentGroup
            If cg Is Nothing Then Exit Sub

            Dim selection As New PrideTor.DataListUnique(";")
            For i As Integer = 0 To lstCategories.Items.Count - 1
                selection.Add(CStr(lstCategories.Items(i)))
            Next

            Dim picker As New CategoryPicker
            If picker.PickCategories(ThisApp.Application.Masterlist, selection, Me) Then
                Dim privateRefused As Boolean
                For i As Integer = 0 To lstCategories.Items.Count - 1
                    If Not selection.Contains(CStr(lstCategories.Items(i))) Then
                        cg.RemoveCategory(CStr(lstCategories.Items(i)), True)
                    End If
                Next
                For i As Integer = 1 To selection.Count
                    If Not AddToGroup(cg, selection.Item(i)) Then
                        privateRefused = True
                    End If
                Next
                ShowCategories()
                If privateRefused Then
                    ' Private categories cannot be added to a public group.
                    MsgBox(ThisApp.GetResource(4017), MsgBoxStyle.Information)
                End If
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    Private Sub cmdRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemove.Click
        Try
            Dim cg As CategoryGroup = CurrentGroup
            If cg Is Nothing Then Exit Sub
            For Each name As Object In lstCategories.SelectedItems
                cg.RemoveCategory(CStr(name), True)
            Next
            ShowCategories()
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            SaveChanges()
            Me.Cursor = System.Windows.Forms.Cursors.Default
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            Me.Cursor = System.Windows.Forms.Cursors.Default
            MsgBox(ex.Message, MsgBoxStyle.Information)
            ' cmdOK has DialogResult OK; None keeps the dialog open after a failed save.
            DialogResult = DialogResult.None
        End Try
    End Sub

#End Region

#Region " PrideTor.IControlResource / IFormSize implementation "

    Public ReadOnly Property Formular() As System.Windows.Forms.Form Implements PrideTor.IControlResource.Formular, PrideTor.IFormSize.Formular
        Get
            Return Me
        End Get
    End Property

    Friend ReadOnly Property FlexGrids() As Control() Implements PrideTor.IFormSize.FlexGrids
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Only the caption has a text id (the menu's "Manage Category Groups"); the other controls
    ''' keep their designer texts.
    ''' </summary>
    Public Function GetResource(ByVal Tag As Integer) As String Implements PrideTor.IControlResource.GetResource
        Return ThisApp.Menu.GetResource(Tag)
    End Function

#End Region

End Class

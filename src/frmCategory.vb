''' <summary>
''' A modal dialog that creates new categories or edits existing ones: name, master-list membership,
''' private flag and color. Display seeds the controls from the names to edit and add, marking
''' differing values as indeterminate or mixed. It then either shows the dialog or, when called from
''' QC without AddToMasterlist, runs cmdOK_Click directly. cmdOK_Click writes through Categories
''' inside Actions batch mode and leaves the resulting names in _NewCats, which Display returns.
''' EnableControls gates the inputs by MasterlistPermissions, and the checkbox and color handlers
''' set changed flags so that a multi-category edit writes only the properties the user touched.
''' </summary>
Friend Class frmCategory
    Implements PrideTor.IControlResource

    Private _owner As System.Windows.Forms.IWin32Window = Nothing
    Private _isLoaded As Boolean = False
    ''' <summary>
    ''' True while Display sets the checkboxes, so their handlers still record the changed flags but
    ''' skip EnableControls and the OK-button update.
    ''' </summary>
    Private _ignoreEvent As Boolean = False

    Private _ColorPicker As ColorPickerDialog = Nothing
    ''' <summary>
    ''' -1 means no color is set and -2 means the edited categories have differing colors; any other
    ''' value is a color from ColorPickerDialog.
    ''' </summary>
    Private _Color As Integer
    Private _Categories As Categories = Nothing
    Private _Permissions As MasterlistPermissions = Nothing
    Private _PrivatePermission As MasterlistPermission = Nothing
    Private _PublicPermission As MasterlistPermission = Nothing
    ''' <summary>
    ''' Returned by Display. It stays empty if OK is never run or the name is blank; in edit mode it
    ''' is replaced by _EditList.
    ''' </summary>
    Private _NewCats As PrideTor.DataListUnique = Nothing
    Private _EditList As PrideTor.DataListUnique = Nothing
    Private _AddList As PrideTor.DataListUnique = Nothing
    ''' <summary>
    ''' The three changed flags tell cmdOK_Click which properties to write to the existing
    ''' categories in edit mode.
    ''' </summary>
    Private _ColorChanged As Boolean
    Private _InMasterlistChanged As Boolean
    Private _IsPrivateChanged As Boolean
    Private _IsEdit As Boolean
    Private _CalledByQc As Boolean
    ''' <summary>
    ''' When set, the name box is disabled and cmdOK_Click never renames. It is set for QC calls and
    ''' whenever more than one name is involved.
    ''' </summary>
    Private _LockNames As Boolean

    ''' <summary>
    ''' Returns _NewCats after the dialog closes. Missing EditList or AddList arguments become empty
    ''' ";"-separated lists, so the Count checks below always work. Errors are logged and shown, and
    ''' the list gathered so far is still returned.
    ''' </summary>
    Friend Function Display(ByVal CalledByQc As Boolean, ByVal Permissions As MasterlistPermissions _
        , Optional ByVal EditList As PrideTor.DataListUnique = Nothing _
        , Optional ByVal AddList As PrideTor.DataListUnique = Nothing _
        , Optional ByVal AddToMasterlist As Boolean = False _
        , Optional ByVal owner As System.Windows.Forms.IWin32Window = Nothing) As PrideTor.DataListUnique
        Dim ColorMixed As Boolean
        Dim InMasterlistMixed As Boolean
        Dim IsPrivateMixed As Boolean
        Dim SkipDialog As Boolean
        Try
            Dim App As Application = ThisApp.Application
            Dim eCat As Category = Nothing
            Dim i As Integer
            Dim SyncConfig As SyncConfig = Nothing
            Dim CatName As String = ""
            Dim result As DialogResult

            _owner = owner

            ' These ControlDescription numbers match the cases in GetResource, which turns them
            ' into captions.
            Tag = New PrideTor.ControlsTT.ControlDescription(2002)

            cmdOK.Tag = New PrideTor.ControlsTT.ControlDescription(2001)

            cmdCancel.Tag = New PrideTor.ControlsTT.ControlDescription(2000)

            lbl.Tag = New PrideTor.ControlsTT.ControlDescription(2003)

            chkMasterlist.Tag = New PrideTor.ControlsTT.ControlDescription(2004)

            chkPrivate.Tag = New PrideTor.ControlsTT.ControlDescription(2005)

            cmdColor.Tag = New PrideTor.ControlsTT.ControlDescription(2006)

            PrideTor.ControlsTT.LabelControls(Me, New System.Windows.Forms.ToolTip)


            _ColorPicker = New ColorPickerDialog

            If EditList Is Nothing Then EditList = New PrideTor.DataListUnique(";")
            If AddList Is Nothing Then AddList = New PrideTor.DataListUnique(";")

            _NewCats = New PrideTor.DataListUnique(";")

            _Categories = App.Categories
            _EditList = EditList
            _AddList = AddList
            _Permissions = Permissions
            _PrivatePermission = _Permissions.PrivateCats
            _PublicPermission = _Permissions.PublicCats
            ' Keeps the checkbox handlers from running EnableControls while the initial state is
            ' set below.
            _ignoreEvent = True
            _CalledByQc = CalledByQc
            _LockNames = CalledByQc

            ' Count is used as a Boolean, so any non-empty edit or add list puts the dialog into
            ' edit mode.
            If _EditList.Count Then
                _IsEdit = True
            End If

            If _AddList.Count Then
                _IsEdit = True
            End If

            _Color = -1

            If _IsEdit Then
                ' For a QC call without AddToMasterlist, the form is never shown. The master-list
                ' box is forced off and flagged, so cmdOK_Click clears InMasterlist on the edited
                ' categories and adds the new ones outside the master list.
                If CalledByQc AndAlso Not AddToMasterlist Then
                    SkipDialog = True
                    chkMasterlist.Checked = False
                    _InMasterlistChanged = True
                Else
                    ' The first category seeds the color and checkboxes, and each later one is
                    ' compared with it. The loop stops early once all three values are known to
                    ' differ.
                    For i = 1 To _EditList.Count
                        eCat = _Categories(_EditList.Item(i), True)

                        If i = 1 Then
                            _Color = eCat.Color
                            chkMasterlist.Checked = eCat.InMasterlist
                            chkPrivate.Checked = eCat.IsPrivate
                        Else
                            If _Color <> eCat.Color Then
                                ColorMixed = True
                            End If

                            If chkMasterlist.Checked <> eCat.InMasterlist Then
                                InMasterlistMixed = True
                            End If

                            If chkPrivate.Checked <> eCat.IsPrivate Then
                                IsPrivateMixed = True
                            End If

                            If ColorMixed AndAlso InMasterlistMixed AndAlso IsPrivateMixed Then
                                Exit For
                            End If
                        End If
                    Next

                    ' Categories in AddList will be created with defaults: no color, not in the
                    ' master list, and private unless public adds are allowed. Any edited value
                    ' that differs from these counts as mixed. Example: an edited category with
                    ' color 5 gives _Color 5, which is not -1, so ColorMixed is set.
                    If _AddList.Count > 0 AndAlso _EditList.Count > 0 Then
                        If _Color <> -1 Then
                            ColorMixed = True
                        End If

                        If chkMasterlist.Checked Then
                            InMasterlistMixed = True
                        End If

                        If _PublicPermission.AddAllowed Then
                            If chkPrivate.Checked Then
                                IsPrivateMixed = True
                            End If
                        Else
                            If chkPrivate.Checked = False Then
                                IsPrivateMixed = True
                            End If
                        End If
                    End If

                    ' With more than one name in total, the box shows "(Mixed)" and renaming is
                    ' locked. Only a single edited or added name can be changed.
                    If _EditList.Count > 1 OrElse _AddList.Count > 1 Then
                        CatName = "(Mixed)"
                        _LockNames = True
                    ElseIf _EditList.Count + _AddList.Count > 1 Then
                        CatName = "(Mixed)"
                        _LockNames = True
                    ElseIf _EditList.Count = 1 Then
                        CatName = _EditList.Item(1)
                    ElseIf _AddList.Count = 1 Then
                        CatName = _AddList.Item(1)
                    End If

                    txtNew.Text = CatName

                    If InMasterlistMixed Then
                        chkMasterlist.CheckState = CheckState.Indeterminate
                    End If

                    If IsPrivateMixed Then
                        chkPrivate.CheckState = CheckState.Indeterminate
                    End If

                    ' -2 flags mixed colors; cmdOK_Click never writes this to existing categories
                    ' unless the user picks a color.
                    If ColorMixed Then
                        _Color = -2
                        picColor.Visible = False
                        picMixed.Visible = True
                    Else
                        picColor.Visible = True
                        picMixed.Visible = False
                    End If

                    ' A QC call that adds to the master list shows the dialog with master list
                    ' forced on, and forces private when public adds are not allowed.
                    If _CalledByQc Then
                        SkipDialog = False
                        chkMasterlist.Checked = True
                        _InMasterlistChanged = True

                        If _PublicPermission.AddAllowed = False Then
                            chkPrivate.Checked = True
                        End If
                    End If
                End If
            Else
                _IsEdit = False
                _Color = -1

                If AddList IsNot Nothing Then
                    txtNew.Text = AddList.DataTrimmed
                Else
                    txtNew.Text = ""
                End If

                chkMasterlist.Checked = True

                ' New categories default to public only when public adds are permitted.
                If _PublicPermission.AddAllowed Then
                    chkPrivate.Checked = False
                Else
                    chkPrivate.Checked = True
                End If
            End If

            If ColorMixed = False Then
                picColor.Visible = True
                picMixed.Visible = False

                ' Only a real color (0 or above) gets a swatch image.
                If _Color > -1 Then
                    picColor.Image = _ColorPicker.GetColorImage(_Color)
                End If
            End If

            ' When the licensed feature is off, the private box is hidden and cmdOK_Click treats
            ' every category as not private.
            chkPrivate.Visible = PrideTorLicense.License.IsFeatureAllowed(PrideTorLicense.LicenseExt.FeaturesEnum.Ent5, False)
            EnableControls()
            _ignoreEvent = False

            ' Clears the flags set while seeding, so only changes the user makes afterwards are
            ' written. QC calls keep the forced master-list and private flags.
            If CalledByQc = False Then
                _InMasterlistChanged = False
                _IsPrivateChanged = False
                _ColorChanged = False
            End If

            ' Outside QC, OK starts disabled and is enabled by the handlers once the user changes
            ' something and the name is not blank.
            If _CalledByQc Then
                cmdOK.Enabled = True
            Else
                cmdOK.Enabled = False
            End If

            If SkipDialog = False Then
                result = ShowDialog(owner)
            Else
                ' Runs the OK logic on the unshown form, so its results still end up in _NewCats.
                cmdOK_Click(Nothing, Nothing)
            End If

        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        Finally
            ' The picker is created on each Display call, so it is closed here whatever the
            ' outcome.
            Try
                If _ColorPicker Is Nothing = False Then
                    _ColorPicker.Close()
                    _ColorPicker = Nothing
                End If
            Catch ex As Exception

            End Try
        End Try

        Return _NewCats
    End Function

    ''' <summary>
    ''' Applies the dialog. Cancel records that LockEdit returned True, meaning UnlockEdit must be
    ''' called on both the normal path and the error path.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim Cancel As Boolean
        Dim Actions As Actions = Nothing
        Try
            Dim App As Application = ThisApp.Application
            Dim NewCat As Category = Nothing
            Dim EditCat As Category = Nothing
            Dim EditCatName As String = ""
            Dim NewCatName As String = ""
            Dim Msg As String = ""
            Dim IsPrivate As Boolean
            Dim i As Integer

            Actions = App.Actions

            ' A hidden private box always means not private.
            If chkPrivate.Visible Then
                IsPrivate = chkPrivate.Checked
            Else
                IsPrivate = False
            End If

            If _IsEdit Then
                ' A rename is only considered when names are unlocked, which means exactly one
                ' name is involved.
                Dim nameChanged As Boolean = Not _LockNames

                If nameChanged Then
                    EditCatName = txtNew.Text.Trim()
                    ' Commas count as separators, and only the first non-blank piece is kept as
                    ' the new name. Example: " , Work; Home" becomes "Work".
                    EditCatName = EditCatName.Replace(",", ";")

                    If EditCatName.IndexOf(";") > -1 Then

                        Dim names As String() = EditCatName.Split(";"c)

                        For i = 0 To names.Length - 1
                            EditCatName = names(i).Trim()
                            If EditCatName.Length > 0 Then Exit For
                        Next
                    End If

                    ' A blank name closes the dialog without any change.
                    If EditCatName.Length = 0 Then
                        Close()
                        Return
                    End If

                    ' Typing the same name back falls through to the property-update path.
                    nameChanged = _EditList.Item(1) <> EditCatName
                End If

                ' QC calls take no edit lock.
                If _CalledByQc = False Then
                    Cancel = _Categories.LockEdit(True)
                End If

                Actions.BatchMode = True

                If _CalledByQc Then
                    _Categories.SkipUndoRedo = True
                End If

                ' A rename passes every current value, including _Color. The edited name in the
                ' list is then replaced with the category's resulting name, so the caller gets the
                ' new one.
                If nameChanged Then
                    EditCat = _Categories(_EditList.Item(1), True)
                    NewCat = _Categories.RenameCategory(EditCat, EditCatName, chkMasterlist.Checked, IsPrivate, _Color)
                    _EditList.Remove(1)
                    _EditList.Add(NewCat.Name)
                Else
                    ' Only flagged properties are written, so values shown as mixed stay as they
                    ' are on each category unless the user touched them.
                    For i = 1 To _EditList.Count
                        NewCat = _Categories(_EditList.Item(i), True)

                        If _InMasterlistChanged Then
                            NewCat.InMasterlist = chkMasterlist.Checked
                        End If

                        If _IsPrivateChanged Then
                            NewCat.IsPrivate = IsPrivate
                        End If

                        If _ColorChanged Then
                            NewCat.Color = _Color
                        End If
                    Next

                    ' Each added category takes the current checkbox values and color. Its name is
                    ' appended to _EditList, so the returned list holds both the edited and the
                    ' added names.
                    For i = 1 To _AddList.Count
                        NewCatName = _AddList.Item(i)
                        NewCat = _Categories.Add(NewCatName, chkMasterlist.Checked, IsPrivate, "", _Color, -2)
                        _EditList.Add(NewCat.Name)
                    Next
                End If

                ' Restores undo/redo and batch mode before the list is handed back.
                _Categories.SkipUndoRedo = False
                Actions.BatchMode = False
                _NewCats = _EditList
            Else
                ' In add mode, each non-blank piece split on commas or semicolons becomes a new
                ' category, but only the first one is recorded in _NewCats. Example: "A, B;C" adds
                ' A, B and C and returns just A.
                Dim newName As Boolean
                newName = True
                EditCatName = txtNew.Text.Trim()

                If EditCatName.Length > 0 Then
                    Cancel = _Categories.LockEdit(True)
                    Actions.BatchMode = True
                    EditCatName = EditCatName.Replace(",", ";")

                    Dim Names As String() = EditCatName.Split(";"c)

                    For i = 0 To Names.Length - 1
                        EditCatName = Names(i).Trim()

                        If EditCatName.Length > 0 Then
                            If _NewCats.Count = 0 Then
                                NewCat = _Categories.Add(EditCatName, chkMasterlist.Checked, IsPrivate, "", _Color, -2)
                                _NewCats.Add(NewCat.Name)
                            Else
                                _Categories.Add(EditCatName, chkMasterlist.Checked, IsPrivate, "", _Color, -2)
                            End If
                        End If
                    Next

                    Actions.BatchMode = False
                End If
            End If

            If Cancel Then Cancel = _Categories.UnlockEdit()

            Close()
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            If Cancel Then Cancel = _Categories.UnlockEdit()
            MsgBox(ex.Message, MsgBoxStyle.Information)
            If _Categories Is Nothing = False Then _Categories.SkipUndoRedo = False
            If Actions Is Nothing = False Then Actions.BatchMode = False
            txtNew.Select()
            DialogResult = Windows.Forms.DialogResult.None
        End Try
    End Sub

    ''' <summary>
    ''' Also runs on a double-click of the swatch. The picker opens just below the color button.
    ''' </summary>
    Private Sub cmdColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdColor.Click, picColor.DoubleClick
        Try
            Dim left As Integer = Me.Left + cmdColor.Left
            Dim top As Integer = Me.Top + cmdColor.Top + cmdColor.Height
            Dim Color As Integer = _ColorPicker.Display(_Color, left, top, Me)

            ' Results of -2 or below leave everything unchanged. Otherwise the color is flagged as
            ' changed only when it differs from the current one, so re-picking the same color
            ' writes nothing.
            If Color > -2 Then
                If _Color <> Color Then
                    _ColorChanged = True
                End If

                _Color = Color
                picColor.Image = _ColorPicker.GetColorImage(_Color)
                cmdOK.Enabled = txtNew.Text.Trim.Length > 0
            End If

        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    Private Sub chkMasterlist_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkMasterlist.CheckedChanged
        Try
            ' The flag is set before the _ignoreEvent check, so changes made while Display seeds
            ' the box count too.
            _InMasterlistChanged = True

            If _ignoreEvent Then Exit Sub

            ' Master-list state decides whether private and color are editable.
            EnableControls()
            cmdOK.Enabled = txtNew.Text.Trim.Length > 0
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub

    Private Sub chkPrivate_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkPrivate.CheckedChanged
        Try
            _IsPrivateChanged = True

            If _ignoreEvent Then Exit Sub

            ' A private category must be in the master list. Checking private checks master list,
            ' which runs that box's handler as well.
            If chkPrivate.Checked Then
                chkMasterlist.Checked = True
            End If

            cmdOK.Enabled = txtNew.Text.Trim.Length > 0
        Catch ex As Exception
        End Try
    End Sub

    Private Sub txtNew_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNew.GotFocus
        Try
            txtNew.SelectAll()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub txtNew_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtNew.TextChanged
        Try
            ' OK requires a non-blank name, even when only properties are edited.
            cmdOK.Enabled = txtNew.Text.Trim.Length > 0
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' True from Load until FormClosed.
    ''' </summary>
    Friend ReadOnly Property IsLoaded() As Boolean
        Get
            Return _isLoaded
        End Get
    End Property

    ''' <summary>
    ''' The mode's permissions are applied first, then the later checks override them. Locked names
    ''' disable the text box, and QC calls fix the master-list box. An unchecked master list
    ''' disables private and color regardless of permissions.
    ''' </summary>
    Private Sub EnableControls()
        Try
            If _IsEdit = False Then
                txtNew.Enabled = _Permissions.AnyAddAllowed
                chkMasterlist.Enabled = True
                chkPrivate.Enabled = _Permissions.AllAddAllowed
                cmdColor.Enabled = True
            Else
                Select Case _Permissions.SelectedCategoryTypes
                    Case MasterlistPermissions.CategoryType.PrivateOnly
                        txtNew.Enabled = _PrivatePermission.EditNameAllowed
                        chkMasterlist.Enabled = _PrivatePermission.DelAllowed
                        chkPrivate.Enabled = _Permissions.AllAddAllowed
                        cmdColor.Enabled = _PrivatePermission.EditColorAllowed
                    Case MasterlistPermissions.CategoryType.PublicOnly
                        txtNew.Enabled = _PublicPermission.EditNameAllowed
                        chkMasterlist.Enabled = _PublicPermission.DelAllowed
                        chkPrivate.Enabled = _PrivatePermission.AddAllowed And _PublicPermission.DelAllowed
                        cmdColor.Enabled = _PublicPermission.EditColorAllowed
                    ' A selection holding both private and public categories can never be renamed,
                    ' and the other controls need the permission for all types.
                    Case MasterlistPermissions.CategoryType.Mixed
                        txtNew.Enabled = False
                        chkMasterlist.Enabled = _Permissions.AllDelAllowed
                        chkPrivate.Enabled = _Permissions.AllAddAllowed
                        cmdColor.Enabled = _Permissions.AllEditColorAllowed
                End Select
            End If

            If _LockNames Then
                txtNew.Enabled = False
            End If

            If _CalledByQc Then
                chkMasterlist.Enabled = False
            End If

            If chkMasterlist.Checked = False Then
                chkPrivate.Enabled = False
                cmdColor.Enabled = False
            End If

        Catch ex As Exception
        End Try
    End Sub

    Private Sub Dialog_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        _isLoaded = False
    End Sub

    Private Sub Dialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        _isLoaded = True
    End Sub

    Public ReadOnly Property Formular() As System.Windows.Forms.Form Implements PrideTor.IControlResource.Formular
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Tag is used as a Boolean, so 0 yields no text. German captions sit at 2000–2006 and English
    ''' ones at 12000–12006, so Language.Offset picks the language. Example: tag 2001 with offset
    ''' 10000 gives 12001, "&amp;OK". Unknown numbers return an unset result.
    ''' </summary>
    Public Function GetResource(ByVal Tag As Integer) As String Implements PrideTor.IControlResource.GetResource
        Dim ItemTag As Integer = 0
        Dim NewLng As String = ""

        If Tag Then
            ItemTag = Tag + PrideTor.Language.Offset

            Select Case ItemTag
                Case 2000
                    NewLng = "Abbrechen"
                Case 2001
                    NewLng = "&OK"
                Case 2002
                    NewLng = " Kategorie"
                Case 2003
                    NewLng = "&Neuer Name:"
                Case 2004
                    NewLng = "In &Hauptkategorienliste eintragen"
                Case 2005
                    NewLng = "&Privat"
                Case 2006
                    NewLng = "&Farbe"


                Case 12000
                    NewLng = "Cancel"
                Case 12001
                    NewLng = "&OK"
                Case 12002
                    NewLng = " Category"
                Case 12003
                    NewLng = "&New name:"
                Case 12004
                    NewLng = "&Add to Master Category List"
                Case 12005
                    NewLng = "&Private"
                Case 12006
                    NewLng = "&Color"
            End Select
        End If

        Return NewLng
    End Function
End Class

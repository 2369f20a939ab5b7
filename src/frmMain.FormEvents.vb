' Keeps the main form's UI in step with its state: it stores the outer splitter position in the
' application settings, sizes the category grid to the splitter panels, and turns menu, toolbar
' and context commands on or off. EnableControls works out each command's enabled state from the
' open folder, the unsaved-change flag, the undo history, the selection summary built from fgCat
' and, when the license feature is present, a MasterlistPermissions object. Load and FormClosed
' set the _isLoaded flag behind IsLoaded. FormClosing asks whether to save and marks itself busy
' with _isClosing while it runs. It releases the form's references only when the close goes ahead.
Option Explicit On
Imports C1.Win.C1FlexGrid
Imports System.ComponentModel

Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form
    Implements PrideTor.IControlResource
    Implements PrideTor.IFormSize

#Region "Members"
#End Region

#Region "Windows Form-Designer"
#End Region

    Private Sub sp1_SplitterMoved(ByVal sender As Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles spOuter.SplitterMoved
        ' Moves that happen while the form is loading, or while _ignoreSplitterMove is set, are
        ' not saved to the settings.
        If _isLoading OrElse _ignoreSplitterMove Then Return
        Try
            'Save distance
            With ThisApp.Settings
                ' An unchanged distance returns before Write, so a move event that ends at the
                ' stored height causes no settings write.
                If .ItemsListHeight = spOuter.SplitterDistance Then Exit Sub
                .ItemsListHeight = spOuter.SplitterDistance
                .Write(True, False, False)
            End With
        Catch ex1 As Exception
            ' Ignore errors caused by invisable controls
        End Try
    End Sub

    Private Sub spInner_Resize(sender As Object, e As EventArgs) Handles spInner.Resize
        Try
            ' resize fgCat and lstItem as well (needed if window is maximized, etc.)
            Dim w As Integer
            ' The grid width follows the inner splitter, less 4 pixels: the full width when Panel2
            ' is collapsed, otherwise the splitter distance (distance 300 gives width 296).
            If spInner.Panel2Collapsed Then
                w = spInner.Width - 4
            Else
                w = spInner.SplitterDistance - 4
            End If

            Dim H As Integer
            ' The height follows the outer splitter by the same rule, so the grid's two dimensions
            ' come from two different splitters.
            If spOuter.Panel2Collapsed Then
                H = spOuter.Height - 4
            Else
                H = spOuter.SplitterDistance - 4
            End If
            fgCat.Size = New Size(w, H)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' True from the Load event until FormClosed.
    ''' </summary>
    Friend ReadOnly Property IsLoaded As Boolean
        Get
            Return (_isLoaded)
        End Get
    End Property

    Private Sub EnableControls()
        Try
            Dim curCat As Category = Nothing
            Dim Perm As MasterlistPermissions = Nothing
            Dim addBtnPerm As MasterlistPermission = Nothing
            Dim delBtnPerm As MasterlistPermission = Nothing
            ' The selection summary is built once here; its selectedTypes, isOnlyMLSelected and
            ' isOnlyNoMLSelected drive the category commands below.
            Dim stat As New SelCatStatistic(fgCat)

            mnuSelectFolder.Enabled = True
            tbSelectFolder.Enabled = True
            Dim enab As Boolean = isOutlookFolderOpened()
            mnuEditFolder.Enabled = enab
            tbEditFolder.Enabled = enab
            mnuCloseFolder.Enabled = enab
            tbCloseFolder.Enabled = enab
            mnuRefresh.Enabled = True
            tbRefresh.Enabled = True

            enab = Changed
            mnuFileSave.Enabled = enab
            tbFileSave.Enabled = enab

            enab = _Actions.UndoIsPossible
            mnuUndo.Enabled = enab
            tbUndo.Enabled = enab

            enab = _Actions.RedoIsPossible
            mnuRedo.Enabled = enab
            tbRedo.Enabled = enab

            ' Print, Find and Export need at least one category other than the default one; Import
            ' is always enabled.
            enab = (_Categories.CountWithoutDefault(True) > 0)
            mnuPrintCats.Enabled = enab
            mnuFind.Enabled = enab
            tbFind.Enabled = enab
            mnuExport.Enabled = enab
            mnuImport.Enabled = True

            curCat = CurrentCategory
            If Not curCat Is Nothing Then
                ' Assign needs a current category whose MemberCount(False) is not zero; with no
                ' current category it is disabled.
                enab = (curCat.MemberCount(False) <> 0)
            Else
                enab = False
            End If
            mnuAssign.Enabled = enab
            tbAssign.Enabled = enab
            ctxAssign.Enabled = enab

            ' Unassign and Delete-from-item reuse Assign's value and are also off when the default
            ' category is selected, so they are never enabled while Assign is off.
            If DefaultCategoryIsSelected() Then enab = False
            mnuUnassign.Enabled = enab
            tbUnassign.Enabled = enab
            ctxUnassign.Enabled = enab

            mnuDelFromItem.Enabled = enab
            tbDelFromItem.Enabled = enab
            ctxDelFromItem.Enabled = enab

            ' With the licensed feature the permission objects decide New, Delete-from-masterlist
            ' and Edit; without it fixed rules apply.
            If PrideTorLicense.License.IsFeatureAllowed(PrideTorLicense.LicenseExt.FeaturesEnum.Ent5, False) Then
                ' New version with Permissions-Manager (PRO and higher)
                Perm = New MasterlistPermissions
                ' addBtnPerm holds the private-category permission and delBtnPerm the
                ' public-category one; below, both are used for delete and edit checks.
                addBtnPerm = Perm.PrivateCats
                delBtnPerm = Perm.PublicCats
                Perm.SelectedCategoryTypes = stat.selectedTypes

                ' Special case:
                ' If only CATs are selected and non of them are Public or Private (=default-cat) 
                ' then everything except adding is disallowed
                Select Case Perm.SelectedCategoryTypes
                    Case MasterlistPermissions.CategoryType.DefaultType, MasterlistPermissions.CategoryType.None ' or no categories selected
                        ' This runs before the Any*Allowed reads, so an empty or default-only
                        ' selection can leave at most the New command enabled.
                        Perm.DisallowAllExceptAdd()
                End Select

                Dim enableNewBtn = Perm.AnyAddAllowed
                Dim enableDelBtn = Perm.AnyDelAllowed
                Dim enableEditBtn = Perm.AnyEditAllowed

                ' MsgBox check for all selected Catgegories if:
                '  1) Permission to delete Public/Private Cats is different 
                '  and
                '  2) if selected Masterlist type (ML,CAT,PRV,PUB) allows this action
                If addBtnPerm.DelAllowed AndAlso Not delBtnPerm.DelAllowed Then
                    ' If private categories may be deleted but public ones may not, Delete stays
                    ' on only for a PrivateOnly selection; for example, a mixed private and public
                    ' selection turns it off.
                    If Perm.SelectedCategoryTypes <> MasterlistPermissions.CategoryType.PrivateOnly Then
                        ' bypass if permission is given, but disallowed in selected masterlist type
                        ' (e.g. ML selected, CAT allowed)
                        enableDelBtn = False
                    End If
                ElseIf Not addBtnPerm.DelAllowed AndAlso delBtnPerm.DelAllowed Then
                    ' Mirror case: only public deletion is allowed, so Delete needs a PublicOnly
                    ' selection.
                    If Perm.SelectedCategoryTypes <> MasterlistPermissions.CategoryType.PublicOnly Then
                        enableDelBtn = False
                    End If
                End If


                ' The same private/public rule is applied to Edit.
                If addBtnPerm.AnyEditAllowed AndAlso Not delBtnPerm.AnyEditAllowed Then
                    If Perm.SelectedCategoryTypes <> MasterlistPermissions.CategoryType.PrivateOnly Then
                        enableEditBtn = False
                    End If
                ElseIf Not addBtnPerm.AnyEditAllowed AndAlso delBtnPerm.AnyEditAllowed Then
                    If Perm.SelectedCategoryTypes <> MasterlistPermissions.CategoryType.PublicOnly Then
                        enableEditBtn = False
                    End If
                End If

                mnuNewCat.Enabled = enableNewBtn
                tbNewCat.Enabled = enableNewBtn

                mnuDelFromML.Enabled = enableDelBtn
                tbDelFromML.Enabled = enableDelBtn
                ctxDelFromML.Enabled = enableDelBtn

                mnuEditCat.Enabled = enableEditBtn
                tbEditCat.Enabled = enableEditBtn
                ctxEdit.Enabled = enableEditBtn

                ' The context command ctxAddML follows the delete result, but it is off when only
                ' masterlist categories are selected.
                enab = enableDelBtn
                ' disable context menu option if selection contains only Masterlist-Cats with default-Cat
                If stat.isOnlyMLSelected Then enab = False

                ctxAddML.Enabled = enab
            Else
                ' Old version without Permission-Manager
                Select Case stat.selectedTypes
                    ' Without permissions, Delete and Edit are off only for an empty or
                    ' default-only selection; every other selection type enables them, and New is
                    ' always on.
                    Case MasterlistPermissions.CategoryType.DefaultType, MasterlistPermissions.CategoryType.None
                        enab = False
                    Case MasterlistPermissions.CategoryType.Mixed
                        enab = True
                    Case Else ' = MasterlistPermissions.CategoryType.PrivateOnly, PublicOnly, PrivatePublic
                        enab = True
                End Select

                mnuNewCat.Enabled = True
                tbNewCat.Enabled = True

                mnuDelFromML.Enabled = enab
                tbDelFromML.Enabled = enab
                ctxDelFromML.Enabled = enab

                mnuEditCat.Enabled = enab
                tbEditCat.Enabled = enab
                ctxEdit.Enabled = enab

                If stat.isOnlyMLSelected Then enab = False
                ctxAddML.Enabled = enab
            End If

            ' disable context menu option (Delete from Masterlist) if selection contains
            ' only Masterlist-Cats with default-Cat (user logged in with read-only permission)
            If stat.isOnlyNoMLSelected Then
                ' This check comes after both branches and overrides them, forcing
                ' Delete-from-masterlist off.
                enab = False
                mnuDelFromML.Enabled = enab
                tbDelFromML.Enabled = enab
                ctxDelFromML.Enabled = enab
            End If

            ' The combined Delete reads the final Enabled values of the two delete commands, so it
            ' must stay after every step that changes them.
            enab = (mnuDelFromItem.Enabled Or mnuDelFromML.Enabled)
            mnuDelete.Enabled = enab
            tdDelete.Enabled = enab
            ctxDelete.Enabled = enab

            enab = isOutlookFolderOpened()
            mnuFilter.Enabled = enab
            tbFilter.Enabled = enab

            ' The view filters need an open folder and more than one row in fgCat.
            enab = (fgCat.Rows > 1 AndAlso isOutlookFolderOpened())
            fraViewCat.Enabled = enab
            optInList.Enabled = enab
            optInListAll.Enabled = enab
            optNotInList.Enabled = enab
            optInUse.Enabled = enab
            optInUseAll.Enabled = enab
            optNotInUse.Enabled = enab

            fraViewItem.Enabled = enab
            lstItemFilter.Enabled = enab
            Label5.Enabled = enab
            cboCompareCatCount.Enabled = enab
            ' A filter setting of 0 for AssignedCatIndex keeps the count spinner disabled whatever
            ' enab is.
            If _FilterSettings.AssignedCatIndex = 0 Then
                udFilterCatCount.Enabled = False
            Else
                udFilterCatCount.Enabled = enab
            End If
        Catch
            ' Ignore errors caused by invisable controls
        End Try
    End Sub

    ''' <summary>
    ''' Clears the flag so that IsLoaded reports False after the form has closed.
    ''' </summary>
    Private Sub Dialog_FormClosed(ByVal sender As System.Object,
          ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        _isLoaded = False
    End Sub

    Private Sub frmMain_FormClosing(ByVal sender As Object,
           ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            _isClosing = True
            ' A Task Manager close skips the prompt and the release of references; the Finally
            ' block still clears _isClosing.
            If e.CloseReason = CloseReason.TaskManagerClosing Then Exit Sub
            Dim Desition As DialogResult
            ' If ValidateEx fails, the close is cancelled before any save prompt.
            If ValidateEx() Then
                If Changed Then
                    ' While the add-in is unloading the prompt offers only Yes and No, so the user
                    ' cannot cancel the close there.
                    If Not PrideTorOutlook.UnloadingAddin Then
                        Desition = MsgBox(ThisApp.GetResource(4020),
                                             MsgBoxStyle.Question Or MsgBoxStyle.YesNoCancel)
                    Else
                        Desition = MsgBox(ThisApp.GetResource(4020),
                                             MsgBoxStyle.Question Or MsgBoxStyle.YesNo)
                    End If

                    Select Case Desition
                        Case MsgBoxResult.Cancel
                            e.Cancel = True
                        Case MsgBoxResult.Yes
                            ' Applicationen merkt sich, daß verlassen werden soll
                            ' und überprüft dies wenn gspeichert wird.
                            SaveData()
                        Case MsgBoxResult.No
                            ' Answering No discards the pending changes through ResetChildStatus
                            ' instead of saving them.
                            _Categories.ResetChildStatus()
                    End Select

                End If

            Else
                e.Cancel = True
            End If

            ' References are released only when the close goes ahead; a cancelled close leaves the
            ' form's state intact.
            If Not e.Cancel Then
                Dim appSettings As Settings = ThisApp.Settings
                If Not appSettings Is Nothing Then
                    If appSettings.KeepFoldersOpen Then
                        ' With KeepFoldersOpen the folder list is copied to _RestoreFolders before
                        ' _Folders is cleared below.
                        _RestoreFolders = _Folders
                    End If
                End If
                ' Release the COM-Objects of this Dialog
                _SyncHelper = Nothing
                _Categories = Nothing

                ' Release the COM-Objects of backup or referenced objects
                _MyApp = Nothing
                _OutlookItems = Nothing
                _Actions = Nothing
                _Position = Nothing
                _Folders = Nothing
                _SortCategories = Nothing
                _SortItems = Nothing
                _CategoryBeforeSort = Nothing
                _FilterSettings = Nothing
                _DragItem = Nothing
                ' The find dialog is closed and its reference dropped along with the other fields.
                If Not _fmFind Is Nothing Then
                    _fmFind.Close()
                    _fmFind = Nothing
                End If
            End If
        Catch ex As Exception
            ' Errors are logged and shown, and whatever e.Cancel was set to before the error still
            ' decides the close.
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        Finally
            ' Cleared on every path, including the early exit for Task Manager.
            _isClosing = False
        End Try
    End Sub

    Private Sub Dialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        _isLoaded = True
    End Sub

    ''' <summary>
    ''' Both interfaces receive the form itself through this one property.
    ''' </summary>
    Public ReadOnly Property Formular() As System.Windows.Forms.Form Implements PrideTor.IFormSize.Formular, PrideTor.IControlResource.Formular
        Get
            Return Me
        End Get
    End Property

End Class

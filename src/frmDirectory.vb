''' <summary>
''' Lets the user pick a root folder and switches the shared sync database to it. Display must run
''' first: it stores the settings and owner, tags the controls with text IDs, fills the path box and
''' list name from the settings' sync data, and shows the form modally. On first activation the
''' folder browser opens by itself. Choosing a folder or editing the path enables OK, which
''' optionally converts the path to UNC form and passes it to the application's sync helper before
''' closing. GetResource turns a tag plus the language offset into German or English text.
''' </summary>
Friend Class frmDirectory
    Implements PrideTor.IControlResource

#Region " Declarations "

    Private _owner As IWin32Window = Nothing
    Private _isLoaded As Boolean = False
    Private _ignoreEvent As Boolean = False
    ''' <summary>
    ''' Activated fires whenever the form regains focus, so this flag limits the automatic folder
    ''' browser to the first activation.
    ''' </summary>
    Private _FirstActivation As Boolean = True
    ''' <summary>
    ''' Set only by Display; SwitchDb reads it, so OK must not be reachable before Display has run.
    ''' </summary>
    Private _TempSettings As Settings

#End Region

    ''' <summary>
    ''' Display
    ''' </summary>
    ''' <param name="TempSettings"></param>
    ''' <param name="owner"></param>
    ''' <returns></returns>
    Friend Overloads Function Display(ByVal TempSettings As Settings, Optional ByVal owner As IWin32Window = Nothing) As DialogResult
        Dim result As DialogResult = DialogResult.None

        _owner = owner

        ' Each number matches a case in GetResource; lblCMLName gets no tag because its text is
        ' the list name set below, not a resource.
        Me.Tag = New PrideTor.ControlsTT.ControlDescription(2000)
        Me.cmdOK.Tag = New PrideTor.ControlsTT.ControlDescription(2001)
        Me.cmdCancel.Tag = New PrideTor.ControlsTT.ControlDescription(2002)
        Me.cmdCMLPath.Tag = New PrideTor.ControlsTT.ControlDescription(2003)
        Me.lbl.Tag = New PrideTor.ControlsTT.ControlDescription(2004)
        Me.lblCMLName.Tag = nothing
        PrideTor.ControlsTT.LabelControls(Me , New ToolTip())

        _TempSettings = TempSettings
        Dim sync As SyncHelper.Data = _TempSettings.SyncData
        Dim Server As SyncHelper.Data.Server = sync.ServerData
        Me.txtCMLPath.Text = sync.Rootfolder
        Me.lblCMLName.Text = Server.CurrentListName
        ' This must come after the path is filled in, because setting Text raises TextChanged,
        ' which would enable OK before the user has chosen anything.
        Me.cmdOK.Enabled = False
        result = ShowDialog(owner)

      Return(result)

    End Function

    ''' <summary>
    ''' SwitchDb
    ''' </summary>
    Private Sub SwitchDb()
        ' A blank or whitespace-only path skips UNC conversion and reaches switchDb as an empty
        ' string.
        Dim root As String = Me.txtCMLPath.Text.Trim()

        If root.Length > 0 Then
            If Not _TempSettings.IgnoreUNC Then
                'Check UNC
                root = PrideTor.UNCPath.GetUncPath(root)
                ' Writing the converted path back raises TextChanged, so OK stays enabled.
                Me.txtCMLPath.Text = root
            End If
        End If
        ThisApp.Application.SyncHelper.switchDb(_TempSettings, root, True)

    End Sub

#Region " EventHandler "

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' On failure the cursor is restored and DialogResult is reset to None, so the dialog stays
        ' open and the user can correct the path.
        Try
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            SwitchDb()
         Me.Cursor = System.Windows.Forms.Cursors.Default
            Me.Close()
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            Me.Cursor = System.Windows.Forms.Cursors.Default
          MsgBox(ex.Message, MsgBoxStyle.Information)
            DialogResult = DialogResult.None
        End Try
    End Sub

    Private Sub cmdCMLPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCMLPath.Click
        Try
            Dim strCMLPath As String = ""
            Dim strRootPath As String = ""
            Dim strTitle As String = ""
            Dim strMessage As String = ""
            strRootPath = Me.txtCMLPath.Text
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            strTitle = Me.GetResource(4008)
            strMessage = Me.GetResource(4009)
            FolderBrowser.Description = strMessage
            FolderBrowser.SelectedPath = strRootPath
            ' If the browser is cancelled, strCMLPath stays empty, so the path box and OK are left
            ' unchanged.
            If FolderBrowser.ShowDialog(Me) = DialogResult.OK Then
                strCMLPath = FolderBrowser.SelectedPath
            End If
            Me.Cursor = System.Windows.Forms.Cursors.Default
            If strCMLPath.Length > 0 Then
                PrideTor.Directory.QualifyPath(strCMLPath)
                Me.txtCMLPath.Text = strCMLPath
                Me.cmdOK.Enabled = True
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    Private Sub frmDirectory_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Try
            If _FirstActivation Then
                _FirstActivation = False
                ' Calls the click handler directly, so the browser opens as soon as the dialog
                ' appears. Any exception here is swallowed.
                cmdCMLPath_Click(cmdCMLPath, New System.EventArgs())
            End If
         Catch ex As Exception

        End Try
    End Sub

    Private Sub txtCMLPath_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCMLPath.TextChanged
        Try
            ' Any change enables OK, whether it comes from typing, the folder browser or SwitchDb.
            Me.cmdOK.Enabled = True
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region " Public Properties "

    Friend ReadOnly Property IsLoaded() As Boolean
        Get
            Return _isLoaded
        End Get
    End Property

#End Region

#Region " Private Functions "

    Private Sub EnableControls(Optional ByVal disableAll As Boolean = False)
        Try

        Catch 'Ignore
        End Try
    End Sub

#End Region

#Region " Form EventHandler "

    Private Sub Dialog_FormClosed( _
    ByVal sender As Object, _
    ByVal e As System.Windows.Forms.FormClosedEventArgs) _
    Handles Me.FormClosed
        ' Together with Dialog_Load, this keeps IsLoaded true only between the form loading and
        ' closing.
        _isLoaded = False
    End Sub

    Private Sub Dialog_Load( _
    ByVal sender As Object, _
    ByVal e As System.EventArgs) _
    Handles MyBase.Load
        _isLoaded = True
    End Sub

#End Region

#Region " PrideTor.IControlResource implementation "

  Public ReadOnly Property Formular() As System.Windows.Forms.Form Implements PrideTor.IControlResource.Formular
    Get
      Return Me
    End Get
  End Property

    ''' <summary>
    ''' A tag of 0 skips the lookup and returns an empty string, as does any ID with no matching
    ''' case.
    ''' </summary>
    Public Function GetResource(ByVal Tag As Integer) As String Implements PrideTor.IControlResource.GetResource
        Dim ResourceID As Integer = 0
        Dim ControlText As String = ""

        If Tag <> 0 Then

            ' The offset moves the tag into a language block. For example, tag 2002 with offset 0
            ' gives "Abbrechen", and with offset 10000 it becomes 12002, "Cancel".
            ResourceID = Tag + PrideTor.Language.Offset()

            Select Case ResourceID

                Case 2000
                    ControlText = " Ordner wählen"
                Case 2001
                    ControlText = "&OK"
                Case 2002
                    ControlText = "Abbrechen"
                Case 2003
                    ControlText = "&Auswählen..."
                Case 2004
                    ControlText = "Liste:"
                ' 4008 and 4009 are not control tags. cmdCMLPath_Click requests them for the
                ' folder browser, and only 4009 is used, as the browser's description.
                Case 4008
                    ControlText = " Stammverzeichnis wählen"
                Case 4009
                    ControlText = "Legen Sie den Ordner fest, in dem die Datenbank zur " &
                    "Speicherung gemeinsamer Kategorielisten " &
                    "erstellt werden soll:"

                Case 12000
                    ControlText = " Select folder"
                Case 12001
                    ControlText = "&OK"
                Case 12002
                    ControlText = "Cancel"
                Case 12003
                    ControlText = "&Select..."
                Case 12004
                    ControlText = "List name:"
                Case 14008
                    ControlText = " Select root folder"
                Case 14009
                    ControlText = "Select the folder in which the database for " &
                    "storing shared categories should be created:"

            End Select

        End If

        Return ControlText

    End Function

#End Region

End Class

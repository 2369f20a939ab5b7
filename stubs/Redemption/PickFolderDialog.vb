' Stand-in for the Redemption library, working on the Outlook stand-in's in-memory mailbox.
' The small folder-choice dialog of RDOSession.PickFolder: the stores and their folder trees.

Imports Microsoft.Office.Interop.Outlook

Namespace Redemption

    Friend Class PickFolderDialog
        Inherits Form

        Private ReadOnly _Tree As New TreeView
        Private ReadOnly _OK As New Button
        Private ReadOnly _Cancel As New Button
        Private ReadOnly _ItemType As Integer
        Private _SelectedFolder As Folder

        ''' <param name="ItemType">OlItemType number a folder must hold to be chosen; -1 for any folder.</param>
        Friend Sub New(ByVal Mailbox As Mailbox, ByVal Caption As String, ByVal StartEntryID As String, ByVal ItemType As Integer)
            _ItemType = ItemType
            Text = If(String.IsNullOrEmpty(Caption), "Ordner auswählen", Caption)
            FormBorderStyle = FormBorderStyle.Sizable
            StartPosition = FormStartPosition.CenterParent
            MinimizeBox = False
            MaximizeBox = False
            ShowInTaskbar = False
            ClientSize = New Size(340, 400)

            _Tree.Dock = DockStyle.Fill
            _Tree.HideSelection = False

            Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft,
                                                     .Height = 36, .Padding = New Padding(4)}
            _Cancel.Text = "Abbrechen"
            _Cancel.DialogResult = DialogResult.Cancel
            _OK.Text = "OK"
            _OK.DialogResult = DialogResult.OK
            buttons.Controls.Add(_Cancel)
            buttons.Controls.Add(_OK)
            Controls.Add(_Tree)
            Controls.Add(buttons)
            AcceptButton = _OK
            CancelButton = _Cancel

            For Each s As Store In Mailbox.Stores
                Dim root As Folder = s.GetRootFolder()
                If root IsNot Nothing Then
                    Dim node As TreeNode = AddFolder(_Tree.Nodes, root, s.DisplayName)
                    node.Expand()
                End If
            Next
            If Not String.IsNullOrEmpty(StartEntryID) Then
                Dim start As TreeNode = FindNode(_Tree.Nodes, StartEntryID)
                If start IsNot Nothing Then _Tree.SelectedNode = start
            End If
            AddHandler _Tree.AfterSelect, Sub() UpdateOK()
            AddHandler _Tree.NodeMouseDoubleClick, AddressOf Tree_NodeMouseDoubleClick
            UpdateOK()
        End Sub

        ''' <summary>The chosen folder after OK.</summary>
        Friend ReadOnly Property SelectedFolder As Folder
            Get
                Return _SelectedFolder
            End Get
        End Property

        Private Function AddFolder(ByVal Nodes As TreeNodeCollection, ByVal f As Folder, ByVal Caption As String) As TreeNode
            Dim node As TreeNode = Nodes.Add(Caption)
            node.Tag = f
            If Not CanChoose(f) Then node.ForeColor = SystemColors.GrayText
            For Each child As Folder In f.Folders
                ' Hidden folders (PR_ATTR_HIDDEN) are not offered.
                If Not CBool(PropertyMap.GetFolderProp(child, CInt(MAPITags.PR_ATTR_HIDDEN))) Then AddFolder(node.Nodes, child, child.Name)
            Next
            Return node
        End Function

        Private Function FindNode(ByVal Nodes As TreeNodeCollection, ByVal EntryID As String) As TreeNode
            For Each n As TreeNode In Nodes
                If PropertyMap.SameEntryID(CType(n.Tag, Folder).EntryID, EntryID) Then Return n
                Dim found As TreeNode = FindNode(n.Nodes, EntryID)
                If found IsNot Nothing Then Return found
            Next
            Return Nothing
        End Function

        Private Function CanChoose(ByVal f As Folder) As Boolean
            Return _ItemType < 0 OrElse CInt(f.DefaultItemType) = _ItemType
        End Function

        Private Sub UpdateOK()
            Dim n As TreeNode = _Tree.SelectedNode
            _OK.Enabled = n IsNot Nothing AndAlso CanChoose(CType(n.Tag, Folder))
        End Sub

        Private Sub Tree_NodeMouseDoubleClick(ByVal sender As Object, ByVal e As TreeNodeMouseClickEventArgs)
            If _OK.Enabled Then
                DialogResult = DialogResult.OK
            End If
        End Sub

        Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
            If DialogResult = DialogResult.OK AndAlso _Tree.SelectedNode IsNot Nothing Then
                _SelectedFolder = CType(_Tree.SelectedNode.Tag, Folder)
            End If
            MyBase.OnFormClosing(e)
        End Sub

    End Class

End Namespace

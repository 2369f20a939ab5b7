' Part of the Outlook stand-in (host program) for running the add-in without Outlook.
' The explorer window: folder tree, item list of the current folder (filtered by its current
' view), reading pane, ribbon or command bars, task-pane dock; raises the Explorer events.

Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.Outlook

    Friend Class ExplorerWindow
        Inherits HostWindow

        Private ReadOnly _Explorer As Explorer
        Private ReadOnly _Tree As New TreeView With {.Dock = DockStyle.Fill, .HideSelection = False}
        Private ReadOnly _List As New ListView With {.Dock = DockStyle.Fill, .View = System.Windows.Forms.View.Details, .FullRowSelect = True, .MultiSelect = True, .HideSelection = False}
        Private ReadOnly _Reading As New TextBox With {.Dock = DockStyle.Fill, .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Vertical, .BackColor = Color.White}
        Private ReadOnly _MainSplit As New SplitContainer With {.Dock = DockStyle.Fill}
        Private ReadOnly _ListSplit As New SplitContainer With {.Dock = DockStyle.Fill, .Orientation = Orientation.Horizontal}
        Private ReadOnly _ReadingMenu As New ToolStripMenuItem("&Reading Pane") With {.Checked = True, .CheckOnClick = True}
        Private _Folder As Folder
        Private _HookedItems As Items
        Private _Filling As Boolean
        Private _SelectionPending As Boolean
        Private _RefreshPending As Boolean
        Private _LastSelection As New List(Of Object)
        Private _Delivered As Integer

        Friend Sub New(app As Application, explorer As Explorer)
            MyBase.New(app)
            _Explorer = explorer
            Size = New Size(1180, 760)
            StartPosition = FormStartPosition.CenterScreen
            BuildMenu()
            _List.Columns.Add("Subject", 260)
            _List.Columns.Add("From", 160)
            _List.Columns.Add("Categories", 220)
            _List.Columns.Add("Modified", 130)
            _ListSplit.Panel1.Controls.Add(_List)
            _ListSplit.Panel2.Controls.Add(_Reading)
            _MainSplit.Panel1.Controls.Add(_Tree)
            _MainSplit.Panel2.Controls.Add(_ListSplit)
            Body.Controls.Add(_MainSplit)
            FillTree()
            AddHandler _Tree.BeforeSelect, AddressOf Tree_BeforeSelect
            AddHandler _Tree.AfterSelect, AddressOf Tree_AfterSelect
            AddHandler _List.SelectedIndexChanged, Sub() ScheduleSelectionChange()
            AddHandler _List.DoubleClick, Sub() OpenSelected()
            AddHandler _List.KeyDown, AddressOf List_KeyDown
            _List.ContextMenuStrip = ListMenu()
            AddHandler app.Mailbox.ViewChanged, AddressOf Mailbox_ViewChanged
            AddHandler _ReadingMenu.CheckedChanged, Sub() _ListSplit.Panel2Collapsed = Not _ReadingMenu.Checked
            ShowFolder(explorer.CurrentFolder, False)
        End Sub

        Protected Overrides Sub OnLoad(e As EventArgs)
            MyBase.OnLoad(e)
            Dim builtIns As New List(Of BuiltInCommand) From {
                New BuiltInCommand("NewMailMessage", "New Email", Sub() RunBuiltInDefault(1757)),
                New BuiltInCommand("Delete", "Delete", Sub() RunBuiltInDefault(478)),
                New BuiltInCommand("Reply", "Reply", Sub() RunBuiltInDefault(354)),
                New BuiltInCommand("ReplyAll", "Reply All", Sub() RunBuiltInDefault(355)),
                New BuiltInCommand("Forward", "Forward", Sub() RunBuiltInDefault(356))}
            BuildCommandArea(_Explorer, "Microsoft.Outlook.Explorer", _Explorer.CommandBars, builtIns, "Home", 14)
            _MainSplit.SplitterDistance = 230
            _ListSplit.SplitterDistance = CInt(_ListSplit.Height * 0.55)
        End Sub

        Protected Overrides Sub OnActivated(e As EventArgs)
            MyBase.OnActivated(e)
            App.SetActive(_Explorer)
            _Explorer.CommandBars.RaiseOnUpdate()
        End Sub

        Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
            MyBase.OnFormClosed(e)
            RemoveHandler App.Mailbox.ViewChanged, AddressOf Mailbox_ViewChanged
            HookItems(Nothing)
            _Explorer.OnClose()
            ClosePanes()
            If App.Explorers.Count = 0 Then
                ' Outlook quits with its last explorer: open items close first.
                For Each ins As Inspector In App.Inspectors
                    ins.Window.Close()
                Next
                System.Windows.Forms.Application.ExitThread()
            End If
        End Sub

        Friend ReadOnly Property ReadingPaneVisible As Boolean
            Get
                Return _ReadingMenu.Checked
            End Get
        End Property

#Region "Menu"

        Private Sub BuildMenu()
            Dim file As New ToolStripMenuItem("&File")
            file.DropDownItems.Add(MenuItem("&New Mail Message", Keys.Control Or Keys.N, Sub() RunCommand("NewMailMessage")))
            file.DropDownItems.Add(MenuItem("&Deliver New Mail", Keys.F9, AddressOf DeliverNewMail))
            file.DropDownItems.Add(MenuItem("Open in New &Window", Keys.None, Sub() App.Explorers.Add(_Folder).Display()))
            file.DropDownItems.Add(New ToolStripSeparator())
            file.DropDownItems.Add(MenuItem("&Save Mailbox", Keys.Control Or Keys.S, Sub() App.Mailbox.Save()))
            file.DropDownItems.Add(MenuItem("&Close", Keys.None, Sub() Close()))
            Dim view As New ToolStripMenuItem("&View")
            view.DropDownItems.Add(_ReadingMenu)
            Dim views As New ToolStripMenuItem("Current &View")
            AddHandler views.DropDownOpening, Sub()
                                                  views.DropDownItems.Clear()
                                                  If _Folder Is Nothing Then Return
                                                  For Each v As View In _Folder.Views
                                                      Dim target As View = v
                                                      Dim item As New ToolStripMenuItem(v.Name) With {.Checked = v Is _Folder.CurrentView}
                                                      AddHandler item.Click, Sub() target.Apply()
                                                      views.DropDownItems.Add(item)
                                                  Next
                                              End Sub
            views.DropDownItems.Add("(none)")
            view.DropDownItems.Add(views)
            If App.MajorVersion < 14 Then view.DropDownItems.Add(ToolbarsMenu())
            MainMenu.Items.Add(file)
            MainMenu.Items.Add(view)
        End Sub

        Private Shared Function MenuItem(text As String, keys As Keys, action As Action) As ToolStripMenuItem
            Dim m As New ToolStripMenuItem(text) With {.ShortcutKeys = keys}
            AddHandler m.Click, Sub() action()
            Return m
        End Function

        Private Function ListMenu() As ContextMenuStrip
            Dim m As New ContextMenuStrip()
            m.Items.Add("Open", Nothing, Sub() OpenSelected())
            m.Items.Add("Delete", Nothing, Sub() RunCommand("Delete"))
            Return m
        End Function

#End Region

#Region "Commands"

        ''' <summary>
        ''' A built-in command as the user gives it: through the ribbon (an add-in's repurposing
        ''' onAction first) or, in command-bar Outlook, through the Standard bar's button (its Click
        ''' event first).
        ''' </summary>
        Friend Sub RunCommand(idMso As String)
            Dim id As Integer
            Select Case idMso
                Case "NewMailMessage" : id = 1757
                Case "Delete" : id = 478
                Case "Reply" : id = 354
                Case "ReplyAll" : id = 355
                Case "Forward" : id = 356
            End Select
            If Ribbon IsNot Nothing Then
                Ribbon.ExecuteCommand(idMso, Sub() RunBuiltInDefault(id))
            Else
                Dim c As CommandBarControl = _Explorer.CommandBars.FindControl(Nothing, id)
                If c IsNot Nothing Then c.Execute() Else RunBuiltInDefault(id)
            End If
        End Sub

        ''' <summary>
        ''' Outlook's own behaviour of a built-in command (by command-bar id).
        ''' </summary>
        Friend Sub RunBuiltInDefault(id As Integer)
            Select Case id
                Case 1757
                    CType(App.CreateItem(OlItemType.olMailItem), MailItem).Display()
                Case 478
                    DeleteSelected()
                Case 354, 355, 356
                    Dim it As OutlookItemBase = TryCast(_Explorer.Selection.Cast(Of Object)().FirstOrDefault(), OutlookItemBase)
                    If it Is Nothing Then Return
                    Dim response As MailItem = it.Respond(If(id = 354, "Reply", If(id = 355, "ReplyAll", "Forward")))
                    If response IsNot Nothing Then response.Display()
            End Select
        End Sub

        ''' <summary>
        ''' Moves the selected items to Deleted Items (removes them for good when already there).
        ''' </summary>
        Private Sub DeleteSelected()
            For Each o As Object In _Explorer.Selection
                Dim it As OutlookItemBase = TryCast(o, OutlookItemBase)
                If it Is Nothing OrElse it.ParentFolder Is Nothing Then Continue For
                Dim deleted As Folder = it.Store.GetDefaultFolder(OlDefaultFolders.olFolderDeletedItems)
                If deleted Is Nothing OrElse it.ParentFolder Is deleted Then
                    it.ParentFolder.RemoveItem(it)
                Else
                    deleted.AddItem(it)
                End If
            Next
        End Sub

        Private Sub OpenSelected()
            Dim it As OutlookItemBase = TryCast(_Explorer.Selection.Cast(Of Object)().FirstOrDefault(), OutlookItemBase)
            If it IsNot Nothing Then it.Display()
        End Sub

        ''' <summary>
        ''' A new mail arrives in the default Inbox (ItemAdd): from the next contact with an address,
        ''' every third one from an unknown sender.
        ''' </summary>
        Private Sub DeliverNewMail()
            Dim store As Store = App.Session.DefaultStore
            Dim inbox As Folder = store.GetDefaultFolder(OlDefaultFolders.olFolderInbox)
            If inbox Is Nothing Then Return
            _Delivered += 1
            Dim senders As New List(Of ContactItem)
            Dim contacts As Folder = store.GetDefaultFolder(OlDefaultFolders.olFolderContacts)
            If contacts IsNot Nothing Then senders = contacts.ItemList.OfType(Of ContactItem)().Where(Function(c) c.Email1Address.Length > 0).ToList()
            Dim mail As New MailItem()
            mail.Loading = True
            If senders.Count = 0 OrElse _Delivered Mod 3 = 0 Then
                mail.SenderName = "Newsletter"
                mail.SenderEmailAddress = "newsletter@shop.example"
            Else
                Dim c As ContactItem = senders((_Delivered - 1) Mod senders.Count)
                mail.SenderName = c.FullName
                mail.SenderEmailAddress = c.Email1Address
            End If
            mail.To = App.Mailbox.CurrentUserAddress
            mail.Subject = "New message " & _Delivered & " from " & mail.SenderName
            mail.Body = "This message was delivered by the Outlook stand-in at " & Now.ToString("g") & "."
            mail.CreationTime = Now
            mail.ReceivedTime = Now
            mail.LastModificationTime = Now
            mail.UnRead = True
            mail.Sent = True
            mail.Loading = False
            inbox.AddItem(mail)
        End Sub

        Private Sub List_KeyDown(sender As Object, e As KeyEventArgs)
            If e.KeyCode = Keys.Delete Then
                RunCommand("Delete")
                e.Handled = True
            ElseIf e.KeyCode = Keys.Enter Then
                OpenSelected()
                e.Handled = True
            ElseIf e.KeyCode = Keys.A AndAlso e.Control Then
                For Each li As ListViewItem In _List.Items
                    li.Selected = True
                Next
                e.Handled = True
            End If
        End Sub

#End Region

#Region "Folders"

        Private Sub FillTree()
            _Filling = True
            _Tree.Nodes.Clear()
            For Each s As Store In App.Mailbox.Stores
                Dim root As Folder = s.GetRootFolder()
                Dim n As TreeNode = _Tree.Nodes.Add(s.DisplayName)
                n.Tag = root
                AddFolderNodes(n, root)
                n.Expand()
            Next
            _Filling = False
        End Sub

        Private Shared Sub AddFolderNodes(parent As TreeNode, folder As Folder)
            For Each f As Folder In folder.FolderList.ToArray()
                Dim n As TreeNode = parent.Nodes.Add(f.Name)
                n.Tag = f
                AddFolderNodes(n, f)
            Next
        End Sub

        Private Function FindNode(nodes As TreeNodeCollection, folder As Folder) As TreeNode
            For Each n As TreeNode In nodes
                If n.Tag Is folder Then Return n
                Dim c As TreeNode = FindNode(n.Nodes, folder)
                If c IsNot Nothing Then Return c
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Explorer.CurrentFolder set: switches as a click in the tree does.
        ''' </summary>
        Friend Sub SwitchFolder(folder As Folder)
            Dim n As TreeNode = FindNode(_Tree.Nodes, folder)
            If n Is Nothing Then
                FillTree()
                n = FindNode(_Tree.Nodes, folder)
            End If
            If n IsNot Nothing Then _Tree.SelectedNode = n
        End Sub

        Private Sub Tree_BeforeSelect(sender As Object, e As TreeViewCancelEventArgs)
            If _Filling OrElse e.Node Is Nothing Then Return
            Dim f As Folder = CType(e.Node.Tag, Folder)
            If f Is _Folder Then Return
            If _Explorer.OnBeforeFolderSwitch(f) Then e.Cancel = True
        End Sub

        Private Sub Tree_AfterSelect(sender As Object, e As TreeViewEventArgs)
            If _Filling OrElse e.Node Is Nothing Then Return
            Dim f As Folder = CType(e.Node.Tag, Folder)
            If f Is _Folder Then Return
            ShowFolder(f, True)
        End Sub

        ''' <summary>
        ''' Shows a folder; with raiseEvents the Explorer raises ViewSwitch and FolderSwitch, then
        ''' SelectionChange for the emptied selection.
        ''' </summary>
        Private Sub ShowFolder(f As Folder, raiseEvents As Boolean)
            _Folder = f
            HookItems(If(f Is Nothing, Nothing, f.Items))
            If f IsNot Nothing Then
                Dim n As TreeNode = FindNode(_Tree.Nodes, f)
                If n IsNot Nothing AndAlso _Tree.SelectedNode IsNot n Then
                    _Filling = True
                    _Tree.SelectedNode = n
                    _Filling = False
                End If
            End If
            Text = _Explorer.Caption
            FillList(New List(Of Object))
            If raiseEvents Then
                _Explorer.OnFolderSwitch(f)
                FireSelectionChange()
            End If
        End Sub

        Private Sub HookItems(items As Items)
            If _HookedItems IsNot Nothing Then
                RemoveHandler _HookedItems.ItemAdd, AddressOf Items_Changed
                RemoveHandler _HookedItems.ItemChange, AddressOf Items_Changed
                RemoveHandler _HookedItems.ItemRemove, AddressOf Items_Removed
            End If
            _HookedItems = items
            If items IsNot Nothing Then
                AddHandler items.ItemAdd, AddressOf Items_Changed
                AddHandler items.ItemChange, AddressOf Items_Changed
                AddHandler items.ItemRemove, AddressOf Items_Removed
            End If
        End Sub

        Private Sub Items_Changed(item As Object)
            ScheduleRefresh()
        End Sub

        Private Sub Items_Removed()
            ScheduleRefresh()
        End Sub

        Private Sub Mailbox_ViewChanged(folder As Folder, switched As Boolean)
            If folder IsNot _Folder Then Return
            ' ViewSwitch is raised while Apply runs, as in Outlook; the list follows.
            If switched Then _Explorer.OnViewSwitch()
            ScheduleRefresh()
        End Sub

#End Region

#Region "Item list"

        ''' <summary>
        ''' Refreshes the list once, after the current batch of changes.
        ''' </summary>
        Private Sub ScheduleRefresh()
            If Not IsHandleCreated OrElse _RefreshPending Then Return
            _RefreshPending = True
            BeginInvoke(Sub()
                            _RefreshPending = False
                            Dim keep As List(Of Object) = _Explorer.Selection.Cast(Of Object)().ToList()
                            FillList(keep)
                            FireSelectionChange(True)
                        End Sub)
        End Sub

        ''' <summary>
        ''' The folder's items that pass its current view's filter, newest first.
        ''' </summary>
        Private Sub FillList(selected As List(Of Object))
            _Filling = True
            _List.BeginUpdate()
            _List.Items.Clear()
            Dim filterNote As String = ""
            If _Folder IsNot Nothing Then
                Dim view As View = _Folder.CurrentView
                Dim shown As IEnumerable(Of OutlookItemBase) = _Folder.ItemList.ToArray()
                If view IsNot Nothing AndAlso view.Filter.Length > 0 Then
                    Try
                        shown = shown.Where(Function(i) view.Shows(i)).ToArray()
                        filterNote = "   Filter applied (view " & view.Name & ")"
                    Catch ex As ArgumentException
                        filterNote = "   Invalid view filter: " & ex.Message
                    End Try
                End If
                For Each it As OutlookItemBase In shown.OrderByDescending(Function(i) i.ReceivedTime)
                    Dim li As New ListViewItem(If(it.Subject.Length > 0, it.Subject, "(no subject)"))
                    li.SubItems.Add(From(it))
                    li.SubItems.Add(it.Categories)
                    li.SubItems.Add(it.LastModificationTime.ToString("g"))
                    li.Tag = it
                    If it.UnRead Then li.Font = New Font(_List.Font, FontStyle.Bold)
                    If selected.Contains(it) Then li.Selected = True
                    _List.Items.Add(li)
                Next
                StatusText.Text = _List.Items.Count & " items in " & _Folder.Name & filterNote
            End If
            _List.EndUpdate()
            _Filling = False
        End Sub

        Private Shared Function From(it As OutlookItemBase) As String
            If TypeOf it Is ContactItem Then Return CType(it, ContactItem).Email1Address
            If it.SenderName.Length > 0 Then Return it.SenderName
            Return it.SenderEmailAddress
        End Function

        Private Sub ScheduleSelectionChange()
            If _Filling OrElse _SelectionPending OrElse Not IsHandleCreated Then Return
            _SelectionPending = True
            BeginInvoke(Sub()
                            _SelectionPending = False
                            FireSelectionChange()
                        End Sub)
        End Sub

        ''' <summary>
        ''' Raises SelectionChange when the selected items differ from the last ones, or always after
        ''' the list was refreshed because items changed (as Outlook does).
        ''' </summary>
        Private Sub FireSelectionChange(Optional always As Boolean = False)
            Dim now As List(Of Object) = _List.SelectedItems.Cast(Of ListViewItem)().Select(Function(li) li.Tag).ToList()
            ShowReading(now)
            If Not always AndAlso now.Count = _LastSelection.Count AndAlso now.All(Function(o) _LastSelection.Contains(o)) Then Return
            _LastSelection = now
            _Explorer.OnSelectionChange(New List(Of Object)(now))
            _Explorer.CommandBars.RaiseOnUpdate()
        End Sub

        Private Sub ShowReading(selected As List(Of Object))
            Dim it As OutlookItemBase = TryCast(selected.FirstOrDefault(), OutlookItemBase)
            If it Is Nothing Then
                _Reading.Text = ""
                Return
            End If
            Dim sb As New System.Text.StringBuilder()
            sb.AppendLine("From: " & it.SenderName & If(it.SenderEmailAddress.Length > 0, " <" & it.SenderEmailAddress & ">", ""))
            sb.AppendLine("Subject: " & it.Subject)
            sb.AppendLine("Categories: " & it.Categories)
            sb.AppendLine("Received: " & it.ReceivedTime.ToString("g"))
            For Each name As String In it.FieldNames()
                Dim v As String = it.GetField(name)
                If name <> "Sent" AndAlso Not String.IsNullOrEmpty(v) Then sb.AppendLine(name & ": " & v)
            Next
            sb.AppendLine()
            sb.Append(it.Body)
            _Reading.Text = sb.ToString().Replace(vbCr & vbLf, vbLf).Replace(vbLf, vbCrLf)
        End Sub

#End Region

    End Class

End Namespace

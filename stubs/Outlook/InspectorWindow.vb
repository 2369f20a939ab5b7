' Part of the Outlook stand-in (host program) for running the add-in without Outlook.
' The inspector window of one item: its fields, ribbon or command bars, task-pane dock, and the
' Save/Send/Reply/Reply All/Forward/Close commands that raise the item's events and honour Cancel.

Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.Outlook

    Friend Class InspectorWindow
        Inherits HostWindow

        Private ReadOnly _Inspector As Inspector
        Private ReadOnly _Item As OutlookItemBase
        Private ReadOnly _Fields As New Dictionary(Of String, TextBox)
        Private ReadOnly _Snapshot As New Dictionary(Of String, String)
        Private ReadOnly _Body As New TextBox With {.Dock = DockStyle.Fill, .Multiline = True, .ScrollBars = ScrollBars.Vertical, .AcceptsReturn = True}
        Private _Updating As Boolean
        Private _Sent As Boolean

        Friend Sub New(app As Application, inspector As Inspector)
            MyBase.New(app)
            _Inspector = inspector
            _Item = CType(inspector.CurrentItem, OutlookItemBase)
            Size = New Size(820, 620)
            Text = inspector.Caption
            Dim file As New ToolStripMenuItem("&File")
            Dim save As New ToolStripMenuItem("&Save") With {.ShortcutKeys = Keys.Control Or Keys.S}
            AddHandler save.Click, Sub() SaveItem()
            Dim close As New ToolStripMenuItem("&Close")
            AddHandler close.Click, Sub() Me.Close()
            file.DropDownItems.Add(save)
            file.DropDownItems.Add(close)
            MainMenu.Items.Add(file)
            If App.MajorVersion < 12 Then
                Dim view As New ToolStripMenuItem("&View")
                view.DropDownItems.Add(ToolbarsMenu())
                MainMenu.Items.Add(view)
            End If
            BuildFields()
            TakeSnapshot()
            AddHandler _Item.PropertyChange, AddressOf Item_PropertyChange
            AddHandler _Item.Written, AddressOf TakeSnapshot
        End Sub

        Protected Overrides Sub OnLoad(e As EventArgs)
            MyBase.OnLoad(e)
            Dim builtIns As New List(Of BuiltInCommand) From {New BuiltInCommand("FileSave", "Save", AddressOf SaveItem)}
            If TypeOf _Item Is MailItem AndAlso Not CType(_Item, MailItem).Sent Then builtIns.Add(New BuiltInCommand("SendDefault", "Send", AddressOf SendItem))
            If TypeOf _Item Is MailItem OrElse TypeOf _Item Is PostItem OrElse TypeOf _Item Is MeetingItem Then
                builtIns.Add(New BuiltInCommand("Reply", "Reply", Sub() Respond("Reply")))
                builtIns.Add(New BuiltInCommand("ReplyAll", "Reply All", Sub() Respond("ReplyAll")))
                builtIns.Add(New BuiltInCommand("Forward", "Forward", Sub() Respond("Forward")))
            End If
            builtIns.Add(New BuiltInCommand("FileCloseOrCloseWindow", "Close", Sub() Me.Close()))
            BuildCommandArea(_Inspector, RibbonID(), _Inspector.CommandBars, builtIns, _Item.KindName, 12)
        End Sub

        Friend Sub ShowWindow(modal As Boolean)
            If Visible Then
                Activate()
            ElseIf modal Then
                ShowDialog()
            Else
                Show()
            End If
        End Sub

        ''' <summary>
        ''' Esc closes the inspector, as in Outlook.
        ''' </summary>
        Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
            If keyData = Keys.Escape Then
                Close()
                Return True
            End If
            Return MyBase.ProcessCmdKey(msg, keyData)
        End Function

        Protected Overrides Sub OnActivated(e As EventArgs)
            MyBase.OnActivated(e)
            App.SetActive(_Inspector)
        End Sub

        ''' <summary>
        ''' The ribbon Outlook loads for the item kind (a mail being written has the compose ribbon);
        ''' Nothing for kinds without a ribbon (notes).
        ''' </summary>
        Private Function RibbonID() As String
            If TypeOf _Item Is MailItem Then
                Dim m As MailItem = CType(_Item, MailItem)
                Dim drafts As Folder = If(m.Store Is Nothing, Nothing, m.Store.GetDefaultFolder(OlDefaultFolders.olFolderDrafts))
                If Not m.Sent AndAlso (m.ParentFolder Is Nothing OrElse m.ParentFolder Is drafts) Then Return "Microsoft.Outlook.Mail.Compose"
                Return "Microsoft.Outlook.Mail.Read"
            End If
            If TypeOf _Item Is AppointmentItem Then Return "Microsoft.Outlook.Appointment"
            If TypeOf _Item Is ContactItem Then Return "Microsoft.Outlook.Contact"
            If TypeOf _Item Is DistListItem Then Return "Microsoft.Outlook.DistributionList"
            If TypeOf _Item Is TaskItem Then Return "Microsoft.Outlook.Task"
            If TypeOf _Item Is JournalItem Then Return "Microsoft.Outlook.Journal"
            If TypeOf _Item Is PostItem Then Return "Microsoft.Outlook.Post.Read"
            If TypeOf _Item Is MeetingItem Then Return "Microsoft.Outlook.MeetingRequest.Read"
            If TypeOf _Item Is ReportItem Then Return "Microsoft.Outlook.Report"
            If TypeOf _Item Is SharingItem Then Return "Microsoft.Outlook.Sharing.Read"
            If TypeOf _Item Is NoteItem OrElse TypeOf _Item Is DocumentItem OrElse TypeOf _Item Is StorageItem Then Return Nothing
            If TypeOf _Item Is TaskRequestItem OrElse TypeOf _Item Is TaskRequestAcceptItem OrElse TypeOf _Item Is TaskRequestDeclineItem OrElse TypeOf _Item Is TaskRequestUpdateItem Then Return "Microsoft.Outlook.Task"
            Return "Microsoft.Outlook.Mail.Read"
        End Function

#Region "Fields"

        Private Sub BuildFields()
            Dim grid As New TableLayoutPanel With {.Dock = DockStyle.Top, .ColumnCount = 2, .AutoSize = True, .Padding = New Padding(4)}
            grid.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 110))
            grid.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
            Dim from As String = _Item.SenderName & If(_Item.SenderEmailAddress.Length > 0, " <" & _Item.SenderEmailAddress & ">", "")
            AddRow(grid, "From", New TextBox With {.Text = from, .ReadOnly = True}, Nothing)
            Dim names As New List(Of String)
            If TypeOf _Item Is MailItem Then names.AddRange({"To", "CC"})
            names.Add("Subject")
            names.Add("Categories")
            For Each n As String In _Item.FieldNames()
                If Not names.Contains(n) AndAlso n <> "Sent" Then names.Add(n)
            Next
            For Each n As String In names
                Dim box As New TextBox()
                AddRow(grid, n, box, n)
            Next
            Body.Controls.Add(_Body)
            Body.Controls.Add(grid)
            ShowValues()
            AddHandler _Body.Validated, Sub() Commit()
        End Sub

        Private Sub AddRow(grid As TableLayoutPanel, label As String, box As TextBox, field As String)
            box.Dock = DockStyle.Fill
            grid.Controls.Add(New Label With {.Text = label & ":", .TextAlign = ContentAlignment.MiddleLeft, .Dock = DockStyle.Fill})
            grid.Controls.Add(box)
            If field IsNot Nothing Then
                _Fields(field) = box
                AddHandler box.Validated, Sub() Commit()
            End If
        End Sub

        Private Function ValueOf(field As String) As String
            Select Case field
                Case "Subject" : Return _Item.Subject
                Case "Categories" : Return _Item.Categories
                Case "Body" : Return _Item.Body
                Case Else : Return If(_Item.GetField(field), "")
            End Select
        End Function

        Private Sub ShowValues()
            _Updating = True
            For Each kv As KeyValuePair(Of String, TextBox) In _Fields
                kv.Value.Text = ValueOf(kv.Key)
            Next
            _Body.Text = _Item.Body.Replace(vbCr & vbLf, vbLf).Replace(vbLf, vbCrLf)
            _Updating = False
        End Sub

        Private Sub TakeSnapshot()
            _Snapshot.Clear()
            For Each k As String In _Fields.Keys
                _Snapshot(k) = ValueOf(k)
            Next
            _Snapshot("Body") = _Item.Body
        End Sub

        ''' <summary>
        ''' Edited fields go into the item (each change raises PropertyChange).
        ''' </summary>
        Private Sub Commit()
            If _Updating Then Return
            For Each kv As KeyValuePair(Of String, TextBox) In _Fields
                If kv.Value.Text <> ValueOf(kv.Key) Then SetValue(kv.Key, kv.Value.Text)
            Next
            Dim body As String = _Body.Text.Replace(vbCrLf, vbLf)
            If body <> _Item.Body.Replace(vbCrLf, vbLf) Then _Item.Body = body
        End Sub

        Private Sub SetValue(field As String, value As String)
            Select Case field
                Case "Subject" : _Item.Subject = value
                Case "Categories" : _Item.Categories = value
                Case "Body" : _Item.Body = value
                Case Else
                    Try
                        _Item.SetField(field, value)
                    Catch ex As Exception
                        MessageBox.Show(Me, field & ": " & ex.Message)
                    End Try
            End Select
        End Sub

        ''' <summary>
        ''' A change made elsewhere (an add-in setting categories) shows in the window.
        ''' </summary>
        Private Sub Item_PropertyChange(name As String)
            If Not IsHandleCreated Then Return
            BeginInvoke(Sub()
                            Text = _Inspector.Caption
                            _Updating = True
                            Dim box As TextBox = Nothing
                            If _Fields.TryGetValue(name, box) AndAlso Not box.Focused Then box.Text = ValueOf(name)
                            If name = "Body" AndAlso _Body.Text <> _Item.Body Then _Body.Text = _Item.Body
                            _Updating = False
                        End Sub)
        End Sub

#End Region

#Region "Commands"

        Private Sub SaveItem()
            Commit()
            _Item.Save()
            TakeSnapshot()
            Text = _Inspector.Caption
        End Sub

        ''' <summary>
        ''' Send raises the item's Send event; unless cancelled the mail goes to Sent Items (never
        ''' anywhere else) and the window closes.
        ''' </summary>
        Private Sub SendItem()
            Commit()
            If _Item.RaiseSend() Then Return
            Dim m As MailItem = CType(_Item, MailItem)
            m.Loading = True
            m.Sent = True
            m.SenderName = App.Mailbox.CurrentUserName
            m.SenderEmailAddress = App.Mailbox.CurrentUserAddress
            m.ReceivedTime = Now
            m.Loading = False
            If m.DeleteAfterSubmit Then
                If m.ParentFolder IsNot Nothing Then m.ParentFolder.RemoveItem(m)
            Else
                Dim sent As Folder = App.Session.DefaultStore.GetDefaultFolder(OlDefaultFolders.olFolderSentMail)
                If sent IsNot Nothing Then sent.AddItem(m)
            End If
            m.Saved = True
            _Sent = True
            Close()
        End Sub

        Private Sub Respond(kind As String)
            Commit()
            Dim response As MailItem = _Item.Respond(kind)
            If response IsNot Nothing Then response.Display()
        End Sub

        ''' <summary>
        ''' Closing raises the item's Close event (a handler may cancel), then asks to save changes.
        ''' </summary>
        Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
            MyBase.OnFormClosing(e)
            If e.Cancel OrElse _Sent Then Return
            Commit()
            If _Item.RaiseClose() Then
                e.Cancel = True
                Return
            End If
            If Not _Item.Saved Then
                Select Case MessageBox.Show(Me, "Do you want to save changes?", "Outlook", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                    Case DialogResult.Yes
                        _Item.Save()
                    Case DialogResult.No
                        _Item.Loading = True
                        For Each kv As KeyValuePair(Of String, String) In _Snapshot
                            SetValue(kv.Key, kv.Value)
                        Next
                        _Item.Loading = False
                        _Item.Saved = True
                    Case Else
                        e.Cancel = True
                End Select
            End If
        End Sub

        Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
            MyBase.OnFormClosed(e)
            RemoveHandler _Item.PropertyChange, AddressOf Item_PropertyChange
            RemoveHandler _Item.Written, AddressOf TakeSnapshot
            _Inspector.OnClose()
            ClosePanes()
        End Sub

#End Region

    End Class

End Namespace

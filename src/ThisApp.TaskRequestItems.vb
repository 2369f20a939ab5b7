' Three wrapper classes, one each for Outlook task-request accept, decline and update items, that
' hook the wrapped item's events and run a CategoryReminder before the item is closed, sent,
' replied to or forwarded. Each wrapper is built with the interop item and a key, and it finds its
' inspector by that key in PrideTorOutlook.Inspectors whenever an event fires. The Reply and
' Forward handlers set a flag that the Close handler reads, so a saved item whose reply or forward
' already ran the reminder is not checked again on close. A change to the item's categories
' refreshes the QCCtrl in the inspector's task pane while that pane is visible, and Dispose drops
' the item reference, which also unhooks every handler.
Partial Class ThisApp
    Partial Friend Class TaskRequestAcceptItem
        Implements PrideTor.IOutlookItem
        Implements IDisposable

        ''' <summary>
        ''' Declared WithEvents so that assigning the item in the constructor wires up each Handles
        ''' method below, and assigning Nothing in Dispose detaches them again.
        ''' </summary>
        Private WithEvents _MsItem As Microsoft.Office.Interop.Outlook.TaskRequestAcceptItem
        ''' <summary>
        ''' Key into PrideTorOutlook.Inspectors for this item's inspector. It is set once, in the
        ''' constructor.
        ''' </summary>
        Private _Key As String = ""

        ''' <summary>
        ''' Does the category check for this item; BeforeClose passes it the inspector and the
        ''' event's Cancel flag.
        ''' </summary>
        Private _CatReminder As New CategoryReminder
        ''' <summary>
        ''' Set by Reply and Forward once the reminder has run without cancelling; after that, Close
        ''' skips the reminder for a saved item that has an EntryID.
        ''' </summary>
        Private _DontCallCategorizerAgain As Boolean = False

        ' Flag: Has Dispose already been called?
        Protected disposed As Boolean = False
        ' Protected implementation of Dispose pattern.
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' A second Dispose call does nothing, because the references were already cleared on
            ' the first call.
            If disposed Then Return
            If disposing Then
                ' Free any other managed objects here. Clean up any references so the GC can collect them.
                Try
                    ' Clearing the WithEvents field removes the Handles subscriptions, so the
                    ' wrapper receives no more item events after disposal.
                    _MsItem = Nothing
                    _CatReminder = Nothing
                Catch ex As Exception
                    PrideTor.Log.WriteMsg(ex)
                End Try
            End If
            disposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code. Put your cleanup code in the above Dispose(disposing As Boolean) Sub
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        Private Sub BeforeClose(ByRef Cancel As Boolean)

            ' While the add-in is unloading the reminder is skipped and Cancel is left unchanged.
            ' Otherwise the reminder gets Cancel by reference, and a True value it leaves there
            ' cancels the Outlook action that raised the event.
            If Not PrideTorOutlook.UnloadingAddin Then _
                _CatReminder.ExecuteForInspector(GetVbInspector, Cancel)

        End Sub

        ''' <summary>
        ''' Decides whether the reminder must run before the window closes. Example: the item was
        ''' saved, has an EntryID and was replied to without cancelling, so the flag is True and the
        ''' close goes ahead unchecked. An unsaved item always gets the reminder.
        ''' </summary>
        Private Sub _MsItem_Close(ByRef Cancel As Boolean) Handles _MsItem.Close
            Dim issaved As Boolean
            Dim gotProperty As Boolean = True
            Try
                ' Reading Saved can throw, for example once the underlying item is no longer
                ' available; in that case the close is allowed and nothing else is done.
                issaved = _MsItem.Saved
            Catch ex As Exception
                gotProperty = False
                Cancel = False
            End Try
            If gotProperty Then
                Try
                    If issaved Then
                        Dim EntryId As String = _MsItem.EntryID
                        ' A saved item with an empty EntryID closes without the reminder.
                        If Not String.IsNullOrEmpty(EntryId) Then
                            If Not _DontCallCategorizerAgain Then _
                                BeforeClose(Cancel)
                        Else
                            'do nothing
                        End If
                    Else
                        BeforeClose(Cancel)
                    End If
                Catch ex As Exception
                    PrideTor.Log.WriteMsg(ex)
                    ' Any failure inside the reminder path lets the close go ahead instead of
                    ' keeping the window open.
                    Cancel = False
                End Try
            End If
        End Sub


        Private Sub _MsItem_Forward(ByVal Forward As Object, ByRef Cancel As Boolean) Handles _MsItem.Forward
            Try
                ' The reminder runs before Outlook creates the forward; if it sets Cancel, the
                ' forward is abandoned and the flag stays False.
                BeforeClose(Cancel)
                If Not Cancel = True Then
                    _DontCallCategorizerAgain = True
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        Private Sub _MsItem_PropertyChange(ByVal Name As String) Handles _MsItem.PropertyChange
            Try
                ' Only a change to Categories matters here; every other property change is
                ' ignored.
                If Name = "Categories" Then
                    Dim oInspectorHolder As Inspector = GetAppInspector()
                    Dim _QcCtrl As QCCtrl = oInspectorHolder.QcCtrl
                    Dim _CustomTaskPane As Microsoft.Office.Core.CustomTaskPane = oInspectorHolder.TaskPane
                    ' The refresh happens only when both the control and its task pane exist and
                    ' the pane is visible, so a hidden pane is not redrawn. Errors here, including
                    ' a missing inspector, are caught and logged below.
                    If Not (_QcCtrl Is Nothing OrElse _CustomTaskPane Is Nothing OrElse _CustomTaskPane.Visible = False) Then _QcCtrl.ShowData(oInspectorHolder, False, False, True, False)
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        Private Sub _MsItem_Reply(ByVal Response As Object, ByRef Cancel As Boolean) Handles _MsItem.Reply
            Try
                BeforeClose(Cancel)
                If Not Cancel = True Then
                    _DontCallCategorizerAgain = True
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        Private Sub _MsItem_ReplyAll(ByVal Response As Object, ByRef Cancel As Boolean) Handles _MsItem.ReplyAll
            Try
                ' Unlike Reply and Forward, this does not set _DontCallCategorizerAgain, so a
                ' later Close of a saved item runs the reminder again.
                BeforeClose(Cancel)
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        Private Sub _MsItem_Send(ByRef Cancel As Boolean) Handles _MsItem.Send
            Try
                ' If the reminder sets Cancel, Outlook does not send the item. The flag is not
                ' touched here either.
                BeforeClose(Cancel)
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        Private Function GetVbInspector() As PrideTorOutlook.Inspector
            ' The inspector is looked up by key on each call, not cached, so every handler sees
            ' the entry currently held in the collection.
            Return PrideTorOutlook.Inspectors.Item(_Key)
        End Function

        Private Function GetAppInspector() As ThisApp.Inspector
            Dim _Inspector As PrideTorOutlook.Inspector = GetVbInspector()
            ' Returns Nothing when no inspector is stored under this wrapper's key; otherwise
            ' returns that inspector's AppInspector.
            If Not _Inspector Is Nothing Then
                Return _Inspector.AppInspector
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' The Try only guards two field assignments; the first one, on the WithEvents field, is
        ''' where the event handlers are attached.
        ''' </summary>
        Friend Sub New(ByVal obj As Microsoft.Office.Interop.Outlook.TaskRequestAcceptItem, ByVal key As String)
            MyBase.New()
            Try
                _MsItem = obj
                _Key = key
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Exposes the wrapped interop item as Object, as PrideTor.IOutlookItem requires, so
        ''' callers have to cast it back to the task-request type.
        ''' </summary>
        Public ReadOnly Property MsItem() As Object Implements PrideTor.IOutlookItem.MsItem
            Get
                Return _MsItem
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Same event wiring and reminder logic as TaskRequestAcceptItem, applied to a task-request
    ''' decline item.
    ''' </summary>
    Friend Class TaskRequestDeclineItem
        Implements PrideTor.IOutlookItem
        Implements IDisposable

        ''' <summary>
        ''' Assigning this WithEvents field attaches the Handles methods below, and Dispose detaches
        ''' them by setting it to Nothing.
        ''' </summary>
        Private WithEvents _MsItem As Microsoft.Office.Interop.Outlook.TaskRequestDeclineItem
        ''' <summary>
        ''' The key under which this item's inspector is stored in PrideTorOutlook.Inspectors; only
        ''' the constructor sets it.
        ''' </summary>
        Private _Key As String = ""

        Private _CatReminder As New CategoryReminder
        ''' <summary>
        ''' True once Reply or Forward has run the reminder without a cancel, which lets a later
        ''' Close of a saved item skip it.
        ''' </summary>
        Private _DontCallCategorizerAgain As Boolean = False

        ' Flag: Has Dispose already been called?
        Protected disposed As Boolean = False
        ' Protected implementation of Dispose pattern.
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If disposed Then Return
            If disposing Then
                ' Free any other managed objects here. Clean up any references so the GC can collect them.
                Try
                    ' Dropping the item reference here also removes the Handles subscriptions.
                    _MsItem = Nothing
                    _CatReminder = Nothing
                Catch ex As Exception
                    PrideTor.Log.WriteMsg(ex)
                End Try
            End If
            disposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code. Put your cleanup code in the above Dispose(disposing As Boolean) Sub
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        Private Sub BeforeClose(ByRef Cancel As Boolean)

            ' Skipped during add-in unload. Otherwise CategoryReminder may set Cancel to stop the
            ' pending close, send, reply or forward.
            If Not PrideTorOutlook.UnloadingAddin Then _
                _CatReminder.ExecuteForInspector(GetVbInspector, Cancel)

        End Sub

        ''' <summary>
        ''' A saved item with an EntryID runs the reminder unless Reply or Forward already did; an
        ''' unsaved item always runs it; a saved item without an EntryID, or one whose Saved
        ''' property cannot be read, closes unchecked.
        ''' </summary>
        Private Sub _MsItem_Close(ByRef Cancel As Boolean) Handles _MsItem.Close
            Dim issaved As Boolean
            Dim gotProperty As Boolean = True
            Try
                issaved = _MsItem.Saved
            Catch ex As Exception
                gotProperty = False
                Cancel = False
            End Try
            If gotProperty Then
                Try
                    If issaved Then
                        ' A saved item may still lack an EntryID; String.IsNullOrEmpty treats
                        ' Nothing and "" alike here.
                        Dim EntryId As String = _MsItem.EntryID
                        If Not String.IsNullOrEmpty(EntryId) Then
                            If Not _DontCallCategorizerAgain Then _
                                BeforeClose(Cancel)
                        Else
                            'do nothing
                        End If
                    Else
                        ' An unsaved item always gets the reminder, whatever the flag holds.
                        BeforeClose(Cancel)
                    End If
                Catch ex As Exception
                    PrideTor.Log.WriteMsg(ex)
                    Cancel = False
                End Try
            End If
        End Sub


        Private Sub _MsItem_Forward(ByVal Forward As Object, ByRef Cancel As Boolean) Handles _MsItem.Forward
            Try
                BeforeClose(Cancel)
                If Not Cancel = True Then
                    ' Only a forward that went ahead sets the flag; a cancelled one leaves Close
                    ' free to run the reminder later.
                    _DontCallCategorizerAgain = True
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        Private Sub _MsItem_PropertyChange(ByVal Name As String) Handles _MsItem.PropertyChange
            Try
                If Name = "Categories" Then
                    Dim oInspectorHolder As Inspector = GetAppInspector()
                    Dim _QcCtrl As QCCtrl = oInspectorHolder.QcCtrl
                    Dim _CustomTaskPane As Microsoft.Office.Core.CustomTaskPane = oInspectorHolder.TaskPane
                    ' Refreshes the quick control only while its task pane is shown; a Nothing
                    ' control or pane skips the call.
                    If Not (_QcCtrl Is Nothing OrElse _CustomTaskPane Is Nothing OrElse _CustomTaskPane.Visible = False) Then _QcCtrl.ShowData(oInspectorHolder, False, False, True, False)
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        Private Sub _MsItem_Reply(ByVal Response As Object, ByRef Cancel As Boolean) Handles _MsItem.Reply
            Try
                BeforeClose(Cancel)
                If Not Cancel = True Then
                    _DontCallCategorizerAgain = True
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        Private Sub _MsItem_ReplyAll(ByVal Response As Object, ByRef Cancel As Boolean) Handles _MsItem.ReplyAll
            Try
                ' ReplyAll runs the reminder but leaves the flag alone, so Close can run it again
                ' afterwards.
                BeforeClose(Cancel)
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        Private Sub _MsItem_Send(ByRef Cancel As Boolean) Handles _MsItem.Send
            Try
                BeforeClose(Cancel)
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        Private Function GetVbInspector() As PrideTorOutlook.Inspector
            ' Returns whatever the collection holds for _Key at the moment of the call.
            Return PrideTorOutlook.Inspectors.Item(_Key)
        End Function

        Private Function GetAppInspector() As ThisApp.Inspector
            Dim _Inspector As PrideTorOutlook.Inspector = GetVbInspector()
            If Not _Inspector Is Nothing Then
                Return _Inspector.AppInspector
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' The key must match the one used to store this item's inspector, or every inspector
        ''' lookup comes back without an entry.
        ''' </summary>
        Friend Sub New(ByVal obj As Microsoft.Office.Interop.Outlook.TaskRequestDeclineItem, ByVal key As String)
            MyBase.New()
            Try
                _MsItem = obj
                _Key = key
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        Public ReadOnly Property MsItem() As Object Implements PrideTor.IOutlookItem.MsItem
            Get
                Return _MsItem
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Same wrapper again, this time for a task-request update item; the code matches the accept
    ''' and decline classes line for line apart from the wrapped type.
    ''' </summary>
    Friend Class TaskRequestUpdateItem
        Implements PrideTor.IOutlookItem
        Implements IDisposable

        ''' <summary>
        ''' WithEvents binding for the update item; setting it attaches the handlers and clearing it
        ''' detaches them.
        ''' </summary>
        Private WithEvents _MsItem As Microsoft.Office.Interop.Outlook.TaskRequestUpdateItem
        Private _Key As String = ""

        Private _CatReminder As New CategoryReminder
        Private _DontCallCategorizerAgain As Boolean = False

        ' Flag: Has Dispose already been called?
        Protected disposed As Boolean = False
        ' Protected implementation of Dispose pattern.
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If disposed Then Return
            If disposing Then
                ' Free any other managed objects here. Clean up any references so the GC can collect them.
                Try
                    ' Setting this to Nothing unhooks the event handlers, so the item fires
                    ' nothing into a disposed wrapper.
                    _MsItem = Nothing
                    _CatReminder = Nothing
                Catch ex As Exception
                    PrideTor.Log.WriteMsg(ex)
                End Try
            End If
            disposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code. Put your cleanup code in the above Dispose(disposing As Boolean) Sub
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        Private Sub BeforeClose(ByRef Cancel As Boolean)

            If Not PrideTorOutlook.UnloadingAddin Then _
                _CatReminder.ExecuteForInspector(GetVbInspector, Cancel)

        End Sub

        Private Sub _MsItem_Close(ByRef Cancel As Boolean) Handles _MsItem.Close
            Dim issaved As Boolean
            Dim gotProperty As Boolean = True
            Try
                ' If Saved cannot be read, Cancel is forced to False and the close proceeds
                ' without the reminder.
                issaved = _MsItem.Saved
            Catch ex As Exception
                gotProperty = False
                Cancel = False
            End Try
            If gotProperty Then
                Try
                    If issaved Then
                        Dim EntryId As String = _MsItem.EntryID
                        If Not String.IsNullOrEmpty(EntryId) Then
                            ' The flag is checked only on this saved-with-EntryID path; the
                            ' unsaved path below ignores it.
                            If Not _DontCallCategorizerAgain Then _
                                BeforeClose(Cancel)
                        Else
                            'do nothing
                        End If
                    Else
                        BeforeClose(Cancel)
                    End If
                Catch ex As Exception
                    PrideTor.Log.WriteMsg(ex)
                    Cancel = False
                End Try
            End If
        End Sub


        Private Sub _MsItem_Forward(ByVal Forward As Object, ByRef Cancel As Boolean) Handles _MsItem.Forward
            Try
                BeforeClose(Cancel)
                If Not Cancel = True Then
                    ' A reply or forward that was not cancelled marks the reminder as done, which
                    ' lets Close skip a repeat check.
                    _DontCallCategorizerAgain = True
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        Private Sub _MsItem_PropertyChange(ByVal Name As String) Handles _MsItem.PropertyChange
            Try
                If Name = "Categories" Then
                    Dim oInspectorHolder As Inspector = GetAppInspector()
                    Dim _QcCtrl As QCCtrl = oInspectorHolder.QcCtrl
                    Dim _CustomTaskPane As Microsoft.Office.Core.CustomTaskPane = oInspectorHolder.TaskPane
                    ' ShowData runs only when the control exists and its task pane is visible.
                    If Not (_QcCtrl Is Nothing OrElse _CustomTaskPane Is Nothing OrElse _CustomTaskPane.Visible = False) Then _QcCtrl.ShowData(oInspectorHolder, False, False, True, False)
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        Private Sub _MsItem_Reply(ByVal Response As Object, ByRef Cancel As Boolean) Handles _MsItem.Reply
            Try
                BeforeClose(Cancel)
                If Not Cancel = True Then
                    _DontCallCategorizerAgain = True
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        Private Sub _MsItem_ReplyAll(ByVal Response As Object, ByRef Cancel As Boolean) Handles _MsItem.ReplyAll
            Try
                ' Runs the reminder without setting the flag, as Send does.
                BeforeClose(Cancel)
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        Private Sub _MsItem_Send(ByRef Cancel As Boolean) Handles _MsItem.Send
            Try
                ' A True Cancel left by the reminder stops the send.
                BeforeClose(Cancel)
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        Private Function GetVbInspector() As PrideTorOutlook.Inspector
            Return PrideTorOutlook.Inspectors.Item(_Key)
        End Function

        Private Function GetAppInspector() As ThisApp.Inspector
            ' Yields Nothing when the key has no inspector entry, and that inspector's
            ' AppInspector otherwise.
            Dim _Inspector As PrideTorOutlook.Inspector = GetVbInspector()
            If Not _Inspector Is Nothing Then
                Return _Inspector.AppInspector
            Else
                Return Nothing
            End If
        End Function

        Friend Sub New(ByVal obj As Microsoft.Office.Interop.Outlook.TaskRequestUpdateItem, ByVal key As String)
            MyBase.New()
            Try
                _MsItem = obj
                _Key = key
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Returns the wrapped update item typed as Object, as IOutlookItem requires.
        ''' </summary>
        Public ReadOnly Property MsItem() As Object Implements PrideTor.IOutlookItem.MsItem
            Get
                Return _MsItem
            End Get
        End Property

    End Class

End Class

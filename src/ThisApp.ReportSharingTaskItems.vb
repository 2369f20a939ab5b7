' Wrappers for Outlook report, sharing, task and task-request items hook each item's Close, Send,
' Reply, ReplyAll, Forward and PropertyChange events through a WithEvents field. Each wrapper
' keeps a key into PrideTorOutlook.Inspectors. On each cancelable event it passes Outlook's ByRef
' Cancel flag, together with the inspector found by that key, to its CategoryReminder, unless the
' add-in is unloading. A per-instance flag, set after a Reply or Forward that was not cancelled,
' stops a later Close of an already-saved item from running the check again. A change to
' Categories refreshes the inspector's QCCtrl when its task pane is visible, and Dispose clears
' the item so its handlers detach.
Imports Microsoft.Office.Core
Imports System


Partial Class ThisApp

#Region " Outlook Item Classes "

    Partial Friend Class ReportItem : Implements PrideTor.IOutlookItem, IDisposable

    ''' <summary>
    ''' Looks up this item's inspector in PrideTorOutlook.Inspectors. Only the constructor sets it,
    ''' so every lookup in this wrapper uses the key it was created with.
    ''' </summary>
    Dim _Key As String = ""
    ''' <summary>
    ''' Each wrapper owns one CategoryReminder, and every cancelable event reaches it only through
    ''' BeforeClose.
    ''' </summary>
    Dim _CatReminder As New CategoryReminder
    ''' <summary>
    ''' Only an uncancelled Reply or Forward sets this to True, and nothing resets it. While it is
    ''' True, closing a saved item with an EntryID skips the category check. Closing an unsaved item
    ''' still runs the check.
    ''' </summary>
    Dim _DontCallCategorizerAgain As Boolean = false
    Protected disposed As Boolean = False

    ''' <summary>
    ''' Only the disposing=True path releases references. Setting the WithEvents field to Nothing
    ''' detaches every Handles method from the Outlook item, so no further events reach this
    ''' wrapper. The disposed flag is set on every call, so a second Dispose does nothing.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            If disposing Then
                ' dispose managed resources
                Try
                    _MsItem = Nothing
                    _CatReminder = Nothing
                Catch ex As Exception
                    PrideTor.Log.WriteMsg(ex)
                End Try
            End If

        End If
        Me.disposed = true
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' Runs after Dispose(True) so the garbage collector skips finalization for this instance.
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Gate shared by all cancelable handlers. Cancel is passed ByRef, so a change made by
    ''' CategoryReminder flows back through the calling handler to Outlook. While
    ''' PrideTorOutlook.UnloadingAddin is True nothing runs, and Cancel keeps whatever value Outlook
    ''' supplied.
    ''' </summary>
    Private Overloads Sub BeforeClose _
        ( _
            ByRef Cancel As Boolean _
        )

        If Not PrideTorOutlook.UnloadingAddin Then
            _CatReminder.ExecuteForInspector(GetVbInspector, Cancel)
        End If

    End Sub

    ''' <summary>
    ''' Decides whether closing needs the category check. Unsaved item: the check always runs. Saved
    ''' item with an EntryID: it runs only if no earlier Reply or Forward passed. Saved item without
    ''' an EntryID: it never runs. Example: the user replies, the check passes and sets the flag,
    ''' and then closes the unchanged original, so Saved is True, the EntryID is present, the flag
    ''' is True and the close goes ahead unchecked.
    ''' </summary>
    Private Sub _MsItem_Close _
        ( _
            ByRef Cancel As Boolean _
        ) Handles _MsItem.Close

        Dim bSaved As Boolean

        Dim closeAway As Boolean = True
        ' Reading Saved can throw if the item is no longer reachable. In that case the close goes
        ' ahead uncancelled and no check runs.
        Try
            bSaved = _MsItem.Saved
        Catch ex As Exception
            closeAway = False
            Cancel = False
        End Try

        If closeAway Then
            Try
                If bSaved Then
                    Dim bNewItem As Boolean
                    Dim EntryID As String = _MsItem.EntryID

                    ' Outlook assigns an EntryID only once an item is stored. A saved item with a
                    ' null or zero-length ID is treated as new, and the inspector closes without
                    ' the check.
                    bNewItem = EntryID Is Nothing OrElse EntryID.Length <= 0

                    If Not bNewItem Then
                        If Not _DontCallCategorizerAgain Then
                            BeforeClose(Cancel)
                        End If
                    End If
                Else
                    BeforeClose(Cancel)
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
                ' If the check throws, Cancel is forced to False so an exception never keeps the
                ' inspector open.
                Cancel = False
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Runs the check before the forward goes ahead. If the check left Cancel False, it sets the
    ''' flag so that closing the original afterwards does not ask a second time.
    ''' </summary>
    Private Sub _MsItem_Forward _
        ( _
            ByVal Forward As Object, _
            ByRef Cancel As Boolean _
        ) Handles _MsItem.Forward

        Try
            BeforeClose(Cancel)
            If Cancel = False Then
                _DontCallCategorizerAgain = True
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only a change to the Categories property does anything. The panel for this inspector is
    ''' refreshed only when its QCCtrl and task pane both exist and the pane is visible. Any
    ''' exception is logged and swallowed, since this event cannot be cancelled.
    ''' </summary>
    Private Sub _MsItem_PropertyChange _
        ( _
            ByVal Name As String _
        ) Handles _MsItem.PropertyChange

        Try
            If Name = "Categories" Then
                Dim ai As ThisApp.Inspector = GetAppInspector()
                Dim ctrl As QCCtrl = ai.QcCtrl
                Dim cp As Microsoft.Office.Core.CustomTaskPane = ai.TaskPane

                If Not ctrl Is Nothing AndAlso Not cp Is Nothing AndAlso cp.Visible Then
                    ctrl.ShowData(ai, False, False, True, False)
                End If
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Same flow as Forward: the check runs first, and the flag is set only when the reply was not
    ''' cancelled.
    ''' </summary>
    Private Sub _MsItem_Reply _
        ( _
            ByVal Response As Object, _
            ByRef Cancel As Boolean _
        ) Handles _MsItem.Reply

        Try
            BeforeClose(Cancel)
            If Cancel = False Then
                _DontCallCategorizerAgain = True
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the check but never sets the flag, unlike Reply and Forward. A later Close of the saved
    ''' original therefore still runs the check.
    ''' </summary>
    Private Sub _MsItem_ReplyAll _
        ( _
            ByVal Response As Object, _
            ByRef Cancel As Boolean _
        ) Handles _MsItem.ReplyAll

        Try
            BeforeClose(Cancel)
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Always runs the check. If it sets Cancel, Outlook does not send the item.
    ''' </summary>
    Private Sub _MsItem_Send _
        ( _
            ByRef Cancel As Boolean _
        ) Handles _MsItem.Send

        Try
            BeforeClose(Cancel)
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try

    End Sub

    ''' <summary>
    ''' _Key ties this item to its entry in PrideTorOutlook.Inspectors. BeforeClose and
    ''' PropertyChange both find the inspector through it.
    ''' </summary>
    Private Function GetVbInspector() As PrideTorOutlook.Inspector
        Return PrideTorOutlook.Inspectors.Item(_Key)
    End Function

    ''' <summary>
    ''' Turns the key lookup into the app-level inspector and returns Nothing when no inspector is
    ''' registered under _Key. PropertyChange relies on this for its QCCtrl and task pane.
    ''' </summary>
    Private Function GetAppInspector() As ThisApp.Inspector
        Dim vbIns As PrideTorOutlook.Inspector = GetVbInspector()
        If vbIns Is Nothing Then
            Return Nothing
        Else
            Return vbIns.AppInspector
        End If
    End Function

    ''' <summary>
    ''' Assigning obj to the WithEvents field attaches the Handles methods to this Outlook item.
    ''' Events arrive from then until Dispose clears the field. Failures are logged rather than
    ''' thrown to the caller.
    ''' </summary>
    Friend Sub New _
        ( _
            ByVal obj As Microsoft.Office.Interop.Outlook.ReportItem, _
            ByVal key As String _
        )

        Try
            _MsItem = obj
            _Key = key
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try

    End Sub


    ''' <summary>
    ''' Exposes the wrapped Outlook object untyped through IOutlookItem. After Dispose it returns
    ''' Nothing.
    ''' </summary>
    Public ReadOnly Property MsItem() As Object Implements PrideTor.IOutlookItem.MsItem
        Get
            Return _MsItem
        End Get
    End Property

    End Class

    ''' <summary>
    ''' Wraps an Outlook SharingItem with the same event flow as ReportItem. The only difference is
    ''' its Send handler, which looks at DeleteAfterSubmit.
    ''' </summary>
    Friend Class SharingItem : Implements PrideTor.IOutlookItem, IDisposable

    ''' <summary>
    ''' The Handles clauses below can attach only because this field is declared WithEvents.
    ''' Reassigning it moves them to the new object, and setting it to Nothing detaches them.
    ''' </summary>
    WithEvents _MsItem As Microsoft.Office.Interop.Outlook.SharingItem
    Dim _Key As String = ""
    Dim _CatReminder As New CategoryReminder
    Dim _DontCallCategorizerAgain As Boolean = false
    ''' <summary>
    ''' Guards Dispose(Boolean) so the release runs once.
    ''' </summary>
    Protected disposed As Boolean = False

    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            If disposing Then
                ' dispose managed resources
                Try
                    _MsItem = Nothing
                    _CatReminder = Nothing
                Catch ex As Exception
                    PrideTor.Log.WriteMsg(ex)
                End Try
            End If

        End If
        Me.disposed = true
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Private Overloads Sub BeforeClose _
        ( _
            ByRef Cancel As Boolean _
        )

        ' Skipped while the add-in unloads, so shutdown closes are never held up by the check.
        If Not PrideTorOutlook.UnloadingAddin Then
            _CatReminder.ExecuteForInspector(GetVbInspector, Cancel)
        End If

    End Sub

    ''' <summary>
    ''' Uses the same decision as ReportItem: no check for a saved item without an EntryID, or after
    ''' an uncancelled Reply or Forward; always a check for an unsaved item.
    ''' </summary>
    Private Sub _MsItem_Close _
        ( _
            ByRef Cancel As Boolean _
        ) Handles _MsItem.Close

        Dim bSaved As Boolean

        Dim closeAway As Boolean = True
        Try
            bSaved = _MsItem.Saved
        Catch ex As Exception
            closeAway = False
            ' If Saved cannot be read, the close is let through uncancelled.
            Cancel = False
        End Try

        If closeAway Then
            Try
                If bSaved Then
                    Dim bNewItem As Boolean
                    Dim EntryID As String = _MsItem.EntryID

                    bNewItem = EntryID Is Nothing OrElse EntryID.Length <= 0

                    If Not bNewItem Then
                        If Not _DontCallCategorizerAgain Then
                            BeforeClose(Cancel)
                        End If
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

    Private Sub _MsItem_Forward _
        ( _
            ByVal Forward As Object, _
            ByRef Cancel As Boolean _
        ) Handles _MsItem.Forward

        Try
            BeforeClose(Cancel)
            ' Cancel is read back after BeforeClose, so the flag reflects what the check decided.
            If Cancel = False Then
                _DontCallCategorizerAgain = True
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub

    Private Sub _MsItem_PropertyChange _
        ( _
            ByVal Name As String _
        ) Handles _MsItem.PropertyChange

        Try
            ' Other property names fall straight through.
            If Name = "Categories" Then
                Dim ai As ThisApp.Inspector = GetAppInspector()
                Dim ctrl As QCCtrl = ai.QcCtrl
                Dim cp As Microsoft.Office.Core.CustomTaskPane = ai.TaskPane

                If Not ctrl Is Nothing AndAlso Not cp Is Nothing AndAlso cp.Visible Then
                    ctrl.ShowData(ai, False, False, True, False)
                End If
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try

    End Sub

    Private Sub _MsItem_Reply _
        ( _
            ByVal Response As Object, _
            ByRef Cancel As Boolean _
        ) Handles _MsItem.Reply

        Try
            BeforeClose(Cancel)
            If Cancel = False Then
                _DontCallCategorizerAgain = True
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' ReplyAll leaves the flag untouched, so only Reply and Forward suppress the later Close
    ''' check.
    ''' </summary>
    Private Sub _MsItem_ReplyAll _
        ( _
            ByVal Response As Object, _
            ByRef Cancel As Boolean _
        ) Handles _MsItem.ReplyAll

        Try
            BeforeClose(Cancel)
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' When DeleteAfterSubmit is True, Outlook keeps no copy after sending, so the check is skipped
    ''' and the send goes ahead. Otherwise the check runs and may cancel the send.
    ''' </summary>
    Private Sub _MsItem_Send _
        ( _
            ByRef Cancel As Boolean _
        ) Handles _MsItem.Send

        Try
            If Not _MsItem.DeleteAfterSubmit Then
                BeforeClose(Cancel)
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Returns whatever PrideTorOutlook.Inspectors holds for _Key. GetAppInspector handles the
    ''' Nothing case.
    ''' </summary>
    Private Function GetVbInspector() As PrideTorOutlook.Inspector
        Return PrideTorOutlook.Inspectors.Item(_Key)
    End Function

    Private Function GetAppInspector() As ThisApp.Inspector
        Dim vbIns As PrideTorOutlook.Inspector = GetVbInspector()
        If vbIns Is Nothing Then
            Return Nothing
        Else
            Return vbIns.AppInspector
        End If
    End Function

    ''' <summary>
    ''' Stores the sharing item and its inspector key. The WithEvents assignment is what starts
    ''' event delivery.
    ''' </summary>
    Friend Sub New _
        ( _
            ByVal obj As Microsoft.Office.Interop.Outlook.SharingItem, _
            ByVal key As String _
        )

        Try
            _MsItem = obj
            _Key = key
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try

    End Sub


    ''' <summary>
    ''' Returns the SharingItem typed as Object, as IOutlookItem requires.
    ''' </summary>
    Public ReadOnly Property MsItem() As Object Implements PrideTor.IOutlookItem.MsItem
        Get
            Return _MsItem
        End Get
    End Property

    End Class

    ''' <summary>
    ''' Wraps an Outlook TaskItem. Its event handling matches ReportItem's, including a Send that
    ''' always runs the check.
    ''' </summary>
    Friend Class TaskItem : Implements PrideTor.IOutlookItem, IDisposable

    WithEvents _MsItem As Microsoft.Office.Interop.Outlook.TaskItem
    Dim _Key As String = ""
    ''' <summary>
    ''' Released in Dispose, along with the item reference.
    ''' </summary>
    Dim _CatReminder As New CategoryReminder
    Dim _DontCallCategorizerAgain As Boolean = false
    Protected disposed As Boolean = False

    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            If disposing Then
                ' dispose managed resources
                Try
                    _MsItem = Nothing
                    _CatReminder = Nothing
                Catch ex As Exception
                    PrideTor.Log.WriteMsg(ex)
                End Try
            End If

        End If
        Me.disposed = true
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Private Overloads Sub BeforeClose _
        ( _
            ByRef Cancel As Boolean _
        )

        ' UnloadingAddin is a shared switch. While it is True, every handler in this wrapper lets
        ' its event through unchecked.
        If Not PrideTorOutlook.UnloadingAddin Then
            _CatReminder.ExecuteForInspector(GetVbInspector, Cancel)
        End If

    End Sub

    ''' <summary>
    ''' Unsaved task: the check always runs. Saved task with an EntryID: it runs only while the flag
    ''' is False. Saved task without an EntryID: the close goes ahead.
    ''' </summary>
    Private Sub _MsItem_Close _
        ( _
            ByRef Cancel As Boolean _
        ) Handles _MsItem.Close

        Dim bSaved As Boolean

        Dim closeAway As Boolean = True
        Try
            bSaved = _MsItem.Saved
        Catch ex As Exception
            closeAway = False
            Cancel = False
        End Try

        If closeAway Then
            Try
                If bSaved Then
                    Dim bNewItem As Boolean
                    Dim EntryID As String = _MsItem.EntryID

                    bNewItem = EntryID Is Nothing OrElse EntryID.Length <= 0

                    If Not bNewItem Then
                        If Not _DontCallCategorizerAgain Then
                            BeforeClose(Cancel)
                        End If
                    End If
                Else
                    BeforeClose(Cancel)
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
                ' A failure during the check never blocks the task inspector from closing.
                Cancel = False
            End Try
        End If
    End Sub

    Private Sub _MsItem_Forward _
        ( _
            ByVal Forward As Object, _
            ByRef Cancel As Boolean _
        ) Handles _MsItem.Forward

        Try
            BeforeClose(Cancel)
            ' Only an uncancelled forward sets the flag.
            If Cancel = False Then
                _DontCallCategorizerAgain = True
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub

    Private Sub _MsItem_PropertyChange _
        ( _
            ByVal Name As String _
        ) Handles _MsItem.PropertyChange

        Try
            If Name = "Categories" Then
                ' The inspector is found again on each change rather than cached, so it follows
                ' whatever is registered under _Key at that moment.
                Dim ai As ThisApp.Inspector = GetAppInspector()
                Dim ctrl As QCCtrl = ai.QcCtrl
                Dim cp As Microsoft.Office.Core.CustomTaskPane = ai.TaskPane

                If Not ctrl Is Nothing AndAlso Not cp Is Nothing AndAlso cp.Visible Then
                    ctrl.ShowData(ai, False, False, True, False)
                End If
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try

    End Sub

    Private Sub _MsItem_Reply _
        ( _
            ByVal Response As Object, _
            ByRef Cancel As Boolean _
        ) Handles _MsItem.Reply

        Try
            BeforeClose(Cancel)
            ' Only an uncancelled reply sets the flag.
            If Cancel = False Then
                _DontCallCategorizerAgain = True
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub

    Private Sub _MsItem_ReplyAll _
        ( _
            ByVal Response As Object, _
            ByRef Cancel As Boolean _
        ) Handles _MsItem.ReplyAll

        Try
            ' Checked on ReplyAll, but the flag is not changed.
            BeforeClose(Cancel)
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub

    Private Sub _MsItem_Send _
        ( _
            ByRef Cancel As Boolean _
        ) Handles _MsItem.Send

        Try
            ' The task is checked on every send, with no DeleteAfterSubmit test.
            BeforeClose(Cancel)
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try

    End Sub

    Private Function GetVbInspector() As PrideTorOutlook.Inspector
        Return PrideTorOutlook.Inspectors.Item(_Key)
    End Function

    ''' <summary>
    ''' Returns Nothing if no inspector is registered under this task's key.
    ''' </summary>
    Private Function GetAppInspector() As ThisApp.Inspector
        Dim vbIns As PrideTorOutlook.Inspector = GetVbInspector()
        If vbIns Is Nothing Then
            Return Nothing
        Else
            Return vbIns.AppInspector
        End If
    End Function

    ''' <summary>
    ''' Wires the task item's events by assigning it to the WithEvents field, and records its
    ''' inspector key.
    ''' </summary>
    Friend Sub New _
        ( _
            ByVal obj As Microsoft.Office.Interop.Outlook.TaskItem, _
            ByVal key As String _
        )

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
    ''' Wraps an Outlook TaskRequestItem with the same Close, Send, Reply, ReplyAll, Forward and
    ''' Categories handling as TaskItem.
    ''' </summary>
    Friend Class TaskRequestItem : Implements PrideTor.IOutlookItem, IDisposable

    WithEvents _MsItem As Microsoft.Office.Interop.Outlook.TaskRequestItem
    Dim _Key As String = ""
    Dim _CatReminder As New CategoryReminder
    ''' <summary>
    ''' Starts False, so the first Close of a saved request runs the check unless a Reply or Forward
    ''' passed it first.
    ''' </summary>
    Dim _DontCallCategorizerAgain As Boolean = false
    Protected disposed As Boolean = False

    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            If disposing Then
                ' dispose managed resources
                Try
                    ' Clearing the WithEvents field unhooks the request's event handlers.
                    _MsItem = Nothing
                    _CatReminder = Nothing
                Catch ex As Exception
                    PrideTor.Log.WriteMsg(ex)
                End Try
            End If

        End If
        Me.disposed = true
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Private Overloads Sub BeforeClose _
        ( _
            ByRef Cancel As Boolean _
        )

        If Not PrideTorOutlook.UnloadingAddin Then
            ' Any change CategoryReminder makes to Cancel reaches Outlook through the handler that
            ' called this.
            _CatReminder.ExecuteForInspector(GetVbInspector, Cancel)
        End If

    End Sub

    Private Sub _MsItem_Close _
        ( _
            ByRef Cancel As Boolean _
        ) Handles _MsItem.Close

        Dim bSaved As Boolean

        Dim closeAway As Boolean = True
        Try
            ' If reading Saved throws, the handler skips the check and forces Cancel to False.
            bSaved = _MsItem.Saved
        Catch ex As Exception
            closeAway = False
            Cancel = False
        End Try

        If closeAway Then
            Try
                If bSaved Then
                    Dim bNewItem As Boolean
                    Dim EntryID As String = _MsItem.EntryID

                    ' A request without an EntryID counts as new, and closing it skips the check.
                    bNewItem = EntryID Is Nothing OrElse EntryID.Length <= 0

                    If Not bNewItem Then
                        If Not _DontCallCategorizerAgain Then
                            BeforeClose(Cancel)
                        End If
                    End If
                Else
                    BeforeClose(Cancel)
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
                ' Errors while checking let the close proceed.
                Cancel = False
            End Try
        End If
    End Sub

    Private Sub _MsItem_Forward _
        ( _
            ByVal Forward As Object, _
            ByRef Cancel As Boolean _
        ) Handles _MsItem.Forward

        Try
            BeforeClose(Cancel)
            ' The flag is set only when the forward was not cancelled.
            If Cancel = False Then
                _DontCallCategorizerAgain = True
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub

    Private Sub _MsItem_PropertyChange _
        ( _
            ByVal Name As String _
        ) Handles _MsItem.PropertyChange

        Try
            If Name = "Categories" Then
                Dim ai As ThisApp.Inspector = GetAppInspector()
                Dim ctrl As QCCtrl = ai.QcCtrl
                Dim cp As Microsoft.Office.Core.CustomTaskPane = ai.TaskPane

                ' The refresh needs both the control and a visible task pane. If either is
                ' missing, the change is ignored.
                If Not ctrl Is Nothing AndAlso Not cp Is Nothing AndAlso cp.Visible Then
                    ctrl.ShowData(ai, False, False, True, False)
                End If
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try

    End Sub

    Private Sub _MsItem_Reply _
        ( _
            ByVal Response As Object, _
            ByRef Cancel As Boolean _
        ) Handles _MsItem.Reply

        Try
            BeforeClose(Cancel)
            ' The flag is set only when the reply was not cancelled.
            If Cancel = False Then
                _DontCallCategorizerAgain = True
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub

    Private Sub _MsItem_ReplyAll _
        ( _
            ByVal Response As Object, _
            ByRef Cancel As Boolean _
        ) Handles _MsItem.ReplyAll

        Try
            ' ReplyAll runs the check but does not set the flag.
            BeforeClose(Cancel)
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub

    Private Sub _MsItem_Send _
        ( _
            ByRef Cancel As Boolean _
        ) Handles _MsItem.Send

        Try
            ' The check runs on every send, and setting Cancel stops it.
            BeforeClose(Cancel)
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try

    End Sub

    Private Function GetVbInspector() As PrideTorOutlook.Inspector
        Return PrideTorOutlook.Inspectors.Item(_Key)
    End Function

    Private Function GetAppInspector() As ThisApp.Inspector
        Dim vbIns As PrideTorOutlook.Inspector = GetVbInspector()
        If vbIns Is Nothing Then
            Return Nothing
        Else
            ' AppInspector of the registered inspector. PropertyChange reads QcCtrl and TaskPane
            ' from it.
            Return vbIns.AppInspector
        End If
    End Function

    ''' <summary>
    ''' Stores the request and key, and attaches the event handlers through the WithEvents
    ''' assignment.
    ''' </summary>
    Friend Sub New _
        ( _
            ByVal obj As Microsoft.Office.Interop.Outlook.TaskRequestItem, _
            ByVal key As String _
        )

        Try
            _MsItem = obj
            _Key = key
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try

    End Sub


    ''' <summary>
    ''' Returns the wrapped TaskRequestItem typed as Object. After Dispose it returns Nothing.
    ''' </summary>
    Public ReadOnly Property MsItem() As Object Implements PrideTor.IOutlookItem.MsItem
        Get
            Return _MsItem
        End Get
    End Property

    End Class

    Partial Friend Class TaskRequestAcceptItem : Implements PrideTor.IOutlookItem, IDisposable

    End Class

#End Region

End Class

' Wraps open Outlook document, journal, meeting, note, post and report items so that their COM
' events reach the add-in's category reminder and quick-category task pane. Each wrapper holds its
' item in a WithEvents field, and most also hold a key that finds the item's inspector in
' PrideTorOutlook.Inspectors. Closing-type events (Close, Send, Reply, ReplyAll, Forward) run
' through BeforeClose, which passes the inspector and Outlook's by-reference Cancel flag to a
' CategoryReminder. A Categories property change redraws the pane control when the pane is
' visible. After a Reply or Forward goes through, a per-wrapper flag stops a later Close of the
' saved item from running the reminder a second time.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core

Partial Class ThisApp

    'Document, Journal, Meeting, Note, Report

    Partial Friend Class DocumentItem
        Implements PrideTor.IOutlookItem 'PrideTor-Ref

#Region "IDisposable-Ref"
        ''' <summary>
        ''' _Key selects this item's inspector in PrideTorOutlook.Inspectors, and the reminder and
        ''' the pane refresh both depend on it.
        ''' </summary>
        Private _Key As String = ""
        Private _CatReminder As New CategoryReminder
        ''' <summary>
        ''' Becomes True once a Reply or Forward has passed BeforeClose without being cancelled.
        ''' Nothing in the wrapper resets it, so it stays True for the wrapper's lifetime.
        ''' </summary>
        Private _DontCallCategorizerAgain As Boolean = False

        Protected disposed As Boolean = False
#End Region

        ''' <summary>
        ''' BeforeClose receives Cancel by reference. The flag is set only when Cancel comes back
        ''' False, so a cancelled forward does not suppress the reminder on a later close.
        ''' </summary>
        Private Sub _MsItem_Forward(ByVal Forward As Object, ByRef Cancel As Boolean) Handles _MsItem.Forward
            Try
                BeforeClose(Cancel)
                If Not Cancel Then
                    _DontCallCategorizerAgain = True
                End If
            Catch ex As System.Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
        ''' <summary>
        ''' Only the "Categories" property matters here; every other property name is ignored.
        ''' </summary>
        Private Sub _MsItem_PropertyChange(ByVal Name As String) Handles _MsItem.PropertyChange
            Try
                If Name = "Categories" Then
                    ' When GetAppInspector returns Nothing, the member access below raises an
                    ' exception. The Catch only logs it, so the change is not shown in the pane.
                    Dim AppIns = Me.GetAppInspector
                    Dim cc As QCCtrl = AppIns.QcCtrl
                    Dim tp As CustomTaskPane = AppIns.TaskPane

                    ' The control is redrawn only when both the QCCtrl and the task pane exist and
                    ' the pane is visible, so a hidden pane is never refreshed.
                    If cc IsNot Nothing AndAlso tp IsNot Nothing AndAlso _
                        tp.Visible = True Then
                        cc.ShowData(AppIns, False, False, True, False)
                    End If
                End If
            Catch ex As System.Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
        Private Sub _MsItem_Reply(ByVal Response As Object, ByRef Cancel As Boolean) Handles _MsItem.Reply
            Try
                BeforeClose(Cancel)
                If Not Cancel Then
                    _DontCallCategorizerAgain = True
                End If
            Catch ex As System.Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
        ''' <summary>
        ''' Unlike Reply and Forward, ReplyAll leaves _DontCallCategorizerAgain unchanged, so a
        ''' later Close of the saved item can run the reminder again.
        ''' </summary>
        Private Sub _MsItem_ReplyAll(ByVal Response As Object, ByRef Cancel As Boolean) Handles _MsItem.ReplyAll
            Try
                BeforeClose(Cancel)
            Catch ex As System.Exception
                PrideTor.Log.WriteMsg(ex)
            End Try

        End Sub
        ''' <summary>
        ''' Send also leaves the flag unchanged. If an exception occurs, it is logged, and Cancel
        ''' keeps whatever value BeforeClose had set before the failure.
        ''' </summary>
        Private Sub _MsItem_Send(ByRef Cancel As Boolean) Handles _MsItem.Send
            Try
                BeforeClose(Cancel)
            Catch ex As System.Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Looks the inspector up by _Key on every call instead of caching it, so the result always
        ''' reflects the current contents of PrideTorOutlook.Inspectors.
        ''' </summary>
        Private Function GetVbInspector() As PrideTorOutlook.Inspector

            Dim vbInsp = PrideTorOutlook.Inspectors.Item(_Key)
            Return vbInsp


        End Function
        ''' <summary>
        ''' Steps from the PrideTor inspector to the application's ThisApp.Inspector, which carries
        ''' the QCCtrl and the task pane. Returns Nothing when the lookup by key finds no inspector.
        ''' </summary>
        Private Function GetAppInspector() As CategoryManager.ThisApp.Inspector
            Dim vbInsp = GetVbInspector()
            If vbInsp IsNot Nothing Then
                Dim appInsp = vbInsp.AppInspector
                Return appInsp
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' key must match the registration key in PrideTorOutlook.Inspectors. Assignment errors are
        ''' only logged.
        ''' </summary>
        Friend Sub New(ByVal obj As Outlook.DocumentItem, ByVal key As String)
            Try
                ' Assigning the WithEvents field is what attaches this wrapper's Handles methods
                ' to the Outlook item's events.
                _MsItem = obj
                _Key = key

            Catch ex As System.Exception
                PrideTor.Log.WriteMsg(ex)
            End Try


        End Sub


        ''' <summary>
        ''' Returns the wrapped Outlook item typed as Object, so callers of PrideTor.IOutlookItem
        ''' can handle every item kind the same way.
        ''' </summary>
        Public ReadOnly Property MsItem() As Object Implements PrideTor.IOutlookItem.MsItem
            Get
                Return _MsItem
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Journal wrapper with the full handler set (Close, Send, Reply, ReplyAll, Forward and
    ''' PropertyChange) and an IDisposable implementation that releases the item.
    ''' </summary>
    Friend Class JournalItem
        Implements PrideTor.IOutlookItem, IDisposable 'PrideTor-Ref

#Region "IDisposable-Ref"
        Private _Key As String = ""
        Private _CatReminder As New CategoryReminder
        Private _DontCallCategorizerAgain As Boolean = False

        Protected disposed As Boolean = False
#Region "IDisposable Support"

        ''' <summary>
        ''' Releases references only on the first call made with disposing True. disposed is set
        ''' True even when disposing is False, and after that any later call does nothing.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not disposed Then
                If disposing Then
                    ' free other state (managed objects).
                    Try
                        ' Setting a WithEvents field to Nothing also detaches the Handles methods
                        ' from the old item, so no further events reach this wrapper.
                        _MsItem = Nothing
                        _CatReminder = Nothing

                    Catch ex As System.Exception
                        PrideTor.Log.WriteMsg(ex)
                    End Try

                End If

            End If
            Me.disposed = True
        End Sub

        ' This code added to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region
#End Region


        ''' <summary>
        ''' The wrapped journal. WithEvents lets the Handles clauses below receive its Close,
        ''' Forward, PropertyChange, Reply, ReplyAll and Send events.
        ''' </summary>
        Private WithEvents _MsItem As Outlook.JournalItem

        ''' <summary>
        ''' Shared gate for every closing-type event. While the add-in is unloading, the reminder is
        ''' skipped and Cancel keeps the value Outlook passed in, so unloading never blocks a close.
        ''' Otherwise, the inspector found by the current key and Cancel are handed to the
        ''' CategoryReminder.
        ''' </summary>
        Private Sub BeforeClose(ByRef Cancel As Boolean)
            If PrideTorOutlook.UnloadingAddin Then
                Exit Sub
            End If
            _CatReminder.ExecuteForInspector(GetVbInspector, Cancel)
        End Sub
        ''' <summary>
        ''' Decides whether the reminder runs on close. Reading Saved can throw; in that case Cancel
        ''' is forced False and nothing else happens, so the close goes ahead. An unsaved item
        ''' always goes through BeforeClose. A saved item goes through it only if it has a non-empty
        ''' EntryID and no earlier Reply or Forward has set _DontCallCategorizerAgain.
        ''' </summary>
        Private Sub _MsItem_Close(ByRef Cancel As Boolean) Handles _MsItem.Close
            'When sending an item while another is open the send event is raised and then
            'the close event of the other item is risen, which saves that old item!!
            Dim Saved As Boolean
            Dim noError = True
            Try
                Saved = _MsItem.Saved
            Catch ex As System.Exception
                noError = False
                Cancel = False
            End Try
            If noError Then
                Try
                    'new and saved and MailItem: was sent!
                    If Saved Then
                        Dim entryId = _MsItem.EntryID
                        ' Outlook gives an item an EntryID once it has been saved to a store, so a
                        ' Nothing or empty value means the item has not been stored yet.
                        If entryId IsNot Nothing AndAlso entryId.Length > 0 Then
                            ' Example: the user replies and the reminder does not cancel, so the
                            ' flag is True. When the journal later closes with Saved True and
                            ' EntryID set, this test is False, and the reminder does not run
                            ' again.
                            If Not _DontCallCategorizerAgain Then
                                BeforeClose(Cancel)
                            End If
                        End If
                    Else

                        ' An unsaved item gets the reminder regardless of the flag, even after a
                        ' reply or forward.
                        BeforeClose(Cancel)

                    End If
                Catch ex As System.Exception
                    PrideTor.Log.WriteMsg(ex)
                    ' Forcing Cancel to False here means an exception in the checks or in the
                    ' reminder never keeps the item open.
                    Cancel = False
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Same rule as the other wrappers: the flag is set only when BeforeClose leaves Cancel
        ''' False.
        ''' </summary>
        Private Sub _MsItem_Forward(ByVal Forward As Object, ByRef Cancel As Boolean) Handles _MsItem.Forward
            Try
                BeforeClose(Cancel)
                If Not Cancel Then
                    _DontCallCategorizerAgain = True
                End If
            Catch ex As System.Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
        ''' <summary>
        ''' Redraws the pane control only for a Categories change, and only while the pane is
        ''' visible. A failed inspector lookup ends in the logged Catch.
        ''' </summary>
        Private Sub _MsItem_PropertyChange(ByVal Name As String) Handles _MsItem.PropertyChange
            Try
                If Name = "Categories" Then
                    Dim AppIns = Me.GetAppInspector
                    Dim cc As QCCtrl = AppIns.QcCtrl
                    Dim tp As CustomTaskPane = AppIns.TaskPane

                    If cc IsNot Nothing AndAlso tp IsNot Nothing AndAlso _
                        tp.Visible = True Then
                        cc.ShowData(AppIns, False, False, True, False)
                    End If
                End If
            Catch ex As System.Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
        ''' <summary>
        ''' A reply that goes through sets the flag, which suppresses the reminder on a later Close
        ''' of the saved journal.
        ''' </summary>
        Private Sub _MsItem_Reply(ByVal Response As Object, ByRef Cancel As Boolean) Handles _MsItem.Reply
            Try
                BeforeClose(Cancel)
                If Not Cancel Then
                    _DontCallCategorizerAgain = True
                End If
            Catch ex As System.Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
        ''' <summary>
        ''' Does not set the flag, so the reminder can run again when the item later closes.
        ''' </summary>
        Private Sub _MsItem_ReplyAll(ByVal Response As Object, ByRef Cancel As Boolean) Handles _MsItem.ReplyAll
            Try
                BeforeClose(Cancel)
            Catch ex As System.Exception
                PrideTor.Log.WriteMsg(ex)
            End Try

        End Sub
        Private Sub _MsItem_Send(ByRef Cancel As Boolean) Handles _MsItem.Send
            Try
                BeforeClose(Cancel)
            Catch ex As System.Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Each call looks the inspector up again by _Key, so it reflects the registry's current
        ''' state.
        ''' </summary>
        Private Function GetVbInspector() As PrideTorOutlook.Inspector

            Dim vbInsp = PrideTorOutlook.Inspectors.Item(_Key)
            Return vbInsp


        End Function
        Private Function GetAppInspector() As CategoryManager.ThisApp.Inspector
            Dim vbInsp = GetVbInspector()
            If vbInsp IsNot Nothing Then
                Dim appInsp = vbInsp.AppInspector
                Return appInsp
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' key must be the key the inspector is registered under in PrideTorOutlook.Inspectors,
        ''' because every inspector lookup uses it. An exception here is only logged, and the
        ''' instance is left partly set up.
        ''' </summary>
        Friend Sub New(ByVal obj As Outlook.JournalItem, ByVal key As String)
            Try
                _MsItem = obj
                _Key = key

            Catch ex As System.Exception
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
    ''' Meeting wrapper with the same close, reply, forward and category-refresh logic as the
    ''' journal wrapper. Its Send handler runs the reminder only when a sent copy is kept.
    ''' </summary>
    Friend Class MeetingItem
        Implements PrideTor.IOutlookItem, IDisposable 'PrideTor-Ref

#Region "IDisposable-Ref"
        Private _Key As String = ""
        Private _CatReminder As New CategoryReminder
        Private _DontCallCategorizerAgain As Boolean = False

        Protected disposed As Boolean = False
#Region "IDisposable Support"

        ''' <summary>
        ''' First call with disposing True clears the item and the reminder. Every call marks the
        ''' instance disposed, so repeat calls do nothing.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not disposed Then
                If disposing Then
                    ' free other state (managed objects).
                    Try
                        ' Clearing the WithEvents field unhooks all of the meeting's event
                        ' handlers.
                        _MsItem = Nothing
                        _CatReminder = Nothing

                    Catch ex As System.Exception
                        PrideTor.Log.WriteMsg(ex)
                    End Try

                End If

            End If
            Me.disposed = True
        End Sub

        ' This code added to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region
#End Region


        ''' <summary>
        ''' The wrapped meeting item, whose events are routed to the Handles methods below.
        ''' </summary>
        Private WithEvents _MsItem As Outlook.MeetingItem

        ''' <summary>
        ''' Skips the reminder during add-in unload and leaves Cancel untouched. Otherwise, it looks
        ''' up the inspector and lets the CategoryReminder act on Cancel.
        ''' </summary>
        Private Sub BeforeClose(ByRef Cancel As Boolean)
            If PrideTorOutlook.UnloadingAddin Then
                Exit Sub
            End If
            _CatReminder.ExecuteForInspector(GetVbInspector, Cancel)
        End Sub
        ''' <summary>
        ''' Same decision as the journal wrapper. Unsaved items always go through BeforeClose. Saved
        ''' items go through it only with a non-empty EntryID and with the flag still False. A
        ''' failure reading Saved, or in the checks, sets Cancel to False.
        ''' </summary>
        Private Sub _MsItem_Close(ByRef Cancel As Boolean) Handles _MsItem.Close
            'When sending an item while another is open the send event is raised and then
            'the close event of the other item is risen, which saves that old item!!
            Dim Saved As Boolean
            Dim noError = True
            Try
                Saved = _MsItem.Saved
            Catch ex As System.Exception
                noError = False
                Cancel = False
            End Try
            If noError Then
                Try
                    'new and saved and MailItem: was sent!
                    If Saved Then
                        Dim entryId = _MsItem.EntryID
                        ' A Nothing or empty EntryID means the meeting has not been stored, so a
                        ' Saved item without one skips the reminder.
                        If entryId IsNot Nothing AndAlso entryId.Length > 0 Then
                            If Not _DontCallCategorizerAgain Then
                                BeforeClose(Cancel)
                            End If
                        End If
                    Else

                        BeforeClose(Cancel)

                    End If
                Catch ex As System.Exception
                    PrideTor.Log.WriteMsg(ex)
                    ' Cancel is forced False so that an exception never holds the meeting open.
                    Cancel = False
                End Try
            End If
        End Sub

        ''' <summary>
        ''' The flag is set only if BeforeClose lets the forward proceed.
        ''' </summary>
        Private Sub _MsItem_Forward(ByVal Forward As Object, ByRef Cancel As Boolean) Handles _MsItem.Forward
            Try
                BeforeClose(Cancel)
                If Not Cancel Then
                    _DontCallCategorizerAgain = True
                End If
            Catch ex As System.Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
        ''' <summary>
        ''' Only Categories changes trigger a redraw, and only while both the control and the pane
        ''' exist and the pane is visible.
        ''' </summary>
        Private Sub _MsItem_PropertyChange(ByVal Name As String) Handles _MsItem.PropertyChange
            Try
                If Name = "Categories" Then
                    Dim AppIns = Me.GetAppInspector
                    Dim cc As QCCtrl = AppIns.QcCtrl
                    Dim tp As CustomTaskPane = AppIns.TaskPane

                    If cc IsNot Nothing AndAlso tp IsNot Nothing AndAlso _
                        tp.Visible = True Then
                        cc.ShowData(AppIns, False, False, True, False)
                    End If
                End If
            Catch ex As System.Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
        ''' <summary>
        ''' A reply that is not cancelled sets the flag, so the reminder is skipped on a later close
        ''' of the stored item.
        ''' </summary>
        Private Sub _MsItem_Reply(ByVal Response As Object, ByRef Cancel As Boolean) Handles _MsItem.Reply
            Try
                BeforeClose(Cancel)
                If Not Cancel Then
                    _DontCallCategorizerAgain = True
                End If
            Catch ex As System.Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
        ''' <summary>
        ''' ReplyAll runs the reminder but does not set the flag.
        ''' </summary>
        Private Sub _MsItem_ReplyAll(ByVal Response As Object, ByRef Cancel As Boolean) Handles _MsItem.ReplyAll
            Try
                BeforeClose(Cancel)
            Catch ex As System.Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
        ''' <summary>
        ''' Runs the reminder only when DeleteAfterSubmit is False, that is, when Outlook keeps a
        ''' sent copy of the meeting. When it is True, the send proceeds with Cancel unchanged.
        ''' Exceptions are logged without changing Cancel.
        ''' </summary>
        Private Sub _MsItem_Send(ByRef Cancel As Boolean) Handles _MsItem.Send
            Try
                'When a recipient has responded to a Meeting Request, that recipient will receive the responding email and the copy of 
                'the meeting stored in his own calendar. If I open this copy from the calendar on the recipient's side, and change anything on it (e.g. categories), aside from 
                'that, the copy in the calendar also acts exactly like a normal mail in the inbox (it displays markers, unread messages appear bold, etc.), 
                'when the email type is how setup you can still SEND/RESEND this mail to other person from calendar... 
                'Non-MailItems do not have a send event, except MeetingItems in some other case.

                'In my opinion categorizing when user RESPONDS to meeting request would be more natural then categorizing when I invite someone to meeting, 
                'which never happens.

                If _MsItem.DeleteAfterSubmit = False Then BeforeClose(Cancel)
            Catch ex As System.Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        Private Function GetVbInspector() As PrideTorOutlook.Inspector

            Dim vbInsp = PrideTorOutlook.Inspectors.Item(_Key)
            Return vbInsp


        End Function
        ''' <summary>
        ''' Returns the application inspector that holds the QCCtrl and task pane, or Nothing when
        ''' no inspector is registered under _Key.
        ''' </summary>
        Private Function GetAppInspector() As CategoryManager.ThisApp.Inspector
            Dim vbInsp = GetVbInspector()
            If vbInsp IsNot Nothing Then
                Dim appInsp = vbInsp.AppInspector
                Return appInsp
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' key must match the meeting's registration in PrideTorOutlook.Inspectors. An exception
        ''' during assignment is only logged.
        ''' </summary>
        Friend Sub New(ByVal obj As Outlook.MeetingItem, ByVal key As String)
            Try
                _MsItem = obj
                _Key = key

            Catch ex As System.Exception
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
    ''' Note wrapper that keeps only the item and its key. It declares no event handlers and no
    ''' CategoryReminder, so note windows get neither a reminder nor a pane refresh from this class.
    ''' </summary>
    Friend Class NoteItem
        Implements PrideTor.IOutlookItem, IDisposable 'PrideTor-Ref

#Region "IDisposable-Ref"
        Private _Key As String = ""


        Protected disposed As Boolean = False
#Region "IDisposable Support"

        ''' <summary>
        ''' Clears only the item on the first call with disposing True, because a note has no
        ''' reminder to release. disposed is set on every call.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not disposed Then
                If disposing Then
                    ' free other state (managed objects).
                    Try
                        ' Clearing the WithEvents field detaches the note from this wrapper.
                        _MsItem = Nothing


                    Catch ex As System.Exception
                        PrideTor.Log.WriteMsg(ex)
                    End Try

                End If

            End If
            Me.disposed = True
        End Sub

        ' This code added to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region
#End Region


        ''' <summary>
        ''' Declared WithEvents, but no method in this class has a Handles clause for it.
        ''' </summary>
        Private WithEvents _MsItem As Outlook.NoteItem


        Private Function GetVbInspector() As PrideTorOutlook.Inspector

            Dim vbInsp = PrideTorOutlook.Inspectors.Item(_Key)
            Return vbInsp


        End Function
        Private Function GetAppInspector() As CategoryManager.ThisApp.Inspector
            Dim vbInsp = GetVbInspector()
            If vbInsp IsNot Nothing Then
                Dim appInsp = vbInsp.AppInspector
                Return appInsp
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' key must match the note's registration in PrideTorOutlook.Inspectors. Failures are only
        ''' logged.
        ''' </summary>
        Friend Sub New(ByVal obj As Outlook.NoteItem, ByVal key As String)
            Try
                _MsItem = obj
                _Key = key


            Catch ex As System.Exception
                PrideTor.Log.WriteMsg(ex)
            End Try


        End Sub


        ''' <summary>
        ''' Exposes the note as Object for PrideTor.IOutlookItem.
        ''' </summary>
        Public ReadOnly Property MsItem() As Object Implements PrideTor.IOutlookItem.MsItem
            Get
                Return _MsItem
            End Get
        End Property

    End Class
    ''' <summary>
    ''' Post wrapper with the same closing-event, flag and category-refresh logic as the journal and
    ''' meeting wrappers. Its Send always calls BeforeClose.
    ''' </summary>
    Friend Class PostItem
        Implements PrideTor.IOutlookItem, IDisposable 'PrideTor-Ref

#Region "IDisposable-Ref"
        Private _Key As String = ""
        Private _CatReminder As New CategoryReminder
        Private _DontCallCategorizerAgain As Boolean = False

        Protected disposed As Boolean = False
#Region "IDisposable Support"

        ''' <summary>
        ''' Releases the item and the reminder once. After the first call, disposed stays True and
        ''' further calls skip the cleanup.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not disposed Then
                If disposing Then
                    ' free other state (managed objects).
                    Try
                        ' Setting the WithEvents field to Nothing unhooks every Handles method
                        ' from the post.
                        _MsItem = Nothing
                        _CatReminder = Nothing

                    Catch ex As System.Exception
                        PrideTor.Log.WriteMsg(ex)
                    End Try

                End If

            End If
            Me.disposed = True
        End Sub

        ' This code added to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region
#End Region


        ''' <summary>
        ''' The wrapped post item, whose events feed the handlers below.
        ''' </summary>
        Private WithEvents _MsItem As Outlook.PostItem

        ''' <summary>
        ''' Skipped during add-in unload with Cancel left as passed. Otherwise, it hands the current
        ''' inspector and Cancel to the CategoryReminder.
        ''' </summary>
        Private Sub BeforeClose(ByRef Cancel As Boolean)
            If PrideTorOutlook.UnloadingAddin Then
                Exit Sub
            End If
            _CatReminder.ExecuteForInspector(GetVbInspector, Cancel)
        End Sub
        ''' <summary>
        ''' Reading Saved can throw; in that case Cancel is set False and the close proceeds. An
        ''' unsaved post always gets the reminder. A saved post gets it only with a non-empty
        ''' EntryID and with no earlier uncancelled Reply or Forward.
        ''' </summary>
        Private Sub _MsItem_Close(ByRef Cancel As Boolean) Handles _MsItem.Close
            'When sending an item while another is open the send event is raised and then
            'the close event of the other item is risen, which saves that old item!!
            Dim Saved As Boolean
            Dim noError = True
            Try
                Saved = _MsItem.Saved
            Catch ex As System.Exception
                noError = False
                Cancel = False
            End Try
            If noError Then
                Try
                    'new and saved and MailItem: was sent!
                    If Saved Then
                        Dim entryId = _MsItem.EntryID
                        If entryId IsNot Nothing AndAlso entryId.Length > 0 Then
                            If Not _DontCallCategorizerAgain Then
                                BeforeClose(Cancel)
                            End If
                        End If
                    Else

                        BeforeClose(Cancel)

                    End If
                Catch ex As System.Exception
                    PrideTor.Log.WriteMsg(ex)
                    ' Forcing Cancel to False means an exception never keeps the post open.
                    Cancel = False
                End Try
            End If
        End Sub

        ''' <summary>
        ''' A forward that BeforeClose lets through sets the flag, which suppresses the reminder on
        ''' the next close of the stored post.
        ''' </summary>
        Private Sub _MsItem_Forward(ByVal Forward As Object, ByRef Cancel As Boolean) Handles _MsItem.Forward
            Try
                BeforeClose(Cancel)
                If Not Cancel Then
                    _DontCallCategorizerAgain = True
                End If
            Catch ex As System.Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
        ''' <summary>
        ''' Refreshes the pane control only after a Categories change while the pane is shown. A
        ''' missing inspector ends in the logged Catch.
        ''' </summary>
        Private Sub _MsItem_PropertyChange(ByVal Name As String) Handles _MsItem.PropertyChange
            Try
                If Name = "Categories" Then
                    Dim AppIns = Me.GetAppInspector
                    Dim cc As QCCtrl = AppIns.QcCtrl
                    Dim tp As CustomTaskPane = AppIns.TaskPane

                    If cc IsNot Nothing AndAlso tp IsNot Nothing AndAlso _
                        tp.Visible = True Then
                        cc.ShowData(AppIns, False, False, True, False)
                    End If
                End If
            Catch ex As System.Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
        ''' <summary>
        ''' A successful reply sets the flag. A cancelled reply leaves it as it was.
        ''' </summary>
        Private Sub _MsItem_Reply(ByVal Response As Object, ByRef Cancel As Boolean) Handles _MsItem.Reply
            Try
                BeforeClose(Cancel)
                If Not Cancel Then
                    _DontCallCategorizerAgain = True
                End If
            Catch ex As System.Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
        ''' <summary>
        ''' Runs the reminder without setting the flag.
        ''' </summary>
        Private Sub _MsItem_ReplyAll(ByVal Response As Object, ByRef Cancel As Boolean) Handles _MsItem.ReplyAll
            Try
                BeforeClose(Cancel)
            Catch ex As System.Exception
                PrideTor.Log.WriteMsg(ex)
            End Try

        End Sub
        ''' <summary>
        ''' Unlike the meeting wrapper, a post always goes through BeforeClose on Send, whatever
        ''' DeleteAfterSubmit is.
        ''' </summary>
        Private Sub _MsItem_Send(ByRef Cancel As Boolean) Handles _MsItem.Send
            Try
                BeforeClose(Cancel)
            Catch ex As System.Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        Private Function GetVbInspector() As PrideTorOutlook.Inspector

            Dim vbInsp = PrideTorOutlook.Inspectors.Item(_Key)
            Return vbInsp


        End Function
        Private Function GetAppInspector() As CategoryManager.ThisApp.Inspector
            Dim vbInsp = GetVbInspector()
            If vbInsp IsNot Nothing Then
                Dim appInsp = vbInsp.AppInspector
                Return appInsp
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' key must be the post's registration key in PrideTorOutlook.Inspectors, because both
        ''' inspector lookups use it.
        ''' </summary>
        Friend Sub New(ByVal obj As Outlook.PostItem, ByVal key As String)
            Try
                _MsItem = obj
                _Key = key

            Catch ex As System.Exception
                PrideTor.Log.WriteMsg(ex)
            End Try


        End Sub

        Public ReadOnly Property MsItem() As Object Implements PrideTor.IOutlookItem.MsItem
            Get
                Return _MsItem
            End Get
        End Property

    End Class
    Partial Friend Class ReportItem
        Implements PrideTor.IOutlookItem 'PrideTor-Ref

#Region "IDisposable-Ref"

#End Region


        ''' <summary>
        ''' Declared WithEvents, so methods with a Handles _MsItem clause can receive the report's
        ''' events.
        ''' </summary>
        Private WithEvents _MsItem As Outlook.ReportItem


    End Class


End Class

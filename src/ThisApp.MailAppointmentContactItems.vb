' Wraps the Outlook mail, appointment, contact, distribution list and document items so the add-in
' can react to their events. Each wrapper holds the interop item in a WithEvents field and keeps a
' key for finding its inspector. The Close, Send, Reply, ReplyAll and Forward events go into
' BeforeClose, which passes the inspector found by key and the event's Cancel flag to a
' CategoryReminder, unless the add-in is unloading. A "Categories" property change refreshes the
' QCCtrl shown in that inspector's task pane. After a Reply or Forward that was not cancelled,
' _DontCallCategorizerAgain is set, and a later Close of a saved item then skips the reminder.
' Dispose drops the item, which unhooks every handler.
Imports System.Windows.Forms
Imports Microsoft.Office.Interop
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Microsoft.Office.Core
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports CategoryManager.PrideTor

Partial Class ThisApp

#Region "MailItem"
    Friend Partial Class MailItem
        Implements PrideTor.IOutlookItem
        Implements IDisposable

        'attributes
        Private _Key As String = ""
        ''' <summary>
        ''' One reminder per wrapper. BeforeClose hands it the inspector and the Cancel flag, and
        ''' Dispose sets it to Nothing.
        ''' </summary>
        Private _CatReminder As New CategoryReminder
        ''' <summary>
        ''' Raised only by a Reply or Forward that ends with Cancel still False, and never reset. A
        ''' Close on a saved item with an EntryID then skips the reminder, so one user action does
        ''' not run it twice.
        ''' </summary>
        Private _DontCallCategorizerAgain As Boolean = False

        'Flag: Has Dispose already been called?
        Protected disposed As Boolean = False


        'event handlers handled by WithEvents
        Private Sub _MsItem_Forward(ByVal Forward As Object, ByRef Cancel As Boolean) Handles _MsItem.Forward
            ' Cancel arrives from Outlook and goes through BeforeClose first. The flag is raised
            ' only if Cancel is still False afterwards, so a cancelled forward leaves a later
            ' Close free to run the reminder.
            Try
                BeforeClose(Cancel)
                If Not Cancel Then
                    _DontCallCategorizerAgain = True
                End If
            Catch ex As Exception
                ' Exceptions are logged and swallowed so none escapes into the COM event. Cancel
                ' keeps whatever value it held when the throw happened.
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
        Private Sub _MsItem_PropertyChange(ByVal Name As String) Handles _MsItem.PropertyChange
            Try
                ' Only the "Categories" property triggers work; every other property name is
                ' ignored.
                If Name = "Categories" Then
                    Dim oIns As ThisApp.Inspector = GetAppInspector()
                    Dim oCtrl As QCCtrl = oIns.QcCtrl
                    Dim oPane As CustomTaskPane = oIns.TaskPane
                    ' The control is redrawn only when the control and the pane both exist and the
                    ' pane is visible. A hidden pane is left as it is.
                    If (Not oCtrl Is Nothing AndAlso Not oPane Is Nothing AndAlso oPane.Visible = True) Then
                        oCtrl.ShowData(oIns, False, False, True, False)
                    End If
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
        ''' <summary>
        ''' Same as Forward: the reminder runs first, and the flag is raised only when the reply
        ''' goes ahead.
        ''' </summary>
        Private Sub _MsItem_Reply(ByVal Response As Object, ByRef Cancel As Boolean) Handles _MsItem.Reply
            Try
                BeforeClose(Cancel)
                If Not Cancel Then
                    _DontCallCategorizerAgain = True
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
        ''' <summary>
        ''' ReplyAll runs the reminder but leaves _DontCallCategorizerAgain untouched. A later Close
        ''' therefore still goes through the usual Saved and EntryID checks.
        ''' </summary>
        Private Sub _MsItem_ReplyAll(ByVal Response As Object, ByRef Cancel As Boolean) Handles _MsItem.ReplyAll
            Try
                BeforeClose(Cancel)
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
        Private Sub _MsItem_Send(ByRef Cancel As Boolean) Handles _MsItem.Send
            Try
                ' For mail, the reminder runs on Send only when DeleteAfterSubmit is False, that
                ' is, when a sent copy is kept. An item marked for deletion after submission is
                ' sent without it.
                If _MsItem.DeleteAfterSubmit = False Then
                    BeforeClose(Cancel)
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        'methods
        Private Function GetVbInspector() As PrideTorOutlook.Inspector
            ' Looks the inspector up by _Key on every call instead of holding a reference. CType
            ' of Nothing yields Nothing. An entry of another type would throw
            ' InvalidCastException, which the callers' Try blocks log.
            Return CType(PrideTorOutlook.Inspectors.Item(_Key), PrideTorOutlook.Inspector)
        End Function

        ''' <summary>
        ''' Returns Nothing when no inspector is registered under _Key. Otherwise it casts that
        ''' inspector's AppInspector to ThisApp.Inspector.
        ''' </summary>
        Private Function GetAppInspector() As ThisApp.Inspector
            Dim oIns As PrideTorOutlook.Inspector = GetVbInspector()
            If oIns Is Nothing Then
                Return Nothing
            Else
                Return CType(oIns.AppInspector, ThisApp.Inspector)
            End If
        End Function

        'IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' The disposed guard turns every Dispose call after the first into a no-op.
            If Not Me.disposed Then
                If disposing Then
                    ' Dispose() has been called directly or indirectly by a user's code.
                    ' Dispose managed resources.
                    Try
                        ' Assigning Nothing to a WithEvents field detaches every Handles method
                        ' from the old item. After Dispose(True), no further events reach this
                        ' wrapper.
                        _MsItem = Nothing
                        _CatReminder = Nothing
                    Catch ex As Exception
                        PrideTor.Log.WriteMsg(ex)
                    End Try
                End If
                ' Set even when disposing is False. A later Dispose() then returns without
                ' clearing the references.
                Me.disposed = True
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose

            ' CType(True, Boolean) is simply True, so this is the managed-cleanup path.
            Dispose(CType(True, Boolean))
            ' Cleanup is already done, so the runtime is told not to finalize this object.
            GC.SuppressFinalize(Me)

        End Sub

        ''' <summary>
        ''' Assigning obj to the WithEvents field hooks the Handles methods, so events can arrive as
        ''' soon as this returns. The key must match the one the inspector is stored under in
        ''' PrideTorOutlook.Inspectors, or every lookup returns Nothing.
        ''' </summary>
        Friend Sub New(ByVal obj As Outlook.MailItem, ByVal key As String)
            Try
                _MsItem = obj
                _Key = key
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Exposes the wrapped item as Object for IOutlookItem. After Dispose it returns Nothing.
        ''' </summary>
        Public ReadOnly Property MsItem() As Object Implements PrideTor.IOutlookItem.MsItem
            Get
                Return _MsItem
            End Get
        End Property

    End Class
#End Region

#Region "AppointmentItem"
    ''' <summary>
    ''' Routes events the same way as the mail wrapper and also has a Close handler. Send here
    ''' always runs the reminder, with no DeleteAfterSubmit check.
    ''' </summary>
    Friend Class AppointmentItem
        Implements PrideTor.IOutlookItem
        Implements IDisposable

        'attributes
        Private WithEvents _MsItem As Outlook.AppointmentItem
        ''' <summary>
        ''' Key under which this item's inspector is found in PrideTorOutlook.Inspectors. It is set
        ''' once by the constructor.
        ''' </summary>
        Private _Key As String = ""
        Private _CatReminder As New CategoryReminder
        ''' <summary>
        ''' Checked only by the Close handler on a saved item that has an EntryID.
        ''' </summary>
        Private _DontCallCategorizerAgain As Boolean = False

        'Flag: Has Dispose already been called?
        Protected disposed As Boolean = False

        'event handlers handled by WithEvents
        Private Sub _MsItem_Close(ByRef Cancel As Boolean) Handles _MsItem.Close
            'called once for the open inspector
            'called twice if the parent inspector is visible and the item in an inline response

            Dim wasSaved As Boolean
            ' remain stays True unless reading Saved throws. In that case Cancel is forced False
            ' and nothing more runs, so the close goes ahead.
            Dim remain As Boolean = True
            Try
                wasSaved = _MsItem.Saved
            Catch ex As Exception
                remain = False
                Cancel = False
            End Try

            If remain = True Then
                Try
                    ' Saved False means the reminder always runs, even if the flag is set. Saved
                    ' True with a non-empty EntryID means it runs only while
                    ' _DontCallCategorizerAgain is False. Saved True with a Nothing or empty
                    ' EntryID means nothing runs. Example: after a reply that went ahead, the flag
                    ' is True, so closing the still-saved item skips the reminder.
                    If wasSaved = True Then
                        Dim entryId As String = _MsItem.EntryID 'EntryID is null for item in inline response
                        If entryId IsNot Nothing AndAlso entryId.Length > 0 Then
                            'this is a normal item
                            If _DontCallCategorizerAgain = False Then '#123 second ms-event calls the categorizer if sent directly after category assignement
                                BeforeClose(Cancel)
                            End If
                        Else
                            'this is an inline response item
                            'don't call categorizer here because it was already called above, just unregister from NewItemItem
                        End If
                    Else
                        ' For an unsaved item the reminder runs whatever _DontCallCategorizerAgain
                        ' says.
                        BeforeClose(Cancel)
                    End If
                Catch ex As Exception
                    PrideTor.Log.WriteMsg(ex)
                    ' Any error from the EntryID check or the reminder forces Cancel False, so a
                    ' failure never keeps the item open.
                    Cancel = False
                End Try
            End If
        End Sub
        ''' <summary>
        ''' Same as the mail Forward: the flag is raised only when the forward is not cancelled.
        ''' </summary>
        Private Sub _MsItem_Forward(ByVal Forward As Object, ByRef Cancel As Boolean) Handles _MsItem.Forward
            Try
                BeforeClose(Cancel)
                If Not Cancel Then
                    _DontCallCategorizerAgain = True
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
        ''' <summary>
        ''' Refreshes the task-pane control on a category change, as in the mail wrapper.
        ''' </summary>
        Private Sub _MsItem_PropertyChange(ByVal Name As String) Handles _MsItem.PropertyChange
            Try
                If Name = "Categories" Then
                    Dim oIns As ThisApp.Inspector = GetAppInspector()
                    Dim oCtrl As QCCtrl = oIns.QcCtrl
                    Dim oPane As CustomTaskPane = oIns.TaskPane
                    If (Not oCtrl Is Nothing AndAlso Not oPane Is Nothing AndAlso oPane.Visible = True) Then
                        oCtrl.ShowData(oIns, False, False, True, False)
                    End If
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
        Private Sub _MsItem_Reply(ByVal Response As Object, ByRef Cancel As Boolean) Handles _MsItem.Reply
            Try
                BeforeClose(Cancel)
                If Not Cancel Then
                    _DontCallCategorizerAgain = True
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
        ''' <summary>
        ''' As for mail, ReplyAll does not raise _DontCallCategorizerAgain.
        ''' </summary>
        Private Sub _MsItem_ReplyAll(ByVal Response As Object, ByRef Cancel As Boolean) Handles _MsItem.ReplyAll
            Try
                BeforeClose(Cancel)
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
        ''' <summary>
        ''' Runs the reminder on every Send unless the add-in is unloading.
        ''' </summary>
        Private Sub _MsItem_Send(ByRef Cancel As Boolean) Handles _MsItem.Send
            Try
                BeforeClose(Cancel)
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        'eventhandlers called from WithEvents-eventhandlers
        Private Sub BeforeClose(ByRef Cancel As Boolean)
            ' While PrideTorOutlook.UnloadingAddin is True nothing runs, and Cancel stays as the
            ' event supplied it, so closes during shutdown are not held up.
            If PrideTorOutlook.UnloadingAddin = False Then
                ' The inspector is looked up by _Key at this moment and may be Nothing. Cancel
                ' comes from the event handler, and this method's ByRef parameter carries its
                ' final value back to it.
                _CatReminder.ExecuteForInspector(GetVbInspector(), Cancel)
            End If
        End Sub

        'methods
        Private Function GetVbInspector() As PrideTorOutlook.Inspector
            ' Same lookup by _Key as in the mail wrapper.
            Return CType(PrideTorOutlook.Inspectors.Item(_Key), PrideTorOutlook.Inspector)
        End Function

        ''' <summary>
        ''' Nothing when no inspector matches _Key; otherwise that inspector's AppInspector.
        ''' </summary>
        Private Function GetAppInspector() As ThisApp.Inspector
            Dim oIns As PrideTorOutlook.Inspector = GetVbInspector()
            If oIns Is Nothing Then
                Return Nothing
            Else
                Return CType(oIns.AppInspector, ThisApp.Inspector)
            End If
        End Function

        'IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' Repeated calls are no-ops once disposed is True.
            If Not Me.disposed Then
                If disposing Then
                    ' Dispose() has been called directly or indirectly by a user's code.
                    ' Dispose managed resources.
                    Try
                        ' Detaches the Handles methods from the appointment.
                        _MsItem = Nothing
                        _CatReminder = Nothing
                    Catch ex As Exception
                        PrideTor.Log.WriteMsg(ex)
                    End Try
                End If
                Me.disposed = True
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(CType(True, Boolean))
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Hooks the appointment's events and stores the key used for every inspector lookup.
        ''' </summary>
        Friend Sub New(ByVal obj As Outlook.AppointmentItem, ByVal key As String)
            Try
                _MsItem = obj
                _Key = key
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Returns the appointment as Object, or Nothing after Dispose.
        ''' </summary>
        Public ReadOnly Property MsItem() As Object Implements PrideTor.IOutlookItem.MsItem
            Get
                Return _MsItem
            End Get
        End Property
    End Class
#End Region

#Region "ContactItem"
    ''' <summary>
    ''' Contact wrapper with the same Close, Send, Reply, ReplyAll, Forward and PropertyChange
    ''' routing as the appointment wrapper.
    ''' </summary>
    Friend Class ContactItem
        Implements PrideTor.IOutlookItem
        Implements IDisposable

        'attributes
        Private WithEvents _MsItem As Outlook.ContactItem
        Private _Key As String = ""
        Private _CatReminder As New CategoryReminder
        Private _DontCallCategorizerAgain As Boolean = False

        'Flag: Has Dispose already been called?
        Protected disposed As Boolean = False

        'event handlers handled by WithEvents
        Private Sub _MsItem_Close(ByRef Cancel As Boolean) Handles _MsItem.Close
            'called once for the open inspector
            'called twice if the parent inspector is visible and the item in an inline response

            Dim wasSaved As Boolean
            ' Reading Saved is the first probe of the item. If it throws, the close goes ahead
            ' with Cancel False and no reminder.
            Dim remain As Boolean = True
            Try
                wasSaved = _MsItem.Saved
            Catch ex As Exception
                remain = False
                Cancel = False
            End Try

            If remain = True Then
                Try
                    ' Same three cases as for appointments: unsaved always runs, saved with an
                    ' EntryID runs unless the flag is set, saved without an EntryID does nothing.
                    If wasSaved = True Then
                        Dim entryId As String = _MsItem.EntryID 'EntryID is null for item in inline response
                        If entryId IsNot Nothing AndAlso entryId.Length > 0 Then
                            'this is a normal item
                            If _DontCallCategorizerAgain = False Then '#123 second ms-event calls the categorizer if sent directly after category assignement
                                BeforeClose(Cancel)
                            End If
                        Else
                            'this is an inline response item
                            'don't call categorizer here because it was already called above, just unregister from NewItemItem
                        End If
                    Else
                        BeforeClose(Cancel)
                    End If
                Catch ex As Exception
                    PrideTor.Log.WriteMsg(ex)
                    ' The close is never blocked when the check or the reminder fails.
                    Cancel = False
                End Try
            End If
        End Sub
        ''' <summary>
        ''' Raises the flag only when the forward goes ahead.
        ''' </summary>
        Private Sub _MsItem_Forward(ByVal Forward As Object, ByRef Cancel As Boolean) Handles _MsItem.Forward
            Try
                BeforeClose(Cancel)
                If Not Cancel Then
                    _DontCallCategorizerAgain = True
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
        Private Sub _MsItem_PropertyChange(ByVal Name As String) Handles _MsItem.PropertyChange
            Try
                If Name = "Categories" Then
                    Dim oIns As ThisApp.Inspector = GetAppInspector()
                    Dim oCtrl As QCCtrl = oIns.QcCtrl
                    Dim oPane As CustomTaskPane = oIns.TaskPane
                    If (Not oCtrl Is Nothing AndAlso Not oPane Is Nothing AndAlso oPane.Visible = True) Then
                        oCtrl.ShowData(oIns, False, False, True, False)
                    End If
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
        ''' <summary>
        ''' Raises the flag only when the reply goes ahead.
        ''' </summary>
        Private Sub _MsItem_Reply(ByVal Response As Object, ByRef Cancel As Boolean) Handles _MsItem.Reply
            Try
                BeforeClose(Cancel)
                If Not Cancel Then
                    _DontCallCategorizerAgain = True
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
        Private Sub _MsItem_ReplyAll(ByVal Response As Object, ByRef Cancel As Boolean) Handles _MsItem.ReplyAll
            Try
                BeforeClose(Cancel)
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
        ''' <summary>
        ''' Runs the reminder on every Send unless the add-in is unloading.
        ''' </summary>
        Private Sub _MsItem_Send(ByRef Cancel As Boolean) Handles _MsItem.Send
            Try
                BeforeClose(Cancel)
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        'eventhandlers called from WithEvents-eventhandlers
        Private Sub BeforeClose(ByRef Cancel As Boolean)
            ' Skipped entirely while the add-in unloads.
            If PrideTorOutlook.UnloadingAddin = False Then
                _CatReminder.ExecuteForInspector(GetVbInspector(), Cancel)
            End If
        End Sub

        'methods
        Private Function GetVbInspector() As PrideTorOutlook.Inspector
            Return CType(PrideTorOutlook.Inspectors.Item(_Key), PrideTorOutlook.Inspector)
        End Function

        Private Function GetAppInspector() As ThisApp.Inspector
            Dim oIns As PrideTorOutlook.Inspector = GetVbInspector()
            If oIns Is Nothing Then
                Return Nothing
            Else
                Return CType(oIns.AppInspector, ThisApp.Inspector)
            End If
        End Function

        'IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposed Then
                If disposing Then
                    ' Dispose() has been called directly or indirectly by a user's code.
                    ' Dispose managed resources.
                    Try
                        ' Unhooks the contact's events; the reminder is released on the next line.
                        _MsItem = Nothing
                        _CatReminder = Nothing
                    Catch ex As Exception
                        PrideTor.Log.WriteMsg(ex)
                    End Try
                End If
                Me.disposed = True
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Hooks the contact's events and stores the inspector key.
        ''' </summary>
        Friend Sub New(ByVal obj As Outlook.ContactItem, ByVal key As String)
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
#End Region

#Region "DistListItem"
    ''' <summary>
    ''' Distribution list wrapper with the same event routing and flag handling as the contact
    ''' wrapper.
    ''' </summary>
    Friend Class DistlistItem
        Implements PrideTor.IOutlookItem
        Implements IDisposable

        'attributes
        Private WithEvents _MsItem As Outlook.DistListItem
        Private _Key As String = ""
        Private _CatReminder As New CategoryReminder
        Private _DontCallCategorizerAgain As Boolean = False

        'Flag: Has Dispose already been called?
        Protected disposed As Boolean = False

        'event handlers handled by WithEvents
        Private Sub _MsItem_Close(ByRef Cancel As Boolean) Handles _MsItem.Close
            'called once for the open inspector
            'called twice if the parent inspector is visible and the item in an inline response

            Dim wasSaved As Boolean
            ' remain turns False only when reading Saved throws; the close then goes ahead
            ' untouched by the reminder.
            Dim remain As Boolean = True
            Try
                wasSaved = _MsItem.Saved
            Catch ex As Exception
                remain = False
                Cancel = False
            End Try

            If remain = True Then
                Try
                    ' Unsaved runs the reminder. Saved with an EntryID runs it unless
                    ' _DontCallCategorizerAgain is set. Saved with no EntryID runs nothing.
                    If wasSaved = True Then
                        Dim entryId As String = _MsItem.EntryID 'EntryID is null for item in inline response
                        If entryId IsNot Nothing AndAlso entryId.Length > 0 Then
                            'this is a normal item
                            If _DontCallCategorizerAgain = False Then '#123 second ms-event calls the categorizer if sent directly after category assignement
                                BeforeClose(Cancel)
                            End If
                        Else
                            'this is an inline response item
                            'don't call categorizer here because it was already called above, just unregister from NewItemItem
                        End If
                    Else
                        BeforeClose(Cancel)
                    End If
                Catch ex As Exception
                    PrideTor.Log.WriteMsg(ex)
                    ' Forces Cancel False so an error never keeps the list open.
                    Cancel = False
                End Try
            End If
        End Sub
        ''' <summary>
        ''' Raises the flag only when the forward is not cancelled.
        ''' </summary>
        Private Sub _MsItem_Forward(ByVal Forward As Object, ByRef Cancel As Boolean) Handles _MsItem.Forward
            Try
                BeforeClose(Cancel)
                If Not Cancel Then
                    _DontCallCategorizerAgain = True
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
        Private Sub _MsItem_PropertyChange(ByVal Name As String) Handles _MsItem.PropertyChange
            Try
                If Name = "Categories" Then
                    Dim oIns As ThisApp.Inspector = GetAppInspector()
                    Dim oCtrl As QCCtrl = oIns.QcCtrl
                    Dim oPane As CustomTaskPane = oIns.TaskPane
                    If (Not oCtrl Is Nothing AndAlso Not oPane Is Nothing AndAlso oPane.Visible = True) Then
                        oCtrl.ShowData(oIns, False, False, True, False)
                    End If
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
        ''' <summary>
        ''' Raises the flag only when the reply is not cancelled.
        ''' </summary>
        Private Sub _MsItem_Reply(ByVal Response As Object, ByRef Cancel As Boolean) Handles _MsItem.Reply
            Try
                BeforeClose(Cancel)
                If Not Cancel Then
                    _DontCallCategorizerAgain = True
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
        Private Sub _MsItem_ReplyAll(ByVal Response As Object, ByRef Cancel As Boolean) Handles _MsItem.ReplyAll
            Try
                BeforeClose(Cancel)
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
        ''' <summary>
        ''' Runs the reminder on every Send unless the add-in is unloading.
        ''' </summary>
        Private Sub _MsItem_Send(ByRef Cancel As Boolean) Handles _MsItem.Send
            Try
                BeforeClose(Cancel)
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        'eventhandlers called from WithEvents-eventhandlers
        Private Sub BeforeClose(ByRef Cancel As Boolean)
            ' Nothing runs during unload, and Cancel is left as the event gave it.
            If PrideTorOutlook.UnloadingAddin = False Then
                _CatReminder.ExecuteForInspector(GetVbInspector(), Cancel)
            End If
        End Sub

        'methods
        Private Function GetVbInspector() As PrideTorOutlook.Inspector
            ' Inspector lookup by _Key, as in the other wrappers.
            Return CType(PrideTorOutlook.Inspectors.Item(_Key), PrideTorOutlook.Inspector)
        End Function

        Private Function GetAppInspector() As ThisApp.Inspector
            Dim oIns As PrideTorOutlook.Inspector = GetVbInspector()
            If oIns Is Nothing Then
                Return Nothing
            Else
                Return CType(oIns.AppInspector, ThisApp.Inspector)
            End If
        End Function

        'IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposed Then
                If disposing Then
                    ' Dispose() has been called directly or indirectly by a user's code.
                    ' Dispose managed resources.
                    Try
                        ' Detaches the list's events.
                        _MsItem = Nothing
                        _CatReminder = Nothing
                    Catch ex As Exception
                        PrideTor.Log.WriteMsg(ex)
                    End Try
                End If
                Me.disposed = True
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Hooks the list's events and stores the inspector key.
        ''' </summary>
        Friend Sub New(ByVal obj As Outlook.DistListItem, ByVal key As String)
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
#End Region

#Region "DocumentItem"
    'officially, Outlook.DocumentItem supports a Send-event and an Open-event
    'but it actually doesn't...
    Friend Partial Class DocumentItem
        Implements PrideTor.IOutlookItem
        Implements IDisposable

        'attributes
        Private WithEvents _MsItem As Outlook.DocumentItem

        'Flag: Has Dispose already been called?

        'event handlers handled by WithEvents
        Private Sub _MsItem_Close(ByRef Cancel As Boolean) Handles _MsItem.Close
            'called once for open inspector
            'called twice if the parent inspector is visible and the item is an inline response
            'called once if the inspector was used for an inline response but the parent item was closed before the inline response was closed...

            Dim wasSaved As Boolean
            ' Document items are handled only on Close here, using the same Saved and EntryID
            ' decision as the other wrappers.
            Dim remain As Boolean = True
            Try
                wasSaved = _MsItem.Saved
            Catch ex As Exception
                remain = False
                Cancel = False
            End Try

            If remain = True Then
                Try
                    ' Unsaved always runs the reminder. Saved with a non-empty EntryID runs it
                    ' only while _DontCallCategorizerAgain is False. Saved with no EntryID skips
                    ' it.
                    If wasSaved = True Then
                        Dim entryId As String = _MsItem.EntryID 'EntryID is null for item in inline response
                        If entryId IsNot Nothing AndAlso entryId.Length > 0 Then
                            'this is a normal item
                            If _DontCallCategorizerAgain = False Then '#123 second ms-event calls the categorizer if sent directly after category assignement
                                BeforeClose(Cancel)
                            End If
                        Else
                            'this is an inline response item
                            'don't call categorizer here because it was already called above, just unregister from NewItemItem
                        End If
                    Else
                        BeforeClose(Cancel)
                    End If
                Catch ex As Exception
                    PrideTor.Log.WriteMsg(ex)
                    ' Cancel is forced False after any failure so the document always closes.
                    Cancel = False
                End Try
            End If
        End Sub

        'eventhandlers called from WithEvents-eventhandlers
        Private Sub BeforeClose(ByRef Cancel As Boolean)
            ' Skipped during unload. Otherwise the reminder gets the inspector found by key and
            ' the Close event's Cancel flag.
            If PrideTorOutlook.UnloadingAddin = False Then
                _CatReminder.ExecuteForInspector(GetVbInspector(), Cancel)
            End If
        End Sub

        'IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposed Then
                If disposing Then
                    ' Dispose() has been called directly or indirectly by a user's code.
                    ' Dispose managed resources.
                    Try
                        ' Detaches the document's Close handler and drops the reminder.
                        _MsItem = Nothing
                        _CatReminder = Nothing
                    Catch ex As Exception
                        PrideTor.Log.WriteMsg(ex)
                    End Try
                End If
                Me.disposed = True
            End If
        End Sub

        ''' <summary>
        ''' Disposes with disposing True, then suppresses finalization.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

    End Class
#End Region

End Class

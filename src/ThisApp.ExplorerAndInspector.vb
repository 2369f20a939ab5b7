' Ties Outlook explorer and inspector windows to a per-window custom task pane that hosts a
' QCCtrl, and runs category reminder checks at set points in each window's life. Each Explorer
' listens to its Outlook explorer's folder, view and selection events and to the current folder's
' Items collection. Item removal and the delete button set a flag that the next selection-driven
' reminder run reads, and that run then clears it. On a folder switch, the control's last selected
' group is saved in Settings under the old folder's default message class, and the group saved for
' the new folder's class is restored. Windows are built by the constructor, refreshed and rebound
' by Activate, and released by Deactivate and Close; CreateChild picks an item wrapper by Outlook
' item type, and MailItem's Close handler runs the inspector reminder before the window closes.
Imports Office = Microsoft.Office.Core
Imports Outlook = Microsoft.Office.Interop.Outlook

Partial Friend Class ThisApp

#Region "Explorer and Inspector"
    Partial Class Explorer
        Implements IQCWindow
        Implements PrideTor.IOutlookWindow

#Region "Fields"
        ''' <summary>
        ''' Outlook explorer whose events drive this wrapper; setting it to Nothing in Close also
        ''' detaches those handlers.
        ''' </summary>
        Private WithEvents _MsExplorer As Outlook.Explorer
        ''' <summary>
        ''' Created only in the constructor, and only when AppError(False) is False, so it can stay
        ''' Nothing for the life of the window.
        ''' </summary>
        Private WithEvents _TaskPane As Office.CustomTaskPane = Nothing
        ''' <summary>
        ''' FolderSwitch and SelectionChange skip refreshing the pane while this is True;
        ''' VisibleStateChange sets it back to False.
        ''' </summary>
        Private _waitForVisibleStateChange As Boolean = False
        ''' <summary>
        ''' Runs reminder checks when a folder is left, on first activation and on selection
        ''' changes; Close sets it to Nothing.
        ''' </summary>
        Private _CatReminder As New CategoryReminder()
        ''' <summary>
        ''' Bound in Activate only when the Outlook version is below 14, and cleared in Deactivate
        ''' and Close. Assigning Nothing to a WithEvents field also removes its Click handler.
        ''' </summary>
        Private WithEvents DeleteButton As Office.CommandBarButton
        ''' <summary>
        ''' Items of the folder on display, rebound on FolderSwitch and Activate so that ItemRemove
        ''' reports on that folder. It is Nothing when there is no current folder and after
        ''' Deactivate.
        ''' </summary>
        Private WithEvents _Items As Outlook.Items = Nothing
        ''' <summary>
        ''' Built with this explorer as its argument; ViewSwitch is called on it for folder changes
        ''' and for view changes that are not ignored.
        ''' </summary>
        Private _ViewFilter As New ViewFilter(Me)
        ' _ItemRemoved is set to true, if an item is deleted by pressing the delete button. This normally also
        ' triggers selection change events, but as it is already handled by the deletebutton click handler and deletion of a task
        ' would trigger a re categorization! See 2508085 for more information
        ' save the message class of the current folder to restore the previous grouping when the user navigates back again
        Private _CurrentFolderMsgClass As String = ""

#End Region

#Region "Remove Item Handling"
        ' the two events are used to set the _ItemRemoved flag on delete or BeforeItemMove
        Private Sub _Items_ItemRemove() Handles _Items.ItemRemove
            'set _ItemRemoved, so that the following selection won't trigger a recategorization
            _ItemRemoved = True
        End Sub

        ''' <summary>
        ''' Leaves CancelDefault unchanged and only records the removal; exceptions are logged so
        ''' that the click is not interrupted.
        ''' </summary>
        Private Sub DeleteButton_Click(ByVal Ctrl As Office.CommandBarButton, ByRef CancelDefault As Boolean) Handles DeleteButton.Click
            Try
                DeleteButtonClicked()
            Catch e As Exception
                PrideTor.Log.WriteMsg(e)
            End Try
        End Sub

        ''' <summary>
        ''' Sets the flag only when the folder holds more than one item. With Count 5 the flag
        ''' becomes True; with Count 1 it stays False. Once the folder is empty, SelectionChange
        ''' sets the flag itself because Count is then 0.
        ''' </summary>
        Friend Sub DeleteButtonClicked()
            'do not refresh if the last item is removed
            If Not _Items Is Nothing Then
                If _Items.Count > 1 Then
                    'set _ItemRemoved, so that the following selection won't trigger a recategorization
                    _ItemRemoved = True
                End If
            End If
        End Sub
#End Region

#Region "TaskPane-Stuff"

        ''' <summary>
        ''' Clears the reference after Delete, so calling this again does nothing; failures are
        ''' logged.
        ''' </summary>
        Friend Sub DeleteTaskPane()
            Try
                If Not _TaskPane Is Nothing Then
                    _TaskPane.Delete()
                    _TaskPane = Nothing
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        Friend ReadOnly Property TaskPane() As Office.CustomTaskPane Implements IQCWindow.TaskPane
            Get
                Return _TaskPane
            End Get
        End Property

        ''' <summary>
        ''' Nothing until the constructor builds the pane and again after Close.
        ''' </summary>
        Friend ReadOnly Property QcCtrl() As QCCtrl Implements IQCWindow.QcCtrl
            Get
                Return _QCCtrl
            End Get
        End Property

        Friend ReadOnly Property ViewFilter() As ViewFilter
            Get
                Return _ViewFilter
            End Get
        End Property

        ''' <summary>
        ''' Stores the new visibility as the startup default for explorers, so later explorers open
        ''' the pane the same way. It also clears the wait flag so that folder and selection
        ''' refreshes resume, and it fully refreshes the control when the pane becomes visible.
        ''' </summary>
        Private Sub _TaskPane_VisibleStateChange(ByVal CustomTaskPaneInst As Microsoft.Office.Core.CustomTaskPane) Handles _TaskPane.VisibleStateChange
            Try
                _waitForVisibleStateChange = False
                Dim Visible As Boolean = CustomTaskPaneInst.Visible
                ThisApp.Settings.DisplayQcOnStartupExplorer = Visible
                If Visible AndAlso Not _QCCtrl Is Nothing Then _QCCtrl.ShowData(Me, True, True, True, True)
            Catch e As Exception
                PrideTor.Log.WriteMsg(e)
            End Try
        End Sub

#End Region

#Region "Explorer Stuff"
        ''' <summary>
        ''' Setting _IgnoreViewSwitch here lets ViewSwitch skip the view change that comes with
        ''' leaving a folder, because FolderSwitch applies the filter itself.
        ''' </summary>
        Private Sub _MsExplorer_BeforeFolderSwitch(ByVal NewFolder As Object, ByRef Cancel As Boolean) _
                                Handles _MsExplorer.BeforeFolderSwitch
            Try
                _IgnoreViewSwitch = True
                Try
                    ' Runs the reminder for the folder being left, in its own Try so that a
                    ' failure does not stop the group from being saved.
                    _CatReminder.ExecuteForExplorer(_MsExplorer, True, False, False)
                Catch ex As Exception
                    PrideTor.Log.WriteMsg(ex)
                End Try
                If _QCCtrl IsNot Nothing Then
                    ' Saves the selected group under the class of the folder being left. For
                    ' example, leaving a task folder stores it under "IPM.Task", and FolderSwitch
                    ' reads it back when a folder of that class is entered.
                    ThisApp.Settings(_CurrentFolderMsgClass) = _QCCtrl.LastGroupSelected
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        Private Sub _MsExplorer_FolderSwitch() Handles _MsExplorer.FolderSwitch
            Try
                ' Clears the flag set by BeforeFolderSwitch, so later view changes reach
                ' ViewSwitch again.
                _IgnoreViewSwitch = False
                Dim objFolder As Outlook.Folder = PrideTor.Outlook.GetCurrentFolder(_MsExplorer)
                If Not objFolder Is Nothing Then
                    ' Becomes the key that the next BeforeFolderSwitch saves under and that the
                    ' restore below reads.
                    _CurrentFolderMsgClass = objFolder.DefaultMessageClass
                    ' Rebinding moves the WithEvents subscription to the new folder, so deletions
                    ' there set the removal flag.
                    _Items = objFolder.Items
                    Try
                        ' Kept in its own Try so that a failing view filter still lets the group
                        ' be restored.
                        _ViewFilter.ViewSwitch(objFolder)
                    Catch ex As Exception
                        PrideTor.Log.WriteMsg(ex)
                    End Try
                Else
                    ' With no folder, the count checks in DeleteButtonClicked and SelectionChange
                    ' are skipped.
                    _Items = Nothing
                End If
                If Not _QCCtrl Is Nothing Then
                    ' If the new folder was Nothing, the key is still the previous class, so the
                    ' previous folder's group is restored.
                    _QCCtrl.LastGroupSelected = ThisApp.Settings(_CurrentFolderMsgClass)
                    Try
                        If (Not _waitForVisibleStateChange) AndAlso _TaskPane.Visible Then
                            _QCCtrl.ShowData(Me, True, False, True, True)
                        End If
                    Catch ex As Exception
                        PrideTor.Log.WriteMsg(ex)
                    End Try
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Works in two independent phases: first refresh the pane, then run the reminder. Finally
        ''' clears _ItemRemoved on every call, so the flag affects at most one selection event.
        ''' </summary>
        Private Sub _MsExplorer_SelectionChange() Handles _MsExplorer.SelectionChange
            Try
                Dim ShouldCat As Boolean = False
                Dim ShowData As Boolean = False
                Try
                    Dim ActiveExplorer As PrideTor.IOutlookWindow = PrideTorOutlook.ActiveWindow.VbWindow
                    ' The reminder runs only when the active window wrapper is this explorer's
                    ' parent, so background explorers do not trigger it.
                    ShouldCat = (ActiveExplorer Is Me.Parent())
                    ' No refresh while an edit in the control is running; the edit flag is reset
                    ' below whether or not a refresh happens.
                    If Not _QCCtrl Is Nothing AndAlso Not _QCCtrl.EditIsRunning Then
                        If (Not _waitForVisibleStateChange) AndAlso _TaskPane.Visible Then
                            ShowData = True
                        End If
                    End If
                    QcGlobal.ResetEditFlag()
                    If ShowData Then
                        _QCCtrl.ShowData(Me, True, False, False, True)
                    End If
                Catch ex As Exception
                    PrideTor.Log.WriteMsg(ex)
                    'Event sometimes occurs during startup, but can be ignored
                End Try

                Try
                    If ShouldCat Then
                        ' A shared one-shot switch. When it is set, this selection skips the
                        ' reminder and the switch is cleared, so only one event is suppressed.
                        If Not CategoryReminder.ignoreCatReminderFromSelectionChange Then
                            If Not _Items Is Nothing Then
                                ' An empty folder counts as a removal. Deleting the last item
                                ' leaves Count 0, which covers the case that DeleteButtonClicked
                                ' skips when Count is 1.
                                If _Items.Count = 0 Then _ItemRemoved = True
                            End If
                            _CatReminder.ExecuteForExplorer(_MsExplorer, False, True, _ItemRemoved)
                        Else
                            CategoryReminder.ignoreCatReminderFromSelectionChange = False
                        End If
                    End If
                Catch ex As Exception
                    PrideTor.Log.WriteMsg(ex)
                End Try
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            Finally
                _ItemRemoved = False
            End Try
        End Sub

        ''' <summary>
        ''' Skips the single view change that follows BeforeFolderSwitch and reapplies the view
        ''' filter for any other view change.
        ''' </summary>
        Private Sub _MsExplorer_ViewSwitch() Handles _MsExplorer.ViewSwitch
            Try
                If _IgnoreViewSwitch Then
                    _IgnoreViewSwitch = False
                Else
                    Dim Folder As Outlook.Folder = PrideTor.Outlook.GetCurrentFolder(_MsExplorer)
                    If Not Folder Is Nothing Then _ViewFilter.ViewSwitch(Folder)
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
#End Region

#Region "Construction and Destruction"
        ''' <summary>
        ''' Three independent Try blocks, so a failure in one step does not stop the later steps.
        ''' </summary>
        Friend Sub New(ByVal VBExplorer As PrideTorOutlook.Explorer)
            Try
                _MsExplorer = VBExplorer.MsExplorer
                _VbExplorer = VBExplorer
                InvalidateControls()
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
            Try
                ' Get last folder
                Dim LastFol As Outlook.Folder = PrideTor.Outlook.GetCurrentFolder(_MsExplorer)
                ' Records the starting folder's class so that the first BeforeFolderSwitch saves
                ' the group under the right key.
                If Not LastFol Is Nothing Then _CurrentFolderMsgClass = LastFol.DefaultMessageClass
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
            Try
                If Not ThisApp.AppError(False) Then
                    ' The pane starts visible or hidden according to the saved explorer setting;
                    ' False selects the explorer variant of the pane settings.
                    _TaskPane = QcGlobal.GetNewTaskPane(_MsExplorer, ThisApp.Settings.DisplayQcOnStartupExplorer)
                    QcGlobal.GetTaskPaneSettings(_TaskPane, False)
                    ' DirectCast throws if the content is not a QCCtrl; the Catch logs it and
                    ' _QCCtrl stays Nothing.
                    _QCCtrl = DirectCast(_TaskPane.ContentControl, QCCtrl)
                    If _TaskPane.Visible Then _QCCtrl.ShowData(Me, False, False, False, False)
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Refreshes this pane only when RefreshAllQc returns False, runs the reminder on first
        ''' activation only, and rebinds Items and the delete button that Deactivate released.
        ''' </summary>
        Friend Sub Activate(ByVal FirstActivation As Boolean)
            Try
                InvalidateControls()
                Try
                    If Not QcGlobal.RefreshAllQc() Then
                        If Not _QCCtrl Is Nothing AndAlso _TaskPane.Visible Then
                            _QCCtrl.ShowData(Me, True, False, True, False)
                        End If
                    End If
                Catch ex As Exception
                    PrideTor.Log.WriteMsg(ex)
                End Try
                If FirstActivation Then
                    Try
                        _CatReminder.ExecuteForExplorer(_MsExplorer, False, False, False)
                    Catch ex As Exception
                        PrideTor.Log.WriteMsg(ex)
                    End Try
                End If
                Try
                    Dim CurFol As Outlook.Folder = PrideTor.Outlook.GetCurrentFolder(_MsExplorer)
                    If Not CurFol Is Nothing Then
                        _Items = CurFol.Items
                    Else
                        _Items = Nothing
                    End If
                    ' remove because of double delete handling in outlook 2007
                    If PrideTor.Outlook.Version < 14 Then
                        ' For versions below 14 only, binds the command bar control with id 478 so
                        ' that its Click handler flags deletions. For later versions DeleteButton
                        ' stays Nothing and only ItemRemove and the empty-folder check set the
                        ' flag.
                        DeleteButton = DirectCast(DirectCast(_MsExplorer.CommandBars, Office.CommandBars).FindControl( _
                            System.Reflection.Missing.Value, 478, System.Reflection.Missing.Value, System.Reflection.Missing.Value), _
                            Office.CommandBarButton)
                    End If
                Catch ex As Exception
                    PrideTor.Log.WriteMsg(ex)
                End Try
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Releases the event sources so that removals and clicks in an inactive explorer do not
        ''' set the flag; Activate binds them again.
        ''' </summary>
        Friend Sub Deactivate()
            Try
                _Items = Nothing
                DeleteButton = Nothing
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Drops the Outlook references first, which detaches the explorer and Items handlers
        ''' before teardown. Pane settings are saved only if both the pane and Settings still exist,
        ''' and the pane is deleted before its control is released.
        ''' </summary>
        Friend Sub Close()
            Try
                _MsExplorer = Nothing
                _Items = Nothing
                _VbExplorer = Nothing
                _CatReminder = Nothing
                DeleteButton = Nothing
                _ViewFilter = Nothing

                If Not _TaskPane Is Nothing AndAlso ThisApp.Settings IsNot Nothing Then QcGlobal.SaveTaskPaneSettings(_TaskPane, False)
                DeleteTaskPane()
                If Not _QCCtrl Is Nothing Then
                    _QCCtrl.Release()
                    _QCCtrl = Nothing
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        Private Sub InvalidateControls()
        End Sub
#End Region

#Region "IQCWindow Interface"
        ''' <summary>
        ''' Returns the owning window wrapper; SelectionChange compares it with the active window,
        ''' and the interface properties below delegate to it.
        ''' </summary>
        Friend Function Parent() As PrideTorOutlook.Explorer
            Return _VbExplorer
        End Function
#End Region

#Region "PrideTor.IOutlookWindow interface"

        ''' <summary>
        ''' Caption, MsgClass and MsWindow are read from the parent through IOutlookWindow. After
        ''' Close, Parent returns Nothing, so these reads throw a NullReferenceException.
        ''' </summary>
        Public ReadOnly Property Caption() As String Implements PrideTor.IOutlookWindow.Caption
            Get
                Return DirectCast(Parent(), PrideTor.IOutlookWindow).Caption
            End Get
        End Property

        ''' <summary>
        ''' Returns False so that callers can tell this wrapper apart from Inspector, which returns
        ''' True.
        ''' </summary>
        Public ReadOnly Property IsInspector() As Boolean Implements PrideTor.IOutlookWindow.IsInspector
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property MsgClass() As String Implements PrideTor.IOutlookWindow.MsgClass
            Get
                Return DirectCast(Parent(), PrideTor.IOutlookWindow).MsgClass
            End Get
        End Property

        Public ReadOnly Property MsWindow() As Object Implements PrideTor.IOutlookWindow.MsWindow
            Get
                Return DirectCast(Parent(), PrideTor.IOutlookWindow).MsWindow
            End Get
        End Property

#End Region

    End Class

    ''' <summary>
    ''' Inspector counterpart of Explorer. It has its own task pane and visibility setting, owns the
    ''' wrapped item and has no folder, selection or delete handling.
    ''' </summary>
    Class Inspector
        Implements IQCWindow
        Implements PrideTor.IOutlookWindow
#Region "Fields"
        Private WithEvents _MsInspector As Outlook.Inspector
        Private _VBInspector As PrideTorOutlook.Inspector
        ''' <summary>
        ''' Owned by this wrapper and disposed in Close.
        ''' </summary>
        Private _Item As PrideTor.IOutlookItem
        Private WithEvents _TaskPane As Office.CustomTaskPane = Nothing
        Private _QCCtrl As QCCtrl = Nothing
#End Region

        ''' <summary>
        ''' Tests types in a fixed order and uses the first match; the key is passed on unchanged.
        ''' Nothing, or an object of any type not listed, returns Nothing.
        ''' </summary>
        Friend Shared Function CreateChild(ByVal obj As Object, ByVal key As String) As PrideTor.IOutlookItem
            If obj Is Nothing Then Return Nothing
            Dim child As PrideTor.IOutlookItem = Nothing

            If TypeOf obj Is Outlook.MailItem Then
                child = New MailItem(DirectCast(obj, Outlook.MailItem), key)
            ElseIf TypeOf obj Is Outlook.AppointmentItem Then
                child = New AppointmentItem(DirectCast(obj, Outlook.AppointmentItem), key)
            ElseIf TypeOf obj Is Outlook.ContactItem Then
                child = New ContactItem(DirectCast(obj, Outlook.ContactItem), key)
            ElseIf TypeOf obj Is Outlook.DistListItem Then
                child = New DistlistItem(DirectCast(obj, Outlook.DistListItem), key)
            ElseIf TypeOf obj Is Outlook.DocumentItem Then
                child = New DocumentItem(DirectCast(obj, Outlook.DocumentItem), key)
            ElseIf TypeOf obj Is Outlook.JournalItem Then
                child = New JournalItem(DirectCast(obj, Outlook.JournalItem), key)
            ElseIf TypeOf obj Is Outlook.MeetingItem Then
                child = New MeetingItem(DirectCast(obj, Outlook.MeetingItem), key)
            ElseIf TypeOf obj Is Outlook.NoteItem Then
                child = New NoteItem(DirectCast(obj, Outlook.NoteItem), key)
            ElseIf TypeOf obj Is Outlook.PostItem Then
                child = New PostItem(DirectCast(obj, Outlook.PostItem), key)
            ElseIf TypeOf obj Is Outlook.ReportItem Then
                child = New ReportItem(DirectCast(obj, Outlook.ReportItem), key)
            ElseIf TypeOf obj Is Outlook.SharingItem Then
                child = New SharingItem(DirectCast(obj, Outlook.SharingItem), key)
            ElseIf TypeOf obj Is Outlook.TaskItem Then
                child = New TaskItem(DirectCast(obj, Outlook.TaskItem), key)
            ElseIf TypeOf obj Is Outlook.TaskRequestItem Then
                child = New TaskRequestItem(DirectCast(obj, Outlook.TaskRequestItem), key)
            ElseIf TypeOf obj Is Outlook.TaskRequestAcceptItem Then
                child = New TaskRequestAcceptItem(DirectCast(obj, Outlook.TaskRequestAcceptItem), key)
            ElseIf TypeOf obj Is Outlook.TaskRequestDeclineItem Then
                child = New TaskRequestDeclineItem(DirectCast(obj, Outlook.TaskRequestDeclineItem), key)
            ElseIf TypeOf obj Is Outlook.TaskRequestUpdateItem Then
                child = New TaskRequestUpdateItem(DirectCast(obj, Outlook.TaskRequestUpdateItem), key)
            End If
            Return child
        End Function

#Region "TaskPane-Stuff"
        Friend ReadOnly Property TaskPane() As Office.CustomTaskPane Implements IQCWindow.TaskPane
            Get
                Return _TaskPane
            End Get
        End Property

        Friend ReadOnly Property QcCtrl() As QCCtrl Implements IQCWindow.QcCtrl
            Get
                Return _QCCtrl
            End Get
        End Property

        Friend Sub DeleteTaskPane()
            Try
                If Not _TaskPane Is Nothing Then
                    _TaskPane.Delete()
                    _TaskPane = Nothing
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

#End Region

#Region " PrideTor.IOutlookWindow interface"

        Public ReadOnly Property Caption() As String Implements PrideTor.IOutlookWindow.Caption
            Get
                Return DirectCast(Parent, PrideTor.IOutlookWindow).Caption
            End Get
        End Property

        Public ReadOnly Property IsInspector() As Boolean Implements PrideTor.IOutlookWindow.IsInspector
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property MsgClass() As String Implements PrideTor.IOutlookWindow.MsgClass
            Get
                Return DirectCast(Parent, PrideTor.IOutlookWindow).MsgClass
            End Get
        End Property

        Public ReadOnly Property MsWindow() As Object Implements PrideTor.IOutlookWindow.MsWindow
            Get
                Return DirectCast(Parent, PrideTor.IOutlookWindow).MsWindow
            End Get
        End Property

#End Region

#Region "Construction and Destruction"
        ''' <summary>
        ''' Same steps as the explorer constructor, but uses the inspector startup setting and
        ''' passes True to select the inspector variant of the pane settings.
        ''' </summary>
        Friend Sub New(ByVal VBInspector As PrideTorOutlook.Inspector, ByVal CurrItem As PrideTor.IOutlookItem)
            Try
                _MsInspector = VBInspector.MsInspector
                _VBInspector = VBInspector
                _Item = CurrItem
                InvalidateControls()
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
            Try
                If Not ThisApp.AppError(False) Then
                    _TaskPane = QcGlobal.GetNewTaskPane(_MsInspector, ThisApp.Settings.DisplayQcOnStartupInspector)
                    QcGlobal.GetTaskPaneSettings(_TaskPane, True)
                    _QCCtrl = DirectCast(_TaskPane.ContentControl, QCCtrl)
                    If _TaskPane.Visible Then _QCCtrl.ShowData(Me, False, False, False, False)
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Stores visibility as the inspector startup default and fully refreshes the control when
        ''' the pane is shown. Unlike Explorer, there is no wait flag to clear.
        ''' </summary>
        Private Sub _TaskPane_VisibleStateChange(ByVal CustomTaskPaneInst As Microsoft.Office.Core.CustomTaskPane) Handles _TaskPane.VisibleStateChange
            Try
                Dim Visible As Boolean = CustomTaskPaneInst.Visible
                ThisApp.Settings.DisplayQcOnStartupInspector = Visible
                If Visible AndAlso Not _QCCtrl Is Nothing Then _QCCtrl.ShowData(Me, True, True, True, True)
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Refreshes only this pane, and only when RefreshAllQc returns False.
        ''' </summary>
        Friend Sub Activate(ByVal FirstActivation As Boolean)
            Try
                InvalidateControls()
                Try
                    If Not QcGlobal.RefreshAllQc Then
                        If Not _QCCtrl Is Nothing AndAlso _TaskPane.Visible Then
                            _QCCtrl.ShowData(Me, True, False, True, False)
                        End If
                    End If
                Catch ex As Exception
                    PrideTor.Log.WriteMsg(ex)
                End Try
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        Friend Sub Deactivate()
            Try
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Disposes the owned item first, then drops the window references. Settings are saved only
        ''' while the pane and Settings both exist, then the pane is deleted and the control
        ''' released.
        ''' </summary>
        Friend Sub Close()
            Try
                If Not _Item Is Nothing Then
                    CType(_Item, IDisposable).Dispose()
                    _Item = Nothing
                End If
                _MsInspector = Nothing
                _VBInspector = Nothing
                If Not _TaskPane Is Nothing AndAlso ThisApp.Settings IsNot Nothing Then QcGlobal.SaveTaskPaneSettings(_TaskPane, True)
                DeleteTaskPane()
                If Not _QCCtrl Is Nothing Then
                    _QCCtrl.Release()
                    _QCCtrl = Nothing
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        Private Sub InvalidateControls()
        End Sub

#End Region

#Region "IQCWindow Interface"
        Friend Function Parent() As PrideTorOutlook.Inspector
            Return _VBInspector
        End Function
#End Region

    End Class
#End Region

#Region "ItemsBase"
    Partial Class MailItem
        Implements PrideTor.IOutlookItem, IDisposable

        ''' <summary>
        ''' Outlook mail item whose Close event triggers the reminder check.
        ''' </summary>
        Private WithEvents _MsItem As Outlook.MailItem
#Region "ItemsBase"

        ''' <summary>
        ''' Does nothing while the add-in is unloading. Otherwise Cancel is passed by reference, so
        ''' the reminder can keep the window open.
        ''' </summary>
        Private Sub BeforeClose(ByRef Cancel As Boolean)
            If PrideTorOutlook.UnloadingAddin Then Exit Sub
            _CatReminder.ExecuteForInspector(GetVbInspector(), Cancel)
        End Sub

        ''' <summary>
        ''' Four outcomes. If reading Saved fails, Cancel is set to False and no reminder runs. A
        ''' saved item with a non-empty EntryID runs the reminder unless _DontCallCategorizerAgain
        ''' is set. A saved item with an empty EntryID does nothing. An unsaved item always runs the
        ''' reminder.
        ''' </summary>
        Private Sub _MsItem_Close(ByRef Cancel As Boolean) Handles _MsItem.Close
            Dim MsgIsSaved As Boolean
            Dim Proceed As Boolean = True
            Try
                ' If no changes have been made we get an automation error as property doesn't exist
                MsgIsSaved = _MsItem.Saved
            Catch
                Proceed = False
                Cancel = False
            End Try
            If Proceed Then
                Try
                    If MsgIsSaved Then
                        Dim EntryId As String = _MsItem.EntryID
                        If Not EntryId Is Nothing AndAlso EntryId.Length > 0 Then
                            ' the Unsaved and the Saved Items are both in this method and
                            If Not _DontCallCategorizerAgain Then BeforeClose(Cancel)
                        Else
                        End If
                    Else
                        BeforeClose(Cancel)
                    End If
                Catch MyException As Exception
                    PrideTor.Log.WriteMsg(MyException)
                    ' An exception in the reminder resets Cancel, so a failure never keeps the
                    ' window open.
                    Cancel = False
                End Try
            End If
        End Sub
#End Region

    End Class

#End Region

End Class

Imports Office = Microsoft.Office.Core
Imports Outlook = Microsoft.Office.Interop.Outlook

''' <summary>
''' Add-in wide part of the sidebar (QuickCats): creates the task panes, keeps their size and dock
''' position in the settings, passes changes on to every open pane and holds the category clipboard
''' that all panes share. A Module, so its members are reached unqualified from the QCCtrl files.
''' </summary>
Friend Module QcGlobal

#Region "Constants and Variables"

    ''' <summary>
    ''' The task pane factory creates the content control by this ProgId (see QCCtrl).
    ''' </summary>
    Private Const QC_PROGID As String = "CategoryManager.QCCtrl"

    ''' <summary>
    ''' Changes asked for while no pane could take them (for example during start-up, before any
    ''' window exists). They are passed on with the next RefreshAllQc call.
    ''' </summary>
    Private _PendingMasterlist As Boolean = False
    Private _PendingGroups As Boolean = False
    Private _PendingSelectedCategories As Boolean = False
    Private _PendingSelectedItems As Boolean = False

    ''' <summary>
    ''' The category clipboard of all panes.
    ''' </summary>
    Friend ReadOnly Clipboard As New CategoryClipboard

#End Region

#Region "Task panes"

    ''' <summary>
    ''' Shows the pane of the active explorer or inspector, or hides it when it is shown. The pane's
    ''' VisibleStateChange handler stores the new state and fills the pane.
    ''' </summary>
    Friend Sub DisplayActiveQc()
        Try
            Dim pane As Office.CustomTaskPane = GetTaskPane(GetAppWindow(PrideTorOutlook.ActiveWindow.VbWindow))

            If pane Is Nothing Then
                MsgBox(ThisApp.GetResource(4803), MsgBoxStyle.Exclamation, ThisApp.DisplayName)
                Return
            End If

            pane.Visible = Not pane.Visible
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Creates the pane of an Outlook explorer or inspector window. Its content control is a new
    ''' QCCtrl. Throws when Outlook has not handed over the task pane factory.
    ''' </summary>
    Friend Function GetNewTaskPane(ByVal Window As Object, ByVal Visible As Boolean) As Office.CustomTaskPane
        Dim factory As Office.ICTPFactory = Connect.CTPFactory
        Dim pane As Office.CustomTaskPane = Nothing

        If factory IsNot Nothing Then
            pane = factory.CreateCTP(QC_PROGID, ThisApp.DisplayName, Window)
        End If
        If pane Is Nothing Then
            Throw New System.Exception(ThisApp.GetResource(4803))
        End If

        pane.Visible = Visible
        Return pane
    End Function

    ''' <summary>
    ''' Applies the stored dock position and size. Office refuses a width for a pane docked at the
    ''' top or bottom and a height for one docked left or right, so only the size that counts for
    ''' the dock position is set; a floating pane takes both.
    ''' </summary>
    Friend Sub GetTaskPaneSettings(ByVal Pane As Office.CustomTaskPane, ByVal IsInspector As Boolean)
        Try
            If Pane Is Nothing Then Return

            Dim s As Settings = ThisApp.Settings
            Dim DockPos As Office.MsoCTPDockPosition
            Dim Width As Integer
            Dim Height As Integer

            If IsInspector Then
                DockPos = s.QcDockPosInspector
                Width = s.QcWidthInspector
                Height = s.QcHeightInspector
            Else
                DockPos = s.QcDockPosExplorer
                Width = s.QcWidthExplorer
                Height = s.QcHeightExplorer
            End If

            Pane.DockPosition = DockPos
            If WidthCounts(DockPos) Then Pane.Width = Width
            If HeightCounts(DockPos) Then Pane.Height = Height
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Stores dock position and size in the settings; they are written to settings.ini when the
    ''' add-in shuts down. As in GetTaskPaneSettings only the size that counts for the dock position
    ''' is taken. Visibility is stored by the panes' VisibleStateChange handlers.
    ''' </summary>
    Friend Sub SaveTaskPaneSettings(ByVal Pane As Office.CustomTaskPane, ByVal IsInspector As Boolean)
        Try
            If Pane Is Nothing Then Return

            Dim s As Settings = ThisApp.Settings
            Dim DockPos As Office.MsoCTPDockPosition = Pane.DockPosition
            Dim SaveWidth As Boolean = WidthCounts(DockPos)
            Dim SaveHeight As Boolean = HeightCounts(DockPos)

            If IsInspector Then
                s.QcDockPosInspector = DockPos
                If SaveWidth Then s.QcWidthInspector = Pane.Width
                If SaveHeight Then s.QcHeightInspector = Pane.Height
            Else
                s.QcDockPosExplorer = DockPos
                If SaveWidth Then s.QcWidthExplorer = Pane.Width
                If SaveHeight Then s.QcHeightExplorer = Pane.Height
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub

    ''' <summary>A pane docked at the top or bottom has no width of its own.</summary>
    Private Function WidthCounts(ByVal DockPos As Office.MsoCTPDockPosition) As Boolean
        Return DockPos <> Office.MsoCTPDockPosition.msoCTPDockPositionTop AndAlso DockPos <> Office.MsoCTPDockPosition.msoCTPDockPositionBottom
    End Function

    ''' <summary>A pane docked left or right has no height of its own.</summary>
    Private Function HeightCounts(ByVal DockPos As Office.MsoCTPDockPosition) As Boolean
        Return DockPos <> Office.MsoCTPDockPosition.msoCTPDockPositionLeft AndAlso DockPos <> Office.MsoCTPDockPosition.msoCTPDockPositionRight
    End Function

#End Region

#Region "All panes"

    ''' <summary>
    ''' Passes a change on to every visible pane. Called without arguments it only passes on changes
    ''' that are still pending. Returns True when at least one pane was refreshed; a window whose
    ''' pane was not refreshed here refreshes itself. Hidden panes are skipped: they are filled
    ''' completely when they are shown.
    ''' </summary>
    Friend Function RefreshAllQc(Optional ByVal ChangedMasterlist As Boolean = False, Optional ByVal ChangedGroups As Boolean = False, _
                                 Optional ByVal ChangedSelectedCategories As Boolean = False, Optional ByVal ChangedSelectedItems As Boolean = False) As Boolean
        Dim Done As Boolean = False
        Dim PaneFound As Boolean = False

        _PendingMasterlist = _PendingMasterlist OrElse ChangedMasterlist
        _PendingGroups = _PendingGroups OrElse ChangedGroups
        _PendingSelectedCategories = _PendingSelectedCategories OrElse ChangedSelectedCategories
        _PendingSelectedItems = _PendingSelectedItems OrElse ChangedSelectedItems

        If Not (_PendingMasterlist OrElse _PendingGroups OrElse _PendingSelectedCategories OrElse _PendingSelectedItems) Then
            Return False
        End If

        For Each Window As PrideTor.IOutlookWindow In GetOpenWindows()
            Dim qc As QCCtrl = GetQc(Window)
            Dim pane As Office.CustomTaskPane = GetTaskPane(Window)

            If qc IsNot Nothing AndAlso pane IsNot Nothing Then
                PaneFound = True
                Try
                    If pane.Visible Then
                        qc.ShowData(Window, _PendingMasterlist, _PendingGroups, _PendingSelectedCategories, _PendingSelectedItems)
                        Done = True
                    End If
                Catch ex As Exception
                    PrideTor.Log.WriteMsg(ex)
                End Try
            End If
        Next

        ' Once panes exist the change has reached them (hidden ones are filled when shown).
        If PaneFound Then
            _PendingMasterlist = False
            _PendingGroups = False
            _PendingSelectedCategories = False
            _PendingSelectedItems = False
        End If

        Return Done
    End Function

    ''' <summary>
    ''' Ends the edit that a checked category started in an explorer pane (QCCtrl.EditIsRunning).
    ''' </summary>
    Friend Sub ResetEditFlag()
        For Each qc As QCCtrl In GetOpenQcs()
            qc.EditIsRunning = False
        Next
    End Sub

    Friend Sub NewPermissions(ByVal Permissions As MasterlistPermissions)
        For Each qc As QCCtrl In GetOpenQcs()
            Try
                qc.MasterlistPermissionsChanged(Permissions)
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        Next
    End Sub

    Friend Sub NewSyncInfo()
        For Each qc As QCCtrl In GetOpenQcs()
            Try
                qc.SyncDirectionChanged()
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Shortens the "last used" group (hitlist) of the private groups, which all panes share, to
    ''' MaxCount entries; the oldest entries go first. The panes then show the shortened group.
    ''' </summary>
    Friend Sub SetHitlistMaxCount(ByVal MaxCount As Integer)
        Dim Categories As CategoryManager.Categories = Nothing
        Dim Lock As Boolean

        Try
            Dim Hitlist As CategoryGroup = ThisApp.Application.PrivateGroups.Hitlist
            If Hitlist Is Nothing OrElse Hitlist.CategoryList.Count <= MaxCount Then Return

            Categories = ThisApp.Application.Categories
            Lock = Categories.LockEdit(True)

            Hitlist.ReduceSize(MaxCount)
            Hitlist.Status = CategoryListItem.CategoryStatusEnum.Edited
            Hitlist.Parent.Save()

            Lock = Categories.UnlockEdit
            RefreshAllQc(False, True, False, False)
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        Finally
            If Lock Then Lock = Categories.UnlockEdit
        End Try
    End Sub

    ''' <summary>
    ''' The clipboard content changed: every pane updates its Paste command, the pane that copied
    ''' (Sender) included.
    ''' </summary>
    Friend Sub ClipboardChanged(ByVal Sender As QCCtrl)
        For Each qc As QCCtrl In GetOpenQcs()
            Try
                qc.ClipboardChanged()
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        Next
    End Sub

#End Region

#Region "Outlook items"

    ''' <summary>
    ''' Reads the selected Outlook items of a window (the explorer's selection, or the inspector's
    ''' item) into a new 1-based Collection, and their categories into a new CountedList, where the
    ''' count of a name is the number of items that carry it.
    ''' </summary>
    Friend Sub GetCurrentCategories(ByVal Owner As PrideTor.IOutlookWindow, ByRef Categories As PrideTor.CountedList, ByRef Items As Collection)
        Dim i As Integer
        Dim j As Integer

        Categories = New PrideTor.CountedList(20)
        Items = New Collection

        Try
            If Owner Is Nothing Then Return

            If Owner.IsInspector Then
                Dim Inspector As Outlook.Inspector = DirectCast(Owner.MsWindow, Outlook.Inspector)
                If Inspector IsNot Nothing Then
                    Dim Item As Object = Inspector.CurrentItem
                    If Item IsNot Nothing Then Items.Add(Item)
                End If
            Else
                Dim Selection As Outlook.Selection = PrideTor.Outlook.GetExplorerSelection(DirectCast(Owner.MsWindow, Outlook.Explorer))
                If Selection IsNot Nothing Then
                    For i = 1 To Selection.Count
                        Items.Add(Selection.Item(i))
                    Next
                End If
            End If

            For i = 1 To Items.Count
                Dim Names As PrideTor.DataListUnique = GetCategoryNames(Items.Item(i))
                For j = 1 To Names.Count
                    Categories.Add(Names.Item(j))
                Next
            Next
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The category names of one Outlook item, each once. Outlook separates them by the list
    ''' separator, so "," counts like ";".
    ''' </summary>
    Private Function GetCategoryNames(ByVal Item As Object) As PrideTor.DataListUnique
        Dim Names As New PrideTor.DataListUnique(";")
        Dim Text As String = CStr(Item.Categories)

        If Not String.IsNullOrEmpty(Text) Then
            Names.Data = Text.Replace(",", ";")
        End If
        Return Names
    End Function

    ''' <summary>
    ''' An IMAP store only uploads an item whose subject changed, so, unless the settings skip it,
    ''' the subject of an IMAP item is assigned again before the item is saved.
    ''' </summary>
    Friend Sub SetSubjectForImap(ByVal Item As Object)
        If Not ThisApp.Settings.SkipImapSync AndAlso PrideTor.Dimdo.IsImapStore(Item) Then
            Item.Subject = Item.Subject
        End If
    End Sub

#End Region

#Region "Windows"

    ''' <summary>
    ''' The add-in's explorer and inspector windows (ThisApp.Explorer, ThisApp.Inspector). Before
    ''' start-up has listed the windows, and after shut-down, the lists are empty.
    ''' </summary>
    Private Function GetOpenWindows() As List(Of PrideTor.IOutlookWindow)
        Dim Windows As New List(Of PrideTor.IOutlookWindow)
        Dim i As Integer

        Try
            For i = 1 To PrideTorOutlook.Explorers.Count
                Dim Window As PrideTor.IOutlookWindow = GetAppWindow(PrideTorOutlook.Explorers.Item(i))
                If Window IsNot Nothing Then Windows.Add(Window)
            Next
        Catch ex As NullReferenceException
            ' Explorers are not listed (yet).
        End Try

        Try
            For i = 1 To PrideTorOutlook.Inspectors.Count
                Dim Window As PrideTor.IOutlookWindow = GetAppWindow(PrideTorOutlook.Inspectors.Item(i))
                If Window IsNot Nothing Then Windows.Add(Window)
            Next
        Catch ex As NullReferenceException
            ' Inspectors are not listed (yet, or never when ThisApp.UseInspector is False).
        End Try

        Return Windows
    End Function

    Private Function GetOpenQcs() As List(Of QCCtrl)
        Dim Qcs As New List(Of QCCtrl)
        For Each Window As PrideTor.IOutlookWindow In GetOpenWindows()
            Dim qc As QCCtrl = GetQc(Window)
            If qc IsNot Nothing Then Qcs.Add(qc)
        Next
        Return Qcs
    End Function

    ''' <summary>
    ''' The add-in window of an Outlook window wrapper (PrideTorOutlook.Explorer/Inspector).
    ''' </summary>
    Private Function GetAppWindow(ByVal Window As PrideTor.IOutlookWindow) As PrideTor.IOutlookWindow
        If TypeOf Window Is PrideTorOutlook.Explorer Then
            Return DirectCast(Window, PrideTorOutlook.Explorer).AppExplorer
        ElseIf TypeOf Window Is PrideTorOutlook.Inspector Then
            Return DirectCast(Window, PrideTorOutlook.Inspector).AppInspector
        Else
            Return Nothing
        End If
    End Function

    Private Function GetQc(ByVal Window As PrideTor.IOutlookWindow) As QCCtrl
        Dim w As ThisApp.IQCWindow = TryCast(Window, ThisApp.IQCWindow)
        Return If(w Is Nothing, Nothing, w.QcCtrl)
    End Function

    Private Function GetTaskPane(ByVal Window As PrideTor.IOutlookWindow) As Office.CustomTaskPane
        Dim w As ThisApp.IQCWindow = TryCast(Window, ThisApp.IQCWindow)
        Return If(w Is Nothing, Nothing, w.TaskPane)
    End Function

#End Region

#Region "Clipboard"

    ''' <summary>
    ''' Category names copied from Outlook items (or one name copied from a pane), to be added to
    ''' other items.
    ''' </summary>
    Friend Class CategoryClipboard
        Private _Content As New PrideTor.DataListUnique(";")

        Friend ReadOnly Property Content() As PrideTor.DataListUnique
            Get
                Return _Content
            End Get
        End Property

        Friend Sub Clear()
            _Content = New PrideTor.DataListUnique(";")
            ClipboardChanged(Nothing)
        End Sub

        ''' <summary>
        ''' Takes every category of the items, each once.
        ''' </summary>
        Friend Sub CopyCategories(ByVal Items As Collection)
            Dim NewContent As New PrideTor.DataListUnique(";")

            If Items IsNot Nothing Then
                For i As Integer = 1 To Items.Count
                    NewContent.Add(GetCategoryNames(Items.Item(i)))
                Next
            End If
            _Content = NewContent
        End Sub

        ''' <summary>
        ''' Takes one category name.
        ''' </summary>
        Friend Sub CopyCategory(ByVal Name As String)
            Dim NewContent As New PrideTor.DataListUnique(";")

            If Name IsNot Nothing AndAlso Name.Trim.Length > 0 Then
                NewContent.Add(Name.Trim)
            End If
            _Content = NewContent
            ClipboardChanged(Nothing)
        End Sub

        ''' <summary>
        ''' Adds the copied categories to every item; categories an item carries already stay as
        ''' they are. As in the panes, an inspector item is saved only once it has an EntryID.
        ''' </summary>
        Friend Sub PasteCategories(ByVal Items As Collection, ByVal IsInspector As Boolean)
            If Items Is Nothing OrElse _Content.Count = 0 Then Return

            For i As Integer = 1 To Items.Count
                Dim Item As Object = Items.Item(i)
                Dim Names As PrideTor.DataListUnique = GetCategoryNames(Item)

                If Names.Add(_Content) Then
                    Item.Categories = Names.DataTrimmed
                    If (Not IsInspector) OrElse Item.EntryID.Length > 0 Then
                        SetSubjectForImap(Item)
                        Item.Save()
                    End If
                End If
            Next
        End Sub
    End Class

#End Region

End Module

' Represents one Outlook item by its entry and store IDs, its display details and an ordered
' unique list of category keys, and keeps that list in step with CategoryManager.Category
' membership. Adding or removing a key marks the item changed, which also flags the shared
' OutlookItems collection. It records an undo Action unless items are loading or undo/redo is
' replaying, and moves the item out of or into the default category when its first key is added or
' its last removed. MoveToCategory sets _Move while it runs to suspend that default-category
' handling, and Save resolves the live Outlook item and writes the joined keys back.
Imports Microsoft.Office.Interop.Outlook

Friend Class OutlookItem

#Region " Declarations "
    Private _ID As String
    Private _EntryID As String
    Private _StoreID As String
    Private _Subject As String
    Private _MessageClass As String
    Private _ItemType As Microsoft.Office.Interop.Outlook.OlItemType
    Private _IconKey As String
    Private _Folder As String
    Private _dtDateTime As Nullable(Of Date)

    ''' <summary>
    ''' Semicolon-joined category keys; MoveToCategory indexes them from 1, and Save writes them as
    ''' the item's Categories text.
    ''' </summary>
    Private _Categories As New PrideTor.DataListUnique(";")
    Private _Changed As Boolean = False

    ''' <summary>
    ''' Stored but not read in this class; undo recording checks the collection's IsStart instead.
    ''' </summary>
    Private _IsStart As Boolean = False
    ''' <summary>
    ''' True only while MoveToCategory runs, so CategoriesAdd and CategoriesRemove then leave
    ''' default-category membership alone.
    ''' </summary>
    Private _Move As Boolean = False
#End Region

#Region " Methods "

    Friend Sub CategoriesAdd(ByVal Category As CategoryManager.Category)
        Dim sKey As String = Category.Key

        ' Captured before the add so the check below knows whether this is the item's first
        ' category.
        Dim isFirst As Boolean = (Me._Categories.Count = 0)
        Dim catNone As CategoryManager.Category = Nothing
        Try
            ' Nothing below runs when Add returns False, so no action, membership or Changed flag
            ' is recorded then.
            If Me._Categories.Add(sKey) Then
                Me.Changed = True
                Dim app As Application = ThisApp.Application
                Dim acts As Actions = app.Actions
                Dim items As OutlookItems = app.OutlookItems
                ' The empty Then branch skips recording while the collection is loading or an
                ' undo/redo replays; otherwise an Add action with the key and item ID is appended.
                If False <> items.IsStart OrElse False <> app.UndoRedoRuns Then
                Else : acts.Append(New Action(Action.ActionType.Add, sKey, Me.ID))
                End If
                Category.MemberAdd(Me)
                ' On the first category the item leaves the default category, except during a
                ' move, where MoveToCategory does this itself.
                If isFirst AndAlso Not Me._Move Then
                    Dim cats As Categories = app.Categories
                    catNone = cats.DefaultCategory(True)
                    catNone.MemberRemove(Me)
                End If
            End If
        Catch ex As Exception
            ' Errors are logged and swallowed, so a failure after Add leaves the key added even if
            ' membership or the action was not updated.
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub
    Friend Sub CategoriesRemove(ByVal index As Integer)
        ' Resolves the index to a key and removes by key; an index with no key does nothing.
        Dim tmpKey As String = Me._Categories.Item(index)
        If tmpKey IsNot Nothing Then Me.CategoriesRemove(tmpKey)
    End Sub
    Friend Sub CategoriesRemove(ByVal key As String)
        Try
            Dim app As Application = ThisApp.Application
            Dim acts As Actions = app.Actions
            Dim cats As Categories = app.Categories
            Dim items As OutlookItems = app.OutlookItems
            ' Removal proceeds only when the list reports the key as present.
            If Me._Categories(key) Then
                Me._Categories.Remove(key)
                Me.Changed = True
                If False <> items.IsStart OrElse False <> app.UndoRedoRuns Then
                Else : acts.Append(New Action(Action.ActionType.Delete, key, Me.ID))
                End If

                ' If the category is not found in the Categories collection, membership is simply
                ' not updated.
                Dim cat As CategoryManager.Category = cats.Item(key, True)
                If cat IsNot Nothing Then cat.MemberRemove(Me)

                ' When the last key is gone the item joins the default category so it is not left
                ' without one; this is skipped during a move or while a category rename runs.
                If Not Me._Move AndAlso Not cats.RenameCategoryRuns Then
                    If Me.CategoriesCount = 0 Then
                        cat = cats.DefaultCategory(True)
                        cat.MemberAdd(Me)
                    End If
                End If
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub
    Friend Function CategoriesString() As String
        Return Me._Categories.DataTrimmed
    End Function

#Region " oOutlookItem "
    ''' <summary>
    ''' Looks up by entry ID and store ID first, then by entry ID alone with the store argument
    ''' omitted. Errors from either lookup are swallowed and an empty entry ID skips both, so every
    ''' failure ends in NoOutlookItemException.
    ''' </summary>
    Friend Function GetOutlookItem() As Object
        Dim item As Object = Nothing
        If Me._EntryID.Length > 0 Then
            If Me._StoreID.Length > 0 Then
                Try
                    item = CType(PrideTor.Outlook.MsSession, Microsoft.Office.Interop.Outlook._NameSpace).GetItemFromID(_EntryID, _StoreID)
                Catch ex As Exception
                End Try
            End If
            If item Is Nothing Then
                Try
                    item = CType(PrideTor.Outlook.MsSession, Microsoft.Office.Interop.Outlook._NameSpace).GetItemFromID(_EntryID, System.Reflection.Missing.Value)
                Catch ex As Exception
                End Try
            End If
        End If
        If item Is Nothing Then Throw New ThisApp.Exceptions.NoOutlookItemException(Nothing)
        Return item
    End Function
#End Region

    Friend Sub MoveToCategory(ByVal Category As CategoryManager.Category)
        Dim CatNone As CategoryManager.Category = Nothing
        Dim CatKey As String = ""
        Dim CatIndex As Integer
        Dim SetToNone As Boolean
        Dim AddNeeded As Boolean
        Try
            Me._Move = True
            ' An item with no categories gets Category below and leaves the default category at
            ' the end, since _Move stops CategoriesAdd from doing that.
            If Me.CategoriesCount = 0 Then
                SetToNone = True
            Else
                CatKey = Category.Key
                ' Walks backwards so removing an entry does not shift indexes still to be visited.
                ' Example: keys A, B, C with target B: C at 3 is removed, B at 2 sets AddNeeded, A
                ' at 1 is removed, leaving only B with no add.
                For CatIndex = Me.CategoriesCount To 1 Step -1
                    If Me._Categories.Item(CatIndex) <> CatKey Then
                        Me.CategoriesRemove(CatIndex)
                    Else : AddNeeded = True
                    End If
                Next
            End If
            ' If the target key was absent, every key has been removed and the target is added
            ' now.
            If Not AddNeeded Then Me.CategoriesAdd(Category)
            If SetToNone Then
                Dim Cats As Categories = ThisApp.Application.Categories
                CatNone = Cats.DefaultCategory(True)
                CatNone.MemberRemove(Me)
            End If
        Finally
            ' Reset in Finally so an exception cannot leave default-category handling suspended.
            Me._Move = False
        End Try
    End Sub
#End Region

#Region " Methods (sub) "
    Friend Sub Save(ByVal colCategories As Categories)
        Dim item As Object = Nothing
        Try
            ' When the live item cannot be resolved nothing is written and Changed stays True, so
            ' a later SaveChanges picks the item up again.
            item = Me.GetOutlookItem
        Catch ex As Exception
        End Try
        If item IsNot Nothing Then
            ' An empty list writes an empty Categories string, clearing the item's categories in
            ' Outlook; the item is late bound, so Categories and Save resolve at run time.
            If Me._Categories.Count = 0 Then
                item.Categories = ""
            Else : item.Categories = Me._Categories.DataTrimmed
            End If
            item.Save()
            ' Cleared through the field, so the collection-wide flag is not touched here.
            Me._Changed = False
        End If
    End Sub

#End Region

#Region " Properties "
    Friend ReadOnly Property CategoriesCount() As Integer
        Get
            Return Me._Categories.Count
        End Get
    End Property
    Friend ReadOnly Property ID() As String
        Get
            Return Me._ID
        End Get
    End Property
    Friend ReadOnly Property DateTime() As Nullable(Of Date)
        Get
            Return Me._dtDateTime
        End Get
    End Property
    Friend ReadOnly Property Folder() As String
        Get
            Return Me._Folder
        End Get
    End Property
    Friend ReadOnly Property ItemType() As Microsoft.Office.Interop.Outlook.OlItemType
        Get
            Return Me._ItemType
        End Get
    End Property
    Friend ReadOnly Property IconKey() As String
        Get
            Return Me._IconKey
        End Get
    End Property
    Friend ReadOnly Property MessageClass() As String
        Get
            Return Me._MessageClass
        End Get
    End Property
    Friend ReadOnly Property Subject() As String
        Get
            Return Me._Subject
        End Get
    End Property
    Friend Property IsStart() As Boolean
        Get
            Return Me._IsStart
        End Get
        Set(ByVal value As Boolean)
            Me._IsStart = value
        End Set
    End Property
    Friend Property Changed() As Boolean
        Get
            Return Me._Changed
        End Get
        Set(ByVal value As Boolean)
            ' Setting True also raises the collection's Changed flag; setting False leaves that
            ' flag as it is.
            Me._Changed = value
            If Me._Changed Then
                Dim app As Application = ThisApp.Application
                Dim items As OutlookItems = app.OutlookItems
                items.Changed = True
            End If
        End Set
    End Property
    Private Sub SetIconType()
        ' Matching is by prefix, so ipm.note.smime gives Mail; ipm.schedule also maps to
        ' Appointment, and any unmatched class falls back to Mail.
        If Me._MessageClass.StartsWith("ipm.note", StringComparison.OrdinalIgnoreCase) Then
            Me._ItemType = OlItemType.olMailItem
            Me._IconKey = "Mail"
        ElseIf Me._MessageClass.StartsWith("ipm.contact", StringComparison.OrdinalIgnoreCase) Then
            Me._ItemType = OlItemType.olContactItem
            Me._IconKey = "Contact"
        ElseIf Me._MessageClass.StartsWith("ipm.appointment", StringComparison.OrdinalIgnoreCase) Then
            Me._ItemType = OlItemType.olAppointmentItem
            Me._IconKey = "Appointment"
        ElseIf Me._MessageClass.StartsWith("ipm.schedule", StringComparison.OrdinalIgnoreCase) Then
            Me._ItemType = OlItemType.olAppointmentItem
            Me._IconKey = "Appointment"
        ElseIf Me._MessageClass.StartsWith("ipm.activity", StringComparison.OrdinalIgnoreCase) Then
            Me._ItemType = OlItemType.olJournalItem
            Me._IconKey = "Journal"
        ElseIf Me._MessageClass.StartsWith("ipm.task", StringComparison.OrdinalIgnoreCase) Then
            Me._ItemType = OlItemType.olTaskItem
            Me._IconKey = "Task"
        ElseIf Me._MessageClass.StartsWith("ipm.distlist", StringComparison.OrdinalIgnoreCase) Then
            Me._ItemType = OlItemType.olDistributionListItem
            Me._IconKey = "Distlist"
        ElseIf Me._MessageClass.StartsWith("ipm.post", StringComparison.OrdinalIgnoreCase) Then
            Me._ItemType = OlItemType.olPostItem
            Me._IconKey = "Post"
        ElseIf Me._MessageClass.StartsWith("ipm.stickynote", StringComparison.OrdinalIgnoreCase) Then
            Me._ItemType = OlItemType.olNoteItem
            Me._IconKey = "Note"
        Else
            Me._ItemType = OlItemType.olMailItem
            Me._IconKey = "Mail"
        End If
    End Sub
#End Region

#Region " Constructor "
    Friend Sub New(ByVal sID As String, ByVal EntryID As String, ByVal StoreID As String, ByVal Folder As String, ByVal Subject As String, ByVal MessageClass As String, ByVal DateTime As Nullable(Of Date))
        Try
            Me._ID = sID
            Me._EntryID = EntryID
            Me._StoreID = StoreID
            Me._Subject = Subject
            ' Lower-cased once for SetIconType; a Nothing MessageClass throws here, the error is
            ' logged, and Folder, DateTime and the icon fields stay unassigned.
            Me._MessageClass = MessageClass.ToLower
            Me._Folder = Folder
            Me._dtDateTime = DateTime
            Me.SetIconType()

            Me._Changed = False
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub
#End Region

End Class

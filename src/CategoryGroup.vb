''' <summary>
''' Holds one named group of categories as a keyed CategoryList and tracks the group's
''' pending-change state for its owning CategoryGroups. Append, RemoveCategory and the Name setter
''' all go through the Status setter, and any non-OK result there sets the owner's Changed flag.
''' Removal can be soft, marking the item Deleted, or permanent. CancelUpdate either accepts the
''' marks back to OK or rolls them back. IsStart has to be set around the first Name assignment so
''' that creating a group is not recorded as an edit, and GetCategoryListItem yields a detached
''' snapshot for the sync lists.
''' </summary>
Friend Class CategoryGroup
    Private _Parent As CategoryGroups
    Private _Key As String = ""
    Private _IsStart As Boolean = False

    Private _Name As String = ""
    Private _Description As String = ""
    Private _Status As CategoryListItem.CategoryStatusEnum = CategoryListItem.CategoryStatusEnum.OK
    Private _IsPrivate As Boolean = False
    Private _CategoryList As New CategoryList

#Region "Methods"
    ''' <summary>
    ''' Adds only when no item of the same name exists, so a duplicate leaves both the list and the
    ''' status untouched. A new item marks the group Edited, and the Status rules keep a still-new
    ''' group at Added.
    ''' </summary>
    Friend Sub Append(child As CategoryListItem)
        If Not (child Is Nothing) Then
            If Me.CategoryList.Item(child.Name) Is Nothing Then
                Me.CategoryList.Append(child)
                Me.Status = CategoryListItem.CategoryStatusEnum.Edited
            End If
        End If
    End Sub

    ''' <summary>
    ''' Trims from the front, so the earliest appended items go first. For example, with 12 items
    ''' and MaxCount 10 the items at positions 1 and 2 are removed. A MaxCount of 0 or less empties
    ''' the list. Unlike Append, this does not change Status.
    ''' </summary>
    Friend Sub ReduceSize(MaxCount As Integer)
        If _CategoryList IsNot Nothing Then
            Do While _CategoryList.Count > MaxCount
                _CategoryList.Remove(1)
            Loop
        End If
    End Sub

    ''' <summary>
    ''' Joins item names in list order with semicolons and then strips the final separator, so items
    ''' A and B give "A;B".
    ''' </summary>
    Private Function NamesToString() As String
        Dim s As String = ""
        For i As Integer = 1 To _CategoryList.Count
            s &= _CategoryList(i).Name & ";"
        Next
        If s.EndsWith(";") Then
            s = s.Substring(0, s.Length - 1)
        End If
        Return s
    End Function

    ''' <summary>
    ''' Without MakePermanent the item stays in the list marked Deleted, so CancelUpdate can restore
    ''' it and Save can purge it after writing. Either way the group becomes Edited. A missing key
    ''' does nothing, and any exception is discarded.
    ''' </summary>
    Friend Sub RemoveCategory(key As String, MakePermanent As Boolean)
        Try
            Dim cl = Me.CategoryList(key)
            If Not cl Is Nothing Then
                If MakePermanent Then
                    Me.CategoryList.Remove(key)
                Else
                    cl.Status = CategoryListItem.CategoryStatusEnum.Deleted
                End If
                Me.Status = CategoryListItem.CategoryStatusEnum.Edited
            End If
        Catch ex As Exception
        End Try
    End Sub

    Friend ReadOnly Property CategoryList As CategoryList
        Get
            Return _CategoryList
        End Get
    End Property
    ''' <summary>
    ''' Returns a detached snapshot: the item list is copied item by item, so later changes to the
    ''' snapshot do not reach this group.
    ''' </summary>
    Friend Function GetCategoryListItem() As CategoryListItem
        Dim cli As New CategoryListItem
        cli.CopyFrom(Me)
        Return cli
    End Function

    ''' <summary>
    ''' Undo walks backwards because removing an Added item shifts later indices. Deleted items
    ''' return to OK, Added items are dropped, and other item statuses are left as they are. Without
    ''' Undo every item is accepted as OK. In both cases the group ends at OK, which does not clear
    ''' the owner's Changed flag.
    ''' </summary>
    Friend Sub CancelUpdate(Undo As Boolean)
        Dim i As Integer
        Dim cl As CategoryListItem
        If Undo Then
            For i = _CategoryList.Count To 1 Step -1
                cl = _CategoryList.Item(i)
                Select Case cl.Status
                    Case CategoryListItem.CategoryStatusEnum.Deleted
                        cl.Status = CategoryListItem.CategoryStatusEnum.OK
                    Case CategoryListItem.CategoryStatusEnum.Added
                        _CategoryList.Remove(cl.Name)
                End Select
            Next
        Else
            For i = 1 To _CategoryList.Count
                _CategoryList.Item(i).Status = CategoryListItem.CategoryStatusEnum.OK
            Next
        End If
        Me.Status = CategoryListItem.CategoryStatusEnum.OK
    End Sub

#End Region

#Region "Properties"
    ''' <summary>
    ''' OK, Added and Deleted always overwrite. Edited is ignored while the group is Added or
    ''' Deleted, so a new or removed group keeps that mark. MinorChange applies only from OK, and
    ''' any other value such as SuperDelete leaves the status alone. Afterwards, any non-OK status
    ''' flags the parent Changed, even when the status did not move.
    ''' </summary>
    Friend Property Status As CategoryListItem.CategoryStatusEnum
        Get
            Return _Status
        End Get
        Set(Value As CategoryListItem.CategoryStatusEnum)
            Select Case Value
                Case CategoryListItem.CategoryStatusEnum.OK
                    _Status = Value
                Case CategoryListItem.CategoryStatusEnum.Added
                    _Status = Value
                Case CategoryListItem.CategoryStatusEnum.Edited
                    Select Case _Status
                        Case CategoryListItem.CategoryStatusEnum.Added
                        Case CategoryListItem.CategoryStatusEnum.Deleted
                        Case Else
                            _Status = CategoryListItem.CategoryStatusEnum.Edited
                    End Select
                Case CategoryListItem.CategoryStatusEnum.Deleted
                    _Status = Value
                Case CategoryListItem.CategoryStatusEnum.MinorChange
                    If _Status = CategoryListItem.CategoryStatusEnum.OK Then
                        _Status = Value
                    End If
            End Select
            Dim ok As Boolean = _Status = CategoryListItem.CategoryStatusEnum.OK
            If Not ok Then
                Dim cp As CategoryGroups = Me.Parent
                If Not cp Is Nothing Then
                    cp.Changed = True
                End If
            End If
        End Set
    End Property

    Friend ReadOnly Property Changed As Boolean
        Get
            Return _Status <> CategoryListItem.CategoryStatusEnum.OK
        End Get
    End Property
    Friend Property Name As String
        Get
            Return _Name
        End Get
        Set(Value As String)
            _Name = Value
            ' IsStart suppresses the Edited mark while a group is being initialised, as
            ' CategoryGroups.Add does.
            If Not Me.IsStart Then
                Me.Status = CategoryListItem.CategoryStatusEnum.Edited
            End If
        End Set
    End Property

    Friend Property Description As String
        Get
            Return _Description
        End Get
        Set(Value As String)
            _Description = Value
        End Set
    End Property

    Friend ReadOnly Property IsPrivate As Boolean
        Get
            Return _IsPrivate
        End Get
    End Property

    Friend ReadOnly Property IsDefaultGroup As Boolean
        Get
            If Me.IsAllCategories Then
                Return True
            ElseIf Me.IsHitlist Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    ''' <summary>
    ''' Only a private group can be the all-categories group. Its name is matched case-insensitively
    ''' against the configured key, so a public group with that name never counts; IsHitlist follows
    ''' the same rule with its own key.
    ''' </summary>
    Friend ReadOnly Property IsAllCategories As Boolean
        Get
            If Me.IsPrivate Then
                Return (Me.Name.ToLower = ThisApp.Globals.Key_DefaultCatGroup.ToLower)
            Else
                Return False
            End If
        End Get
    End Property
    Friend ReadOnly Property IsHitlist As Boolean
        Get
            If Me.IsPrivate Then
                Return (Me.Name.ToLower = ThisApp.Globals.Key_LastUsedCatGroup.ToLower)
            Else
                Return False
            End If
        End Get
    End Property
#End Region

#Region "New"
    ''' <summary>
    ''' Privacy is inherited from the owner here and passed down to the item list. With no owner,
    ''' both stay non-private. Exceptions are logged rather than rethrown.
    ''' </summary>
    Friend Sub New(owner As CategoryGroups, key As String)
        Try
            _Parent = owner
            _Key = key
            Dim cg As CategoryGroups = Me.Parent
            If Not cg Is Nothing Then
                _IsPrivate = cg.IsPrivate
                _CategoryList.IsPrivate = Me.IsPrivate
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub
#End Region

#Region "Backbone"
    Friend Property IsStart As Boolean
        Get
            Return _IsStart
        End Get
        Set(Value As Boolean)
            _IsStart = Value
        End Set
    End Property

    Friend ReadOnly Property Key As String
        Get
            Return _Key
        End Get
    End Property

    Friend ReadOnly Property Parent As CategoryGroups
        Get
            Return _Parent
        End Get
    End Property

#End Region
End Class

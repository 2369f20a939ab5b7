''' <summary>
''' Holds one category: its settings (color, shortcut, private and master-list flags), its Status,
''' and its member items kept in a Collection keyed by item ID, plus an optional filtered subset of
''' them. Setters behave in two ways. While IsStart is True they only store values. Otherwise they
''' record undo actions through AddAction, raise Status and fire change events on the application's
''' Categories object. Any Status other than OK marks Categories as changed. Member add and remove
''' keep both collections in step and raise events except while Categories is starting up with no
''' undo/redo running.
''' </summary>
Friend Class Category
  Private _Key As String = ""
  Private _OldName As String = ""
  Private _Name As String = ""
  Private _Description As String = ""


  ''' <summary>
  ''' -2 means "no value" for Color and ShortCut; their setters turn out-of-range input into -2,
  ''' which never overwrites the stored value.
  ''' </summary>
  Private _Color As Integer = -2
  Private _ShortCut As Integer = -2
    Private _CategoryID As String = ""
    ''' <summary>
    ''' Keyed by OutlookItem.ID. While _colMemberFiltered is Nothing no filter is active, and
    ''' GetList falls back to this full list.
    ''' </summary>
    Private _colMember As New Collection
  Private _colMemberFiltered As Collection = Nothing
  Private _InMasterlist As Boolean = False
  Private _IsPrivate As Boolean = False


  Private _RenamedTo As String = ""
  Private _Renamed As Boolean = False
  ''' <summary>
  ''' While True, setters store values without recording actions, changing Status or raising events.
  ''' </summary>
  Private _IsStart As Boolean = False
  Private _Status As CategoryListItem.CategoryStatusEnum = CategoryListItem.CategoryStatusEnum.OK

  ''' <summary>
  ''' The copy is built with IsStart set so its setters stay silent. Status is the exception: its
  ''' setter ignores IsStart and marks Categories changed for any non-OK value.
  ''' </summary>
  Friend Function Copy() As Category
    Dim Cat As Category

    Cat = New Category(_Key, _Name)
    With Cat
      .IsStart = True
      .InMasterlist = InMasterlist
      .IsPrivate = IsPrivate
      .Color = Color
      .ShortCut = ShortCut
      .InsertMemberList(_colMember, _colMemberFiltered)
      .Status = Status
      .RenameTo(_RenamedTo)
      .IsStart = False
    End With

    Return Cat
  End Function

  ''' <summary>
  ''' Assigns through the property setters, so unless IsStart is True each assignment records undo
  ''' actions or raises ItemChange.
  ''' </summary>
  Friend Sub CopyFrom(ByVal ClItem As CategoryListItem)
    ' should only be called while initializing
    With ClItem
      Color = .Color
      ShortCut = .ShortCut
    End With
  End Sub

  Friend Function GetCategoryListItem() As CategoryListItem
    Dim ClItem As New CategoryListItem

    ClItem.CopyFrom(Me)

    Return ClItem
  End Function

  ''' <summary>
  ''' Collection indices are 1-based; each member item is handed this category through
  ''' CategoriesAdd.
  ''' </summary>
  Friend Sub AssignToMembers()
    Dim oItem As OutlookItem = Nothing


    For I As Integer = 1 To _colMember.Count
      oItem = CType(_colMember.Item(I), OutlookItem)
      oItem.CategoriesAdd(Me)
    Next
  End Sub

  Friend Sub DeleteFromMember()
    Dim oItem As OutlookItem = Nothing
    Dim app As Application = ThisApp.Application
    Dim cats As Categories = app.Categories
    Dim undo As Boolean = app.UndoRedoRuns

    ' Counts down from the last member. Each item gets IsStart around CategoriesRemove and is then
    ' flagged Changed. MemberRemove events are raised here only while undo/redo runs.
    For I As Integer = _colMember.Count To 1 Step -1
      oItem = CType(_colMember.Item(I), OutlookItem)
      oItem.IsStart = True
      oItem.CategoriesRemove(_Key)
      oItem.IsStart = False
      oItem.Changed = True
      If (undo) Then
        cats.Raise_MemberRemove(Me, oItem)
      End If
    Next
  End Sub

  ''' <summary>
  ''' Any non-empty name sets Renamed; passing "" clears both values.
  ''' </summary>
  Friend Sub RenameTo(ByVal NewName As String)
    _RenamedTo = NewName
    _Renamed = (_RenamedTo.Length > 0)
  End Sub

  ''' <summary>
  ''' A duplicate ID is not added again, but Status and the event still follow. The item also goes
  ''' into an active filtered list without being tested against the filter.
  ''' </summary>
  Friend Sub MemberAdd(ByVal oItem As OutlookItem)
    Dim app As Application = ThisApp.Application
    Dim cats As Categories = app.Categories
    Dim Key As String

    Key = oItem.ID
    If Not _colMember.Contains(Key) Then
      _colMember.Add(oItem, Key)
      If Not _colMemberFiltered Is Nothing Then
        _colMemberFiltered.Add(oItem, Key)
      End If
    End If

    If Not cats.IsStart Then
      Status = CategoryListItem.CategoryStatusEnum.MinorChange
    End If

    ' Fires unless startup is running with undo/redo idle. During undo replay it fires even at
    ' startup.
    If Not (cats.IsStart AndAlso Not app.UndoRedoRuns) Then
      cats.Raise_MemberAdd(Me, oItem)
    End If
  End Sub

  ''' <summary>
  ''' Missing keys are tolerated in both collections.
  ''' </summary>
  Friend Sub MemberRemove(ByVal oItem As OutlookItem)
    Dim app As Application = ThisApp.Application
    Dim cats As Categories = app.Categories
    Dim Key As String

    Key = oItem.ID
    If _colMember.Contains(Key) Then _colMember.Remove(Key)
    If Not _colMemberFiltered Is Nothing Then
      If _colMemberFiltered.Contains(Key) Then _colMemberFiltered.Remove(Key)
    End If

    If Not cats.IsStart Then
      Status = CategoryListItem.CategoryStatusEnum.MinorChange
    End If

    If Not (cats.IsStart AndAlso Not app.UndoRedoRuns) Then
      cats.Raise_MemberRemove(Me, oItem)
    End If
  End Sub

  ''' <summary>
  ''' Appends to the existing member list, and Collection.Add throws on a key already present, so
  ''' the target must not already hold these IDs. A Nothing filtered list leaves the current one in
  ''' place.
  ''' </summary>
  Friend Sub InsertMemberList(ByVal colMember As Collection, _
                              ByVal colMemberFiltered As Collection)
    Dim oItem As OutlookItem = Nothing


    For I As Integer = 1 To colMember.Count
      oItem = CType(colMember.Item(I), OutlookItem)
      _colMember.Add(oItem, oItem.ID)
    Next
    If Not colMemberFiltered Is Nothing Then
      _colMemberFiltered = New Collection
      For I As Integer = 1 To colMemberFiltered.Count
        oItem = CType(colMemberFiltered.Item(I), OutlookItem)
        _colMemberFiltered.Add(oItem, oItem.ID)
      Next
    End If
  End Sub

  ''' <summary>
  ''' The filtered list becomes empty rather than Nothing, so filtered lookups see no members until
  ''' SetFilter runs again.
  ''' </summary>
  Friend Sub RemoveAllMember()
    _colMember = New Collection
    _colMemberFiltered = New Collection
  End Sub

  Friend Sub SetMemberChanged()
    Dim oItem As OutlookItem = Nothing

    If _colMember.Count <> 0 Then
      For I As Integer = 1 To _colMember.Count
        oItem = CType(_colMember.Item(I), OutlookItem)
        oItem.Changed = True
      Next
    End If
  End Sub

#Region "   Member properties"
  Private Function GetList(ByVal IgnoreFilter As Boolean) As Collection
    If IgnoreFilter OrElse (_colMemberFiltered Is Nothing) Then
      Return _colMember
    Else
      Return _colMemberFiltered
    End If
  End Function

  ''' <summary>
  ''' 1-based. With 3 members, index 4 returns Nothing.
  ''' </summary>
  Default Friend ReadOnly Property Member(ByVal index As Integer, _
                                  Optional ByVal IgnoreFilter As Boolean = False) As OutlookItem
    Get
      Dim colList As Collection = GetList(IgnoreFilter)

      If colList.Count >= index Then
        Return CType(colList.Item(index), OutlookItem)
      Else
        Return Nothing
      End If
    End Get
  End Property

  Default Friend ReadOnly Property Member(ByVal key As String, _
                                  Optional ByVal IgnoreFilter As Boolean = False) As OutlookItem
    Get
      Dim colList As Collection = GetList(IgnoreFilter)

      If colList.Contains(key) Then
        Return CType(colList.Item(key), OutlookItem)
      Else
        Return Nothing
      End If
    End Get
  End Property

  Friend ReadOnly Property MemberCount(Optional ByVal IgnoreFilter As Boolean = False) As Integer
    Get
      Dim colList As Collection = GetList(IgnoreFilter)

      Return colList.Count
    End Get
  End Property

  ''' <summary>
  ''' Rebuilds the filtered list from the full member list. A member is kept only if it passes every
  ''' active test; for example, with only the type filter on, the count test is skipped. When
  ''' neither filter is active the filtered list is dropped.
  ''' </summary>
  Friend Sub SetFilter(ByVal FilterSettings As frmMain.FilterSettings)
    Dim oItem As OutlookItem = Nothing


    Dim MatchCount As Boolean = (FilterSettings.AssignedCatIndex <> 0)
    Dim FilterType As Boolean = Not FilterSettings.AllItemTypes
    Dim ok As Boolean

    If MatchCount OrElse FilterType Then
      _colMemberFiltered = New Collection
      For I As Integer = 1 To _colMember.Count
        oItem = CType(_colMember.Item(I), OutlookItem)
        ok = True
        If MatchCount Then
          ok = FilterSettings.MatchCount(oItem.CategoriesCount)
        End If
        If ok AndAlso FilterType Then
          ok = FilterSettings.MatchType(oItem.ItemType)
        End If

        If ok Then
          _colMemberFiltered.Add(oItem, oItem.ID)
        End If
      Next
    Else
      _colMemberFiltered = Nothing
    End If
  End Sub

#End Region

  ''' <summary>
  ''' Records an Edit action holding a snapshot copy plus the property name and its previous value.
  ''' Nothing is recorded while IsStart is True.
  ''' </summary>
  Friend Sub AddAction(ByVal EditName As String, _
                       ByVal EditValue As Object)
    Dim Act As Action
    If Not IsStart Then
      Act = New Action(Action.ActionType.Edit, Me.Copy)
      With ThisApp.Application.Actions
        .Append(Act)
        Act.EditName = EditName
                Act.EditValue = EditValue
        End With
    End If
  End Sub

#Region "   Public properties of the Category module"
  Friend ReadOnly Property Key() As String
    Get
      Return _Key
    End Get
  End Property

  Friend ReadOnly Property Name() As String
    Get
      Return _Name
    End Get
  End Property

  Friend ReadOnly Property OldName() As String
    Get
      Return _OldName
    End Get
  End Property

  Friend Property Description() As String
    Get
      Return _Description
    End Get
    Set(ByVal Value As String)
      _Description = Value
    End Set
  End Property

  ''' <summary>
  ''' Accepts -2 to 24; 30 becomes -2, which leaves _Color unchanged. Outside startup an action, an
  ''' Edited status and an ItemChange are still produced in that case.
  ''' </summary>
  Friend Property Color() As Integer
    Get
      Return _Color
    End Get
    Set(ByVal Value As Integer)
      If Value < -2 OrElse Value > 24 Then
        Value = -2
      End If

      If IsStart Then
        If Value <> -2 Then
          _Color = Value
        End If
      Else
        With ThisApp.Application
          ' The action captures the color before it is overwritten.
          If Not .UndoRedoRuns Then AddAction("Color", _Color)
          If Value <> -2 Then
            _Color = Value
          End If

          Status = CategoryListItem.CategoryStatusEnum.Edited

          .Categories.Raise_ItemChange(Me)
        End With
      End If
    End Set
  End Property

  ''' <summary>
  ''' Accepts 0 to 11; -1 or 12 become -2 and are ignored. Unlike Color, no undo action is recorded
  ''' here.
  ''' </summary>
  Friend Property ShortCut() As Integer
    Get
      Return _ShortCut
    End Get
    Set(ByVal Value As Integer)
      If Value < 0 OrElse Value > 11 Then
        Value = -2
      End If

      If Value <> -2 Then
        _ShortCut = Value
      End If

      If Not IsStart Then
        Status = CategoryListItem.CategoryStatusEnum.Edited
        With ThisApp.Application
          .Categories.Raise_ItemChange(Me)
        End With
      End If
    End Set
  End Property

  ''' <summary>
  ''' Acts only on an actual change. Leaving the master list appends a snapshot to DeletedCategories
  ''' and, for a private category, also clears the private flag. Rejoining removes the entry by Key
  ''' and raises an OK status to Edited.
  ''' </summary>
  Friend Property InMasterlist() As Boolean
    Get
      Return _InMasterlist
    End Get
    Set(ByVal NewValue As Boolean)
      If IsStart Then
        _InMasterlist = NewValue
      ElseIf _InMasterlist <> NewValue Then
        With ThisApp.Application
          Dim Act As Actions = .Actions
          Dim cl As Categories = .Categories
          Dim DelCat As CategoryListItem = Nothing
          Dim DeletePrivateToo As Boolean

          If Not NewValue Then
            cl.DeletedCategories.Append(GetCategoryListItem)
            cl.Changed = True
            If IsPrivate Then
              DeletePrivateToo = True
            End If
          Else
            If Status = CategoryListItem.CategoryStatusEnum.OK Then
              Status = CategoryListItem.CategoryStatusEnum.Edited
            End If
            cl.DeletedCategories.Remove(Key)
          End If

          ' The logic avoids "Exit Property" so that no action is left out of the Actions list.
          If Not .UndoRedoRuns Then
            ' The two actions are grouped in batch mode. If a caller already switched batch mode
            ' on, DeletePrivateToo is reset so the caller's batch is not ended here.
            If DeletePrivateToo Then
              If Not Act.BatchMode Then
                Act.BatchMode = True
              Else
                DeletePrivateToo = False
              End If
              If Not cl.SkipUndoRedo Then
                AddAction("InMasterlist", _InMasterlist)
                AddAction("IsPrivate", True)
              End If
              ' Set directly, bypassing the IsPrivate setter, so no separate action or event comes
              ' from it. This only happens when undo/redo is not running.
              _IsPrivate = False
              If DeletePrivateToo Then
                Act.BatchMode = False
              End If
            Else
              If Not cl.SkipUndoRedo Then
                AddAction("InMasterlist", _InMasterlist)
              End If
            End If
          End If
          ' Assigned after the actions, so those actions hold the previous value.
          _InMasterlist = NewValue
          cl.Raise_ItemChange(Me)
        End With
      End If
    End Set
  End Property


  Friend Property IsPrivate() As Boolean
    Get
      Return _IsPrivate
    End Get
    Set(ByVal NewValue As Boolean)
      If IsStart Then
        _IsPrivate = NewValue
      ElseIf _IsPrivate <> NewValue Then
        With ThisApp.Application
          Dim cl As Categories = .Categories

          If Not .UndoRedoRuns Then
            AddAction("IsPrivate", _IsPrivate)
          End If
          _IsPrivate = NewValue
          ' Status becomes Edited only when no deleted entry exists under this name.
          Dim cli As CategoryListItem = cl.DeletedCategories(_Name)
          If cli Is Nothing Then
            Status = CategoryListItem.CategoryStatusEnum.Edited
          End If

          cl.Raise_ItemChange(Me)
        End With
      End If
    End Set
  End Property

  Friend Property CategoryID() As String
    Get
      Return _CategoryID
    End Get
    Set(ByVal Value As String)
      _CategoryID = Value
    End Set
  End Property

  ''' <summary>
  ''' MinorChange is never stored as such: OK becomes Edited, while Edited or Added stay unchanged.
  ''' Every other value is stored as given. A non-OK result sets Categories.Changed; setting OK
  ''' never clears it.
  ''' </summary>
  Friend Property Status() As CategoryListItem.CategoryStatusEnum
    Get
      Return _Status
    End Get
    Set(ByVal Value As CategoryListItem.CategoryStatusEnum)
      With ThisApp.Application
        Dim cats As Categories = .Categories
        Select Case Value
          Case CategoryListItem.CategoryStatusEnum.SuperDelete
            _Status = Value
          Case CategoryListItem.CategoryStatusEnum.Edited
            _Status = Value
          Case CategoryListItem.CategoryStatusEnum.MinorChange
            Select Case _Status
              Case CategoryListItem.CategoryStatusEnum.Edited, CategoryListItem.CategoryStatusEnum.Added
              Case Else
                _Status = CategoryListItem.CategoryStatusEnum.Edited
            End Select
          Case CategoryListItem.CategoryStatusEnum.Added
            _Status = Value
          Case CategoryListItem.CategoryStatusEnum.OK
            ' Set after a save (Categories.ResetChildStatus).
            _Status = Value
        End Select

        If _Status <> CategoryListItem.CategoryStatusEnum.OK Then
          cats.Changed = True
        End If
      End With
    End Set
  End Property

  Friend ReadOnly Property Changed() As Boolean
    Get
      Return (_Status <> CategoryListItem.CategoryStatusEnum.OK)
    End Get
  End Property

  Friend ReadOnly Property RenamedTo() As String
    Get
      Return _RenamedTo
    End Get
  End Property

  Friend ReadOnly Property Renamed() As Boolean
    Get
      Return _Renamed
    End Get
  End Property

  Friend Property IsStart() As Boolean
    Get
      Return _IsStart
    End Get
    Set(ByVal NewValue As Boolean)
      _IsStart = NewValue
    End Set
  End Property
#End Region

  ''' <summary>
  ''' OldName keeps the name given at construction, while Key and Name are stored as passed.
  ''' </summary>
  Friend Sub New(ByVal key As String, _
                 ByVal sName As String)
    MyBase.New()
    Try
      _Key = key
      _Name = sName
      _OldName = sName

    Catch ex As Exception
      PrideTor.Log.WriteMsg(ex)
    End Try
  End Sub

  Public Overrides Function ToString() As String
    Return Name
  End Function
End Class

''' <summary>
''' Keeps CategoryListItem objects in insertion order in a 1-based Collection keyed by item name, so
''' each name appears at most once. Lookups and removals with a missing key or an index above Count
''' return Nothing or do nothing instead of raising. CopyFrom and Compare work item by item, so
''' copies are deep and comparisons depend on order.
''' </summary>
Friend Class CategoryList
    Private _Coll As New Collection
    Private _IsPrivate As Boolean = False

#Region "Methods"
    ''' <summary>
    ''' Nothing and names already present are ignored, so the first item with a given name stays.
    ''' </summary>
    Friend Sub Append(child As CategoryListItem)
        If Not (child Is Nothing) Then
            If Not _Coll.Contains(child.Name) Then
                _Coll.Add(child, child.Name)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Requires equal counts and item-by-item equality at the same positions, so lists A,B and B,A
    ''' compare unequal.
    ''' </summary>
    Friend Function Compare(withThis As CategoryList) As Boolean
        Dim i As Integer
        Dim flag As Boolean = True
        If Me.Count <> withThis.Count Then
            flag = False
        Else
            For i = 1 To Me.Count
                With withThis
                    If Not Me.Item(i).Compare(.Item(i)) Then
                        flag = False
                        Exit For
                    End If
                End With
            Next
        End If
        Return flag
    End Function

    ''' <summary>
    ''' Clears first and then appends a copy of each source item, so the two lists share no items.
    ''' </summary>
    Friend Sub CopyFrom(This As CategoryList)
        Dim i As Integer
        Me.Clear()
        For i = 1 To This.Count
            Me.Append(This.Item(i).Copy)
        Next
    End Sub
#End Region

#Region "Properties"
    Friend Property IsPrivate As Boolean
        Get
            Return _IsPrivate
        End Get
        Set(value As Boolean)
            _IsPrivate = value
        End Set
    End Property

    Friend Sub Clear()
        If Me._Coll.Count <> 0 Then
            Me._Coll.Clear()
        End If
    End Sub

    Friend ReadOnly Property Count As Integer
        Get
            Return _Coll.Count
        End Get
    End Property

    ''' <summary>
    ''' Counts the items not marked Deleted; for example, three items with one soft-deleted give 2.
    ''' </summary>
    Friend ReadOnly Property CountWithoutDeletedItems As Integer
        Get
            Dim Count As Integer
            Dim cl As CategoryListItem
            For i As Integer = 1 To _Coll.Count
                cl = _Coll.Item(i)
                If Not cl.Status = CategoryListItem.CategoryStatusEnum.Deleted Then
                    Count += 1
                End If
            Next
            Return Count
        End Get
    End Property

    ''' <summary>
    ''' An index above Count gives Nothing; an index below 1 is not checked.
    ''' </summary>
    Default Friend ReadOnly Property Item(index As Integer) As CategoryListItem
        Get
            If _Coll.Count >= index Then
                Return _Coll.Item(index)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Default Friend ReadOnly Property Item(key As String) As CategoryListItem
        Get
            If _Coll.Contains(key) Then
                Return _Coll.Item(key)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Friend Sub Remove(index As Integer)
        If _Coll.Count >= index Then
            _Coll.Remove(index)
        End If
    End Sub
    Friend Sub Remove(key As String)
        If _Coll.Contains(key) Then
            _Coll.Remove(key)
        End If
    End Sub
#End Region
End Class

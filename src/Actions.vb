' Keeps a bounded undo/redo history of category changes. Actions holds a 1-based Collection of
' groups, each group a Collection of Action records, and _Pos counts how many groups are currently
' applied. Append discards any undone groups beyond _Pos before adding, so a new change drops the
' redo branch. In batch mode, every action after the first joins the current group, so one Undo or
' Redo returns them together. An Action records either a Category object or a category key plus an
' item id.
Imports CategoryManager.PrideTor

Class Actions

    Private _List As Collection = New Collection
    Private _Pos As Integer = 0
    Private _BatchMode As Boolean = False
    Private _BatchModeStart As Boolean = False

    Private Const Max_Positions As Integer = 50

    'Voeg toe aan de collectie
    Friend Sub Append(ByVal child As Action)
        Try
            'Kijk of er posities vooruit in de collectie zitten
            If _Pos < _List.Count Then
                'De positie is lager dan het aantal items
                'Dat betekend dat er undos gedaan zijn
                Do Until _Pos >= _List.Count
                    _List.Remove(_List.Count)
                Loop
            End If

            Dim Col As Collection = Nothing
            ' A new group is opened when batching is off, on the first action after batch mode is
            ' switched on, or at position 0. Otherwise the action joins the group at _Pos, which
            ' is the last group after the trim above.
            If _BatchMode = False OrElse _BatchModeStart = True OrElse _Pos = 0 Then
                'Nieuwe collection aanmaken
                Col = New Collection
                Col.Add(child)
                _List.Add(Col)
                _BatchModeStart = False
            Else
                'Bestaande Collection pakken
                Col = DirectCast(_List.Item(_Pos), Collection)
                Col.Add(child)
            End If

            'Eerste Collection verwijderen als dit het maximum bedraagt
            If _List.Count > Max_Positions Then _List.Remove(1)

            _Pos = _List.Count 'bewaar de laatste positie
        Catch ex As Exception

        End Try
    End Sub

    'Vooruit gaan in de collectie
    Friend Function Redo() As Collection
        Try
            ' Steps forward and returns the group to reapply. It returns Nothing when already at
            ' the newest group.
            If _Pos < _List.Count Then
                _Pos += 1
                Return DirectCast(_List.Item(_Pos), Collection)
            End If
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    'Achteruit gaan in de collectie
    Friend Function Undo() As Collection
        Try
            ' Returns the group at the old position, which is the most recently applied one. For
            ' example, with _Pos at 3 it returns group 3 and leaves _Pos at 2.
            If _Pos > 0 AndAlso _Pos <= _List.Count Then
                _Pos -= 1
                Return DirectCast(_List.Item(_Pos + 1), Collection)
            End If
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    Friend Sub Clear()
        If _List.Count > 0 Then
            _List.Clear()
        End If
        _Pos = 0
    End Sub

#Region " Properties "

    Friend ReadOnly Property Count() As Integer
        Get
            Return _List.Count
        End Get
    End Property

    Friend ReadOnly Property CurrentPosition() As Integer
        Get
            Return _Pos
        End Get
    End Property

    'Als deze mode op True staat worden acties opgeslagen in een batchlist
    Friend Property BatchMode() As Boolean
        Get
            Return _BatchMode
        End Get
        Set(ByVal value As Boolean)
            _BatchMode = value
            ' Setting the property either way also sets the start flag. After switching batch mode
            ' on, the next Append opens a fresh group.
            _BatchModeStart = value
        End Set
    End Property

    Friend ReadOnly Property RedoIsPossible() As Boolean
        Get
            Return CurrentPosition < Count
        End Get
    End Property

    Friend ReadOnly Property UndoIsPossible() As Boolean
        Get
            Return CurrentPosition > 0
        End Get
    End Property

#End Region


End Class

Class Action

    Friend Enum ActionType
        Add = 0
        Edit = 1
        Delete = 2
    End Enum

    Private _Type As ActionType
    Private _Category As Category = Nothing
    Private _OutlookItemId As String = ""
    Private _CategoryKey As String = ""
    ''' <summary>
    ''' Neither constructor assigns these fields, so callers set them directly.
    ''' </summary>
    Friend EditName As String = ""
    Friend EditValue As Object = Nothing

    Friend ReadOnly Property Type() As ActionType
        Get
            Return _Type
        End Get
    End Property

    Friend Property Category() As Category
        Get
            Return _Category
        End Get
        Set(ByVal value As Category)
            _Category = value
        End Set
    End Property

    Friend ReadOnly Property OutlookItemId() As String
        Get
            Return _OutlookItemId
        End Get
    End Property

    Friend ReadOnly Property CategoryKey() As String
        Get
            Return _CategoryKey
        End Get
    End Property

    Friend Sub New(ByVal Type As ActionType, ByVal Cat As Category)
        Try
            _Type = Type
            _Category = Cat
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub

    Friend Sub New(ByVal Type As ActionType, ByVal CatKey As String, ByVal OlItemId As String)
        Try
            _Type = Type
            _CategoryKey = CatKey
            _OutlookItemId = OlItemId
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub

End Class

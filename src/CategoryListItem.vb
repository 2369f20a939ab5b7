''' <summary>
''' Carries one category's data, or a group snapshot with a nested CategoryList of items, between
''' categories, groups and sync lists. The CopyFrom overloads fill it from a Category, a
''' CategoryGroup, another item or an Outlook category, and Copy builds a deep copy through the item
''' overload. Status, rename tracking and the colour offset against the Outlook object model are
''' kept here, so snapshots carry them along.
''' </summary>
Friend Class CategoryListItem
    Private _CategoryList As New CategoryList
    Private _Status As CategoryStatusEnum = CategoryStatusEnum.OK
    Private _Name As String = ""
    Private _OldName As String = ""
    ''' <summary>
    ''' Colour and shortcut start at -2, and ColorOOM passes that value through unchanged.
    ''' </summary>
    Private _Color As Integer = -2
    Private _Shortcut As Integer = -2
    Private _CategoryID As String = ""
    Private _IsPrivate As Boolean = False
    Private _Description As String = ""
    Private _RenamedTo As String = ""
    Private _Renamed As Boolean

#Region "Methods"
    Friend ReadOnly Property CategoryList As CategoryList
        Get
            Return _CategoryList
        End Get
    End Property

    Friend Sub CopyFrom(This As Category)
        If Not This Is Nothing Then
            _Name = This.Name
            _OldName = This.OldName
            _Description = This.Description
            _Color = This.Color
            _Shortcut = This.ShortCut
            _CategoryID = This.CategoryID
            _IsPrivate = This.IsPrivate
            _Status = This.Status
            Me.RenameTo(This.RenamedTo)
        End If
    End Sub
    ''' <summary>
    ''' Appends copies of the group's items to this item's own list without clearing it first, then
    ''' takes name, privacy, description and status. Colour, shortcut and ID keep their current
    ''' values.
    ''' </summary>
    Friend Sub CopyFrom(This As CategoryGroup)
        If Not This Is Nothing Then
            Dim cl As CategoryList = This.CategoryList
            Dim cli As CategoryListItem = Nothing
            For i As Integer = 1 To cl.Count
                cli = cl.Item(i)
                cli = cli.Copy
                _CategoryList.Append(cli)
            Next
            _Name = This.Name
            _IsPrivate = This.IsPrivate
            _Description = This.Description
            _Status = This.Status
        End If
    End Sub
    Friend Sub CopyFrom(This As CategoryListItem)
        If Not This Is Nothing Then
            Dim cl As CategoryList = This.CategoryList
            Dim cli As CategoryListItem = Nothing
            For i As Integer = 1 To cl.Count
                cli = cl.Item(i)
                cli = cli.Copy
                _CategoryList.Append(cli)
            Next
            _Name = This.Name
            _OldName = This.OldName
            _Description = This.Description
            _Color = This.Color
            _Shortcut = This.ShortCut
            _CategoryID = This.CategoryID
            _IsPrivate = This.IsPrivate
            _Status = This.Status
            Me.RenameTo(This.RenamedTo)
        End If
    End Sub
    ''' <summary>
    ''' Colour is stored one lower than the Outlook value, and ColorOOM adds the one back. For
    ''' example, Outlook colour 5 is stored as 4 and reported as 5 again. The nested list, status
    ''' and other fields are left as they are.
    ''' </summary>
    Friend Sub CopyFrom(This As Microsoft.Office.Interop.Outlook.Category)
        If Not This Is Nothing Then
            _Name = This.Name
            _Color = CInt(This.Color) - 1
            _Shortcut = CInt(This.ShortcutKey)
            _CategoryID = This.CategoryID
        End If
    End Sub
    ''' <summary>
    ''' This is a recursive deep copy, because the item overload of CopyFrom copies each nested item
    ''' through Copy as well.
    ''' </summary>
    Friend Function Copy() As CategoryListItem
        Dim cli As New CategoryListItem
        cli.CopyFrom(Me)
        Return cli
    End Function
#End Region

#Region "Properties"
    Friend Property Status As CategoryStatusEnum
        Get
            Return _Status
        End Get
        Set(Value As CategoryStatusEnum)
            _Status = Value
        End Set
    End Property

    ''' <summary>
    ''' Names and descriptions are compared ignoring case, and colour and privacy exactly. Nested
    ''' items are compared only by name, in order and with case. Shortcut, ID, status and rename
    ''' data are not compared.
    ''' </summary>
    Friend Function Compare(WithThis As CategoryListItem) As Boolean
        Dim i As Integer
        If Not (WithThis Is Nothing) Then
            Const flag As Boolean = True
            If flag <> (_Name.ToLower = WithThis.Name.ToLower) Then
                Return False
            ElseIf flag <> (_Color = WithThis.Color) Then
                Return False
            ElseIf flag <> (_IsPrivate = WithThis.IsPrivate) Then
                Return False
            ElseIf flag <> (_Description.ToLower = WithThis.Description.ToLower) Then
                Return False
            ElseIf flag <> (Me.CategoryList.Count = WithThis.CategoryList.Count) Then
                Return False
            Else
                With WithThis.CategoryList
                    For i = 1 To Me.CategoryList.Count
                        If Me.CategoryList.Item(i).Name <> .Item(i).Name Then
                            Return False
                        End If
                    Next
                End With
                Return True
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Each assignment moves the previous name into OldName, so only the most recent earlier name
    ''' is kept. CopyFrom writes the fields directly and takes OldName from the source instead.
    ''' </summary>
    Friend Property Name As String
        Get
            Return _Name
        End Get
        Set(Value As String)
            _OldName = _Name
            _Name = Value
        End Set
    End Property
    Friend ReadOnly Property OldName As String
        Get
            Return _OldName
        End Get
    End Property
    Friend Property Description As String
        Get
            Return _Description
        End Get
        Set(value As String)
            _Description = value
        End Set
    End Property
    Friend Property Color As Integer
        Get
            Return _Color
        End Get
        Set(value As Integer)
            _Color = value
        End Set
    End Property
    ''' <summary>
    ''' Converts back to the Outlook object model numbering used by CopyFrom for Outlook categories;
    ''' the -2 starting value is returned as is.
    ''' </summary>
    Friend ReadOnly Property ColorOOM As Integer
        Get
            If _Color <> -2 Then
                Return _Color + 1
            Else
                Return _Color
            End If
        End Get

    End Property
    Friend Property ShortCut As Integer
        Get
            Return _Shortcut
        End Get
        Set(value As Integer)
            _Shortcut = value
        End Set
    End Property

    Friend Property CategoryID As String
        Get
            Return _CategoryID
        End Get
        Set(Value As String)
            _CategoryID = Value
        End Set
    End Property

    Friend Property IsPrivate As Boolean
        Get
            Return _IsPrivate
        End Get
        Set(Value As Boolean)
            _IsPrivate = Value
        End Set
    End Property

    ''' <summary>
    ''' The CategoryGroup status setter has no case for SuperDelete, so assigning it there leaves
    ''' the group status unchanged.
    ''' </summary>
    Friend Enum CategoryStatusEnum As Integer
        OK
        Added
        Edited
        Deleted
        MinorChange
        SuperDelete
    End Enum

    ''' <summary>
    ''' Renamed follows the new name: any non-empty name sets it and an empty one clears it, while
    ''' Nothing would throw on Length.
    ''' </summary>
    Friend Sub RenameTo(NewName As String)
        _RenamedTo = NewName
        _Renamed = (NewName.Length > 0)
    End Sub
    Friend ReadOnly Property RenamedTo As String
        Get
            Return _RenamedTo
        End Get
    End Property
    Friend ReadOnly Property Renamed As Boolean
        Get
            Return _Renamed
        End Get
    End Property
#End Region

End Class

Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGrid.Classic

''' <summary>
''' Helpers for the grids of the add-in (C1FlexGridClassic): switching painting off while a grid is
''' filled, sorting by a remembered column and order, image columns and check columns.
''' </summary>
Friend NotInheritable Class PrideTorFlexGrid

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Stops a grid from painting between TurnOff(grid) and TurnOn(). TurnOn restores the setting
    ''' TurnOff found, so nested pairs leave the grid as the outer pair wants it; a second TurnOn
    ''' does nothing.
    ''' </summary>
    Friend Class GridDraw
        Private _Grid As C1FlexGridClassic = Nothing
        Private _Redraw As RedrawSettings = RedrawSettings.flexRDDirect

        Friend Sub New()
        End Sub

        Friend Sub TurnOff(ByVal Grid As C1FlexGridClassic)
            TurnOn()
            If Grid Is Nothing Then Exit Sub
            _Grid = Grid
            _Redraw = Grid.Redraw
            Grid.Redraw = RedrawSettings.flexRDNone
        End Sub

        Friend Sub TurnOn()
            If _Grid IsNot Nothing Then
                _Grid.Redraw = _Redraw
                _Grid = Nothing
            End If
        End Sub
    End Class

    ''' <summary>
    ''' A sort column and order, kept to sort a grid again the same way after it was refilled.
    ''' Classic.SortSettings and SortFlags have the same values for none, ascending and descending.
    ''' </summary>
    Friend Class SortData
        Private _Col As Integer
        Private _Order As SortFlags

        Friend Sub New(ByVal Col As Integer, ByVal Order As SortFlags)
            _Col = Col
            _Order = Order
        End Sub

        Friend Sub New(ByVal Col As Integer, ByVal Order As SortSettings)
            Me.New(Col, CType(CInt(Order), SortFlags))
        End Sub

        Friend ReadOnly Property Col() As Integer
            Get
                Return _Col
            End Get
        End Property

        Friend ReadOnly Property Order() As SortFlags
            Get
                Return _Order
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Sorts the data rows of the grid as SortData says; Nothing (no sort chosen yet) leaves the
    ''' rows as they are.
    ''' </summary>
    Friend Shared Sub SortGrid(ByVal Grid As C1FlexGridClassic, ByVal Data As SortData)
        If Grid Is Nothing OrElse Data Is Nothing Then Exit Sub
        If Data.Col < 0 OrElse Data.Col >= Grid.Cols Then Exit Sub
        Grid.Sort(Data.Order, Data.Col)
    End Sub

    Friend Shared Sub SortGrid(ByVal Grid As C1FlexGridClassic, ByVal Col As Integer, ByVal Order As SortSettings)
        SortGrid(Grid, New SortData(Col, Order))
    End Sub

    ''' <summary>
    ''' Shows in the column the image of the list whose key equals the cell text (for example "1"
    ''' to "25" for the colours); ShowText False hides the text itself.
    ''' </summary>
    Friend Shared Sub CreateColImageMap(ByVal Grid As C1FlexGridClassic, ByVal Col As Integer, ByVal Images As ImageList,
                                        ByVal Align As ImageAlignEnum, ByVal ShowText As Boolean)
        Grid.SetColImageMap(Col, Images, Align, ShowText)
    End Sub

    Friend Shared Sub CreateColImageMap(ByVal Grid As C1FlexGridClassic, ByVal Cols() As Integer, ByVal Images As ImageList,
                                        ByVal Align As ImageAlignEnum, ByVal ShowText As Boolean)
        For Each Col As Integer In Cols
            Grid.SetColImageMap(Col, Images, Align, ShowText)
        Next
    End Sub

    ''' <summary>
    ''' Sets the check cell of the column in every data row to State.
    ''' </summary>
    Friend Shared Sub SetCheckedState(ByVal Grid As C1FlexGridClassic, ByVal Col As Integer, ByVal State As CheckEnum)
        For Row As Integer = Grid.FixedRows To Grid.Rows - 1
            Grid.SetCellCheck(Row, Col, State)
        Next
    End Sub

End Class

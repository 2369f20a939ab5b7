' Stand-in replacement for the ComponentOne FlexGrid control (C1.Win.C1FlexGrid), written from the
' calls the add-in makes: a custom-painted WinForms grid with fixed rows and columns, check cells,
' pictures and image maps, sorting, list-box selection, cell editing and an outline tree.
' C1FlexGrid holds the rows, columns, painting and user interaction; Classic.C1FlexGridClassic
' (C1FlexGridClassic.vb) puts the index-based Classic API on top of it.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports C1.Win.C1FlexGrid.Classic

Namespace C1.Win.C1FlexGrid

#Region "Event arguments and helper types"

    Public Structure CellRange
        Public r1 As Integer
        Public c1 As Integer
        Public r2 As Integer
        Public c2 As Integer

        Public Sub New(ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer)
            r1 = row1 : c1 = col1 : r2 = row2 : c2 = col2
        End Sub
    End Structure

    Public Class RowColEventArgs
        Inherits EventArgs
        Private ReadOnly _row As Integer
        Private ReadOnly _col As Integer
        Public Property Cancel As Boolean

        Public Sub New(ByVal row As Integer, ByVal col As Integer)
            _row = row
            _col = col
        End Sub
        Public ReadOnly Property Row As Integer
            Get
                Return _row
            End Get
        End Property
        Public ReadOnly Property Col As Integer
            Get
                Return _col
            End Get
        End Property
    End Class

    Public Class RangeEventArgs
        Inherits EventArgs
        Private ReadOnly _old As CellRange
        Private ReadOnly _new As CellRange
        Public Property Cancel As Boolean

        Public Sub New(ByVal oldRange As CellRange, ByVal newRange As CellRange)
            _old = oldRange
            _new = newRange
        End Sub
        Public ReadOnly Property OldRange As CellRange
            Get
                Return _old
            End Get
        End Property
        Public ReadOnly Property NewRange As CellRange
            Get
                Return _new
            End Get
        End Property
    End Class

    Public Class SortColEventArgs
        Inherits EventArgs
        Private ReadOnly _col As Integer
        Private ReadOnly _order As SortFlags
        Public Property Cancel As Boolean

        Public Sub New(ByVal col As Integer, ByVal order As SortFlags)
            _col = col
            _order = order
        End Sub
        Public ReadOnly Property Col As Integer
            Get
                Return _col
            End Get
        End Property
        Public ReadOnly Property Order As SortFlags
            Get
                Return _order
            End Get
        End Property
    End Class

    Public Class BeforeMouseDownEventArgs
        Inherits EventArgs
        Private ReadOnly _mouse As MouseEventArgs
        Public Property Cancel As Boolean

        Public Sub New(ByVal e As MouseEventArgs)
            _mouse = e
        End Sub
        Public ReadOnly Property Button As MouseButtons
            Get
                Return _mouse.Button
            End Get
        End Property
        Public ReadOnly Property Clicks As Integer
            Get
                Return _mouse.Clicks
            End Get
        End Property
        Public ReadOnly Property X As Integer
            Get
                Return _mouse.X
            End Get
        End Property
        Public ReadOnly Property Y As Integer
            Get
                Return _mouse.Y
            End Get
        End Property
    End Class

    ''' <summary>The grid row a node sits on.</summary>
    Public Class Row
        Private ReadOnly _grid As C1FlexGrid
        Private ReadOnly _row As C1FlexGrid.GridRow

        Friend Sub New(ByVal grid As C1FlexGrid, ByVal row As C1FlexGrid.GridRow)
            _grid = grid
            _row = row
        End Sub
        ''' <summary>Current index of the row, -1 once it has been removed.</summary>
        Public ReadOnly Property SafeIndex As Integer
            Get
                Return _grid._rows.IndexOf(_row)
            End Get
        End Property
        Public ReadOnly Property Index As Integer
            Get
                Return SafeIndex
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A node of the outline tree: a row marked as node (IsSubtotal) with an outline level. Its
    ''' children are the rows below it up to the next node of the same or a lower level.
    ''' </summary>
    Public Class Node
        Private ReadOnly _grid As C1FlexGrid
        Friend ReadOnly GridRow As C1FlexGrid.GridRow

        Friend Sub New(ByVal grid As C1FlexGrid, ByVal row As C1FlexGrid.GridRow)
            _grid = grid
            GridRow = row
        End Sub

        Public ReadOnly Property Row As Row
            Get
                Return New Global.C1.Win.C1FlexGrid.Row(_grid, GridRow)
            End Get
        End Property

        ''' <summary>The node's key is the row's RowData.</summary>
        Public Property Key As Object
            Get
                Return GridRow.Data
            End Get
            Set(ByVal value As Object)
                GridRow.Data = value
            End Set
        End Property

        ''' <summary>The text shown in the tree column.</summary>
        Public Property Data As Object
            Get
                Return _grid.GetCellText(GridRow, _grid.TreeColumn)
            End Get
            Set(ByVal value As Object)
                _grid.SetCellText(GridRow, _grid.TreeColumn, value)
            End Set
        End Property

        ''' <summary>The picture shown before the text in the tree column.</summary>
        Public Property Image As Image
            Get
                Dim cell As C1FlexGrid.CellData = _grid.GetCell(GridRow, _grid.TreeColumn, False)
                If cell Is Nothing Then Return Nothing
                Return cell.Picture
            End Get
            Set(ByVal value As Image)
                Dim cell As C1FlexGrid.CellData = _grid.GetCell(GridRow, _grid.TreeColumn, True)
                If cell IsNot Nothing Then cell.Picture = value
                _grid.Changed(False)
            End Set
        End Property

        Public ReadOnly Property Level As Integer
            Get
                Return GridRow.Level
            End Get
        End Property

        ''' <summary>Setting it raises BeforeCollapse (which may cancel) while the old state still holds.</summary>
        Public Property Collapsed As Boolean
            Get
                Return GridRow.Collapsed
            End Get
            Set(ByVal value As Boolean)
                _grid.SetCollapsed(GridRow, value)
            End Set
        End Property

        ''' <summary>Number of direct child nodes.</summary>
        Public ReadOnly Property Children As Integer
            Get
                Return _grid.ChildNodes(GridRow).Count
            End Get
        End Property

        Public ReadOnly Property FirstChild As Node
            Get
                Dim kids As List(Of C1FlexGrid.GridRow) = _grid.ChildNodes(GridRow)
                If kids.Count = 0 Then Return Nothing
                Return New Node(_grid, kids(0))
            End Get
        End Property

        ''' <summary>The next node on the same level under the same parent, or Nothing.</summary>
        Public ReadOnly Property NextNode As Node
            Get
                Dim i As Integer = _grid._rows.IndexOf(GridRow)
                If i < 0 Then Return Nothing
                For j As Integer = i + 1 To _grid._rows.Count - 1
                    Dim r As C1FlexGrid.GridRow = _grid._rows(j)
                    If r.IsNode Then
                        If r.Level = GridRow.Level Then Return New Node(_grid, r)
                        If r.Level < GridRow.Level Then Return Nothing
                    End If
                Next
                Return Nothing
            End Get
        End Property

        ''' <summary>Inserts a new node row relative to this node and returns it.</summary>
        Public Function AddNode(ByVal position As NodeTypeEnum, ByVal data As Object) As Node
            Dim i As Integer = _grid._rows.IndexOf(GridRow)
            If i < 0 Then Throw New InvalidOperationException("The node is no longer part of the grid.")
            Dim index As Integer
            Dim level As Integer
            Select Case position
                Case NodeTypeEnum.FirstChild
                    index = i + 1
                    level = GridRow.Level + 1
                Case NodeTypeEnum.LastChild
                    index = _grid.SubtreeEnd(i) + 1
                    level = GridRow.Level + 1
                Case NodeTypeEnum.PrevSibling
                    index = i
                    level = GridRow.Level
                Case Else
                    index = _grid.SubtreeEnd(i) + 1
                    level = GridRow.Level
            End Select
            Dim r As C1FlexGrid.GridRow = _grid.InsertRow(index)
            r.IsNode = True
            r.Level = level
            _grid.SetCellText(r, _grid.TreeColumn, data)
            Return New Node(_grid, r)
        End Function

        ''' <summary>Sorts the child nodes (each with its own subtree) by their tree text.</summary>
        Public Sub Sort(ByVal order As SortFlags)
            _grid.SortChildren(GridRow, order)
        End Sub
    End Class

    ''' <summary>Tree settings: the column that shows the outline and the tree style.</summary>
    Public Class GridTree
        Private ReadOnly _grid As C1FlexGrid
        Friend Sub New(ByVal grid As C1FlexGrid)
            _grid = grid
        End Sub
        Public Property Column As Integer
            Get
                Return _grid._treeCol
            End Get
            Set(ByVal value As Integer)
                _grid._treeCol = value
                _grid.Changed(False)
            End Set
        End Property
        Public Property Style As TreeStyleFlags
            Get
                Return _grid._treeStyle
            End Get
            Set(ByVal value As TreeStyleFlags)
                _grid._treeStyle = value
                _grid.Changed(False)
            End Set
        End Property
    End Class

#End Region

    ''' <summary>
    ''' The grid control. Rows and columns are kept in lists; painting, hit testing and scrolling
    ''' work on the rows that are shown (not hidden and not under a collapsed node).
    ''' </summary>
    <ToolboxItem(True)>
    Public Class C1FlexGrid
        Inherits Control
        Implements ISupportInitialize

#Region "Storage"
        Friend Class CellData
            Friend Text As String = ""
            Friend Check As CheckEnum = CheckEnum.None
            Friend Alignment As Integer = -1          ' AlignmentSettings; -1 = the column's
            Friend Picture As Image
            Friend PictureAlignment As Integer = -1   ' AlignmentSettings; -1 = left centre
            Friend Font As Font
            Friend Italic As Boolean?
            Friend Bold As Boolean?
            Friend BackColor As Color = Color.Empty
            Friend ForeColor As Color = Color.Empty
        End Class

        Friend Class GridRow
            Friend ReadOnly Cells As New List(Of CellData)
            Friend Data As Object
            Friend Hidden As Boolean
            Friend Height As Integer = -1
            Friend Selected As Boolean
            Friend IsNode As Boolean
            Friend Level As Integer
            Friend Collapsed As Boolean
            Friend Merge As Boolean
        End Class

        Friend Class GridCol
            Friend Width As Integer = -1
            Friend Alignment As AlignmentSettings = AlignmentSettings.flexAlignGeneral
            Friend DataType As Type
            Friend Hidden As Boolean
            Friend Sort As SortSettings = SortSettings.flexSortNone
            Friend ComboList As String = ""
            Friend ImageMap As ImageList
            Friend ImageAlign As ImageAlignEnum = ImageAlignEnum.CenterCenter
            Friend ImageAndText As Boolean
        End Class

        Friend ReadOnly _rows As New List(Of GridRow)
        Friend ReadOnly _cols As New List(Of GridCol)
        Friend _fixedRows As Integer = 1
        Friend _fixedCols As Integer = 1
        Friend _row As Integer = -1
        Friend _col As Integer = -1
        Friend _rowSel As Integer = -1
        Private _anchor As Integer = -1
        Friend _colSel As Integer = -1
        Friend _editable As Integer = 0
        Friend _selMode As SelModeSettings = SelModeSettings.flexSelectionFree
        Friend _redraw As Boolean = True
        Friend _gridLines As GridStyleSettings = GridStyleSettings.flexGridFlat
        Friend _gridLinesFixed As GridStyleSettings = GridStyleSettings.flexGridFlat
        Friend _explorerBar As ExplorerBarSettings = ExplorerBarSettings.flexExNone
        Friend _outlineBar As OutlineBarSettings = OutlineBarSettings.flexOutlineBarNone
        Friend _mergeCells As MergeSettings = MergeSettings.flexMergeNever
        Friend _treeCol As Integer = 0
        Friend _treeStyle As TreeStyleFlags = TreeStyleFlags.None
        Friend _wordWrap As Boolean
        Friend _backColorSel As Color = SystemColors.Highlight
        Friend _foreColorSel As Color = SystemColors.HighlightText
        Friend _backColorAlternate As Color = Color.Empty
        Friend _backColorBkg As Color = SystemColors.ControlDark
        Friend _backColorFixed As Color = SystemColors.Control
        Friend _foreColorFixed As Color = SystemColors.ControlText
        Friend _gridColor As Color = SystemColors.Control
        Friend _gridColorFixed As Color = SystemColors.ControlDark
        Friend _sheetBorder As Color = SystemColors.ControlDark
        Friend _treeColor As Color = Color.DarkGray
        Friend _nodeOpenPicture As Image
        Friend _nodeClosedPicture As Image

        Private _extendLastCol As Boolean
        Private _autoResize As Boolean
        Private _allowSorting As AllowSortingEnum = AllowSortingEnum.SingleColumn
        Private _allowResizing As AllowResizingEnum = AllowResizingEnum.Columns
        Private _highLight As HighLightEnum = HighLightEnum.Always
        Private _focusRect As FocusRectEnum = FocusRectEnum.Light
        Private _dropMode As DropModeEnum = DropModeEnum.None
        Private _scrollOptions As ScrollFlags = ScrollFlags.None
        Private _borderStyle As Util.BaseControls.BorderStyleEnum = Util.BaseControls.BorderStyleEnum.Fixed3D
        Private _scrollBars As System.Windows.Forms.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Private _subtotalPosition As SubtotalPositionEnum = SubtotalPositionEnum.AboveData
        Private _styleInfo As String = ""
        Private _tree As GridTree
        Private _initializing As Boolean

        Private _sortCol As Integer = -1
        Private _sortOrder As SortFlags = SortFlags.None
        Private _checkTouched As Boolean
        Private ReadOnly _styledFonts As New Dictionary(Of String, Font)
#End Region

#Region "Construction"
        Private ReadOnly _vBar As New VScrollBar()
        Private ReadOnly _hBar As New HScrollBar()
        Private _settingScroll As Boolean

        Public Sub New()
            MyBase.New()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer _
                     Or ControlStyles.ResizeRedraw Or ControlStyles.Selectable Or ControlStyles.StandardDoubleClick, True)
            _tree = New GridTree(Me)
            BackColor = SystemColors.Window
            ForeColor = SystemColors.WindowText
            _vBar.Visible = False
            _hBar.Visible = False
            _vBar.TabStop = False
            _hBar.TabStop = False
            AddHandler _vBar.ValueChanged, AddressOf VBar_ValueChanged
            AddHandler _hBar.ValueChanged, AddressOf HBar_ValueChanged
            Controls.Add(_vBar)
            Controls.Add(_hBar)
            SetColCount(10)
            SetRowCount(50)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            _initializing = True
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            _initializing = False
            Changed()
        End Sub

        Protected Overrides ReadOnly Property DefaultSize As Size
            Get
                Return New Size(240, 150)
            End Get
        End Property
#End Region

#Region "Events"
        Public Event AfterRowColChange As EventHandler(Of RangeEventArgs)
        Public Event BeforeRowColChange As EventHandler(Of RangeEventArgs)
        Public Event AfterSelChange As EventHandler(Of RangeEventArgs)
        Public Event BeforeSort As EventHandler(Of SortColEventArgs)
        Public Event AfterSort As EventHandler(Of SortColEventArgs)
        Public Event BeforeEdit As EventHandler(Of RowColEventArgs)
        Public Event StartEdit As EventHandler(Of RowColEventArgs)
        Public Event CellChecked As EventHandler(Of RowColEventArgs)
        Public Event CellButtonClick As EventHandler(Of RowColEventArgs)
        Public Event BeforeCollapse As EventHandler(Of RowColEventArgs)
        Public Event BeforeResizeColumn As EventHandler(Of RowColEventArgs)
        Public Event MouseEnterCell As EventHandler(Of RowColEventArgs)
        Public Event BeforeDoubleClick As EventHandler(Of BeforeMouseDownEventArgs)

        Protected Overridable Sub OnAfterRowColChange(ByVal e As RangeEventArgs)
            RaiseEvent AfterRowColChange(Me, e)
        End Sub
        Protected Overridable Sub OnBeforeRowColChange(ByVal e As RangeEventArgs)
            RaiseEvent BeforeRowColChange(Me, e)
        End Sub
        Protected Overridable Sub OnAfterSelChange(ByVal e As RangeEventArgs)
            RaiseEvent AfterSelChange(Me, e)
        End Sub
        Protected Overridable Sub OnBeforeSort(ByVal e As SortColEventArgs)
            RaiseEvent BeforeSort(Me, e)
        End Sub
        Protected Overridable Sub OnAfterSort(ByVal e As SortColEventArgs)
            RaiseEvent AfterSort(Me, e)
        End Sub
        Protected Overridable Sub OnBeforeEdit(ByVal e As RowColEventArgs)
            RaiseEvent BeforeEdit(Me, e)
        End Sub
        Protected Overridable Sub OnStartEdit(ByVal e As RowColEventArgs)
            RaiseEvent StartEdit(Me, e)
        End Sub
        Protected Overridable Sub OnCellChecked(ByVal e As RowColEventArgs)
            RaiseEvent CellChecked(Me, e)
        End Sub
        Protected Overridable Sub OnCellButtonClick(ByVal e As RowColEventArgs)
            RaiseEvent CellButtonClick(Me, e)
        End Sub
        Protected Overridable Sub OnBeforeCollapse(ByVal e As RowColEventArgs)
            RaiseEvent BeforeCollapse(Me, e)
        End Sub
        Protected Overridable Sub OnBeforeResizeColumn(ByVal e As RowColEventArgs)
            RaiseEvent BeforeResizeColumn(Me, e)
        End Sub
        Protected Overridable Sub OnMouseEnterCell(ByVal e As RowColEventArgs)
            RaiseEvent MouseEnterCell(Me, e)
        End Sub
        Protected Overridable Sub OnBeforeDoubleClick(ByVal e As BeforeMouseDownEventArgs)
            RaiseEvent BeforeDoubleClick(Me, e)
        End Sub
#End Region

#Region "Properties shared with the Classic grid"
        Public Property ExtendLastCol As Boolean
            Get
                Return _extendLastCol
            End Get
            Set(ByVal value As Boolean)
                _extendLastCol = value
                Changed()
            End Set
        End Property

        ''' <summary>Accepted for the designer; column widths change only when set or by AutoSizeCol(s).</summary>
        Public Property AutoResize As Boolean
            Get
                Return _autoResize
            End Get
            Set(ByVal value As Boolean)
                _autoResize = value
            End Set
        End Property

        ''' <summary>None turns off sorting by a header click.</summary>
        Public Property AllowSorting As AllowSortingEnum
            Get
                Return _allowSorting
            End Get
            Set(ByVal value As AllowSortingEnum)
                _allowSorting = value
            End Set
        End Property

        ''' <summary>Columns or Both let the user drag a column border in a fixed row.</summary>
        Public Property AllowResizing As AllowResizingEnum
            Get
                Return _allowResizing
            End Get
            Set(ByVal value As AllowResizingEnum)
                _allowResizing = value
            End Set
        End Property

        Public Property HighLight As HighLightEnum
            Get
                Return _highLight
            End Get
            Set(ByVal value As HighLightEnum)
                _highLight = value
                Changed(False)
            End Set
        End Property

        Public Property FocusRect As FocusRectEnum
            Get
                Return _focusRect
            End Get
            Set(ByVal value As FocusRectEnum)
                _focusRect = value
                Changed(False)
            End Set
        End Property

        ''' <summary>Manual makes the grid a drop target that raises the Control drag events.</summary>
        Public Property DropMode As DropModeEnum
            Get
                Return _dropMode
            End Get
            Set(ByVal value As DropModeEnum)
                _dropMode = value
                AllowDrop = (value <> DropModeEnum.None)
            End Set
        End Property

        ''' <summary>Accepted for the designer; the grid always scrolls by whole rows.</summary>
        Public Property ScrollOptions As ScrollFlags
            Get
                Return _scrollOptions
            End Get
            Set(ByVal value As ScrollFlags)
                _scrollOptions = value
            End Set
        End Property

        Public Property BorderStyle As Util.BaseControls.BorderStyleEnum
            Get
                Return _borderStyle
            End Get
            Set(ByVal value As Util.BaseControls.BorderStyleEnum)
                _borderStyle = value
                Changed()
            End Set
        End Property

        Public Property ScrollBars As System.Windows.Forms.ScrollBars
            Get
                Return _scrollBars
            End Get
            Set(ByVal value As System.Windows.Forms.ScrollBars)
                _scrollBars = value
                Changed()
            End Set
        End Property

        ''' <summary>Accepted for the designer; nodes are always above their data.</summary>
        Public Property SubtotalPosition As SubtotalPositionEnum
            Get
                Return _subtotalPosition
            End Get
            Set(ByVal value As SubtotalPositionEnum)
                _subtotalPosition = value
            End Set
        End Property

        ''' <summary>Style text kept from the designer resources (empty in the add-in's forms).</summary>
        Public Property StyleInfo As String
            Get
                Return _styleInfo
            End Get
            Set(ByVal value As String)
                _styleInfo = If(value, "")
            End Set
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
        Public ReadOnly Property Tree As GridTree
            Get
                Return _tree
            End Get
        End Property

        Friend ReadOnly Property TreeColumn As Integer
            Get
                Return _treeCol
            End Get
        End Property
#End Region

#Region "Row and column store"
        Friend ReadOnly Property RowCount As Integer
            Get
                Return _rows.Count
            End Get
        End Property

        Friend ReadOnly Property ColCount As Integer
            Get
                Return _cols.Count
            End Get
        End Property

        Friend Sub SetRowCount(ByVal count As Integer)
            If count < 0 Then count = 0
            If count < _rows.Count Then
                _rows.RemoveRange(count, _rows.Count - count)
            End If
            Do While _rows.Count < count
                _rows.Add(New GridRow())
            Loop
            If _fixedRows > count Then _fixedRows = count
            ClampCursor()
            Changed()
        End Sub

        Friend Sub SetColCount(ByVal count As Integer)
            If count < 0 Then count = 0
            If count < _cols.Count Then
                _cols.RemoveRange(count, _cols.Count - count)
                For Each r As GridRow In _rows
                    If r.Cells.Count > count Then r.Cells.RemoveRange(count, r.Cells.Count - count)
                Next
            End If
            Do While _cols.Count < count
                _cols.Add(New GridCol())
            Loop
            If _fixedCols > count Then _fixedCols = count
            If _col >= count Then _col = count - 1
            If _colSel >= count Then _colSel = count - 1
            Changed()
        End Sub

        Friend Function InsertRow(ByVal index As Integer) As GridRow
            If index < 0 OrElse index > _rows.Count Then Throw New ArgumentOutOfRangeException("index")
            Dim r As New GridRow()
            _rows.Insert(index, r)
            If _row >= index Then _row += 1
            If _rowSel >= index Then _rowSel += 1
            Changed()
            Return r
        End Function

        Friend Sub RemoveRowAt(ByVal index As Integer)
            If index < 0 OrElse index >= _rows.Count Then Throw New ArgumentOutOfRangeException("index")
            _rows.RemoveAt(index)
            If _fixedRows > _rows.Count Then _fixedRows = _rows.Count
            If _row > index Then _row -= 1
            If _rowSel > index Then _rowSel -= 1
            ClampCursor()
            Changed()
        End Sub

        Private Sub ClampCursor()
            If _row >= _rows.Count Then _row = If(_rows.Count > _fixedRows, _rows.Count - 1, -1)
            If _rowSel >= _rows.Count OrElse _row < 0 Then _rowSel = _row
        End Sub

        Friend Function CheckRow(ByVal row As Integer) As GridRow
            If row < 0 OrElse row >= _rows.Count Then Throw New ArgumentOutOfRangeException("row", row, "Invalid row index.")
            Return _rows(row)
        End Function

        Friend Function CheckCol(ByVal col As Integer) As GridCol
            If col < 0 OrElse col >= _cols.Count Then Throw New ArgumentOutOfRangeException("col", col, "Invalid column index.")
            Return _cols(col)
        End Function

        ''' <summary>The cell's data, created on demand when create is True (Nothing for a column out of range).</summary>
        Friend Function GetCell(ByVal row As GridRow, ByVal col As Integer, ByVal create As Boolean) As CellData
            If col < 0 OrElse col >= _cols.Count Then Return Nothing
            If col < row.Cells.Count AndAlso row.Cells(col) IsNot Nothing Then Return row.Cells(col)
            If Not create Then Return Nothing
            Do While row.Cells.Count <= col
                row.Cells.Add(Nothing)
            Loop
            row.Cells(col) = New CellData()
            Return row.Cells(col)
        End Function

        Friend Function GetCellText(ByVal row As GridRow, ByVal col As Integer) As String
            Dim cell As CellData = GetCell(row, col, False)
            If cell Is Nothing Then Return ""
            Return cell.Text
        End Function

        Friend Sub SetCellText(ByVal row As GridRow, ByVal col As Integer, ByVal value As Object)
            Dim cell As CellData = GetCell(row, col, True)
            If cell Is Nothing Then Return
            If value Is Nothing OrElse TypeOf value Is DBNull Then
                cell.Text = ""
            Else
                cell.Text = Convert.ToString(value)
            End If
            Changed(False)
        End Sub

        ''' <summary>Repaints; a structural change also recomputes the shown rows and scroll bars.</summary>
        Friend Sub Changed(Optional ByVal structural As Boolean = True)
            If structural Then _layoutValid = False
            If _redraw AndAlso Not _initializing Then Invalidate()
        End Sub

        Friend Sub SetRedraw(ByVal value As Boolean)
            _redraw = value
            If value Then Changed()
        End Sub
#End Region

#Region "Check cells"
        ''' <summary>
        ''' Check state of a cell: the state set by SetCellCheck, otherwise, for data rows of a Boolean
        ''' column, Checked or Unchecked from the cell's value; None means the cell has no check box.
        ''' </summary>
        Friend Function CheckOf(ByVal row As Integer, ByVal col As Integer) As CheckEnum
            If row < 0 OrElse row >= _rows.Count OrElse col < 0 OrElse col >= _cols.Count Then Return CheckEnum.None
            Dim cell As CellData = GetCell(_rows(row), col, False)
            If cell IsNot Nothing AndAlso cell.Check <> CheckEnum.None Then Return cell.Check
            If row >= _fixedRows AndAlso _cols(col).DataType Is GetType(Boolean) Then
                Dim text As String = If(cell Is Nothing, "", cell.Text)
                Dim b As Boolean
                Dim d As Double
                If Boolean.TryParse(text, b) Then Return If(b, CheckEnum.Checked, CheckEnum.Unchecked)
                If Double.TryParse(text, d) AndAlso d <> 0 Then Return CheckEnum.Checked
                Return CheckEnum.Unchecked
            End If
            Return CheckEnum.None
        End Function

        Friend Sub SetCheck(ByVal row As Integer, ByVal col As Integer, ByVal value As CheckEnum)
            Dim cell As CellData = GetCell(CheckRow(row), col, True)
            If cell Is Nothing Then Throw New ArgumentOutOfRangeException("col", col, "Invalid column index.")
            cell.Check = value
            _checkTouched = True
            Changed(False)
        End Sub

        Public Sub SetCellCheck(ByVal row As Integer, ByVal col As Integer, ByVal check As CheckEnum)
            SetCheck(row, col, check)
        End Sub

        Public Function GetCellCheck(ByVal row As Integer, ByVal col As Integer) As CheckEnum
            CheckRow(row)
            CheckCol(col)
            Return CheckOf(row, col)
        End Function

        ''' <summary>
        ''' Toggles a check cell and raises CellChecked. If the handler cancels and has not set any check
        ''' itself, the cell goes back to its old state.
        ''' </summary>
        Private Sub ToggleCheck(ByVal row As Integer, ByVal col As Integer)
            Dim old As CheckEnum = CheckOf(row, col)
            SetCheck(row, col, If(old = CheckEnum.Checked, CheckEnum.Unchecked, CheckEnum.Checked))
            _checkTouched = False
            Dim e As New RowColEventArgs(row, col)
            OnCellChecked(e)
            If e.Cancel AndAlso Not _checkTouched AndAlso row < _rows.Count Then SetCheck(row, col, old)
        End Sub
#End Region

#Region "Image maps"
        ''' <summary>
        ''' Shows, in the data rows of a column, the image of the ImageList whose key equals the cell
        ''' text, placed by align; the text itself is drawn only when showText is True. Passing Nothing
        ''' as images removes the map.
        ''' </summary>
        Public Sub SetColImageMap(ByVal col As Integer, ByVal images As ImageList, ByVal align As ImageAlignEnum, ByVal showText As Boolean)
            Dim c As GridCol = CheckCol(col)
            c.ImageMap = images
            c.ImageAlign = align
            c.ImageAndText = showText
            Changed(False)
        End Sub
#End Region

#Region "Shown rows, scrolling and geometry"
        Private _layoutValid As Boolean
        Private ReadOnly _shownFixed As New List(Of Integer)
        Private ReadOnly _shownRows As New List(Of Integer)
        Private ReadOnly _hasKids As New HashSet(Of GridRow)
        Private _topPos As Integer
        Private _scrollX As Integer

        Friend ReadOnly Property DefaultRowHeight As Integer
            Get
                Return Math.Max(18, Font.Height + 6)
            End Get
        End Property

        Friend ReadOnly Property DefaultColWidth As Integer
            Get
                Return 80
            End Get
        End Property

        Friend Function RowHeightOf(ByVal r As GridRow) As Integer
            If r.Height >= 0 Then Return r.Height
            Return DefaultRowHeight
        End Function

        Friend Function ColWidthOf(ByVal c As Integer) As Integer
            Dim gc As GridCol = _cols(c)
            If gc.Hidden Then Return 0
            If gc.Width >= 0 Then Return gc.Width
            Return DefaultColWidth
        End Function

        Private ReadOnly Property BorderWidth As Integer
            Get
                Select Case _borderStyle
                    Case Util.BaseControls.BorderStyleEnum.None
                        Return 0
                    Case Util.BaseControls.BorderStyleEnum.FixedSingle
                        Return 1
                    Case Else
                        Return 2
                End Select
            End Get
        End Property

        ''' <summary>Client area inside the border and the scroll bars.</summary>
        Private Function ViewRect() As Rectangle
            Dim b As Integer = BorderWidth
            Dim w As Integer = ClientSize.Width - 2 * b - If(_vBar.Visible, _vBar.Width, 0)
            Dim h As Integer = ClientSize.Height - 2 * b - If(_hBar.Visible, _hBar.Height, 0)
            Return New Rectangle(b, b, Math.Max(0, w), Math.Max(0, h))
        End Function

        ''' <summary>Recomputes which rows are shown, which nodes have children, and the scroll bars.</summary>
        Friend Sub EnsureLayout()
            If _layoutValid Then Return
            _layoutValid = True
            _shownFixed.Clear()
            _shownRows.Clear()
            _hasKids.Clear()
            Dim hideLevel As Integer = -1
            For i As Integer = 0 To _rows.Count - 1
                Dim r As GridRow = _rows(i)
                If r.IsNode AndAlso hideLevel >= 0 AndAlso r.Level <= hideLevel Then hideLevel = -1
                If i > 0 AndAlso _rows(i - 1).IsNode AndAlso (Not r.IsNode OrElse r.Level > _rows(i - 1).Level) Then
                    _hasKids.Add(_rows(i - 1))
                End If
                If hideLevel < 0 Then
                    If Not r.Hidden Then
                        If i < _fixedRows Then _shownFixed.Add(i) Else _shownRows.Add(i)
                    End If
                    If r.IsNode AndAlso (r.Collapsed OrElse r.Hidden) Then hideLevel = r.Level
                End If
            Next
            UpdateScrollBars()
        End Sub

        Private Function FixedRowsHeight() As Integer
            Dim h As Integer = 0
            For Each i As Integer In _shownFixed
                h += RowHeightOf(_rows(i))
            Next
            Return h
        End Function

        Private Function TotalColsWidth(ByVal fromCol As Integer, ByVal toCol As Integer) As Integer
            Dim w As Integer = 0
            For c As Integer = fromCol To toCol
                w += ColWidthOf(c)
            Next
            Return w
        End Function

        ''' <summary>First scroll position at which the last rows fill the view.</summary>
        Private Function MaxTopPos(ByVal viewHeight As Integer) As Integer
            Dim avail As Integer = viewHeight - FixedRowsHeight()
            Dim pos As Integer = _shownRows.Count
            Dim used As Integer = 0
            Do While pos > 0
                Dim h As Integer = RowHeightOf(_rows(_shownRows(pos - 1)))
                If used + h > avail Then Exit Do
                used += h
                pos -= 1
            Loop
            If pos >= _shownRows.Count AndAlso _shownRows.Count > 0 Then pos = _shownRows.Count - 1
            Return Math.Max(0, pos)
        End Function

        Private Sub UpdateScrollBars()
            Dim b As Integer = BorderWidth
            Dim fullW As Integer = ClientSize.Width - 2 * b
            Dim fullH As Integer = ClientSize.Height - 2 * b
            Dim totalH As Integer = FixedRowsHeight()
            For Each i As Integer In _shownRows
                totalH += RowHeightOf(_rows(i))
            Next
            Dim totalW As Integer = TotalColsWidth(0, _cols.Count - 1)
            Dim allowV As Boolean = (_scrollBars And System.Windows.Forms.ScrollBars.Vertical) <> 0
            Dim allowH As Boolean = (_scrollBars And System.Windows.Forms.ScrollBars.Horizontal) <> 0
            Dim needV As Boolean = False
            Dim needH As Boolean = False
            For pass As Integer = 1 To 2
                needV = allowV AndAlso totalH > fullH - If(needH, _hBar.Height, 0)
                needH = allowH AndAlso totalW > fullW - If(needV, _vBar.Width, 0)
            Next
            _settingScroll = True
            Try
                _vBar.Visible = needV
                _hBar.Visible = needH
                Dim view As Rectangle = ViewRect()
                If needV Then
                    _vBar.SetBounds(b + fullW - _vBar.Width, b, _vBar.Width, fullH - If(needH, _hBar.Height, 0))
                    Dim maxTop As Integer = MaxTopPos(view.Height)
                    If _topPos > maxTop Then _topPos = maxTop
                    _vBar.Minimum = 0
                    _vBar.Maximum = Math.Max(0, _shownRows.Count - 1)
                    _vBar.LargeChange = Math.Max(1, _shownRows.Count - maxTop)
                    _vBar.SmallChange = 1
                    _vBar.Value = Math.Min(_topPos, _vBar.Maximum)
                Else
                    _topPos = 0
                End If
                If needH Then
                    _hBar.SetBounds(b, b + fullH - _hBar.Height, fullW - If(needV, _vBar.Width, 0), _hBar.Height)
                    Dim fixedW As Integer = TotalColsWidth(0, _fixedCols - 1)
                    Dim scrollW As Integer = totalW - fixedW
                    Dim pageW As Integer = Math.Max(1, view.Width - fixedW)
                    If _scrollX > Math.Max(0, scrollW - pageW) Then _scrollX = Math.Max(0, scrollW - pageW)
                    _hBar.Minimum = 0
                    _hBar.Maximum = Math.Max(0, scrollW - 1)
                    _hBar.LargeChange = pageW
                    _hBar.SmallChange = 16
                    _hBar.Value = Math.Min(_scrollX, _hBar.Maximum)
                Else
                    _scrollX = 0
                End If
            Finally
                _settingScroll = False
            End Try
        End Sub

        Private Sub VBar_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            If _settingScroll Then Return
            FinishEditing(True)
            _topPos = _vBar.Value
            Invalidate()
        End Sub

        Private Sub HBar_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            If _settingScroll Then Return
            FinishEditing(True)
            _scrollX = _hBar.Value
            Invalidate()
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            _layoutValid = False
            MyBase.OnResize(e)
            Invalidate()
        End Sub

        Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
            _styledFonts.Clear()
            _layoutValid = False
            MyBase.OnFontChanged(e)
        End Sub

        Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
            MyBase.OnMouseWheel(e)
            EnsureLayout()
            If Not _vBar.Visible Then Return
            Dim pos As Integer = _topPos - Math.Sign(e.Delta) * 3
            SetTopPos(pos)
        End Sub

        Private Sub SetTopPos(ByVal pos As Integer)
            EnsureLayout()
            Dim maxTop As Integer = MaxTopPos(ViewRect().Height)
            If pos > maxTop Then pos = maxTop
            If pos < 0 Then pos = 0
            If pos = _topPos Then Return
            FinishEditing(True)
            _topPos = pos
            If _vBar.Visible Then
                _settingScroll = True
                _vBar.Value = Math.Min(pos, _vBar.Maximum)
                _settingScroll = False
            End If
            Invalidate()
        End Sub

        ''' <summary>Left edges and widths of all columns in client coordinates (ExtendLastCol applied).</summary>
        Private Sub GetColumns(ByRef lefts() As Integer, ByRef widths() As Integer, ByRef fixedRight As Integer)
            Dim view As Rectangle = ViewRect()
            Dim n As Integer = _cols.Count
            ReDim lefts(Math.Max(0, n - 1))
            ReDim widths(Math.Max(0, n - 1))
            Dim x As Integer = view.Left
            For c As Integer = 0 To n - 1
                If c = _fixedCols Then
                    fixedRight = x
                    x -= _scrollX
                End If
                lefts(c) = x
                widths(c) = ColWidthOf(c)
                x += widths(c)
            Next
            If _fixedCols >= n Then fixedRight = x
            If _extendLastCol AndAlso x < view.Right Then
                For c As Integer = n - 1 To 0 Step -1
                    If widths(c) > 0 Then
                        widths(c) += view.Right - x
                        Exit For
                    End If
                Next
            End If
        End Sub

        ''' <summary>Top edge of a shown row in client coordinates; rows scrolled off get negative or large values.</summary>
        Private Function RowTop(ByVal row As Integer, ByRef shown As Boolean) As Integer
            Dim view As Rectangle = ViewRect()
            Dim y As Integer = view.Top
            shown = True
            Dim fi As Integer = _shownFixed.IndexOf(row)
            If fi >= 0 Then
                For k As Integer = 0 To fi - 1
                    y += RowHeightOf(_rows(_shownFixed(k)))
                Next
                Return y
            End If
            y += FixedRowsHeight()
            Dim pos As Integer = _shownRows.BinarySearch(row)
            If pos < 0 Then
                shown = False
                Return y
            End If
            If pos >= _topPos Then
                For k As Integer = _topPos To pos - 1
                    y += RowHeightOf(_rows(_shownRows(k)))
                Next
            Else
                For k As Integer = pos To _topPos - 1
                    y -= RowHeightOf(_rows(_shownRows(k)))
                Next
            End If
            Return y
        End Function

        ''' <summary>Cell rectangle in client coordinates (height 0 for a row that is not shown).</summary>
        Public Function GetCellRect(ByVal row As Integer, ByVal col As Integer) As Rectangle
            CheckRow(row)
            CheckCol(col)
            EnsureLayout()
            Dim lefts() As Integer = Nothing, widths() As Integer = Nothing, fixedRight As Integer
            GetColumns(lefts, widths, fixedRight)
            Dim shown As Boolean
            Dim y As Integer = RowTop(row, shown)
            Return New Rectangle(lefts(col), y, widths(col), If(shown, RowHeightOf(_rows(row)), 0))
        End Function

        ''' <summary>Row and column under a client point, -1 where there is none.</summary>
        Friend Sub HitTest(ByVal pt As Point, ByRef row As Integer, ByRef col As Integer)
            row = -1
            col = -1
            EnsureLayout()
            Dim view As Rectangle = ViewRect()
            If Not view.Contains(pt) Then Return
            Dim lefts() As Integer = Nothing, widths() As Integer = Nothing, fixedRight As Integer
            GetColumns(lefts, widths, fixedRight)
            For c As Integer = 0 To _cols.Count - 1
                If widths(c) > 0 AndAlso pt.X >= lefts(c) AndAlso pt.X < lefts(c) + widths(c) Then
                    If c < _fixedCols OrElse pt.X >= fixedRight Then
                        col = c
                        Exit For
                    End If
                End If
            Next
            Dim y As Integer = view.Top
            For Each i As Integer In _shownFixed
                Dim h As Integer = RowHeightOf(_rows(i))
                If pt.Y < y + h Then
                    row = i
                    Exit For
                End If
                y += h
            Next
            If row < 0 Then
                For pos As Integer = _topPos To _shownRows.Count - 1
                    Dim h As Integer = RowHeightOf(_rows(_shownRows(pos)))
                    If pt.Y < y + h Then
                        row = _shownRows(pos)
                        Exit For
                    End If
                    y += h
                    If y >= view.Bottom Then Exit For
                Next
            End If
            If row < 0 OrElse col < 0 Then
                row = -1
                col = -1
            End If
        End Sub

        Friend Function MouseCell(ByRef row As Integer, ByRef col As Integer) As Boolean
            HitTest(PointToClient(Control.MousePosition), row, col)
            Return row >= 0
        End Function

        ''' <summary>First data row shown at the top of the scrolling area.</summary>
        Friend Property TopRowIndex As Integer
            Get
                EnsureLayout()
                If _shownRows.Count = 0 Then Return _fixedRows
                Return _shownRows(Math.Min(_topPos, _shownRows.Count - 1))
            End Get
            Set(ByVal value As Integer)
                EnsureLayout()
                Dim pos As Integer = 0
                Do While pos < _shownRows.Count AndAlso _shownRows(pos) < value
                    pos += 1
                Loop
                SetTopPos(pos)
            End Set
        End Property

        ''' <summary>True when the row is shown inside the visible part of the grid.</summary>
        Friend Function IsRowInView(ByVal row As Integer) As Boolean
            EnsureLayout()
            If _shownFixed.Contains(row) Then Return True
            Dim pos As Integer = _shownRows.BinarySearch(row)
            If pos < _topPos Then Return False
            Dim shown As Boolean
            Dim y As Integer = RowTop(row, shown)
            Return shown AndAlso y + RowHeightOf(_rows(row)) <= ViewRect().Bottom
        End Function

        ''' <summary>Scrolls so that the cell is in view.</summary>
        Friend Sub ScrollIntoView(ByVal row As Integer, ByVal col As Integer)
            EnsureLayout()
            Dim pos As Integer = _shownRows.BinarySearch(row)
            If pos >= 0 Then
                If pos < _topPos Then
                    SetTopPos(pos)
                Else
                    Dim view As Rectangle = ViewRect()
                    Dim avail As Integer = view.Height - FixedRowsHeight()
                    Dim top As Integer = _topPos
                    Dim used As Integer = 0
                    For k As Integer = top To pos
                        used += RowHeightOf(_rows(_shownRows(k)))
                    Next
                    Do While used > avail AndAlso top < pos
                        used -= RowHeightOf(_rows(_shownRows(top)))
                        top += 1
                    Loop
                    SetTopPos(top)
                End If
            End If
            If col >= _fixedCols AndAlso col < _cols.Count AndAlso _hBar.Visible Then
                Dim view As Rectangle = ViewRect()
                Dim fixedW As Integer = TotalColsWidth(0, _fixedCols - 1)
                Dim left As Integer = TotalColsWidth(_fixedCols, col - 1)
                Dim right As Integer = left + ColWidthOf(col)
                Dim pageW As Integer = view.Width - fixedW
                Dim x As Integer = _scrollX
                If left < x Then
                    x = left
                ElseIf right > x + pageW Then
                    x = Math.Min(left, right - pageW)
                End If
                If x <> _scrollX Then
                    _scrollX = Math.Max(0, x)
                    _settingScroll = True
                    _hBar.Value = Math.Min(_scrollX, _hBar.Maximum)
                    _settingScroll = False
                    Invalidate()
                End If
            End If
        End Sub

        ''' <summary>Sets column widths to fit their contents.</summary>
        Public Sub AutoSizeCols()
            For c As Integer = 0 To _cols.Count - 1
                AutoSizeCol(c)
            Next
        End Sub

        Public Sub AutoSizeCol(ByVal col As Integer)
            Dim gc As GridCol = CheckCol(col)
            Dim w As Integer = 0
                For i As Integer = 0 To _rows.Count - 1
                    Dim r As GridRow = _rows(i)
                    Dim cell As CellData = GetCell(r, col, False)
                    Dim cw As Integer = 4
                    If cell IsNot Nothing AndAlso cell.Text.Length > 0 Then
                        cw += TextRenderer.MeasureText(cell.Text, CellFont(cell), New Size(Integer.MaxValue, Integer.MaxValue), TextFormatFlags.NoPrefix).Width
                    End If
                    If CheckOf(i, col) <> CheckEnum.None Then cw += CheckSize + 4
                    Dim pic As Image = CellPicture(i, col, r, cell)
                    If pic IsNot Nothing Then cw += pic.Width + 2
                    If col = _treeCol AndAlso r.IsNode Then cw += r.Level * TreeIndent + If(ShowSymbols, TreeIndent, 0)
                    w = Math.Max(w, cw)
                Next
            gc.Width = Math.Max(w, 8)
            Changed()
        End Sub
#End Region

#Region "Cursor and selection"
        Friend ReadOnly Property IsListBox As Boolean
            Get
                Return _selMode = SelModeSettings.flexSelectionListBox
            End Get
        End Property

        Friend Function IsRowSelected(ByVal row As Integer) As Boolean
            If row < _fixedRows OrElse row >= _rows.Count Then Return False
            If IsListBox Then Return _rows(row).Selected
            If _row < 0 Then Return False
            Return row >= Math.Min(_row, _rowSel) AndAlso row <= Math.Max(_row, _rowSel)
        End Function

        Friend Function SelectedRowList() As List(Of Integer)
            Dim list As New List(Of Integer)
            If IsListBox Then
                For i As Integer = _fixedRows To _rows.Count - 1
                    If _rows(i).Selected Then list.Add(i)
                Next
            ElseIf _row >= _fixedRows Then
                For i As Integer = Math.Min(_row, _rowSel) To Math.Max(_row, _rowSel)
                    list.Add(i)
                Next
            End If
            Return list
        End Function

        Private Function SelectionSignature() As String
            If IsListBox Then Return String.Join(",", SelectedRowList())
            Return String.Format("{0},{1},{2},{3}", _row, _col, _rowSel, _colSel)
        End Function

        ''' <summary>Row a Shift range starts from: the last row clicked or moved to without Shift.</summary>
        Private Function RangeAnchor(ByVal fallback As Integer) As Integer
            If _anchor >= _fixedRows AndAlso _anchor < _rows.Count Then Return _anchor
            If _row >= _fixedRows Then Return _row
            Return fallback
        End Function

        Friend Sub ClearListSelection()
            For Each r As GridRow In _rows
                r.Selected = False
            Next
        End Sub

        Friend Sub SelectListRange(ByVal r1 As Integer, ByVal r2 As Integer, ByVal clear As Boolean)
            If clear Then ClearListSelection()
            For i As Integer = Math.Max(_fixedRows, Math.Min(r1, r2)) To Math.Min(_rows.Count - 1, Math.Max(r1, r2))
                If IsRowShown(i) Then _rows(i).Selected = True
            Next
        End Sub

        Friend Function IsRowShown(ByVal row As Integer) As Boolean
            EnsureLayout()
            If row < _fixedRows Then Return _shownFixed.Contains(row)
            Return _shownRows.BinarySearch(row) >= 0
        End Function

        ''' <summary>
        ''' Moves the cursor and sets the selection, raising BeforeRowColChange (may cancel),
        ''' AfterRowColChange and AfterSelChange as they apply. listAction updates list-box flags.
        ''' </summary>
        Friend Function MoveCursor(ByVal newRow As Integer, ByVal newCol As Integer, ByVal newRowSel As Integer, ByVal newColSel As Integer, ByVal listAction As Action) As Boolean
            Dim oldCursor As New CellRange(_row, _col, _row, _col)
            Dim newCursor As New CellRange(newRow, newCol, newRow, newCol)
            Dim cursorChanged As Boolean = (newRow <> _row OrElse newCol <> _col)
            If cursorChanged Then
                Dim be As New RangeEventArgs(oldCursor, newCursor)
                OnBeforeRowColChange(be)
                If be.Cancel Then Return False
            End If
            FinishEditing(True)
            Dim oldSel As New CellRange(_row, _col, _rowSel, _colSel)
            Dim oldSig As String = SelectionSignature()
            _row = newRow
            _col = newCol
            _rowSel = newRowSel
            _colSel = newColSel
            If listAction IsNot Nothing Then listAction()
            Changed(False)
            If cursorChanged Then OnAfterRowColChange(New RangeEventArgs(oldCursor, newCursor))
            If SelectionSignature() <> oldSig Then
                OnAfterSelChange(New RangeEventArgs(oldSel, New CellRange(_row, _col, _rowSel, _colSel)))
            End If
            Return True
        End Function

        ''' <summary>Row set by code: in list-box mode a row that is not yet selected becomes the only selection.</summary>
        Friend Sub SetRowByCode(ByVal value As Integer)
            If value < -1 OrElse value >= _rows.Count Then Throw New ArgumentOutOfRangeException("Row", value, "Invalid row index.")
            Dim col As Integer = _col
            If value >= 0 AndAlso col < 0 AndAlso _cols.Count > 0 Then col = Math.Min(_fixedCols, _cols.Count - 1)
            _anchor = value
            MoveCursor(value, col, value, col,
                       Sub()
                           If Not IsListBox Then Return
                           If value < 0 Then
                               ClearListSelection()
                           ElseIf value >= _fixedRows AndAlso Not _rows(value).Selected Then
                               ClearListSelection()
                               _rows(value).Selected = True
                           End If
                       End Sub)
        End Sub

        Friend Sub SetColByCode(ByVal value As Integer)
            If value < -1 OrElse value >= _cols.Count Then Throw New ArgumentOutOfRangeException("Col", value, "Invalid column index.")
            MoveCursor(_row, value, _rowSel, value, Nothing)
        End Sub

        ''' <summary>Selects a range: the cursor goes to (r1, c1); in list-box mode the rows r1 to r2 are selected.</summary>
        Friend Sub SelectRange(ByVal r1 As Integer, ByVal c1 As Integer, ByVal r2 As Integer, ByVal c2 As Integer)
            CheckRow(r1)
            CheckRow(r2)
            CheckCol(c1)
            CheckCol(c2)
            _anchor = r1
            MoveCursor(r1, c1, r2, c2,
                       Sub()
                           If IsListBox Then SelectListRange(r1, r2, True)
                       End Sub)
        End Sub
#End Region

#Region "Sorting"
        ''' <summary>Sorts the data rows (below the fixed rows) by one column; equal rows keep their order.</summary>
        Public Sub Sort(ByVal order As SortFlags, ByVal col As Integer)
            Sort(order, col, col)
        End Sub

        ''' <summary>Sorts the data rows by the columns col1 to col2, the first one deciding first.</summary>
        Public Sub Sort(ByVal order As SortFlags, ByVal col1 As Integer, ByVal col2 As Integer)
            If (order And (SortFlags.Ascending Or SortFlags.Descending)) = 0 Then Return
            CheckCol(col1)
            CheckCol(col2)
            Dim desc As Boolean = (order And SortFlags.Descending) <> 0
            Dim first As Integer = _fixedRows
            Dim count As Integer = _rows.Count - first
            If count > 1 Then
                Dim data As List(Of GridRow) = _rows.GetRange(first, count)
                Dim keys As New Dictionary(Of GridRow, Integer)
                For k As Integer = 0 To data.Count - 1
                    keys(data(k)) = k
                Next
                data.Sort(Function(a As GridRow, b As GridRow) As Integer
                              For c As Integer = Math.Min(col1, col2) To Math.Max(col1, col2)
                                  Dim result As Integer = CompareCells(a, b, c)
                                  If result <> 0 Then Return If(desc, -result, result)
                              Next
                              Return keys(a).CompareTo(keys(b))
                          End Function)
                For k As Integer = 0 To data.Count - 1
                    _rows(first + k) = data(k)
                Next
            End If
            _sortCol = col1
            _sortOrder = order
            Changed()
        End Sub

        Private Function CompareCells(ByVal a As GridRow, ByVal b As GridRow, ByVal col As Integer) As Integer
            Dim ta As String = GetCellText(a, col)
            Dim tb As String = GetCellText(b, col)
            Dim dt As Type = _cols(col).DataType
            If dt Is GetType(Date) Then
                Dim da, db As Date
                Dim okA As Boolean = Date.TryParse(ta, da)
                Dim okB As Boolean = Date.TryParse(tb, db)
                If okA AndAlso okB Then Return da.CompareTo(db)
                If okA <> okB Then Return If(okA, 1, -1)
            Else
                Dim na, nb As Double
                Dim okA As Boolean = Double.TryParse(ta, na)
                Dim okB As Boolean = Double.TryParse(tb, nb)
                If okA AndAlso okB Then Return na.CompareTo(nb)
            End If
            Return String.Compare(ta, tb, StringComparison.CurrentCultureIgnoreCase)
        End Function

        ''' <summary>A click on a fixed row's column sorts by it, raising BeforeSort (may cancel) and AfterSort.</summary>
        Private Sub SortByHeader(ByVal col As Integer)
            Dim order As SortFlags = SortFlags.Ascending
            If _sortCol = col AndAlso (_sortOrder And SortFlags.Ascending) <> 0 Then order = SortFlags.Descending
            Dim e As New SortColEventArgs(col, order)
            OnBeforeSort(e)
            If e.Cancel Then Return
            Sort(order, col)
            OnAfterSort(New SortColEventArgs(col, order))
        End Sub

        Private ReadOnly Property HeaderSorts As Boolean
            Get
                Return _allowSorting <> AllowSortingEnum.None AndAlso (_explorerBar And ExplorerBarSettings.flexExSort) <> 0
            End Get
        End Property
#End Region

#Region "Outline tree"
        Friend Const TreeIndent As Integer = 16

        Private ReadOnly Property ShowSymbols As Boolean
            Get
                Return _outlineBar <> OutlineBarSettings.flexOutlineBarNone OrElse (_treeStyle And TreeStyleFlags.Symbols) <> 0
            End Get
        End Property

        Friend Function GetNodeAt(ByVal row As Integer) As Node
            If row < 0 OrElse row >= _rows.Count Then Return Nothing
            If Not _rows(row).IsNode Then Return Nothing
            Return New Node(Me, _rows(row))
        End Function

        Public Function GetNode(ByVal row As Integer) As Node
            Return GetNodeAt(row)
        End Function

        ''' <summary>Index of the last row of a node's subtree (the node itself when it has none).</summary>
        Friend Function SubtreeEnd(ByVal index As Integer) As Integer
            Dim level As Integer = _rows(index).Level
            Dim j As Integer = index + 1
            Do While j < _rows.Count
                Dim r As GridRow = _rows(j)
                If r.IsNode AndAlso r.Level <= level Then Exit Do
                j += 1
            Loop
            Return j - 1
        End Function

        Friend Function ChildNodes(ByVal node As GridRow) As List(Of GridRow)
            Dim list As New List(Of GridRow)
            Dim i As Integer = _rows.IndexOf(node)
            If i < 0 Then Return list
            Dim last As Integer = SubtreeEnd(i)
            For j As Integer = i + 1 To last
                If _rows(j).IsNode AndAlso _rows(j).Level = node.Level + 1 Then list.Add(_rows(j))
            Next
            Return list
        End Function

        Friend Sub SetCollapsed(ByVal node As GridRow, ByVal value As Boolean)
            If node.Collapsed = value Then Return
            Dim i As Integer = _rows.IndexOf(node)
            If i < 0 Then Return
            Dim e As New RowColEventArgs(i, -1)
            OnBeforeCollapse(e)
            If e.Cancel Then Return
            node.Collapsed = value
            If value AndAlso _row > i AndAlso _row <= SubtreeEnd(_rows.IndexOf(node)) Then
                ' The cursor row disappears under the collapsed node: the node becomes current.
                SetRowByCode(_rows.IndexOf(node))
            End If
            Changed()
        End Sub

        Friend Sub SortChildren(ByVal node As GridRow, ByVal order As SortFlags)
            Dim i As Integer = _rows.IndexOf(node)
            If i < 0 OrElse (order And (SortFlags.Ascending Or SortFlags.Descending)) = 0 Then Return
            Dim last As Integer = SubtreeEnd(i)
            Dim blocks As New List(Of List(Of GridRow))
            Dim lead As New List(Of GridRow)
            For j As Integer = i + 1 To last
                Dim r As GridRow = _rows(j)
                If r.IsNode AndAlso r.Level = node.Level + 1 Then
                    blocks.Add(New List(Of GridRow) From {r})
                ElseIf blocks.Count = 0 Then
                    lead.Add(r)
                Else
                    blocks(blocks.Count - 1).Add(r)
                End If
            Next
            Dim desc As Boolean = (order And SortFlags.Descending) <> 0
            Dim sorted As List(Of List(Of GridRow)) = blocks.OrderBy(Function(b) GetCellText(b(0), _treeCol), StringComparer.CurrentCultureIgnoreCase).ToList()
            If desc Then sorted.Reverse()
            Dim k As Integer = i + 1
            For Each r As GridRow In lead
                _rows(k) = r
                k += 1
            Next
            For Each b As List(Of GridRow) In sorted
                For Each r As GridRow In b
                    _rows(k) = r
                    k += 1
                Next
            Next
            Changed()
        End Sub

        ''' <summary>Bounds of the expand/collapse symbol of a node row in the tree column.</summary>
        Private Function SymbolRect(ByVal cellRect As Rectangle, ByVal level As Integer) As Rectangle
            Return New Rectangle(cellRect.Left + level * TreeIndent + 4, cellRect.Top + (cellRect.Height - 9) \ 2, 9, 9)
        End Function
#End Region

#Region "Painting"
        Friend Const CheckSize As Integer = 13

        Private Function StyledFont(ByVal baseFont As Font, ByVal style As FontStyle) As Font
            If baseFont.Style = style Then Return baseFont
            Dim key As String = baseFont.Name & "|" & baseFont.SizeInPoints.ToString() & "|" & CInt(style).ToString()
            Dim f As Font = Nothing
            If Not _styledFonts.TryGetValue(key, f) Then
                f = New Font(baseFont, style)
                _styledFonts(key) = f
            End If
            Return f
        End Function

        ''' <summary>The font a cell is drawn with: its own font or the grid's, with its bold/italic flags.</summary>
        Friend Function CellFont(ByVal cell As CellData) As Font
            Dim f As Font = Font
            If cell Is Nothing Then Return f
            If cell.Font IsNot Nothing Then f = cell.Font
            Dim style As FontStyle = f.Style
            If cell.Italic.HasValue Then style = If(cell.Italic.Value, style Or FontStyle.Italic, style And Not FontStyle.Italic)
            If cell.Bold.HasValue Then style = If(cell.Bold.Value, style Or FontStyle.Bold, style And Not FontStyle.Bold)
            Return StyledFont(f, style)
        End Function

        ''' <summary>The picture of a cell: its own, the node picture, or the column's image map entry.</summary>
        Private Function CellPicture(ByVal rowIndex As Integer, ByVal col As Integer, ByVal r As GridRow, ByVal cell As CellData) As Image
            If cell IsNot Nothing AndAlso cell.Picture IsNot Nothing Then Return cell.Picture
            If r.IsNode AndAlso col = _treeCol AndAlso _hasKids.Contains(r) Then
                Dim p As Image = If(r.Collapsed, _nodeClosedPicture, _nodeOpenPicture)
                If p IsNot Nothing Then Return p
            End If
            Dim map As ImageList = _cols(col).ImageMap
            If map IsNot Nothing AndAlso rowIndex >= _fixedRows AndAlso cell IsNot Nothing AndAlso cell.Text.Length > 0 Then
                If map.Images.ContainsKey(cell.Text) Then Return map.Images(cell.Text)
            End If
            Return Nothing
        End Function

        Private Shared Function AlignedRect(ByVal area As Rectangle, ByVal size As Size, ByVal align As Integer) As Rectangle
            Dim h As Integer = align \ 3
            Dim v As Integer = align Mod 3
            Dim x As Integer = area.Left
            Dim y As Integer = area.Top
            If h = 1 Then x = area.Left + (area.Width - size.Width) \ 2
            If h = 2 Then x = area.Right - size.Width
            If v = 1 Then y = area.Top + (area.Height - size.Height) \ 2
            If v = 2 Then y = area.Bottom - size.Height
            Return New Rectangle(x, y, size.Width, size.Height)
        End Function

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            If Not _redraw Then Return
            EnsureLayout()
            Dim g As Graphics = e.Graphics
            Dim view As Rectangle = ViewRect()
            Using bkg As New SolidBrush(_backColorBkg)
                g.FillRectangle(bkg, ClientRectangle)
            End Using
            Dim lefts() As Integer = Nothing, widths() As Integer = Nothing, fixedRight As Integer
            GetColumns(lefts, widths, fixedRight)

            Dim state As GraphicsState = g.Save()
            g.SetClip(view)
            Dim y As Integer = view.Top
            For Each i As Integer In _shownFixed
                Dim h As Integer = RowHeightOf(_rows(i))
                PaintRow(g, i, y, h, lefts, widths, fixedRight, view, False)
                y += h
            Next
            g.SetClip(Rectangle.Intersect(view, New Rectangle(view.Left, y, view.Width, Math.Max(0, view.Bottom - y))))
            Dim n As Integer = 0
            For pos As Integer = _topPos To _shownRows.Count - 1
                If y >= view.Bottom Then Exit For
                Dim i As Integer = _shownRows(pos)
                Dim h As Integer = RowHeightOf(_rows(i))
                PaintRow(g, i, y, h, lefts, widths, fixedRight, view, (n Mod 2) = 1)
                y += h
                n += 1
            Next
            g.Restore(state)

            Select Case _borderStyle
                Case Util.BaseControls.BorderStyleEnum.FixedSingle
                    ControlPaint.DrawBorder(g, ClientRectangle, SystemColors.WindowFrame, ButtonBorderStyle.Solid)
                Case Util.BaseControls.BorderStyleEnum.Fixed3D
                    ControlPaint.DrawBorder3D(g, ClientRectangle, Border3DStyle.Sunken)
            End Select
            MyBase.OnPaint(e)
        End Sub

        Private Sub PaintRow(ByVal g As Graphics, ByVal i As Integer, ByVal y As Integer, ByVal h As Integer,
                             ByVal lefts() As Integer, ByVal widths() As Integer, ByVal fixedRight As Integer,
                             ByVal view As Rectangle, ByVal alternate As Boolean)
            If h <= 0 Then Return
            Dim r As GridRow = _rows(i)
            Dim merge As Boolean = r.Merge AndAlso _mergeCells <> MergeSettings.flexMergeNever
            ' Scrolling columns first, clipped to the right of the fixed columns; fixed columns on top.
            For pass As Integer = 0 To 1
                Dim fromCol As Integer = If(pass = 0, _fixedCols, 0)
                Dim toCol As Integer = If(pass = 0, _cols.Count - 1, _fixedCols - 1)
                Dim saved As GraphicsState = g.Save()
                If pass = 0 Then g.IntersectClip(New Rectangle(fixedRight, view.Top, Math.Max(0, view.Right - fixedRight), view.Height))
                Dim c As Integer = fromCol
                Do While c <= toCol
                    If widths(c) <= 0 Then
                        c += 1
                        Continue Do
                    End If
                    Dim last As Integer = c
                    If merge Then
                        Dim text As String = GetCellText(r, c)
                        Do While text.Length > 0 AndAlso last + 1 <= toCol AndAlso (widths(last + 1) = 0 OrElse GetCellText(r, last + 1) = text)
                            last += 1
                        Loop
                    End If
                    Dim right As Integer = lefts(last) + widths(last)
                    Dim rect As New Rectangle(lefts(c), y, right - lefts(c), h)
                    If rect.Right > view.Left AndAlso rect.Left < view.Right Then
                        PaintCell(g, i, c, r, rect, alternate)
                    End If
                    c = last + 1
                Loop
                g.Restore(saved)
            Next
        End Sub

        Private Sub PaintCell(ByVal g As Graphics, ByVal i As Integer, ByVal c As Integer, ByVal r As GridRow, ByVal rect As Rectangle, ByVal alternate As Boolean)
            Dim fixedCell As Boolean = (i < _fixedRows OrElse c < _fixedCols)
            Dim cell As CellData = GetCell(r, c, False)
            Dim back As Color
            Dim fore As Color
            If fixedCell Then
                back = _backColorFixed
                fore = _foreColorFixed
            Else
                back = If(alternate AndAlso Not _backColorAlternate.IsEmpty, _backColorAlternate, BackColor)
                fore = ForeColor
                If cell IsNot Nothing AndAlso Not cell.BackColor.IsEmpty Then back = cell.BackColor
                If cell IsNot Nothing AndAlso Not cell.ForeColor.IsEmpty Then fore = cell.ForeColor
                If IsCellHighlighted(i, c) Then
                    back = _backColorSel
                    fore = _foreColorSel
                End If
            End If
            If cell IsNot Nothing AndAlso fixedCell AndAlso Not cell.BackColor.IsEmpty Then back = cell.BackColor
            If back.A > 0 Then
                Using b As New SolidBrush(back)
                    g.FillRectangle(b, rect)
                End Using
            End If

            ' Grid lines on the right and bottom edge.
            Dim lines As GridStyleSettings = If(fixedCell, _gridLinesFixed, _gridLines)
            Dim lineColor As Color = If(fixedCell, _gridColorFixed, _gridColor)
            If lines <> GridStyleSettings.flexGridNone AndAlso lineColor.A > 0 Then
                Using p As New Pen(lineColor)
                    If lines <> GridStyleSettings.flexGridFlatHorz Then g.DrawLine(p, rect.Right - 1, rect.Top, rect.Right - 1, rect.Bottom - 1)
                    If lines <> GridStyleSettings.flexGridFlatVert Then g.DrawLine(p, rect.Left, rect.Bottom - 1, rect.Right - 1, rect.Bottom - 1)
                End Using
            End If

            Dim content As Rectangle = Rectangle.Inflate(rect, -2, -1)
            ' Outline tree: indent, expand/collapse symbol.
            If r.IsNode AndAlso c = _treeCol Then
                If ShowSymbols Then
                    If _hasKids.Contains(r) Then DrawSymbol(g, SymbolRect(rect, r.Level), r.Collapsed)
                    content = New Rectangle(content.Left + (r.Level + 1) * TreeIndent, content.Top, Math.Max(0, content.Width - (r.Level + 1) * TreeIndent), content.Height)
                Else
                    content = New Rectangle(content.Left + r.Level * TreeIndent, content.Top, Math.Max(0, content.Width - r.Level * TreeIndent), content.Height)
                End If
            End If

            Dim text As String = If(cell Is Nothing, "", cell.Text)
            Dim gc As GridCol = _cols(c)
            Dim align As Integer = If(cell IsNot Nothing AndAlso cell.Alignment >= 0, cell.Alignment, CInt(gc.Alignment))
            If align = AlignmentSettings.flexAlignGeneral Then
                Dim d As Double
                align = If(Not fixedCell AndAlso Double.TryParse(text, d), AlignmentSettings.flexAlignRightCenter, AlignmentSettings.flexAlignLeftCenter)
            End If

            ' Check box.
            Dim check As CheckEnum = If(fixedCell, CheckEnum.None, CheckOf(i, c))
            If check <> CheckEnum.None Then
                Dim box As Rectangle
                If text.Length = 0 Then
                    box = AlignedRect(content, New Size(CheckSize, CheckSize), (align \ 3) * 3 + 1)
                Else
                    box = AlignedRect(content, New Size(CheckSize, CheckSize), AlignmentSettings.flexAlignLeftCenter)
                    content = New Rectangle(box.Right + 3, content.Top, Math.Max(0, content.Right - box.Right - 3), content.Height)
                End If
                DrawCheckBox(g, box, check)
            End If

            ' Picture.
            Dim pic As Image = CellPicture(i, c, r, cell)
            Dim mapped As Boolean = (gc.ImageMap IsNot Nothing AndAlso i >= _fixedRows)
            If pic IsNot Nothing Then
                Dim picAlign As Integer
                If cell IsNot Nothing AndAlso cell.Picture IsNot Nothing Then
                    picAlign = If(cell.PictureAlignment >= 0, cell.PictureAlignment, AlignmentSettings.flexAlignLeftCenter)
                ElseIf mapped AndAlso Not (r.IsNode AndAlso c = _treeCol) Then
                    picAlign = gc.ImageAlign
                Else
                    picAlign = AlignmentSettings.flexAlignLeftCenter
                End If
                Dim pr As Rectangle = AlignedRect(content, pic.Size, picAlign)
                g.DrawImage(pic, pr)
                If picAlign \ 3 = 0 AndAlso text.Length > 0 Then
                    content = New Rectangle(pr.Right + 2, content.Top, Math.Max(0, content.Right - pr.Right - 2), content.Height)
                End If
            End If
            If mapped AndAlso Not gc.ImageAndText Then text = ""

            Dim sortMark As Boolean = i < _fixedRows AndAlso c = _sortCol AndAlso HeaderSorts AndAlso
                (_explorerBar And ExplorerBarSettings.flexExSortShow) = ExplorerBarSettings.flexExSortShow
            If sortMark Then content.Width = Math.Max(0, content.Width - 14)

            If text.Length > 0 Then
                Dim flags As TextFormatFlags = TextFormatFlags.NoPrefix Or TextFormatFlags.NoPadding
                If _wordWrap Then flags = flags Or TextFormatFlags.WordBreak Else flags = flags Or TextFormatFlags.SingleLine Or TextFormatFlags.EndEllipsis
                Select Case align \ 3
                    Case 1 : flags = flags Or TextFormatFlags.HorizontalCenter
                    Case 2 : flags = flags Or TextFormatFlags.Right
                End Select
                Select Case align Mod 3
                    Case 1 : flags = flags Or TextFormatFlags.VerticalCenter
                    Case 2 : flags = flags Or TextFormatFlags.Bottom
                End Select
                TextRenderer.DrawText(g, text, CellFont(cell), content, fore, flags)
            End If

            ' Sort direction in the header.
            If sortMark Then
                Dim cx As Integer = rect.Right - 9
                Dim cy As Integer = rect.Top + rect.Height \ 2
                Dim tri() As Point
                If (_sortOrder And SortFlags.Descending) <> 0 Then
                    tri = {New Point(cx - 4, cy - 2), New Point(cx + 4, cy - 2), New Point(cx, cy + 3)}
                Else
                    tri = {New Point(cx - 4, cy + 2), New Point(cx + 4, cy + 2), New Point(cx, cy - 3)}
                End If
                Using b As New SolidBrush(fore)
                    g.FillPolygon(b, tri)
                End Using
            End If

            ' Button of a "..." combo list on the current cell.
            If Not fixedCell AndAlso i = _row AndAlso c = _col AndAlso gc.ComboList = "..." Then
                Dim br As Rectangle = CellButtonRect(rect)
                ButtonRenderer.DrawButton(g, br, "...", Font, False, System.Windows.Forms.VisualStyles.PushButtonState.Normal)
            End If

            If Not fixedCell AndAlso i = _row AndAlso c = _col AndAlso Focused AndAlso _focusRect <> FocusRectEnum.None Then
                ControlPaint.DrawFocusRectangle(g, Rectangle.Inflate(rect, -1, -1))
            End If
        End Sub

        Private Shared Function CellButtonRect(ByVal rect As Rectangle) As Rectangle
            Dim w As Integer = Math.Min(18, rect.Width)
            Return New Rectangle(rect.Right - w, rect.Top, w, rect.Height)
        End Function

        Private Function IsCellHighlighted(ByVal row As Integer, ByVal col As Integer) As Boolean
            If _highLight = HighLightEnum.Never Then Return False
            If _highLight = HighLightEnum.WithFocus AndAlso Not ContainsFocus Then Return False
            Select Case _selMode
                Case SelModeSettings.flexSelectionListBox
                    Return _rows(row).Selected
                Case SelModeSettings.flexSelectionByRow
                    Return IsRowSelected(row)
                Case Else
                    ' A single current cell is marked by the focus rectangle, a larger range is highlighted.
                    If _row < 0 OrElse _col < 0 OrElse (_row = _rowSel AndAlso _col = _colSel) Then Return False
                    Return row >= Math.Min(_row, _rowSel) AndAlso row <= Math.Max(_row, _rowSel) AndAlso
                           col >= Math.Min(_col, _colSel) AndAlso col <= Math.Max(_col, _colSel)
            End Select
        End Function

        Private Shared Sub DrawCheckBox(ByVal g As Graphics, ByVal box As Rectangle, ByVal state As CheckEnum)
            g.FillRectangle(Brushes.White, box)
            g.DrawRectangle(Pens.DimGray, box.X, box.Y, box.Width - 1, box.Height - 1)
            If state = CheckEnum.Grayed Then
                g.FillRectangle(Brushes.Silver, Rectangle.Inflate(box, -3, -3))
            End If
            If state = CheckEnum.Checked OrElse state = CheckEnum.Grayed Then
                Dim mode As SmoothingMode = g.SmoothingMode
                g.SmoothingMode = SmoothingMode.AntiAlias
                Using p As New Pen(If(state = CheckEnum.Checked, Color.Black, Color.Gray), 2)
                    g.DrawLines(p, {New Point(box.X + 3, box.Y + 6), New Point(box.X + 5, box.Y + 9), New Point(box.X + 10, box.Y + 3)})
                End Using
                g.SmoothingMode = mode
            End If
        End Sub

        Private Sub DrawSymbol(ByVal g As Graphics, ByVal box As Rectangle, ByVal collapsed As Boolean)
            g.FillRectangle(Brushes.White, box)
            Using p As New Pen(_treeColor)
                g.DrawRectangle(p, box.X, box.Y, box.Width - 1, box.Height - 1)
            End Using
            Dim cx As Integer = box.X + box.Width \ 2
            Dim cy As Integer = box.Y + box.Height \ 2
            g.DrawLine(Pens.Black, box.X + 2, cy, box.Right - 3, cy)
            If collapsed Then g.DrawLine(Pens.Black, cx, box.Y + 2, cx, box.Bottom - 3)
        End Sub
#End Region

#Region "Mouse and keyboard"
        Private _resizeCol As Integer = -1
        Private _resizeStartX As Integer
        Private _resizeStartW As Integer
        Private _pendingSingleRow As Integer = -1
        Private _mouseCellRow As Integer = -1
        Private _mouseCellCol As Integer = -1
        Private _dragging As Boolean

        ''' <summary>
        ''' As on Windows, the grid raises no MouseMove while its drag loop runs (Mono's loop sends
        ''' the source a move without a button right after the drag starts).
        ''' </summary>
        Public Shadows Function DoDragDrop(ByVal data As Object, ByVal allowedEffects As DragDropEffects) As DragDropEffects
            _dragging = True
            Try
                Return MyBase.DoDragDrop(data, allowedEffects)
            Finally
                _dragging = False
            End Try
        End Function

        Private ReadOnly Property CanResizeColumns As Boolean
            Get
                Return _allowResizing = AllowResizingEnum.Columns OrElse _allowResizing = AllowResizingEnum.Both OrElse _allowResizing > AllowResizingEnum.Both
            End Get
        End Property

        ''' <summary>The column whose right border is under x in a fixed row, or -1.</summary>
        Private Function ResizeColumnAt(ByVal pt As Point) As Integer
            If Not CanResizeColumns Then Return -1
            Dim row, col As Integer
            HitTest(pt, row, col)
            If row < 0 OrElse row >= _fixedRows Then Return -1
            Dim lefts() As Integer = Nothing, widths() As Integer = Nothing, fixedRight As Integer
            GetColumns(lefts, widths, fixedRight)
            For c As Integer = 0 To _cols.Count - 1
                If widths(c) > 0 AndAlso Math.Abs(pt.X - (lefts(c) + widths(c))) <= 3 Then Return c
            Next
            Return -1
        End Function

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            If Not Focused Then Focus()
            FinishEditing(True)
            _pendingSingleRow = -1
            If e.Button = MouseButtons.Left Then HandleLeftDown(e)
            MyBase.OnMouseDown(e)
        End Sub

        Private Sub HandleLeftDown(ByVal e As MouseEventArgs)
            If e.Clicks = 2 Then
                Dim be As New BeforeMouseDownEventArgs(e)
                OnBeforeDoubleClick(be)
                If be.Cancel Then Return
            End If
            Dim rc As Integer = ResizeColumnAt(e.Location)
            If rc >= 0 Then
                Dim re As New RowColEventArgs(-1, rc)
                OnBeforeResizeColumn(re)
                If Not re.Cancel Then
                    _resizeCol = rc
                    _resizeStartX = e.X
                    _resizeStartW = ColWidthOf(rc)
                    Capture = True
                End If
                Return
            End If
            Dim row, col As Integer
            HitTest(e.Location, row, col)
            If row < 0 Then Return
            If row < _fixedRows Then
                If HeaderSorts AndAlso col >= _fixedCols AndAlso e.Clicks = 1 Then SortByHeader(col)
                Return
            End If
            Dim r As GridRow = _rows(row)
            If r.IsNode AndAlso col = _treeCol AndAlso ShowSymbols AndAlso _hasKids.Contains(r) Then
                Dim rect As Rectangle = GetCellRect(row, col)
                Dim sym As Rectangle = SymbolRect(rect, r.Level)
                If e.X >= sym.Left - 2 AndAlso e.X <= sym.Right + 2 Then
                    SetCollapsed(r, Not r.Collapsed)
                    Return
                End If
            End If

            ' Cursor and selection.
            Dim ctrl As Boolean = (ModifierKeys And Keys.Control) = Keys.Control
            Dim shift As Boolean = (ModifierKeys And Keys.Shift) = Keys.Shift
            Dim anchor As Integer = RangeAnchor(row)
            Dim moved As Boolean
            If IsListBox Then
                If ctrl Then
                    moved = MoveCursor(row, col, row, col, Sub() r.Selected = Not r.Selected)
                ElseIf shift Then
                    moved = MoveCursor(row, col, row, col, Sub() SelectListRange(anchor, row, True))
                ElseIf r.Selected AndAlso SelectedRowList().Count > 1 Then
                    ' Keeps a multi-row selection for dragging; a plain click collapses it on mouse up.
                    moved = MoveCursor(row, col, row, col, Nothing)
                    If moved Then _pendingSingleRow = row
                Else
                    moved = MoveCursor(row, col, row, col, Sub() SelectListRange(row, row, True))
                End If
            ElseIf shift AndAlso _row >= _fixedRows Then
                moved = MoveCursor(_row, _col, row, col, Nothing)
            Else
                moved = MoveCursor(row, col, row, col, Nothing)
            End If
            If Not moved Then Return
            If Not shift Then _anchor = row

            ' Editing: check cells toggle, "..." lists raise CellButtonClick, others open an editor.
            If Not ctrl AndAlso Not shift AndAlso row < _rows.Count AndAlso col < _cols.Count Then
                StartEditing(row, col)
            End If
        End Sub

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            If _dragging Then Return
            If _resizeCol >= 0 Then
                _cols(_resizeCol).Width = Math.Max(2, _resizeStartW + e.X - _resizeStartX)
                Changed()
            Else
                Cursor = If(ResizeColumnAt(e.Location) >= 0, Cursors.VSplit, Cursors.Default)
            End If
            Dim row, col As Integer
            HitTest(e.Location, row, col)
            If row <> _mouseCellRow OrElse col <> _mouseCellCol Then
                _mouseCellRow = row
                _mouseCellCol = col
                If row >= 0 Then OnMouseEnterCell(New RowColEventArgs(row, col))
            End If
            MyBase.OnMouseMove(e)
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            If _resizeCol >= 0 Then
                _resizeCol = -1
                Capture = False
            End If
            If _pendingSingleRow >= 0 AndAlso _pendingSingleRow < _rows.Count Then
                Dim keep As Integer = _pendingSingleRow
                _pendingSingleRow = -1
                MoveCursor(_row, _col, _rowSel, _colSel, Sub() SelectListRange(keep, keep, True))
            End If
            MyBase.OnMouseUp(e)
        End Sub

        Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
            _mouseCellRow = -1
            _mouseCellCol = -1
            MyBase.OnMouseLeave(e)
        End Sub

        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            Invalidate()
            MyBase.OnGotFocus(e)
        End Sub

        Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
            Invalidate()
            ' Mono destroys the window of a dialog after it has closed, which takes the focus from the
            ' grid once its form is hidden; that is no focus change of the user's, so it is not raised
            ' (a LostFocus handler that closes the form would otherwise recurse).
            Dim f As Form = FindForm()
            If f IsNot Nothing AndAlso Not f.Visible Then Return
            MyBase.OnLostFocus(e)
        End Sub

        Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
            Select Case keyData And Keys.KeyCode
                Case Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.PageUp, Keys.PageDown, Keys.Home, Keys.End
                    Return True
            End Select
            Return MyBase.IsInputKey(keyData)
        End Function

        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If e.Handled Then Return
            EnsureLayout()
            Dim target As Integer = -2
            Select Case e.KeyCode
                Case Keys.Up
                    target = StepRow(-1)
                Case Keys.Down
                    target = StepRow(1)
                Case Keys.PageUp
                    target = StepRow(-Math.Max(1, PageRows() - 1))
                Case Keys.PageDown
                    target = StepRow(Math.Max(1, PageRows() - 1))
                Case Keys.Home
                    If _shownRows.Count > 0 Then target = _shownRows(0)
                Case Keys.End
                    If _shownRows.Count > 0 Then target = _shownRows(_shownRows.Count - 1)
                Case Keys.Left, Keys.Right
                    Dim c As Integer = _col
                    Dim dirn As Integer = If(e.KeyCode = Keys.Left, -1, 1)
                    Do
                        c += dirn
                    Loop While c >= _fixedCols AndAlso c < _cols.Count AndAlso ColWidthOf(c) = 0
                    If c >= _fixedCols AndAlso c < _cols.Count AndAlso _row >= 0 Then
                        MoveCursor(_row, c, _row, c, Nothing)
                        ScrollIntoView(_row, c)
                    End If
                    e.Handled = True
                Case Keys.Space
                    If _row >= _fixedRows AndAlso _col >= _fixedCols Then
                        StartEditing(_row, _col)
                        e.Handled = True
                    End If
            End Select
            If target >= 0 Then
                Dim col As Integer = If(_col >= 0, _col, Math.Min(_fixedCols, _cols.Count - 1))
                Dim anchor As Integer = RangeAnchor(target)
                If IsListBox Then
                    If e.Shift Then
                        MoveCursor(target, col, target, col, Sub() SelectListRange(anchor, target, True))
                    Else
                        MoveCursor(target, col, target, col, Sub() SelectListRange(target, target, True))
                    End If
                ElseIf e.Shift AndAlso _row >= _fixedRows Then
                    MoveCursor(_row, _col, target, col, Nothing)
                Else
                    MoveCursor(target, col, target, col, Nothing)
                End If
                If Not e.Shift Then _anchor = target
                ScrollIntoView(target, col)
                e.Handled = True
            End If
        End Sub

        Private Function PageRows() As Integer
            Dim avail As Integer = ViewRect().Height - FixedRowsHeight()
            Return Math.Max(1, avail \ DefaultRowHeight)
        End Function

        ''' <summary>The shown data row delta steps away from the current row (clamped), -2 if none.</summary>
        Private Function StepRow(ByVal delta As Integer) As Integer
            If _shownRows.Count = 0 Then Return -2
            Dim cur As Integer = If(_row >= _fixedRows, _row, If(_rowSel >= _fixedRows, _rowSel, -1))
            If cur < 0 Then Return _shownRows(0)
            Dim pos As Integer = _shownRows.BinarySearch(cur)
            If pos < 0 Then pos = Not pos
            pos = Math.Max(0, Math.Min(_shownRows.Count - 1, pos + delta))
            Return _shownRows(pos)
        End Function
#End Region

#Region "Editing"
        Private _editor As Control
        Private _editRow As Integer
        Private _editCol As Integer

        Friend ReadOnly Property IsEditable As Boolean
            Get
                Return _editable <> 0
            End Get
        End Property

        ''' <summary>
        ''' Raises BeforeEdit and StartEdit (either may cancel), then toggles a check cell, raises
        ''' CellButtonClick for a "..." combo list, or opens a text box or a drop-down list.
        ''' </summary>
        Private Sub StartEditing(ByVal row As Integer, ByVal col As Integer)
            If Not IsEditable OrElse row < _fixedRows OrElse col < _fixedCols Then Return
            Dim e As New RowColEventArgs(row, col)
            OnBeforeEdit(e)
            If e.Cancel Then Return
            e = New RowColEventArgs(row, col)
            OnStartEdit(e)
            If e.Cancel Then Return
            If row >= _rows.Count OrElse col >= _cols.Count Then Return
            If CheckOf(row, col) <> CheckEnum.None Then
                ToggleCheck(row, col)
            ElseIf _cols(col).ComboList = "..." Then
                OnCellButtonClick(New RowColEventArgs(row, col))
            Else
                ShowEditor(row, col)
            End If
        End Sub

        Private Sub ShowEditor(ByVal row As Integer, ByVal col As Integer)
            ScrollIntoView(row, col)
            Dim rect As Rectangle = GetCellRect(row, col)
            If rect.Height <= 0 OrElse rect.Width <= 0 Then Return
            Dim text As String = GetCellText(_rows(row), col)
            Dim list As String = _cols(col).ComboList
            Dim editor As Control
            If list.Length > 0 Then
                Dim cb As New ComboBox()
                cb.DropDownStyle = ComboBoxStyle.DropDownList
                cb.Items.AddRange(list.TrimStart("|"c).Split("|"c))
                cb.SelectedItem = text
                AddHandler cb.SelectionChangeCommitted, Sub() FinishEditing(True)
                editor = cb
            Else
                Dim tb As New TextBox()
                tb.BorderStyle = System.Windows.Forms.BorderStyle.None
                tb.Text = text
                AddHandler tb.KeyDown,
                    Sub(s As Object, ke As KeyEventArgs)
                        If ke.KeyCode = Keys.Enter Then
                            ke.SuppressKeyPress = True
                            FinishEditing(True)
                        ElseIf ke.KeyCode = Keys.Escape Then
                            ke.SuppressKeyPress = True
                            FinishEditing(False)
                        End If
                    End Sub
                editor = tb
            End If
            editor.Font = CellFont(GetCell(_rows(row), col, False))
            editor.Bounds = rect
            AddHandler editor.LostFocus, Sub() FinishEditing(True)
            _editRow = row
            _editCol = col
            _editor = editor
            Controls.Add(editor)
            editor.Focus()
            If TypeOf editor Is ComboBox Then DirectCast(editor, ComboBox).DroppedDown = True
        End Sub

        ''' <summary>Closes an open editor, writing its text into the cell when commit is True.</summary>
        Friend Sub FinishEditing(ByVal commit As Boolean)
            Dim editor As Control = _editor
            If editor Is Nothing Then Return
            _editor = Nothing
            Dim refocus As Boolean = editor.ContainsFocus
            If commit AndAlso _editRow < _rows.Count AndAlso _editCol < _cols.Count Then
                SetCellText(_rows(_editRow), _editCol, editor.Text)
            End If
            Controls.Remove(editor)
            editor.Dispose()
            If refocus Then Focus()
        End Sub
#End Region

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                For Each f As Font In _styledFonts.Values
                    f.Dispose()
                Next
                _styledFonts.Clear()
            End If
            MyBase.Dispose(disposing)
        End Sub

    End Class

End Namespace

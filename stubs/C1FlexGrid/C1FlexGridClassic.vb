' Stand-in replacement for the ComponentOne FlexGrid control: the Classic (index-based) grid API
' the add-in's forms use, on top of the C1FlexGrid engine in C1FlexGrid.vb.
Imports System.ComponentModel
Imports System.Globalization
Imports C1.Win.C1FlexGrid

Namespace C1.Win.C1FlexGrid.Classic

    <ToolboxItem(True)>
    Public Class C1FlexGridClassic
        Inherits Global.C1.Win.C1FlexGrid.C1FlexGrid

        Private _columnInfo As String = ""
        Private _allowSelection As Boolean = True
        Private _allowBigSelection As Boolean = True
        Private _tabBehavior As TabBehaviorSettings = TabBehaviorSettings.flexTabControls
        Private _redrawSetting As RedrawSettings = RedrawSettings.flexRDDirect

#Region "Shape and position"
        Public Property Rows As Integer
            Get
                Return RowCount
            End Get
            Set(ByVal value As Integer)
                SetRowCount(value)
            End Set
        End Property

        Public Property Cols As Integer
            Get
                Return ColCount
            End Get
            Set(ByVal value As Integer)
                SetColCount(value)
            End Set
        End Property

        ''' <summary>Header rows at the top; setting more than Rows adds rows.</summary>
        Public Property FixedRows As Integer
            Get
                Return _fixedRows
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then value = 0
                If value > RowCount Then SetRowCount(value)
                _fixedRows = value
                Changed()
            End Set
        End Property

        Public Property FixedCols As Integer
            Get
                Return _fixedCols
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then value = 0
                If value > ColCount Then SetColCount(value)
                _fixedCols = value
                Changed()
            End Set
        End Property

        ''' <summary>
        ''' The current row (-1 for none). Setting it raises the row/col change events; in list-box
        ''' mode a row that is not selected yet becomes the only selected row.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property Row As Integer
            Get
                Return _row
            End Get
            Set(ByVal value As Integer)
                SetRowByCode(value)
            End Set
        End Property

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property Col As Integer
            Get
                Return _col
            End Get
            Set(ByVal value As Integer)
                SetColByCode(value)
            End Set
        End Property

        ''' <summary>First data row shown below the fixed rows; setting it scrolls.</summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property TopRow As Integer
            Get
                Return TopRowIndex
            End Get
            Set(ByVal value As Integer)
                TopRowIndex = value
            End Set
        End Property

        ''' <summary>Row under the mouse pointer, -1 outside the cells.</summary>
        <Browsable(False)>
        Public ReadOnly Property MouseRow As Integer
            Get
                Dim r, c As Integer
                MouseCell(r, c)
                Return r
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property MouseCol As Integer
            Get
                Dim r, c As Integer
                MouseCell(r, c)
                Return c
            End Get
        End Property

        ''' <summary>Left edge of the current cell in the grid's client coordinates.</summary>
        <Browsable(False)>
        Public ReadOnly Property CellLeft As Integer
            Get
                If _row < 0 OrElse _col < 0 Then Return 0
                Return GetCellRect(_row, _col).Left
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property CellTop As Integer
            Get
                If _row < 0 OrElse _col < 0 Then Return 0
                Return GetCellRect(_row, _col).Top
            End Get
        End Property

        ''' <summary>Number of selected data rows.</summary>
        <Browsable(False)>
        Public ReadOnly Property SelectedRows As Integer
            Get
                Return SelectedRowList().Count
            End Get
        End Property

        ''' <summary>Index of the i-th selected row (top to bottom), -1 past the end.</summary>
        <Browsable(False)>
        Public ReadOnly Property SelectedRow(ByVal index As Integer) As Integer
            Get
                Dim list As List(Of Integer) = SelectedRowList()
                If index < 0 OrElse index >= list.Count Then Return -1
                Return list(index)
            End Get
        End Property

        ''' <summary>Selection flag of a row; set only applies in list-box mode.</summary>
        <Browsable(False)>
        Public Property IsSelected(ByVal row As Integer) As Boolean
            Get
                If row < 0 OrElse row >= RowCount Then Return False
                Return IsRowSelected(row)
            End Get
            Set(ByVal value As Boolean)
                If row < _fixedRows OrElse row >= RowCount OrElse Not IsListBox Then Return
                _rows(row).Selected = value
                Changed(False)
            End Set
        End Property
#End Region

#Region "Columns"
        ''' <summary>Column width in pixels (the default width while none is set).</summary>
        Public Property ColWidth(ByVal col As Integer) As Integer
            Get
                Dim c As GridCol = CheckCol(col)
                Return If(c.Width >= 0, c.Width, DefaultColWidth)
            End Get
            Set(ByVal value As Integer)
                CheckCol(col).Width = Math.Max(0, value)
                Changed()
            End Set
        End Property

        Public Property ColAlignment(ByVal col As Integer) As AlignmentSettings
            Get
                Return CheckCol(col).Alignment
            End Get
            Set(ByVal value As AlignmentSettings)
                CheckCol(col).Alignment = value
                Changed(False)
            End Set
        End Property

        ''' <summary>Type of the column's values: Boolean shows check boxes, numbers and dates sort by value.</summary>
        Public Property ColDataType(ByVal col As Integer) As Type
            Get
                Return CheckCol(col).DataType
            End Get
            Set(ByVal value As Type)
                CheckCol(col).DataType = value
                Changed(False)
            End Set
        End Property

        Public Property ColHidden(ByVal col As Integer) As Boolean
            Get
                Return CheckCol(col).Hidden
            End Get
            Set(ByVal value As Boolean)
                CheckCol(col).Hidden = value
                Changed()
            End Set
        End Property

        Public Property ColSort(ByVal col As Integer) As SortSettings
            Get
                Return CheckCol(col).Sort
            End Get
            Set(ByVal value As SortSettings)
                CheckCol(col).Sort = value
            End Set
        End Property

        ''' <summary>"a|b|c" edits the column's cells with a drop-down list; "..." gives them a button (CellButtonClick).</summary>
        Public Property ColComboList(ByVal col As Integer) As String
            Get
                Return CheckCol(col).ComboList
            End Get
            Set(ByVal value As String)
                CheckCol(col).ComboList = If(value, "")
                Changed(False)
            End Set
        End Property
#End Region

#Region "Rows"
        Public Property RowData(ByVal row As Integer) As Object
            Get
                Return CheckRow(row).Data
            End Get
            Set(ByVal value As Object)
                CheckRow(row).Data = value
            End Set
        End Property

        Public Property RowHidden(ByVal row As Integer) As Boolean
            Get
                Return CheckRow(row).Hidden
            End Get
            Set(ByVal value As Boolean)
                Dim r As GridRow = CheckRow(row)
                If r.Hidden = value Then Return
                r.Hidden = value
                Changed()
            End Set
        End Property

        ''' <summary>Height in pixels, 0 for a hidden row; a negative value restores the default height.</summary>
        Public Property RowHeight(ByVal row As Integer) As Integer
            Get
                Dim r As GridRow = CheckRow(row)
                If r.Hidden Then Return 0
                Return RowHeightOf(r)
            End Get
            Set(ByVal value As Integer)
                CheckRow(row).Height = If(value < 0, -1, value)
                Changed()
            End Set
        End Property

        ''' <summary>True when the row is shown in the visible part of the grid.</summary>
        Public ReadOnly Property RowIsVisible(ByVal row As Integer) As Boolean
            Get
                CheckRow(row)
                Return IsRowInView(row)
            End Get
        End Property

        Public Property RowOutlineLevel(ByVal row As Integer) As Integer
            Get
                Return CheckRow(row).Level
            End Get
            Set(ByVal value As Integer)
                CheckRow(row).Level = Math.Max(0, value)
                Changed()
            End Set
        End Property

        ''' <summary>Marks a row as an outline node (see GetNode).</summary>
        Public Property IsSubtotal(ByVal row As Integer) As Boolean
            Get
                Return CheckRow(row).IsNode
            End Get
            Set(ByVal value As Boolean)
                CheckRow(row).IsNode = value
                Changed()
            End Set
        End Property

        ''' <summary>With MergeCells on, neighbouring cells of the row with equal text are drawn as one.</summary>
        Public Property MergeRow(ByVal row As Integer) As Boolean
            Get
                Return CheckRow(row).Merge
            End Get
            Set(ByVal value As Boolean)
                CheckRow(row).Merge = value
                Changed(False)
            End Set
        End Property
#End Region

#Region "Cells"
        Public Property TextMatrix(ByVal row As Integer, ByVal col As Integer) As String
            Get
                CheckCol(col)
                Return GetCellText(CheckRow(row), col)
            End Get
            Set(ByVal value As String)
                CheckCol(col)
                SetCellText(CheckRow(row), col, value)
            End Set
        End Property

        ''' <summary>
        ''' The cell as a number: a check box gives 0 (unchecked), 1 (checked) or 2 (grayed); otherwise
        ''' the text read as a number, Boolean (True = -1) or date; anything else is 0.
        ''' </summary>
        Public ReadOnly Property ValueMatrix(ByVal row As Integer, ByVal col As Integer) As Double
            Get
                CheckCol(col)
                Dim cell As CellData = GetCell(CheckRow(row), col, False)
                If cell IsNot Nothing AndAlso cell.Check <> CheckEnum.None Then
                    Select Case cell.Check
                        Case CheckEnum.Checked : Return 1
                        Case CheckEnum.Grayed : Return 2
                        Case Else : Return 0
                    End Select
                End If
                Dim text As String = If(cell Is Nothing, "", cell.Text.Trim())
                Dim d As Double
                Dim b As Boolean
                Dim dt As Date
                If Double.TryParse(text, NumberStyles.Any, CultureInfo.CurrentCulture, d) Then Return d
                If Double.TryParse(text, NumberStyles.Any, CultureInfo.InvariantCulture, d) Then Return d
                If Boolean.TryParse(text, b) Then Return If(b, -1, 0)
                If text.Length > 0 AndAlso Date.TryParse(text, dt) Then Return dt.ToOADate()
                Return 0
            End Get
        End Property

        ''' <summary>A property of one cell.</summary>
        <Browsable(False)>
        Public Property Cell(ByVal setting As CellPropertySettings, ByVal row As Integer, ByVal col As Integer) As Object
            Get
                CheckCol(col)
                Dim r As GridRow = CheckRow(row)
                Dim c As CellData = GetCell(r, col, False)
                Select Case setting
                    Case CellPropertySettings.flexcpText
                        Return GetCellText(r, col)
                    Case CellPropertySettings.flexcpAlignment
                        If c IsNot Nothing AndAlso c.Alignment >= 0 Then Return CType(c.Alignment, AlignmentSettings)
                        Return _cols(col).Alignment
                    Case CellPropertySettings.flexcpPicture
                        Return If(c Is Nothing, Nothing, c.Picture)
                    Case CellPropertySettings.flexcpPictureAlignment
                        If c IsNot Nothing AndAlso c.PictureAlignment >= 0 Then Return CType(c.PictureAlignment, AlignmentSettings)
                        Return AlignmentSettings.flexAlignLeftCenter
                    Case CellPropertySettings.flexcpChecked
                        Select Case CheckOf(row, col)
                            Case CheckEnum.Checked : Return CellCheckedSettings.flexChecked
                            Case CheckEnum.Unchecked : Return CellCheckedSettings.flexUnchecked
                            Case CheckEnum.Grayed : Return CellCheckedSettings.flexTSGrayed
                            Case Else : Return CellCheckedSettings.flexNoCheckbox
                        End Select
                    Case CellPropertySettings.flexcpBackColor
                        If c IsNot Nothing AndAlso Not c.BackColor.IsEmpty Then Return c.BackColor
                        Return If(row < _fixedRows OrElse col < _fixedCols, _backColorFixed, BackColor)
                    Case CellPropertySettings.flexcpForeColor
                        If c IsNot Nothing AndAlso Not c.ForeColor.IsEmpty Then Return c.ForeColor
                        Return If(row < _fixedRows OrElse col < _fixedCols, _foreColorFixed, ForeColor)
                    Case CellPropertySettings.flexcpFont
                        Return CellFont(c)
                    Case CellPropertySettings.flexcpFontBold
                        Return CellFont(c).Bold
                    Case CellPropertySettings.flexcpFontItalic
                        Return CellFont(c).Italic
                End Select
                Return Nothing
            End Get
            Set(ByVal value As Object)
                CheckCol(col)
                CheckRow(row)
                SetCellProperty(setting, row, col, value)
                Changed(False)
            End Set
        End Property

        ''' <summary>A property of a range of cells: reads the first cell, writes all of them.</summary>
        <Browsable(False)>
        Public Property Cell(ByVal setting As CellPropertySettings, ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer) As Object
            Get
                Return Cell(setting, row1, col1)
            End Get
            Set(ByVal value As Object)
                CheckRow(row1)
                CheckRow(row2)
                CheckCol(col1)
                CheckCol(col2)
                For r As Integer = Math.Min(row1, row2) To Math.Max(row1, row2)
                    For c As Integer = Math.Min(col1, col2) To Math.Max(col1, col2)
                        SetCellProperty(setting, r, c, value)
                    Next
                Next
                Changed(False)
            End Set
        End Property

        Private Sub SetCellProperty(ByVal setting As CellPropertySettings, ByVal row As Integer, ByVal col As Integer, ByVal value As Object)
            If setting = CellPropertySettings.flexcpText Then
                SetCellText(_rows(row), col, value)
                Return
            End If
            If setting = CellPropertySettings.flexcpChecked Then
                Dim state As CheckEnum
                If TypeOf value Is Boolean Then
                    state = If(CBool(value), CheckEnum.Checked, CheckEnum.Unchecked)
                Else
                    Select Case CInt(value)
                        Case CellCheckedSettings.flexChecked, CellCheckedSettings.flexTSChecked
                            state = CheckEnum.Checked
                        Case CellCheckedSettings.flexUnchecked, CellCheckedSettings.flexTSUnchecked
                            state = CheckEnum.Unchecked
                        Case CellCheckedSettings.flexTSGrayed
                            state = CheckEnum.Grayed
                        Case Else
                            state = CheckEnum.None
                    End Select
                End If
                SetCheck(row, col, state)
                Return
            End If
            Dim c As CellData = GetCell(_rows(row), col, True)
            Select Case setting
                Case CellPropertySettings.flexcpAlignment
                    c.Alignment = If(value Is Nothing, -1, CInt(value))
                Case CellPropertySettings.flexcpPicture
                    c.Picture = CType(value, Image)
                Case CellPropertySettings.flexcpPictureAlignment
                    c.PictureAlignment = If(value Is Nothing, -1, CInt(value))
                Case CellPropertySettings.flexcpBackColor
                    c.BackColor = If(value Is Nothing, Color.Empty, CType(value, Color))
                Case CellPropertySettings.flexcpForeColor
                    c.ForeColor = If(value Is Nothing, Color.Empty, CType(value, Color))
                Case CellPropertySettings.flexcpFont
                    c.Font = CType(value, Font)
                Case CellPropertySettings.flexcpFontBold
                    c.Bold = CBool(value)
                Case CellPropertySettings.flexcpFontItalic
                    c.Italic = CBool(value)
            End Select
        End Sub
#End Region

#Region "Methods"
        ''' <summary>Appends a row; the text is split on tabs into the cells from column 0 on.</summary>
        Public Sub AddItem(ByVal item As String)
            AddItem(item, RowCount)
        End Sub

        ''' <summary>Inserts a row at index; the text is split on tabs into the cells from column 0 on.</summary>
        Public Sub AddItem(ByVal item As String, ByVal index As Integer)
            Dim r As GridRow = InsertRow(index)
            Dim parts() As String = If(item, "").Split(ControlChars.Tab)
            For c As Integer = 0 To Math.Min(parts.Length, ColCount) - 1
                If parts(c).Length > 0 Then SetCellText(r, c, parts(c))
            Next
        End Sub

        Public Sub RemoveItem(ByVal row As Integer)
            RemoveRowAt(row)
        End Sub

        ''' <summary>Scrolls so that the cell is visible.</summary>
        Public Sub ShowCell(ByVal row As Integer, ByVal col As Integer)
            CheckRow(row)
            ScrollIntoView(row, col)
        End Sub

        ''' <summary>Makes (row, col) the current cell and selects it.</summary>
        Public Overloads Sub [Select](ByVal row As Integer, ByVal col As Integer)
            SelectRange(row, col, row, col)
        End Sub

        ''' <summary>Current cell (row1, col1); in list-box mode rows row1 to row2 become the selection.</summary>
        Public Overloads Sub [Select](ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer)
            SelectRange(row1, col1, row2, col2)
        End Sub

        ''' <summary>
        ''' First row from row (FixedRows when -1) on whose RowData (col = -1) or cell text in col
        ''' matches item; a partial match compares the beginning of the text. -1 when none matches.
        ''' </summary>
        Public Function FindRow(ByVal item As Object, Optional ByVal row As Integer = -1, Optional ByVal col As Integer = -1,
                                Optional ByVal caseSensitive As Boolean = True, Optional ByVal fullMatch As Boolean = True) As Integer
            If col >= 0 Then CheckCol(col)
            Dim start As Integer = If(row < 0, _fixedRows, row)
            For i As Integer = start To RowCount - 1
                If col < 0 Then
                    Dim data As Object = _rows(i).Data
                    If data Is Nothing OrElse item Is Nothing Then Continue For
                    If TypeOf data Is String AndAlso TypeOf item Is String Then
                        If TextMatches(CStr(data), CStr(item), caseSensitive, fullMatch) Then Return i
                    ElseIf data.Equals(item) Then
                        Return i
                    End If
                Else
                    If TextMatches(GetCellText(_rows(i), col), Convert.ToString(item), caseSensitive, fullMatch) Then Return i
                End If
            Next
            Return -1
        End Function

        Private Shared Function TextMatches(ByVal text As String, ByVal find As String, ByVal caseSensitive As Boolean, ByVal fullMatch As Boolean) As Boolean
            Dim cmp As StringComparison = If(caseSensitive, StringComparison.CurrentCulture, StringComparison.CurrentCultureIgnoreCase)
            If fullMatch Then Return String.Equals(text, If(find, ""), cmp)
            Return text.StartsWith(If(find, ""), cmp)
        End Function
#End Region

#Region "Behaviour and appearance"
        ''' <summary>Any value but None lets a click or Space edit a data cell (see BeforeEdit/StartEdit).</summary>
        Public Property Editable As EditableSettings
            Get
                Return CType(_editable, EditableSettings)
            End Get
            Set(ByVal value As EditableSettings)
                _editable = CInt(value)
            End Set
        End Property

        Public Property SelectionMode As SelModeSettings
            Get
                Return _selMode
            End Get
            Set(ByVal value As SelModeSettings)
                _selMode = value
                Changed(False)
            End Set
        End Property

        Public Property AllowSelection As Boolean
            Get
                Return _allowSelection
            End Get
            Set(ByVal value As Boolean)
                _allowSelection = value
            End Set
        End Property

        Public Property AllowBigSelection As Boolean
            Get
                Return _allowBigSelection
            End Get
            Set(ByVal value As Boolean)
                _allowBigSelection = value
            End Set
        End Property

        ''' <summary>Same setting as AllowResizing: column borders can be dragged unless None or Rows.</summary>
        Public Property AllowUserResizing As AllowUserResizeSettings
            Get
                Return CType(CInt(AllowResizing), AllowUserResizeSettings)
            End Get
            Set(ByVal value As AllowUserResizeSettings)
                AllowResizing = CType(CInt(value), AllowResizingEnum)
            End Set
        End Property

        Public Property TabBehavior As TabBehaviorSettings
            Get
                Return _tabBehavior
            End Get
            Set(ByVal value As TabBehaviorSettings)
                _tabBehavior = value
            End Set
        End Property

        Public Property WordWrap As Boolean
            Get
                Return _wordWrap
            End Get
            Set(ByVal value As Boolean)
                _wordWrap = value
                Changed(False)
            End Set
        End Property

        Public Property GridLines As GridStyleSettings
            Get
                Return _gridLines
            End Get
            Set(ByVal value As GridStyleSettings)
                _gridLines = value
                Changed(False)
            End Set
        End Property

        Public Property GridLinesFixed As GridStyleSettings
            Get
                Return _gridLinesFixed
            End Get
            Set(ByVal value As GridStyleSettings)
                _gridLinesFixed = value
                Changed(False)
            End Set
        End Property

        ''' <summary>Sort: a header click sorts the column; SortShow also draws the direction.</summary>
        Public Property ExplorerBar As ExplorerBarSettings
            Get
                Return _explorerBar
            End Get
            Set(ByVal value As ExplorerBarSettings)
                _explorerBar = value
                Changed(False)
            End Set
        End Property

        ''' <summary>Anything but None draws the expand/collapse symbols of the outline tree.</summary>
        Public Property OutlineBar As OutlineBarSettings
            Get
                Return _outlineBar
            End Get
            Set(ByVal value As OutlineBarSettings)
                _outlineBar = value
                Changed(False)
            End Set
        End Property

        ''' <summary>The column that shows the outline tree (same as Tree.Column).</summary>
        Public Property OutlineCol As Integer
            Get
                Return _treeCol
            End Get
            Set(ByVal value As Integer)
                _treeCol = value
                Changed(False)
            End Set
        End Property

        Public Property MergeCells As MergeSettings
            Get
                Return _mergeCells
            End Get
            Set(ByVal value As MergeSettings)
                _mergeCells = value
                Changed(False)
            End Set
        End Property

        ''' <summary>None stops painting until another value is set.</summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property Redraw As RedrawSettings
            Get
                Return If(_redraw, _redrawSetting, RedrawSettings.flexRDNone)
            End Get
            Set(ByVal value As RedrawSettings)
                If value <> RedrawSettings.flexRDNone Then _redrawSetting = value
                SetRedraw(value <> RedrawSettings.flexRDNone)
            End Set
        End Property

        ''' <summary>Designer column layout "cols,fixedCols,...": sets Cols and FixedCols.</summary>
        Public Property ColumnInfo As String
            Get
                Return _columnInfo
            End Get
            Set(ByVal value As String)
                _columnInfo = If(value, "")
                Dim parts() As String = _columnInfo.Split(","c)
                Dim n As Integer
                If parts.Length > 0 AndAlso Integer.TryParse(parts(0), n) Then Cols = n
                If parts.Length > 1 AndAlso Integer.TryParse(parts(1), n) Then FixedCols = n
            End Set
        End Property

        Public Property TreeColor As Color
            Get
                Return _treeColor
            End Get
            Set(ByVal value As Color)
                _treeColor = value
                Changed(False)
            End Set
        End Property

        ''' <summary>Picture for expanded nodes that have no picture of their own.</summary>
        Public Property NodeOpenPicture As Image
            Get
                Return _nodeOpenPicture
            End Get
            Set(ByVal value As Image)
                _nodeOpenPicture = value
                Changed(False)
            End Set
        End Property

        Public Property NodeClosedPicture As Image
            Get
                Return _nodeClosedPicture
            End Get
            Set(ByVal value As Image)
                _nodeClosedPicture = value
                Changed(False)
            End Set
        End Property

        ''' <summary>Accepted for the designer.</summary>
        Public Property SheetBorder As Color
            Get
                Return _sheetBorder
            End Get
            Set(ByVal value As Color)
                _sheetBorder = value
            End Set
        End Property

        Public Property BackColorSel As Color
            Get
                Return _backColorSel
            End Get
            Set(ByVal value As Color)
                _backColorSel = value
                Changed(False)
            End Set
        End Property

        Public Property ForeColorSel As Color
            Get
                Return _foreColorSel
            End Get
            Set(ByVal value As Color)
                _foreColorSel = value
                Changed(False)
            End Set
        End Property

        ''' <summary>Back colour of every second data row (Empty = same as BackColor).</summary>
        Public Property BackColorAlternate As Color
            Get
                Return _backColorAlternate
            End Get
            Set(ByVal value As Color)
                _backColorAlternate = value
                Changed(False)
            End Set
        End Property

        ''' <summary>Colour of the area outside the cells.</summary>
        Public Property BackColorBkg As Color
            Get
                Return _backColorBkg
            End Get
            Set(ByVal value As Color)
                _backColorBkg = value
                Changed(False)
            End Set
        End Property

        Public Property BackColorFixed As Color
            Get
                Return _backColorFixed
            End Get
            Set(ByVal value As Color)
                _backColorFixed = value
                Changed(False)
            End Set
        End Property

        Public Property ForeColorFixed As Color
            Get
                Return _foreColorFixed
            End Get
            Set(ByVal value As Color)
                _foreColorFixed = value
                Changed(False)
            End Set
        End Property

        Public Property GridColor As Color
            Get
                Return _gridColor
            End Get
            Set(ByVal value As Color)
                _gridColor = value
                Changed(False)
            End Set
        End Property

        Public Property GridColorFixed As Color
            Get
                Return _gridColorFixed
            End Get
            Set(ByVal value As Color)
                _gridColorFixed = value
                Changed(False)
            End Set
        End Property
#End Region

    End Class

End Namespace

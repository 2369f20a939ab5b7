' Shows a modal grid of colour swatches, lets the user choose one with mouse or keyboard, and
' returns the chosen colour index to the caller. Display fills the grid from the imlColor image
' list, marks the current colour through SelectCurrentColor, and blocks in ShowDialog until the
' form closes. The grid event handlers then keep three picture states in step: plain, hover and
' selected. They use _CurrHoverCell and _SelectedCell to restore the cell that was drawn last, and
' they write the result into _Color. The value Display returns is whatever _Color holds when the
' dialog closes.
Imports C1.Win.C1FlexGrid.Classic

Friend Class ColorPickerDialog
    Implements PrideTor.IControlResource

    ''' <summary>
    ''' Grid position plus the colour index it maps to; an Index of -1 marks a cell that holds no
    ''' colour, such as the title row or a spot outside the grid.
    ''' </summary>
    Private Class ActiveCell
        Friend Row As Integer
        Friend Col As Integer
        Friend Index As Integer

        Friend Sub New(ByVal r As Integer, ByVal c As Integer, ByVal i As Integer)
            Try
                Row = r
                Col = c
                Index = i
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

    End Class
#Region "Membervariables"
    Private _owner As System.Windows.Forms.IWin32Window = Nothing
    Private _isLoaded As Boolean = False
    Private _isInit As Boolean = False
    Private _ignoreEvent As Boolean = False
    Private _Left As Integer
    Private _Top As Integer
    ''' <summary>
    ''' Result value: 0 to 24 is a colour index, -1 means no colour, and -2 is set when Escape is
    ''' pressed inside the grid.
    ''' </summary>
    Private _Color As Integer = -1
    ''' <summary>
    ''' Cell currently drawn with a hover image, so the next handler can set it back to its plain
    ''' image before it draws a new one.
    ''' </summary>
    Private _CurrHoverCell As New ActiveCell(0, 0, -1)
    Private _SelectedCell As New ActiveCell(0, 0, -1)

#End Region

#Region "Utility methods"
    ''' <summary>
    ''' Only indices 0 to 24 are served; any other value gives Nothing instead of an out-of-range
    ''' image-list lookup.
    ''' </summary>
    Friend Function GetColorImage(ByVal Color As Integer) As Image
        If (Color >= 0) AndAlso (Color <= 24) Then
            Return imlColor.Images(Color)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Selected reads the grid cursor, otherwise the cell under the mouse. The index counts five
    ''' per row from row 1, so row 3, column 2 gives (3-1)*5+2 = 12.
    ''' </summary>
    Private Function GetCurrentCell(ByVal Selected As Boolean) As ActiveCell
        Dim Row, Col As Integer
        Try
            If Selected Then
                Row = fg.Row
                Col = fg.Col
            Else
                Row = fg.MouseRow
                Col = fg.MouseCol
            End If
            ' Row 0 is the merged title row and negative values mean no cell, so both get index
            ' -1.
            If (Row <= 0) OrElse Col < 0 Then
                Return New ActiveCell(Row, Col, -1)
            End If
            Return New ActiveCell(Row, Col, (Row - 1) * 5 + Col)
        Catch ex As Exception
            ' Any failure reading the grid is treated as no colour.
            Return New ActiveCell(0, 0, -1)
        End Try
    End Function

    ''' <summary>
    ''' Inverse of the index formula. For _Color = 17 the case Is &lt; 20 picks row 4 and Col =
    ''' 17-15 = 2. For -1, row 0 and column 4 are recorded but no picture is drawn.
    ''' </summary>
    Private Sub SelectCurrentColor()
        Dim Row As Integer
        Dim Col As Integer
        Select Case _Color
            Case -1
                Row = 0
            Case Is < 5
                Row = 1
            Case Is < 10
                Row = 2
            Case Is < 15
                Row = 3
            Case Is < 20
                Row = 4
            Case Else
                Row = 5
        End Select
        Col = _Color - (Row - 1) * 5
        _SelectedCell = New ActiveCell(Row, Col, _Color)
        If _Color > -1 Then
            ' Redrawn on every call because AfterSelChange may have painted over the selected cell
            ' with a plain or hover image.
            fg.Cell(CellPropertySettings.flexcpPicture, Row, Col) = imlSelected.Images(_Color)
        End If
    End Sub

    Friend Function Display(ByVal Color As Integer, ByVal Left As Integer, ByVal Top As Integer, Optional ByVal owner As System.Windows.Forms.IWin32Window = Nothing) As Integer
        Dim i, j As Integer
        Dim idx As Integer = 0
        Dim Image As Image = Nothing
        Dim Row As Integer
        Dim Title As String = GetResource(2001)

        _owner = owner
        _Left = Left
        _Top = Top
        ' Out-of-range input is normalised to -1, so only valid indices ever reach the image
        ' lists.
        If (Color < 0) OrElse (Color > 24) Then
            _Color = -1
        Else
            _Color = Color
        End If

        fg.AutoResize = False
        With fg
            .MergeCells = MergeSettings.flexMergeFree
            ' Row 0 gets the same title text in every column so the free merge joins it into one
            ' caption.
            .MergeRow(0) = True
            For i = 0 To .Cols - 1
                .ColWidth(i) = 19
                .TextMatrix(0, i) = Title
                .Cell(CellPropertySettings.flexcpAlignment, 0, i) = AlignmentSettings.flexAlignCenterCenter
            Next

            idx = 0
            ' Swatches are filled row by row from image 0. This matches the (Row-1)*5+Col index
            ' only while the grid has five columns.
            For Row = 1 To .Rows - 1
                For i = 0 To .Cols - 1
                    .Cell(CellPropertySettings.flexcpPicture, Row, i) = imlColor.Images(idx)
                    .Cell(CellPropertySettings.flexcpPictureAlignment, Row, i) = AlignmentSettings.flexAlignCenterCenter
                    idx += 1
                Next
            Next
        End With

        SelectCurrentColor()

        EnableControls()

        ' Blocks here until one of the close handlers runs; _Color then holds the result.
        ShowDialog(owner)
        Return _Color
    End Function
#End Region

#Region "Event handler methods"
    Private Sub fg_AfterSelChange(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs) Handles fg.AfterSelChange
        Dim Cell As ActiveCell
        Try
            Cell = GetCurrentCell(True)
            ' Redraws only when the cursor moved to a different colour, which avoids flicker on
            ' repeated selection events for the same cell.
            If (Cell.Index <> _CurrHoverCell.Index) Then
                With _CurrHoverCell
                    If (.Row > -1) AndAlso (.Col > -1) AndAlso (.Index > -1) Then
                        fg.Cell(CellPropertySettings.flexcpPicture, .Row, .Col) = imlColor.Images(.Index)
                    End If
                End With
                ' Reapplied after the old hover cell is reset, in case that cell was the selected
                ' one.
                SelectCurrentColor()
                With Cell
                    If (.Row > -1) AndAlso (.Col > -1) AndAlso (.Index > -1) Then
                        ' The selected cell gets its own hover image so the mark for the current
                        ' colour stays visible under the cursor.
                        If (.Index <> _SelectedCell.Index) Then
                            fg.Cell(CellPropertySettings.flexcpPicture, .Row, .Col) = imlHover.Images(.Index)
                        Else
                            fg.Cell(CellPropertySettings.flexcpPicture, .Row, .Col) = imlSelectedHover.Images(.Index)
                        End If
                    End If
                End With
                _CurrHoverCell = Cell
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    Private Sub fg_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles fg.KeyDown
        Dim Cell As ActiveCell = Nothing
        Try
            Select Case e.KeyCode
                Case Keys.Enter
                    Cell = GetCurrentCell(True)
                    ' Enter takes the cell under the grid cursor; if that is the title row, the
                    ' result becomes -1 (no colour).
                    _Color = Cell.Index
                    Me.Close()
                Case Keys.Escape
                    ' -2 lets the caller tell a cancel apart from choosing no colour.
                    _Color = -2
                    Me.Close()
            End Select
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Clicking outside the grid closes the picker and returns whatever _Color holds at that
    ''' moment.
    ''' </summary>
    Private Sub fg_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles fg.LostFocus
        Try
            Me.Close()
        Catch
        End Try
    End Sub

    Private Sub fg_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fg.MouseDown
        Dim Cell As ActiveCell
        Try
            ' Uses the grid cursor, which MouseMove has already moved to the mouse cell, so a
            ' press records the colour under the pointer.
            Cell = GetCurrentCell(True)
            _Color = Cell.Index

            With _CurrHoverCell
                If (.Row > -1) AndAlso (.Col > -1) AndAlso (.Index > -1) Then
                    fg.Cell(CellPropertySettings.flexcpPicture, .Row, .Col) = imlColor.Images(.Index)
                End If
            End With
            With Cell
                If (.Row > -1) AndAlso (.Col > -1) AndAlso (.Index > -1) Then
                    fg.Cell(CellPropertySettings.flexcpPicture, .Row, .Col) = imlSelectedHover.Images(.Index)
                End If
            End With
            _CurrHoverCell = Cell
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    Private Sub fg_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fg.MouseMove
        Dim Cell As ActiveCell
        Try
            ' Moving the cursor with the mouse fires AfterSelChange, which gives hover feedback
            ' even when no button is pressed.
            fg.Row = fg.MouseRow
            fg.Col = fg.MouseCol
            ' With a button held down, dragging keeps updating the result so the colour under the
            ' pointer at release is the one chosen.
            If e.Button <> Windows.Forms.MouseButtons.None Then

                Cell = GetCurrentCell(True)
                _Color = Cell.Index

                With _CurrHoverCell
                    If (.Index > -1) Then
                        fg.Cell(CellPropertySettings.flexcpPicture, .Row, .Col) = imlColor.Images(.Index)
                    End If
                End With
                With Cell
                    If (.Index > -1) Then
                        fg.Cell(CellPropertySettings.flexcpPicture, .Row, .Col) = imlSelectedHover.Images(.Index)
                    End If
                End With
                _CurrHoverCell = Cell
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Releasing the button ends the pick; MouseDown or MouseMove has already stored _Color.
    ''' </summary>
    Private Sub fg_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fg.MouseUp
        Try
            Me.Close()
        Catch
        End Try
    End Sub

    Private Sub ColorPickerDialog_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Try
            ' Escape handled at form level closes without changing _Color, so Display returns the
            ' value it was called with.
            If e.KeyCode = Keys.Escape Then
                Me.Close()
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Position is applied after the form is shown so the caller's coordinates take effect once the
    ''' form appears.
    ''' </summary>
    Private Sub ColorPickerDialog_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Try
            Me.Left = _Left
            Me.Top = _Top
        Catch
        End Try
    End Sub
#End Region

#Region "Formular def'n"
    ''' <summary>
    ''' True from Load until FormClosed, that is, only while the form is open.
    ''' </summary>
    Friend ReadOnly Property IsLoaded() As Boolean
        Get
            Return _isLoaded
        End Get
    End Property

    Private Sub EnableControls()
        Try
        Catch
        End Try
    End Sub

    Private Sub Dialog_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        _isLoaded = False
    End Sub

    Private Sub Dialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        _isLoaded = True
    End Sub
#End Region

#Region "Form resources"
    Public ReadOnly Property Formular() As System.Windows.Forms.Form Implements PrideTor.IControlResource.Formular
        Get
            Return Me
        End Get
    End Property

    Public Function GetResource(ByVal Tag As Integer) As String Implements PrideTor.IControlResource.GetResource
        Dim i As Integer = 0
        Dim strResource As String = ""
        ' Tag 0 leaves i at 0, which matches no case and yields an empty string.
        If Tag <> 0 Then
            ' The language offset moves the tag into a per-language block. For example, with an
            ' offset of 10000, tag 2001 becomes 12001 and yields "None".
            i = Tag + PrideTor.Language.Offset
        End If
        Select Case i
            Case 2000
                strResource = ""
            Case 2001
                strResource = "Kein(e)"
            Case 12000
                strResource = ""
            Case 12001
                strResource = "None"
        End Select
        Return strResource
    End Function
#End Region

End Class


''' <summary>
''' A modal dialog that lists categories in a three-column grid (check box, colour image, name) and
''' lets the user tick which ones are selected. The caller must set _Categories and _Selection
''' before calling Display. Display gives each control a resource-id Tag, labels the controls, fills
''' the grid through ShowCats and then shows the form modally. While the dialog is open, the option
''' buttons hide rows by check state, the select-all/none buttons set every check, and any edit
''' attempt on a row toggles its check instead. Only OK writes the ticks back, through SaveData,
''' which adds or removes names in _Selection.
''' </summary>
Friend Class CategoryPickerDialog
    Implements PrideTor.IControlResource
    Implements PrideTor.IFormSize

#Region " Members "

    Private _FrmSize As New PrideTor.FormSize(Me)
    Private _owner As System.Windows.Forms.IWin32Window = Nothing
    Private _isLoaded As Boolean = False
    Private _ignoreEvent As Boolean = False  ' Wird benutzt um Events zu ignorieren

    ' Registriert die Controls, die ein Grid darstellen und vergrößert/verkleinert werden
    ' sollen.
    Friend ReadOnly Property FlexGrids() As Windows.Forms.Control() Implements PrideTor.IFormSize.FlexGrids
        Get
            ' Returning Nothing means no grid is registered for resizing.
            Return Nothing
        End Get
    End Property


    ''' <summary>
    ''' A Tag of 0 gives an empty string; any other tag is shifted by Language.Offset and looked up.
    ''' The ids 2000–2101 hold German texts and 12000–12101 hold English ones, so with an offset of
    ''' 10000, tag 2007 becomes 12007 and yields "All &amp;categories:". Unknown ids also yield "".
    ''' An "&amp;" marks the access-key letter in WinForms captions.
    ''' </summary>
    Public Function GetResource(ByVal Tag As Integer) As String Implements PrideTor.IControlResource.GetResource
        Dim Result As String = ""
        Dim iTag As Integer = 0

        If Tag <> 0 Then
            iTag = Tag + PrideTor.Language.Offset

            Select Case iTag

                Case 2000
                    ' The window title keeps its leading space.
                    Result = " Kategorien"

                    ' Buttons
                Case 2001
                    Result = "&OK"
                Case 2002
                    Result = "Abbrechen"

                Case 2007
                    Result = "Alle Ka&tegorien:"


                Case 2008
                    Result = "&Zeige alle"
                Case 2009
                    Result = "Zeigt alle Kategorien an"


                Case 2010
                    Result = "Ausge&wählt"
                Case 2011
                    Result = "Zeigt nur die ausgewählten Kategorien an"


                Case 2012
                    Result = "N&icht ausgewählt"
                Case 2013
                    Result = "Zeigt nur die nicht ausgewählten Kategorien an"

                Case 2014
                    Result = "&Alle"
                Case 2015
                    Result = "Wählt alle Kategorien aus"

                Case 2016
                    Result = "&Keine"
                Case 2017
                    Result = "Hebt die Auswahl aller Kategorien auf"


                    ' Grid
                Case 2100
                    Result = "Farbe"
                Case 2101
                    Result = "Kategorie"

                Case 12000
                    Result = " Categories"

                    ' Buttons
                Case 12001
                    Result = "&OK"
                Case 12002
                    Result = "Cancel"

                Case 12007
                    Result = "All &categories:"


                Case 12008
                    Result = "&Show all"
                Case 12009
                    Result = "Shows all categories"


                Case 12010
                    Result = "S&elected"
                Case 12011
                    Result = "Shows only selected categories"


                Case 12012
                    Result = "No&t selected"
                Case 12013
                    Result = "Shows only unselected categories"

                Case 12014
                    Result = "&All"
                Case 12015
                    Result = "Select all categories"

                Case 12016
                    Result = "&None"
                Case 12017
                    Result = "Unselects all categories"


                    ' Grid
                Case 12100
                    Result = "Color"
                Case 12101
                    Result = "Category"


            End Select
        End If

        Return Result
    End Function


#Region " Construction and destruction "

    Public Sub New()
        MyBase.New()

        InitializeComponent()

    End Sub

#End Region

    '--- OTHER CONSTANTS -----------------------------------------------
    Private Const col_Check As Int32 = 0
    ''' <summary>
    ''' The grid's column layout is 0 for the check box, 1 for the colour image and 2 for the
    ''' category name. Every grid access below indexes by these constants.
    ''' </summary>
    Private Const col_Color As Int32 = 1
    Private Const col_Name As Int32 = 2

    '--- OTHER MEMBERS -------------------------------------------------
    Friend _Categories As CategoryList = Nothing
    ''' <summary>
    ''' ShowCats reads _Categories by 1-based index and count. _Selection is indexed by category
    ''' name to decide each row's initial tick, and SaveData changes it in place.
    ''' </summary>
    Friend _Selection As PrideTor.DataListUnique = Nothing


#Region " Public methods "

    ' ** Display
    Friend Function Display(ByVal owner As System.Windows.Forms.IWin32Window) As System.Windows.Forms.DialogResult

        Dim Result As System.Windows.Forms.DialogResult = Windows.Forms.DialogResult.None

        _owner = owner

        ' One header row and three columns, none of them fixed.
        fg.FixedRows = 1
        fg.Cols = 3
        fg.FixedCols = 0

        '--- Initialize controls -----------------------------------
        Me.Tag = New PrideTor.ControlsTT.ControlDescription(2000)

        cmdOK.Tag = New PrideTor.ControlsTT.ControlDescription(2001)
        cmdCancel.Tag = New PrideTor.ControlsTT.ControlDescription(2002)
        ' Per-column header ids: 0 for the check and colour columns leaves their captions empty,
        ' since GetResource returns "" for 0, and 2101 names the category column.
        fg.Tag = New PrideTor.ControlsTT.GridColDescription( _
                       col_Check, New Int32() { _
                            0, _
                            0, _
                            2101} _
                       )

        lbl.Tag = New PrideTor.ControlsTT.ControlDescription(2007)

        ' The second id resolves to the longer description text, for example 2009 gives "Zeigt
        ' alle Kategorien an".
        optAll.Tag = New PrideTor.ControlsTT.ControlDescription(2008, 2009)
        optSelected.Tag = New PrideTor.ControlsTT.ControlDescription(2010, 2011)
        optNotSelected.Tag = New PrideTor.ControlsTT.ControlDescription(2012, 2013)

        cmdSelectAll.Tag = New PrideTor.ControlsTT.ControlDescription(2014, 2015)
        cmdSelectNone.Tag = New PrideTor.ControlsTT.ControlDescription(2016, 2017)

        ' This call must come after every Tag is assigned, because the Tags carry the ids that are
        ' turned into text.
        PrideTor.ControlsTT.LabelControls(Me, New ToolTip())

        ' Checking optAll raises CheckedChanged, which runs the show-all branch on the grid before
        ' ShowCats has filled it.
        _ignoreEvent = True
        optAll.Checked = True
        _ignoreEvent = False
        ShowCats()

        ' This blocks until the form closes, and the caller receives ShowDialog's result
        ' unchanged.
        Result = ShowDialog(owner)

        Return Result

    End Function

#End Region


    Private Sub ShowCats()
        Dim CatItem As CategoryListItem = Nothing
        Dim Count As Int32 = _Categories.Count
        Dim i As Int32
        Dim row As Int32

        ' Data rows follow the header row. For example, 5 categories give 6 rows, and rows 1–5
        ' hold data.
        fg.Rows = fg.FixedRows + Count

        ' Grid defaults are applied first, so the widths, types and alignments set below override
        ' them.
        ThisApp.Settings.GetGridDefaultValues(fg)

        fg.ExtendLastCol = True
        
        fg.ColWidth(col_Check) = 24
        fg.ColWidth(col_Color) = 24

        ' Typing the column as Boolean makes it display check boxes.
        fg.ColDataType(col_Check) = GetType(System.Boolean)
        fg.ColAlignment(col_Check) = C1.Win.C1FlexGrid.Classic.AlignmentSettings.flexAlignCenterCenter
        fg.ColAlignment(col_Color) = C1.Win.C1FlexGrid.Classic.AlignmentSettings.flexAlignCenterCenter
        fg.ColAlignment(col_Name) = C1.Win.C1FlexGrid.Classic.AlignmentSettings.flexAlignLeftCenter


        ' Farb-Image erstellen
        PrideTorFlexGrid.CreateColImageMap(fg, col_Color, imlColor, _
                                           C1.Win.C1FlexGrid.ImageAlignEnum.CenterCenter, _
                                           False)

        For i = 1 To Count
            CatItem = _Categories(i)
            ' The 1-based item index maps to grid rows after the header: i = 1 goes to row 1.
            row = fg.FixedRows + i - 1
            If _Selection(CatItem.Name) Then
                fg.SetCellCheck(row, col_Check, C1.Win.C1FlexGrid.CheckEnum.Checked)
            Else
                fg.SetCellCheck(row, col_Check, C1.Win.C1FlexGrid.CheckEnum.Unchecked)
            End If
            fg.TextMatrix(row, col_Name) = CatItem.Name
            ' The colour column holds the value from GetColorValue, which the image map built
            ' above shows as an image from imlColor.
            fg.TextMatrix(row, col_Color) = ThisApp.Globals.GetColorValue(CatItem.Color)
            ' The item is kept on the row so SaveData can still find its name after sorting has
            ' reordered the rows.
            fg.RowData(row) = CatItem
        Next i


        ' Sortieren
        PrideTorFlexGrid.SortGrid(fg, New PrideTorFlexGrid.SortData(col_Name, C1.Win.C1FlexGrid.Classic.SortSettings.flexSortGenericAscending))

        ' FixedRows is 1, so Rows is never 0 here and the header cell 0,0 is always selected.
        If fg.Rows <> 0 Then
            fg.Select(0, 0)
        End If

    End Sub

    ''' <summary>
    ''' SaveData walks every data row, hidden ones included. A checked row adds its name to
    ''' _Selection and an unchecked row removes it. It runs only from OK, so Cancel leaves
    ''' _Selection as it was.
    ''' </summary>
    Private Sub SaveData()
        Dim CatItem As CategoryListItem = Nothing
        Dim i As Int32

        Try
            ' The Finally block restores the cursor even when Add or Remove throws. The exception
            ' still propagates to cmdOK_Click.
            Cursor = Cursors.WaitCursor

            For i = fg.FixedRows To fg.Rows - 1
                CatItem = fg.RowData(i)
                If fg.GetCellCheck(i, col_Check) = C1.Win.C1FlexGrid.CheckEnum.Checked Then
                    _Selection.Add(CatItem.Name)
                Else
                    _Selection.Remove(CatItem.Name)
                End If
            Next
        Finally
            Cursor = Cursors.Default
        End Try

    End Sub
    ''' <summary>
    ''' Moves the current row to the first data row and scrolls it into view. Any error is swallowed
    ''' because this only positions the cursor.
    ''' </summary>
    Private Sub SelectFirstItem()
        Try
            If fg.Rows > fg.FixedRows Then
                fg.Row = fg.FixedRows
                fg.ShowCell(fg.FixedRows, 0)
            End If

        Catch ex As System.Exception
            ' Fehler ignorieren
        End Try

    End Sub

#Region " Private control's events "
    ''' <summary>
    ''' If SaveData throws, Close is skipped, the error is logged and shown, and setting
    ''' DialogResult to None keeps the modal dialog open.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        Try
            SaveData()
            Close()

        Catch ex As System.Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
            Me.DialogResult = Windows.Forms.DialogResult.None
        End Try

    End Sub


    ''' <summary>
    ''' One handler serves both buttons, and the sender decides whether every row is checked or
    ''' unchecked.
    ''' </summary>
    Private Sub cmdSelectAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSelectAll.Click, cmdSelectNone.Click
        Dim i As Int32
        Dim check As C1.Win.C1FlexGrid.CheckEnum
        Dim draw As New PrideTorFlexGrid.GridDraw

        Try
            If sender Is cmdSelectAll Then
                check = C1.Win.C1FlexGrid.CheckEnum.Checked
            Else
                check = C1.Win.C1FlexGrid.CheckEnum.Unchecked
            End If

            Cursor = Cursors.WaitCursor
            ' Redrawing is switched off during the bulk update and switched back on in Finally,
            ' even after an error.
            draw.TurnOff(fg)

            ' After the loop, optAll is checked so that no stale filter hides rows whose check
            ' just changed. If optAll was already checked, no event fires, but then no row is
            ' hidden anyway.
            For i = fg.FixedRows To fg.Rows - 1
                fg.SetCellCheck(i, col_Check, check)
            Next

            ' Setze Select all auf alle Zeigen
            optAll.Checked = True

        Catch ex As System.Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        Finally
            Cursor = Cursors.Default
            If Not draw Is Nothing Then
                draw.TurnOn()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' One handler serves all three option buttons. It acts on the sender alone and does not read
    ''' the sender's Checked state.
    ''' </summary>
    Private Sub optAll_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optAll.CheckedChanged, optSelected.CheckedChanged, optNotSelected.CheckedChanged
        Dim i As Int32
        Dim check As C1.Win.C1FlexGrid.CheckEnum
        Dim isChecked As Boolean
        Dim draw As New PrideTorFlexGrid.GridDraw

        Try
            Cursor = Cursors.WaitCursor
            draw.TurnOff(fg)

            If sender Is optAll Then
                For i = fg.FixedRows To fg.Rows - 1
                    fg.RowHidden(i) = False
                Next

            Else
                If sender Is optSelected Then
                    check = C1.Win.C1FlexGrid.CheckEnum.Checked
                Else
                    check = C1.Win.C1FlexGrid.CheckEnum.Unchecked
                End If

                For i = fg.FixedRows To fg.Rows - 1
                    ' A row stays visible only when its check matches the target. With
                    ' optNotSelected, for example, the target is Unchecked, so only unticked rows
                    ' remain.
                    isChecked = (fg.GetCellCheck(i, col_Check) = check)
                    fg.RowHidden(i) = Not isChecked
                Next
            End If

            ' This runs after filtering so that the cursor moves to the top of the grid and it is
            ' scrolled there.
            SelectFirstItem()

        Catch ex As System.Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        Finally
            Cursor = Cursors.Default
            If Not draw Is Nothing Then
                draw.TurnOn()
            End If
        End Try

    End Sub


    Private Sub fg_StartEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles fg.StartEdit
        Dim row As Int32

        Try
            ' Editing is always cancelled, so an edit attempt on any cell of a row flips that
            ' row's check instead. A row whose check flips here is not re-filtered by the active
            ' option button.
            e.Cancel = True

            row = e.Row
            If fg.GetCellCheck(row, col_Check) = C1.Win.C1FlexGrid.CheckEnum.Checked Then
                fg.SetCellCheck(row, col_Check, C1.Win.C1FlexGrid.CheckEnum.Unchecked)
            Else
                fg.SetCellCheck(row, col_Check, C1.Win.C1FlexGrid.CheckEnum.Checked)
            End If

        Catch ex As System.Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try

    End Sub

#End Region


#Region "Form Load/Unload"
    ''' <summary>
    ''' True between the Load and FormClosed events.
    ''' </summary>
    Friend ReadOnly Property IsLoaded() As Boolean
        Get
            Return _isLoaded
        End Get
    End Property

    Private Sub EnableControls(Optional ByVal disableAll As Boolean = False)
        Try

        Catch
            ' Fehler ignorieren
        End Try
    End Sub

    Private Sub Dialog_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        _isLoaded = False

    End Sub
    Private Sub Dialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        _isLoaded = True

    End Sub
#End Region

#Region " IFormsize "
    ''' <summary>
    ''' Both interfaces receive the dialog form itself.
    ''' </summary>
    Public ReadOnly Property Formular() As System.Windows.Forms.Form Implements PrideTor.IFormSize.Formular, PrideTor.IControlResource.Formular
        Get
            Return Me
        End Get
    End Property


#End Region

#End Region

End Class

' Lets the user add or remove categories on a collection of Outlook items through a three-column
' check grid of check box, color and name. Display fills the grid through ShowCats, where
' GetCheckboxState gives each category Checked, Unchecked or Grayed according to how many of the
' items already carry it, then shows the dialog modally. The option buttons hide rows by their
' current check, fg_StartEdit toggles the checks, and cmdOK_Click calls SaveData to write every
' visible, non-gray row back to all items. Control captions and tooltips come from GetResource
' through the numeric ids stored in each control's Tag.
Imports C1.Win.C1FlexGrid
Imports CategoryManager.PrideTor.ControlsTT
Imports CategoryManager.PrideTor.Language

Partial Friend Class frmAssign
    Inherits System.Windows.Forms.Form
    Implements PrideTor.IControlResource
    Implements PrideTor.IFormSize

#Region "Constants"
    ''' <summary>
    ''' Column positions in fg; the check column holds the tri-state box that SaveData reads back.
    ''' </summary>
    Private Const col_Check As Integer = 0
    Private Const col_Color As Integer = 1
    Private Const col_Name As Integer = 2
#End Region

#Region "Members"
    ''' <summary>
    ''' Keeps the form's size state through PrideTor.FormSize, which is given this form.
    ''' </summary>
    Private _FrmSize As New PrideTor.FormSize(Me)
#End Region


#Region "Member Variables"

    Private _owner As IWin32Window = Nothing
    Private _isLoaded As Boolean = False
    Private _ignoreEvent As Boolean = False
    Private _Categories As Categories = Nothing
    ''' <summary>
    ''' Items being edited, read with 1-based indexes; every category change in SaveData is applied
    ''' to each of them.
    ''' </summary>
    Private _OLItems As Collection = Nothing

    ''' <summary>
    ''' Set by SaveData as soon as one category row has been written to the items, so the caller can
    ''' tell whether anything changed.
    ''' </summary>
    Friend Saved As Boolean

#End Region

    Friend ReadOnly Property FlexGrids() As Control() Implements PrideTor.IFormSize.FlexGrids
        Get
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' Sets up the grid shape and resource tags before LabelControls and ShowCats need them, then
    ''' blocks in ShowDialog. Assign True opens on the "not selected" filter and False on the
    ''' "selected" filter; setting Checked raises optAll_CheckedChanged, which hides rows before the
    ''' dialog appears.
    ''' </summary>
    Friend Function Display(ByVal Categories As Categories, _
                            ByVal OLItems As Collection, _
                            ByVal Assign As Boolean, _
                            Optional ByVal owner As System.Windows.Forms.IWin32Window = Nothing) As DialogResult
        Dim DlgResult As DialogResult = DialogResult.None

        _owner = owner
        fg.FixedRows = 1
        fg.Cols = 3
        fg.FixedCols = 0

        Me.Tag = New ControlDescription(2000) ''Kategorien
        cmdOK.Tag = New ControlDescription(2001) '' OK
        cmdCancel.Tag = New ControlDescription(2002) ''Abbrechen

        fg.Tag = New GridColDescription(0, {0, 0, 2101}) ''Farbe, Name

        lbl.Tag = New ControlDescription(2007) '' Alle Kategorien

        optAll.Tag = New ControlDescription(2008, 2009)
        optSelected.Tag = New ControlDescription(2010, 2011)
        optNotSelected.Tag = New ControlDescription(2012, 2013)

        LabelControls(Me, New ToolTip())

        _Categories = Categories
        _OLItems = OLItems

        Saved = False

        ShowCats()

        If Assign Then
            optNotSelected.Checked = True
        Else
            optSelected.Checked = True
        End If

        DlgResult = Me.ShowDialog(owner)

        Return DlgResult

    End Function

    ''' <summary>
    ''' Sizes the grid to one row per category counted by CountWithoutDefault, fills check, color
    ''' and name, then sorts by name. Category indexes run from 2 to CatsCount + 1, so with 4
    ''' categories rows 1 to 4 take items 2 to 5.
    ''' </summary>
    Private Sub ShowCats()
        Dim Cat As Category = Nothing
        Dim r As Integer
        Dim nextrow As Integer
        Dim gridstate As CheckEnum

        Dim CatsCount As Integer = _Categories.CountWithoutDefault(True)
        fg.Rows = fg.FixedRows + CatsCount

        '-- Setzt Style, Farbe und Choicelist für die Farbspalte
        ThisApp.Settings.GetGridDefaultValues(fg)
        fg.ExtendLastCol = True


        fg.ColWidth(col_Check) = 24
        fg.ColWidth(col_Color) = 24
        fg.ColDataType(col_Check) = GetType(Boolean)
        fg.ColAlignment(col_Check) = C1.Win.C1FlexGrid.Classic.AlignmentSettings.flexAlignCenterCenter
        fg.ColAlignment(col_Color) = C1.Win.C1FlexGrid.Classic.AlignmentSettings.flexAlignCenterCenter
        fg.ColAlignment(col_Name) = C1.Win.C1FlexGrid.Classic.AlignmentSettings.flexAlignLeftCenter

        Call PrideTorFlexGrid.CreateColImageMap(fg, col_Color, imlColor, C1.Win.C1FlexGrid.ImageAlignEnum.CenterCenter, False)

        For r = 1 To CatsCount
            Cat = _Categories.Item(r + 1, True)

            ' --- Folgendes ist notwendig, um mehrfachaufrufe der Funktion ShowCat zu unterstützen
            nextrow = fg.FixedRows + r - 1
            ' The starting check state is also kept in the row's GridItem, because fg_StartEdit
            ' offers the gray state only to rows that started gray.
            gridstate = GetCheckboxState(Cat)
            fg.SetCellCheck(nextrow, col_Check, gridstate)
            fg.TextMatrix(nextrow, col_Name) = Cat.Name
            fg.TextMatrix(nextrow, col_Color) = ThisApp.Globals.GetColorValue(Cat.Color)
            ' Each row carries its own GridItem, so once the sort below reorders rows, later code
            ' reads the category from RowData instead of from the row position.
            fg.RowData(nextrow) = New GridItem(Cat, gridstate)

        Next r

        '-- Grid sortieren
        PrideTorFlexGrid.SortGrid(fg, New PrideTorFlexGrid.SortData(col_Name, C1.Win.C1FlexGrid.Classic.SortSettings.flexSortGenericAscending))

        If fg.Rows Then
            fg.Select(0, 0)
        End If

    End Sub

    ''' <summary>
    ''' Writes the grid back to the items. Hidden rows and rows still Grayed are left alone;
    ''' Unchecked removes the category by Key from every item and Checked adds it to every item.
    ''' </summary>
    Private Sub SaveData()
        Dim Cat As Category
        Dim curItem As OutlookItem
        Dim FiretMemberEvents As Boolean
        Dim olAction As Actions = Nothing
        Dim lw As Application
        Dim idx As Integer
        Dim gridstate As CheckEnum


        Try
            lw = ThisApp.Application
            Cat = Nothing
            ' Member events are muted and the action batch mode is switched on for the loop; the
            ' Finally block restores both even when a category call throws, and puts back the
            ' earlier event setting rather than forcing it on.
            FiretMemberEvents = _Categories.FireMemberEvents
            _Categories.FireMemberEvents = False
            olAction = lw.Actions
            olAction.BatchMode = True

            Me.Cursor = Cursors.WaitCursor

            For idx = fg.FixedRows To fg.Rows - 1
                If Not fg.RowHidden(idx) Then
                    gridstate = fg.GetCellCheck(idx, col_Check)
                    ' Grayed means "leave each item as it is", so the mixed assignment is kept
                    ' unless the user picks a definite state.
                    If gridstate <> C1.Win.C1FlexGrid.CheckEnum.Grayed Then
                        Cat = CType(fg.RowData(idx), frmAssign.GridItem).Cat
                        For i As Integer = 1 To _OLItems.Count
                            curItem = _OLItems(i)
                            If gridstate = C1.Win.C1FlexGrid.CheckEnum.Unchecked Then
                                curItem.CategoriesRemove(Cat.Key)
                            Else
                                curItem.CategoriesAdd(Cat)
                            End If
                        Next i

                        Saved = True

                    End If
                End If
            Next idx

        Finally
            If olAction IsNot Nothing Then olAction.BatchMode = False
            _Categories.FireMemberEvents = FiretMemberEvents

            Me.Cursor = Cursors.Default
        End Try

    End Sub
    ''' <summary>
    ''' Moves the current row to the first non-fixed row and scrolls it into view; does nothing when
    ''' the grid has only the header, and any error while positioning is ignored.
    ''' </summary>
    Private Sub SelectFirstItem()

        Try

            If fg.Rows > fg.FixedRows Then
                fg.Row = fg.FixedRows
                fg.ShowCell(fg.FixedRows, col_Check)
            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Row payload pairing the category with the check state it had when the grid was filled.
    ''' </summary>
    Private Class GridItem
        Friend Cat As Category
        Friend state As CheckEnum

        Friend Sub New(ByVal c As Category, ByVal s As CheckEnum)
            Cat = c
            state = s
        End Sub

    End Class
    ''' <summary>
    ''' Counts how many items are members of the category. None gives Unchecked, all gives Checked,
    ''' and anything between gives Grayed; with 3 items and 2 members the result is Grayed. A
    ''' category with no members at all skips the scan and returns Unchecked.
    ''' </summary>
    Private Function GetCheckboxState(ByVal Cat As Category) As CheckEnum
        Dim cnt As Integer
        Dim i As Integer
        Dim OLItem As OutlookItem = Nothing

        If Cat.MemberCount(False) Then
            For i = 1 To _OLItems.Count
                OLItem = _OLItems(i)
                If Cat(OLItem.ID, False) IsNot Nothing Then
                    cnt = cnt + 1
                End If
            Next i
            Select Case cnt
                Case 0
                    Return C1.Win.C1FlexGrid.CheckEnum.Unchecked
                ' With an empty item list cnt stays 0 and Case 0 matches first, so the result is
                ' Unchecked, not Checked.
                Case _OLItems.Count
                    Return C1.Win.C1FlexGrid.CheckEnum.Checked
                Case Else
                    Return C1.Win.C1FlexGrid.CheckEnum.Grayed
            End Select
        Else
            Return C1.Win.C1FlexGrid.CheckEnum.Unchecked

        End If
    End Function

#Region "Control Event Handlers"
    ''' <summary>
    ''' If SaveData throws, Close is skipped, the error is logged and shown, and DialogResult is
    ''' reset to None so the dialog stays open.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try

            SaveData()
            Me.Close()

        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)

            MsgBox(ex.Message, MsgBoxStyle.Information)
            Me.DialogResult = System.Windows.Forms.DialogResult.None
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Handles all three option buttons. "Selected" hides rows whose check is Unchecked, and "not
    ''' selected" hides rows that are Checked, so Grayed rows stay visible under both filters.
    ''' </summary>
    Private Sub optAll_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optAll.CheckedChanged, optSelected.CheckedChanged, optNotSelected.CheckedChanged
        Dim i As Integer
        Dim state As CheckEnum
        Dim visible As Boolean
        ' Redraw is suspended during the row loop and switched back on in Finally, whatever the
        ' outcome.
        Dim updateoff As New PrideTorFlexGrid.GridDraw

        Try
            Me.Cursor = Cursors.WaitCursor
            updateoff.TurnOff(fg)
            If sender Is optAll Then
                For i = fg.FixedRows To fg.Rows - 1
                    fg.RowHidden(i) = False
                Next

            Else
                If sender Is optSelected Then
                    state = CheckEnum.Unchecked
                Else
                    state = CheckEnum.Checked
                End If
                For i = fg.FixedRows To fg.Rows - 1
                    visible = fg.GetCellCheck(i, col_Check) <> state
                    fg.RowHidden(i) = Not visible
                Next

            End If
            SelectFirstItem()
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)

            MsgBox(ex.Message, MsgBoxStyle.Information)
        Finally
            Me.Cursor = Cursors.Default
            If updateoff IsNot Nothing Then updateoff.TurnOn()
        End Try

    End Sub
    ''' <summary>
    ''' The built-in edit is cancelled and the check is set by hand. Rows that started Checked or
    ''' Unchecked toggle between those two states, and Grayed or unset goes to Checked.
    ''' </summary>
    Private Sub fg_StartEdit(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles fg.StartEdit
        Dim r As Integer
        Dim gridstate As C1.Win.C1FlexGrid.CheckEnum


        Try
            r = e.Row
            e.Cancel = True
            If CType(fg.RowData(r), frmAssign.GridItem).state <> CheckEnum.Grayed Then
                If fg.GetCellCheck(r, col_Check) = CheckEnum.Checked Then
                    fg.SetCellCheck(r, col_Check, CheckEnum.Unchecked)
                Else
                    fg.SetCellCheck(r, col_Check, CheckEnum.Checked)
                End If
            Else
                gridstate = fg.GetCellCheck(r, col_Check)
                Select Case gridstate
                    Case CheckEnum.Checked, CheckEnum.Unchecked
                        ' For rows that started gray this steps to the next CheckEnum value, so
                        ' repeated clicks cycle Checked, Unchecked, Grayed and back to Checked,
                        ' and the user can return to "no change".
                        gridstate = gridstate + 1
                    Case CheckEnum.Grayed
                        gridstate = CheckEnum.Checked
                End Select
                fg.SetCellCheck(r, col_Check, gridstate)
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)

            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub
#Region "Members"
    ''' <summary>
    ''' True between the form's Load and FormClosed events.
    ''' </summary>
    Friend ReadOnly Property IsLoaded() As Boolean
        Get
            Return _isLoaded
        End Get
    End Property

    Private Sub EnableControls(Optional ByVal disableAll As Boolean = False)

        Try

        Catch ex As Exception

        End Try


    End Sub
#End Region


#Region "Member Event Handlers"
    Private Sub Dialog_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        _isLoaded = False
    End Sub

    Private Sub Dialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        _isLoaded = True

    End Sub

#End Region

    ReadOnly Property Formular() As System.Windows.Forms.Form Implements PrideTor.IFormSize.Formular, PrideTor.IControlResource.Formular
        Get
            Return Me
        End Get
    End Property


    ''' <summary>
    ''' Adds PrideTor.Language.Offset to the id and looks the sum up in two blocks, 2000 to 2101 in
    ''' German and 12000 to 12101 in English. For example, id 2001 with an offset of 10000 becomes
    ''' 12001 and gives "&amp;OK". Id 0 and any id with no matching case return an empty string.
    ''' </summary>
    Function GetResource(ByVal Tag As Integer) As String Implements PrideTor.IControlResource.GetResource
        Dim t As Integer = 0
        Dim ret As String = ""

        ''.Net
        If Tag <> 0 Then
            t = Tag + PrideTor.Language.Offset
            Select Case t
                Case 2000 ''.Net
                    ret = " Kategorien"
                Case 2001 ''.Net
                    ret = "&OK"
                Case 2002 ''.Net
                    ret = "Abbrechen"
                Case 2007 ''.Net lbl.Tag
                    ret = "Alle Ka&tegorien:"
                Case 2008 ''.Net optAll.Tag
                    ret = "&Zeige alle"
                Case 2009 ''.Net optAll.Tag
                    ret = "Zeigt alle Kategorien an"
                Case 2010 ''.Net optSelected.Tag
                    ret = "Ausge&wählt"
                Case 2011 ''.Net optSelected.Tag
                    ret = "Zeigt nur die ausgewählten Kategorien an"
                Case 2012 ''.Net optNotSelected.Tag
                    ret = "N&icht ausgewählt"
                Case 2013 ''.Net optNotSelected.Tag
                    ret = "Zeigt nur die nicht ausgewählten Kategorien an"
                Case 2014 '' .Net
                    ret = "&Alle"
                Case 2015 '' .Net
                    ret = "Wählt alle Kategorien aus"
                Case 2016 '' .Net
                    ret = "&Keine"
                Case 2017 '' .Net
                    ret = "Hebt die Auswahl aller Kategorien auf"
                Case 2100 ''.Net
                    ret = "Farbe"
                Case 2101 ''.Net
                    ret = "Kategorie"


                Case 12000 ''.Net
                    ret = " Categories"
                Case 12001 ''.Net
                    ret = "&OK"
                Case 12002 ''.Net
                    ret = "Cancel"
                Case 12007 ''.Net lbl.Tag
                    ret = "All &categories:"
                Case 12008 ''.Net optAll.Tag
                    ret = "&Show all"
                Case 12009 ''.Net optAll.Tag
                    ret = "Shows all categories"
                Case 12010 ''.Net optSelected.Tag
                    ret = "S&elected"
                Case 12011 ''.Net optSelected.Tag
                    ret = "Shows only selected categories"
                Case 12012 ''.Net optNotSelected.Tag
                    ret = "No&t selected"
                Case 12013 ''.Net optNotSelected.Tag
                    ret = "Shows only unselected categories"
                Case 12014 ''.Net
                    ret = "&All"
                Case 12015 ''.Net
                    ret = "Select all categories"
                Case 12016 ''.Net
                    ret = "&None"
                Case 12017 ''.Net
                    ret = "Unselects all categories"
                Case 12100 ''.Net
                    ret = "Color"
                Case 12101 ''.Net
                    ret = "Category"
            End Select
        End If

        Return ret
    End Function

End Class

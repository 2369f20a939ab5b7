' Shows a modal dialog that lists the default store's Outlook rules that assign categories, each
' with a checkbox, and writes the checked rule names into a list supplied by the caller. Display
' gives each control resource IDs, reads the rules and fills the grid through ShowRules, then
' blocks in ShowDialog. OK runs SaveData, which adds checked names to the shared list and removes
' unchecked ones. The option buttons hide rows by check state, and the select buttons set every
' checkbox. GetResource turns the resource IDs into German or English text.
Option Explicit On
Option Infer Off

Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGrid.Classic
Imports Microsoft.Office.Interop
Imports CategoryManager.PrideTor.ControlsTT

Friend Class frmAutoCatRules : Implements PrideTor.IControlResource, PrideTor.IFormSize

    Private _FrmSize As New PrideTor.FormSize(Me)
    Private _owner As IWin32Window = Nothing
    Private _isLoaded As Boolean = False
    Private _ignoreEvent As Boolean = False
    ''' <summary>
    ''' The caller's list, changed in place by SaveData. Its name indexer must yield a
    ''' Boolean-compatible value, because ShowRules tests it directly.
    ''' </summary>
    Private _AutoCatRules As PrideTor.DataListUnique = Nothing
    ''' <summary>
    ''' Read once in Display. Each grid row keeps its Rule object in RowData, so SaveData can read
    ''' names back from the grid without a second lookup.
    ''' </summary>
    Private _Rules As Outlook.Rules = Nothing

    ' ** Variablen für das Grid 
    Const col_Check = 0
    ''' <summary>
    ''' Column indices into the two-column grid that ShowRules builds. The grid has no fixed rows or
    ''' columns, so row 0 is the first rule.
    ''' </summary>
    Const col_Name = 1

    ''' <summary>
    ''' Reports no grids through IFormSize.
    ''' </summary>
    Friend ReadOnly Property FlexGrids() As Control() Implements PrideTor.IFormSize.FlexGrids
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' AutoCatRules must not be Nothing, because ShowRules indexes it for every listed rule. The
    ''' list changes only if OK reaches SaveData without an exception.
    ''' </summary>
    Friend Function Display(ByVal AutoCatRules As PrideTor.DataListUnique, Optional ByVal owner As IWin32Window = Nothing) As DialogResult

        Dim formResult As DialogResult = DialogResult.None

        _owner = owner

        ' Resourcen setzen
        Me.Tag = New ControlDescription(2000)
        cmdOK.Tag = New ControlDescription(2001)
        cmdCancel.Tag = New ControlDescription(2002)

        lbl.Tag = New ControlDescription(2007)

        ' Each pair's second ID maps in GetResource to a longer descriptive text, such as 2009
        ' "Zeigt alle Regeln an", used next to the short caption in the first ID.
        optAll.Tag = New ControlDescription(2008, 2009)
        optSelected.Tag = New ControlDescription(2010, 2011)
        optNotSelected.Tag = New ControlDescription(2012, 2013)

        cmdSelectAll.Tag = New ControlDescription(2014, 2015)
        cmdSelectNone.Tag = New ControlDescription(2016, 2017)

        ' Set tool tips
        PrideTor.ControlsTT.LabelControls(Me, New ToolTip)

        _AutoCatRules = AutoCatRules

        Dim ns As Outlook.Store = PrideTor.Outlook.MsSession.DefaultStore

        ' The rules are loaded before the grid is built. ShowRules depends on _Rules being set
        ' here.
        _Rules = ns.GetRules

        ShowRules()

        formResult = ShowDialog(owner)

        Return formResult

    End Function

    Private Sub ShowRules()
        Dim row As Integer
        Dim i As Integer
        Dim gridRow As Integer
        Dim rule As Outlook.Rule = Nothing

        ' The total rule count is only an upper bound for the grid size. For example, 10 rules of
        ' which 4 assign categories give 10 rows at first, cut to 4 after the loop.
        row = _Rules.Count

        ' Header Zeilen entfernen
        fg.FixedRows = 0

        ' Zeilen einfügen
        fg.Rows = fg.FixedRows + row

        ' Spalten einfügen
        fg.Cols = 2

        ' Fixierte Spalten entfernen
        fg.FixedCols = 0

        ' Die Eigenschaften der Form anpassen
        Call ThisApp.Settings.GetGridDefaultValues(fg)

        ' Die letzte Spalte erweitern
        fg.ExtendLastCol = True

        ' Breitenanpassung der Spalten
        fg.ColWidth(col_Check) = 24

        ' Spaltentypen einstellen
        fg.ColDataType(col_Check) = GetType(Boolean)

        ' Ausrichtung der Spalten
        fg.ColAlignment(col_Check) = AlignmentSettings.flexAlignCenterCenter

        ' Ausrichtung der Spalten
        fg.ColAlignment(col_Name) = AlignmentSettings.flexAlignLeftCenter

        ' Die Daten in das Grid füllen
        For i = 1 To row

            ' Outlook's Rules collection is 1-based and the grid has no fixed rows; the listed rules
            ' fill the grid from row 0 in rule order, and the unused rows are cut off below.
            rule = _Rules.Item(i)

            ' Only the rules that assign categories are listed.
            If Not rule.Actions.AssignToCategory.Enabled Then Continue For

            ' Sets the checkbox from whether the rule name is already in the caller's list, so
            ' reopening the dialog shows the earlier choice.
            If _AutoCatRules(rule.Name) Then
                fg.SetCellCheck(gridRow, col_Check, CheckEnum.Checked)
            Else
                fg.SetCellCheck(gridRow, col_Check, CheckEnum.Unchecked)
            End If

            fg.TextMatrix(gridRow, col_Name) = rule.Name

            ' Den Datensatz in die Grid RowData() einfügen
            fg.RowData(gridRow) = rule
            ' gridRow starts at 0 and advances only for listed rules, so skipped rules leave no
            ' gaps.
            gridRow += 1

        Next
        ' Removes the unused rows left over from sizing by the full rule count.
        fg.Rows = fg.FixedRows + gridRow

        ' The row count is converted to Boolean, so the first cell is selected only when at least
        ' one rule was listed. An empty grid is left without a selection.
        If fg.Rows Then
            fg.Select(0, 0)
        End If

    End Sub

    Private Sub SaveData()
        Try
            Dim myRow As Integer
            Dim rule As Outlook.Rule = Nothing

            Me.Cursor = Cursors.WaitCursor

            ' Walks every row, including rows hidden by the option filter, so the active filter
            ' never affects what is saved.
            For myRow = fg.FixedRows To fg.Rows - 1

                rule = fg.RowData(myRow)

                ' A checked row adds its name and an unchecked row removes it. The list therefore
                ' ends up matching the grid for every listed rule, while names of unlisted rules
                ' are left untouched.
                If fg.GetCellCheck(myRow, col_Check) = CheckEnum.Checked Then
                    _AutoCatRules.Add(rule.Name)
                Else
                    _AutoCatRules.Remove(rule.Name)
                End If

            Next
        Finally
            ' Restores the cursor even when Add or Remove throws. The exception still reaches
            ' cmdOK_Click.
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub SelectFirstItem()
        ' Any failure while moving to the first row is ignored, because it only affects focus.
        Try
            If fg.Rows > fg.FixedRows Then
                fg.Row = fg.FixedRows
                fg.ShowCell(fg.FixedRows, col_Check)
            End If
        Catch ex As Exception
            ' Kein Fehler
        End Try
    End Sub

    ''' <summary>
    ''' If saving fails, the error is logged and shown, and DialogResult is reset to None so the
    ''' dialog stays open for another try.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            ' Die Daten in das Objekt übertragen
            SaveData()

            Me.Close()

        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
            ' Eintrag nicht übernehmen
            Me.DialogResult = Windows.Forms.DialogResult.None
        End Try
    End Sub

    ''' <summary>
    ''' Handles both buttons and chooses the state from the sender.
    ''' </summary>
    Private Sub cmdSelectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSelectAll.Click, cmdSelectNone.Click
        Dim checkState As CheckEnum
        Dim i As Integer

        Try
            If sender Is cmdSelectAll Then
                checkState = CheckEnum.Checked
            Else
                checkState = CheckEnum.Unchecked
            End If

            For i = fg.FixedRows To fg.Rows - 1

                fg.SetCellCheck(i, col_Check, checkState)

            Next

            ' Switches the filter back to all rows, so rows whose state was just changed stay
            ' visible instead of being kept under a filter that no longer matches them.
            optAll.Checked = True

        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Shared by all three option buttons and chosen by sender. Filtering only hides rows; check
    ''' states and the saved result stay the same.
    ''' </summary>
    Private Sub optAll_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optAll.CheckedChanged, optSelected.CheckedChanged, optNotSelected.CheckedChanged
        Dim i As Integer
        Dim checkState As CheckEnum
        Dim isChecked As Boolean
        Try
            If sender Is optAll Then
                For i = fg.FixedRows To fg.Rows - 1
                    ' Only rows whose height reads 0 are unhidden.
                    If fg.RowHeight(i) = 0 Then
                        fg.RowHidden(i) = False
                    End If
                Next
            Else
                If sender Is optSelected Then
                    checkState = CheckEnum.Checked
                Else
                    checkState = CheckEnum.Unchecked
                End If

                For i = fg.FixedRows To fg.Rows - 1
                    ' A row stays visible only when its check state equals the wanted one. For
                    ' example, with the Selected filter (Checked), an unchecked row gives
                    ' isChecked False and is hidden.
                    isChecked = fg.GetCellCheck(i, col_Check) = checkState
                    fg.RowHidden(i) = Not isChecked
                Next
            End If

            SelectFirstItem()
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Cancelling the edit means no cell editor ever opens. Instead, any edit start on either
    ''' column toggles that row's checkbox.
    ''' </summary>
    Private Sub fg_StartEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles fg.StartEdit
        Try
            Dim row As Integer
            ' Nicht editieren
            e.Cancel = True
            row = e.Row

            If fg.GetCellCheck(row, col_Check) = CheckEnum.Checked Then
                fg.SetCellCheck(row, col_Check, CheckEnum.Unchecked)
            Else
                fg.SetCellCheck(row, col_Check, CheckEnum.Checked)
            End If

        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try

    End Sub

#Region " Interfaces IFormSize "

    ''' <summary>
    ''' True between Load and FormClosed.
    ''' </summary>
    Friend ReadOnly Property IsLoaded() As Boolean
        Get
            Return _isLoaded
        End Get
    End Property

    Private Sub EnableControls(Optional ByVal disableAll As Boolean = False)
        Try
        Catch
        End Try
    End Sub

    Private Sub Dialog_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        _isLoaded = False
    End Sub

    Private Sub Dialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        _isLoaded = True
    End Sub

    Public ReadOnly Property Formular() As Form Implements PrideTor.IFormSize.Formular, PrideTor.IControlResource.Formular
        Get
            Return Me
        End Get
    End Property

#End Region

#Region " Interfaces IControlResource "

    ''' <summary>
    ''' The ID is shifted by the language offset before lookup. IDs 2000–2017 hold German text and
    ''' 12000–12017 hold English text, so, for example, Tag 2008 with an offset of 10000 gives
    ''' "&amp;Show all". Tag 0 or an ID not listed returns an empty string.
    ''' </summary>
    Public Function GetResource(ByVal Tag As Integer) As String Implements PrideTor.IControlResource.GetResource
        Dim resID As Integer = 0
        Dim result As String = ""

        If Tag <> 0 Then
            resID = Tag + PrideTor.Language.Offset

            Select Case resID
                Case 2000
                    result = " Regeln"
                Case 2001
                    result = "&OK"
                Case 2002
                    result = "Abbrechen"
                Case 2007
                    result = "&Wählen Sie die Regeln aus, die nach der automatischen"
                    result &= vbCrLf & "Kategorisierung ausgeführt werden sollen:"
                Case 2008
                    result = "&Zeige alle"
                Case 2009
                    result = "Zeigt alle Regeln an"
                Case 2010
                    result = "Ausge&wählt"
                Case 2011
                    result = "Zeigt nur die ausgewählten Regeln an"
                Case 2012
                    result = "N&icht ausgewählt"
                Case 2013
                    result = "Zeigt nur die nicht ausgewählten Regeln an"
                Case 2014
                    result = "&Alle"
                Case 2015
                    result = "Wählt alle Regeln aus"
                Case 2016
                    result = "&Keine"
                Case 2017
                    result = "Hebt die Auswahl aller Regeln auf"

                Case 12000
                    result = " Rules"
                Case 12001
                    result = "&OK"
                Case 12002
                    result = "Cancel"
                Case 12007
                    result = "Select the &rules that should be executed after "
                    result &= vbCrLf & "the automatic categorization:"
                Case 12008
                    result = "&Show all"
                Case 12009
                    result = "Shows all rules"
                Case 12010
                    result = "S&elected"
                Case 12011
                    result = "Shows only selected rules"
                Case 12012
                    result = "No&t selected"
                Case 12013
                    result = "Shows only unselected rules"
                Case 12014
                    result = "&All"
                Case 12015
                    result = "Select all rules"
                Case 12016
                    result = "&None"
                Case 12017
                    result = "Unselects all rules"
            End Select
        End If

        Return result
    End Function

#End Region

End Class

Imports System.Drawing.Printing
Imports CategoryManager.ThisApp.CommonConstants

''' <summary>
''' Prints the category list of the main dialog or the items of its current category
''' (Settings.PrintWhat), all rows or only the selected ones (Settings.PrintItems), through the
''' print dialog or the print preview of the framework.
''' </summary>
Friend Class frmPrint
    Implements PrideTor.IControlResource

    Private _owner As System.Windows.Forms.IWin32Window = Nothing
    Private _Main As frmMain = Nothing
    Private _Title As String = ""
    Private _Heading As String = ""

    ' Page data, built by CreateDocument and read by PrintPage
    Private WithEvents _Document As PrintDocument = Nothing
    Private _Header() As String = Nothing
    Private _Lines As List(Of String()) = Nothing
    Private _ColWidths() As Single = Nothing
    Private _NextLine As Integer

    ''' <summary>
    ''' With ShowDialog the options are shown first; without it the list is printed at once on the
    ''' default printer with the stored settings. Title replaces the heading of the printout.
    ''' </summary>
    Friend Sub Display(ByVal ShowDialog As Boolean,
                       Optional ByVal owner As System.Windows.Forms.IWin32Window = Nothing,
                       Optional ByVal Title As String = Nothing)
        _owner = owner
        _Main = TryCast(owner, frmMain)
        If _Main Is Nothing Then _Main = ThisApp.Application.GetFmMain(False)
        If Title IsNot Nothing Then _Title = Title

        Me.Tag = New PrideTor.ControlsTT.ControlDescription(2002)
        Me.fraWhat.Tag = New PrideTor.ControlsTT.ControlDescription(2004)
        Me.optCategories.Tag = New PrideTor.ControlsTT.ControlDescription(2005)
        Me.optCategoryItems.Tag = New PrideTor.ControlsTT.ControlDescription(2006)
        Me.fraItems.Tag = New PrideTor.ControlsTT.ControlDescription(2007)
        Me.optAllItems.Tag = New PrideTor.ControlsTT.ControlDescription(2008)
        Me.optSelectedItems.Tag = New PrideTor.ControlsTT.ControlDescription(2009)
        Me.cmdPreview.Tag = New PrideTor.ControlsTT.ControlDescription(2003)
        Me.cmdPrint.Tag = New PrideTor.ControlsTT.ControlDescription(2001)
        Me.cmdCancel.Tag = New PrideTor.ControlsTT.ControlDescription(2000)
        PrideTor.ControlsTT.LabelControls(Me, New ToolTip)

        With ThisApp.Settings
            optCategories.Checked = (.PrintWhat = Settings.PrintWhatSettings.PrintCategories)
            optCategoryItems.Checked = (.PrintWhat = Settings.PrintWhatSettings.PrintCategoryItems)
            optAllItems.Checked = (.PrintItems = Settings.PrintItemSettings.PrintAllItems)
            optSelectedItems.Checked = (.PrintItems = Settings.PrintItemSettings.PrintSelectedItems)
        End With

        If ShowDialog Then
            Me.ShowDialog(owner)
        Else
            PrintList(False)
        End If
    End Sub

    ''' <summary>
    ''' Keeps the chosen options in settings.ini.
    ''' </summary>
    Private Sub SaveSettings()
        With ThisApp.Settings
            If optCategoryItems.Checked Then
                .PrintWhat = Settings.PrintWhatSettings.PrintCategoryItems
            Else
                .PrintWhat = Settings.PrintWhatSettings.PrintCategories
            End If
            If optSelectedItems.Checked Then
                .PrintItems = Settings.PrintItemSettings.PrintSelectedItems
            Else
                .PrintItems = Settings.PrintItemSettings.PrintAllItems
            End If
            .Write(True, False, False)
        End With
    End Sub

    ''' <summary>
    ''' Prints the list, after the print dialog when ShowPrintDialog is set. Returns False when the
    ''' print dialog was cancelled.
    ''' </summary>
    Private Function PrintList(ByVal ShowPrintDialog As Boolean) As Boolean
        Dim doc As PrintDocument = CreateDocument()
        If ShowPrintDialog Then
            Using dlg As New PrintDialog
                dlg.Document = doc
                dlg.UseEXDialog = True
                If dlg.ShowDialog(Me) <> DialogResult.OK Then Return False
            End Using
        End If
        doc.Print()
        Return True
    End Function

    ''' <summary>
    ''' Takes the rows of the chosen grid of the main dialog: visible text columns only (not the
    ''' colour and icon images), the check columns printed as "x".
    ''' </summary>
    Private Function CreateDocument() As PrintDocument
        Dim fg As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
        Dim Cols As New List(Of Integer)
        Dim CheckCols As New List(Of Integer)
        Dim Widths As New List(Of Single)
        Dim Line() As String
        Dim CellText As String
        Dim Cat As Category = Nothing

        ' The heading follows the current choice, unless a title was handed to Display.
        _Heading = _Title
        If optCategoryItems.Checked Then
            fg = _Main.fgItem
            Cols.AddRange(New Integer() {ItemGrid.Subject, ItemGrid.Lastmodify, ItemGrid.Categories, ItemGrid.Folder})
            Cat = _Main.CurrentCategory
            If _Heading.Length = 0 AndAlso Cat IsNot Nothing Then
                If Cat.Key = Categories.DEFAULT_CATEGORY_KEY Then
                    _Heading = String.Format(GetResource(2011), ThisApp.GetResource(4018))
                Else
                    _Heading = String.Format(GetResource(2011), Cat.Name)
                End If
            End If
        Else
            fg = _Main.fgCat
            Cols.AddRange(New Integer() {CatGrid.Name, CatGrid.ItemDate, CatGrid.DateCol, CatGrid.Count})
            CheckCols.AddRange(New Integer() {CatGrid.ItemDate, CatGrid.DateCol})
            If _Heading.Length = 0 Then _Heading = GetResource(2010)
        End If
        Cols.RemoveAll(Function(c) fg.ColHidden(c))

        _Header = New String(Cols.Count - 1) {}
        For i As Integer = 0 To Cols.Count - 1
            _Header(i) = fg.TextMatrix(0, Cols(i))
            Widths.Add(Math.Max(fg.ColWidth(Cols(i)), 30))
        Next
        _ColWidths = Widths.ToArray

        _Lines = New List(Of String())
        For r As Integer = fg.FixedRows To fg.Rows - 1
            If Not fg.RowHidden(r) AndAlso (optAllItems.Checked OrElse fg.IsSelected(r)) Then
                Line = New String(Cols.Count - 1) {}
                For i As Integer = 0 To Cols.Count - 1
                    CellText = fg.TextMatrix(r, Cols(i))
                    If CheckCols.Contains(Cols(i)) Then
                        CellText = If(CellText = "1", "x", "")
                    End If
                    Line(i) = CellText
                Next
                _Lines.Add(Line)
            End If
        Next

        _Document = New PrintDocument
        _Document.DocumentName = _Heading
        Return _Document
    End Function

    Private Sub _Document_BeginPrint(ByVal sender As Object, ByVal e As PrintEventArgs) Handles _Document.BeginPrint
        _NextLine = 0
    End Sub

    ''' <summary>
    ''' One page: the title on the first page, the column header on every page, then as many rows
    ''' as fit. The columns share the page width in the ratio of the grid's column widths.
    ''' </summary>
    Private Sub _Document_PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs) Handles _Document.PrintPage
        Dim Bounds As RectangleF = e.MarginBounds
        ' The printer's page is drawn in points: Mono's printer graphics place text right only
        ' there (in the default 1/100 inch the rectangle form of DrawString draws nothing and the
        ' point form lands 100/72 too far right and down). The preview keeps the default unit.
        If Not _Document.PrintController.IsPreview Then
            e.Graphics.PageUnit = GraphicsUnit.Point
            Bounds = New RectangleF(Bounds.X * 0.72F, Bounds.Y * 0.72F, Bounds.Width * 0.72F, Bounds.Height * 0.72F)
        End If
        Dim Total As Single = 0
        Dim x As Single
        Dim y As Single = Bounds.Top
        Dim sf As New StringFormat(StringFormatFlags.NoWrap)
        sf.Trimming = StringTrimming.EllipsisCharacter

        For Each w As Single In _ColWidths
            Total += w
        Next

        Using Normal As New Font("Arial", 9), Bold As New Font("Arial", 9, FontStyle.Bold), Big As New Font("Arial", 12, FontStyle.Bold)
            Dim LineHeight As Single = Normal.GetHeight(e.Graphics) + 2

            If _NextLine = 0 Then
                e.Graphics.DrawString(_Heading, Big, Brushes.Black, Bounds.Left, y)
                y += Big.GetHeight(e.Graphics) * 2
            End If

            x = Bounds.Left
            For i As Integer = 0 To _Header.Length - 1
                Dim w As Single = Bounds.Width * _ColWidths(i) / Total
                e.Graphics.DrawString(_Header(i), Bold, Brushes.Black, New RectangleF(x, y, w - 4, LineHeight), sf)
                x += w
            Next
            y += LineHeight
            e.Graphics.DrawLine(Pens.Black, Bounds.Left, y, Bounds.Right, y)
            y += 4

            While _NextLine < _Lines.Count
                If y + LineHeight > Bounds.Bottom Then
                    e.HasMorePages = True
                    Exit Sub
                End If
                x = Bounds.Left
                For i As Integer = 0 To _Header.Length - 1
                    Dim w As Single = Bounds.Width * _ColWidths(i) / Total
                    e.Graphics.DrawString(_Lines(_NextLine)(i), Normal, Brushes.Black, New RectangleF(x, y, w - 4, LineHeight), sf)
                    x += w
                Next
                y += LineHeight
                _NextLine += 1
            End While
        End Using
        e.HasMorePages = False
    End Sub

    Private Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrint.Click
        Try
            SaveSettings()
            If PrintList(True) Then Me.Close()
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    Private Sub cmdPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPreview.Click
        Try
            SaveSettings()
            Using dlg As New PrintPreviewDialog
                dlg.Document = CreateDocument()
                dlg.ShowDialog(Me)
            End Using
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    ReadOnly Property Formular() As System.Windows.Forms.Form Implements PrideTor.IControlResource.Formular
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Tag 0 and unmatched ids return "". English ids are the German ones plus 10000.
    ''' </summary>
    Public Function GetResource(ByVal Tag As Integer) As String Implements PrideTor.IControlResource.GetResource
        Dim Result As String = ""

        If Not Tag = 0 Then
            Select Case Tag + PrideTor.Language.Offset
                Case 2000 : Result = "Abbrechen"
                Case 2001 : Result = "&Drucken..."
                Case 2002 : Result = " Drucken"
                Case 2003 : Result = "&Vorschau..."
                Case 2004 : Result = "Drucken"
                Case 2005 : Result = "&Kategorienliste"
                Case 2006 : Result = "&Elemente der Kategorie"
                Case 2007 : Result = "Zeilen"
                Case 2008 : Result = "&Alle"
                Case 2009 : Result = "&Nur ausgewählte"
                Case 2010 : Result = "Kategorienliste"
                Case 2011 : Result = "Kategorie: {0}"

                    '------------Englisch-------
                Case 12000 : Result = "Cancel"
                Case 12001 : Result = "&Print..."
                Case 12002 : Result = " Print"
                Case 12003 : Result = "Pre&view..."
                Case 12004 : Result = "Print"
                Case 12005 : Result = "&Category list"
                Case 12006 : Result = "&Items of the category"
                Case 12007 : Result = "Rows"
                Case 12008 : Result = "&All"
                Case 12009 : Result = "&Selected only"
                Case 12010 : Result = "Category list"
                Case 12011 : Result = "Category: {0}"
            End Select
        End If

        Return Result
    End Function

End Class

Partial Class QCCtrl
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(QCCtrl))
        Me.cboGroups = New System.Windows.Forms.ComboBox()
        Me.cboSearch = New System.Windows.Forms.ComboBox()
        Me.Toolbar = New System.Windows.Forms.ToolStrip()
        Me.tdEdit = New System.Windows.Forms.ToolStripDropDownButton()
        Me.tbAssignGroup = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.tbDelFromItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tbCopyCategories = New System.Windows.Forms.ToolStripMenuItem()
        Me.tbPasteCategories = New System.Windows.Forms.ToolStripMenuItem()
        Me.tdMasterlist = New System.Windows.Forms.ToolStripDropDownButton()
        Me.tbMasterlistAdd = New System.Windows.Forms.ToolStripMenuItem()
        Me.tbMasterlistRemove = New System.Windows.Forms.ToolStripMenuItem()
        Me.tdGroup = New System.Windows.Forms.ToolStripDropDownButton()
        Me.tbGroupAdd = New System.Windows.Forms.ToolStripMenuItem()
        Me.tbGroupRemove = New System.Windows.Forms.ToolStripMenuItem()
        Me.tdFilter = New System.Windows.Forms.ToolStripDropDownButton()
        Me.tbFilterJoin = New System.Windows.Forms.ToolStripMenuItem()
        Me.tbFilterJoinAnd = New System.Windows.Forms.ToolStripMenuItem()
        Me.tbFilterJoinOr = New System.Windows.Forms.ToolStripMenuItem()
        Me.tbFilterCondition = New System.Windows.Forms.ToolStripMenuItem()
        Me.tbFilterCondEqual = New System.Windows.Forms.ToolStripMenuItem()
        Me.tbFilterCondUnequal = New System.Windows.Forms.ToolStripMenuItem()
        Me.tbFilterCondContainsNot = New System.Windows.Forms.ToolStripMenuItem()
        Me.tbFilterCondIsEmpty = New System.Windows.Forms.ToolStripMenuItem()
        Me.tbFilterCondIsNotEmpty = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tbFilterApply = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.tbFilterReset = New System.Windows.Forms.ToolStripMenuItem()
        Me.txtFree = New System.Windows.Forms.TextBox()
        Me.fg = New C1.Win.C1FlexGrid.Classic.C1FlexGridClassic()
        Me.fgNoList = New C1.Win.C1FlexGrid.Classic.C1FlexGridClassic()
        Me.fgSort = New C1.Win.C1FlexGrid.Classic.C1FlexGridClassic()
        Me.imlToolbar = New System.Windows.Forms.ImageList(Me.components)
        Me.imlColor = New System.Windows.Forms.ImageList(Me.components)
        Me.Toolbar.SuspendLayout()
        CType(Me.fg, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fgNoList, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fgSort, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cboGroups
        '
        Me.cboGroups.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboGroups.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboGroups.FormattingEnabled = True
        Me.cboGroups.Location = New System.Drawing.Point(3, 28)
        Me.cboGroups.Name = "cboGroups"
        Me.cboGroups.Size = New System.Drawing.Size(372, 22)
        Me.cboGroups.Sorted = True
        Me.cboGroups.TabIndex = 1
        '
        'cboSearch
        '
        Me.cboSearch.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboSearch.FormattingEnabled = True
        Me.cboSearch.Location = New System.Drawing.Point(3, 56)
        Me.cboSearch.Name = "cboSearch"
        Me.cboSearch.Size = New System.Drawing.Size(372, 22)
        Me.cboSearch.TabIndex = 2
        '
        'Toolbar
        '
        Me.Toolbar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tdEdit, Me.tdMasterlist, Me.tdGroup, Me.tdFilter})
        Me.Toolbar.Location = New System.Drawing.Point(0, 0)
        Me.Toolbar.Name = "Toolbar"
        Me.Toolbar.Size = New System.Drawing.Size(378, 25)
        Me.Toolbar.TabIndex = 0
        Me.Toolbar.Text = "ToolStrip1"
        '
        'tdEdit
        '
        Me.tdEdit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tdEdit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tbAssignGroup, Me.ToolStripSeparator3, Me.tbDelFromItem, Me.ToolStripSeparator2, Me.tbCopyCategories, Me.tbPasteCategories})
        Me.tdEdit.Image = CType(resources.GetObject("tdEdit.Image"), System.Drawing.Image)
        Me.tdEdit.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tdEdit.Name = "tdEdit"
        Me.tdEdit.Size = New System.Drawing.Size(29, 22)
        Me.tdEdit.Text = "ToolStripDropDownButton1"
        '
        'tbAssignGroup
        '
        Me.tbAssignGroup.Name = "tbAssignGroup"
        Me.tbAssignGroup.Size = New System.Drawing.Size(240, 22)
        Me.tbAssignGroup.Text = "Gruppe zuweisen"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(237, 6)
        '
        'tbDelFromItem
        '
        Me.tbDelFromItem.Name = "tbDelFromItem"
        Me.tbDelFromItem.Size = New System.Drawing.Size(240, 22)
        Me.tbDelFromItem.Text = "Aus Outlookelementen löschen"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(237, 6)
        '
        'tbCopyCategories
        '
        Me.tbCopyCategories.AutoToolTip = True
        Me.tbCopyCategories.Name = "tbCopyCategories"
        Me.tbCopyCategories.Size = New System.Drawing.Size(240, 22)
        Me.tbCopyCategories.Text = "Kopieren"
        '
        'tbPasteCategories
        '
        Me.tbPasteCategories.AutoToolTip = True
        Me.tbPasteCategories.Name = "tbPasteCategories"
        Me.tbPasteCategories.Size = New System.Drawing.Size(240, 22)
        Me.tbPasteCategories.Text = "Einfügen"
        '
        'tdMasterlist
        '
        Me.tdMasterlist.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tdMasterlist.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tbMasterlistAdd, Me.tbMasterlistRemove})
        Me.tdMasterlist.Image = CType(resources.GetObject("tdMasterlist.Image"), System.Drawing.Image)
        Me.tdMasterlist.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tdMasterlist.Name = "tdMasterlist"
        Me.tdMasterlist.Size = New System.Drawing.Size(29, 22)
        Me.tdMasterlist.Text = "ToolStripDropDownButton1"
        '
        'tbMasterlistAdd
        '
        Me.tbMasterlistAdd.AutoToolTip = True
        Me.tbMasterlistAdd.Name = "tbMasterlistAdd"
        Me.tbMasterlistAdd.Size = New System.Drawing.Size(236, 22)
        Me.tbMasterlistAdd.Text = "Zur Kategorienliste hinzufügen"
        '
        'tbMasterlistRemove
        '
        Me.tbMasterlistRemove.AutoToolTip = True
        Me.tbMasterlistRemove.Name = "tbMasterlistRemove"
        Me.tbMasterlistRemove.Size = New System.Drawing.Size(236, 22)
        Me.tbMasterlistRemove.Text = "Aus Kategorienliste löschen"
        '
        'tdGroup
        '
        Me.tdGroup.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tdGroup.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tbGroupAdd, Me.tbGroupRemove})
        Me.tdGroup.Image = CType(resources.GetObject("tdGroup.Image"), System.Drawing.Image)
        Me.tdGroup.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tdGroup.Name = "tdGroup"
        Me.tdGroup.Size = New System.Drawing.Size(29, 22)
        Me.tdGroup.Text = "ToolStripDropDownButton1"
        '
        'tbGroupAdd
        '
        Me.tbGroupAdd.AutoToolTip = True
        Me.tbGroupAdd.Name = "tbGroupAdd"
        Me.tbGroupAdd.Size = New System.Drawing.Size(197, 22)
        Me.tbGroupAdd.Text = "Zur Gruppe hinzufügen"
        '
        'tbGroupRemove
        '
        Me.tbGroupRemove.AutoToolTip = True
        Me.tbGroupRemove.Name = "tbGroupRemove"
        Me.tbGroupRemove.Size = New System.Drawing.Size(197, 22)
        Me.tbGroupRemove.Text = "Aus Gruppe löschen"
        '
        'tdFilter
        '
        Me.tdFilter.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tdFilter.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tbFilterJoin, Me.tbFilterCondition, Me.ToolStripSeparator1, Me.tbFilterApply, Me.ToolStripSeparator4, Me.tbFilterReset})
        Me.tdFilter.Image = CType(resources.GetObject("tdFilter.Image"), System.Drawing.Image)
        Me.tdFilter.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tdFilter.Name = "tdFilter"
        Me.tdFilter.Size = New System.Drawing.Size(29, 22)
        Me.tdFilter.Text = "ToolStripDropDownButton1"
        '
        'tbFilterJoin
        '
        Me.tbFilterJoin.AutoToolTip = True
        Me.tbFilterJoin.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tbFilterJoinAnd, Me.tbFilterJoinOr})
        Me.tbFilterJoin.Name = "tbFilterJoin"
        Me.tbFilterJoin.Size = New System.Drawing.Size(158, 22)
        Me.tbFilterJoin.Text = "Verknüpfung"
        '
        'tbFilterJoinAnd
        '
        Me.tbFilterJoinAnd.Checked = True
        Me.tbFilterJoinAnd.CheckState = System.Windows.Forms.CheckState.Checked
        Me.tbFilterJoinAnd.Name = "tbFilterJoinAnd"
        Me.tbFilterJoinAnd.Size = New System.Drawing.Size(100, 22)
        Me.tbFilterJoinAnd.Text = "Und"
        '
        'tbFilterJoinOr
        '
        Me.tbFilterJoinOr.Name = "tbFilterJoinOr"
        Me.tbFilterJoinOr.Size = New System.Drawing.Size(100, 22)
        Me.tbFilterJoinOr.Text = "Oder"
        '
        'tbFilterCondition
        '
        Me.tbFilterCondition.AutoToolTip = True
        Me.tbFilterCondition.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tbFilterCondEqual, Me.tbFilterCondUnequal, Me.tbFilterCondContainsNot, Me.tbFilterCondIsEmpty, Me.tbFilterCondIsNotEmpty})
        Me.tbFilterCondition.Name = "tbFilterCondition"
        Me.tbFilterCondition.Size = New System.Drawing.Size(158, 22)
        Me.tbFilterCondition.Text = "Condition"
        '
        'tbFilterCondEqual
        '
        Me.tbFilterCondEqual.Checked = True
        Me.tbFilterCondEqual.CheckState = System.Windows.Forms.CheckState.Checked
        Me.tbFilterCondEqual.Name = "tbFilterCondEqual"
        Me.tbFilterCondEqual.Size = New System.Drawing.Size(141, 22)
        Me.tbFilterCondEqual.Text = "Gleich"
        '
        'tbFilterCondUnequal
        '
        Me.tbFilterCondUnequal.Name = "tbFilterCondUnequal"
        Me.tbFilterCondUnequal.Size = New System.Drawing.Size(141, 22)
        Me.tbFilterCondUnequal.Text = "Ungleich"
        '
        'tbFilterCondContainsNot
        '
        Me.tbFilterCondContainsNot.Name = "tbFilterCondContainsNot"
        Me.tbFilterCondContainsNot.Size = New System.Drawing.Size(141, 22)
        Me.tbFilterCondContainsNot.Text = "Enthält nicht"
        '
        'tbFilterCondIsEmpty
        '
        Me.tbFilterCondIsEmpty.Name = "tbFilterCondIsEmpty"
        Me.tbFilterCondIsEmpty.Size = New System.Drawing.Size(141, 22)
        Me.tbFilterCondIsEmpty.Text = "Ist leer"
        '
        'tbFilterCondIsNotEmpty
        '
        Me.tbFilterCondIsNotEmpty.Name = "tbFilterCondIsNotEmpty"
        Me.tbFilterCondIsNotEmpty.Size = New System.Drawing.Size(141, 22)
        Me.tbFilterCondIsNotEmpty.Text = "Ist nicht leer"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(155, 6)
        '
        'tbFilterApply
        '
        Me.tbFilterApply.AutoToolTip = True
        Me.tbFilterApply.Name = "tbFilterApply"
        Me.tbFilterApply.Size = New System.Drawing.Size(158, 22)
        Me.tbFilterApply.Text = "Filter anwenden"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(155, 6)
        '
        'tbFilterReset
        '
        Me.tbFilterReset.Name = "tbFilterReset"
        Me.tbFilterReset.Size = New System.Drawing.Size(158, 22)
        Me.tbFilterReset.Text = "Filter löschen"
        '
        'txtFree
        '
        Me.txtFree.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFree.Location = New System.Drawing.Point(3, 84)
        Me.txtFree.Name = "txtFree"
        Me.txtFree.Size = New System.Drawing.Size(372, 22)
        Me.txtFree.TabIndex = 3
        '
        'fg
        '
        Me.fg.AllowUserResizing = CType(4, C1.Win.C1FlexGrid.Classic.AllowUserResizeSettings)
        Me.fg.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fg.AutoResize = True
        Me.fg.BackColorBkg = System.Drawing.SystemColors.Window
        Me.fg.BackColorFixed = System.Drawing.SystemColors.Window
        Me.fg.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle
        Me.fg.Cols = 2
        Me.fg.ColumnInfo = "2,0,0,0,0,105,Columns:"
        Me.fg.Editable = C1.Win.C1FlexGrid.Classic.EditableSettings.flexEDKbdMouse
        Me.fg.ExplorerBar = C1.Win.C1FlexGrid.Classic.ExplorerBarSettings.flexExNone
        Me.fg.ExtendLastCol = True
        Me.fg.FixedCols = 0
        Me.fg.FixedRows = 0
        Me.fg.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None
        Me.fg.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.fg.GridColor = System.Drawing.Color.Black
        Me.fg.GridColorFixed = System.Drawing.SystemColors.ControlDark
        Me.fg.GridLines = C1.Win.C1FlexGrid.Classic.GridStyleSettings.flexGridNone
        Me.fg.Location = New System.Drawing.Point(3, 112)
        Me.fg.Name = "fg"
        Me.fg.NodeClosedPicture = Nothing
        Me.fg.NodeOpenPicture = Nothing
        Me.fg.OutlineBar = C1.Win.C1FlexGrid.Classic.OutlineBarSettings.flexOutlineBarNone
        Me.fg.OutlineCol = -1
        Me.fg.Rows = 1
        Me.fg.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.fg.ScrollOptions = CType((C1.Win.C1FlexGrid.ScrollFlags.DelayedScroll Or C1.Win.C1FlexGrid.ScrollFlags.ScrollByRowColumn), C1.Win.C1FlexGrid.ScrollFlags)
        Me.fg.SelectionMode = C1.Win.C1FlexGrid.Classic.SelModeSettings.flexSelectionListBox
        Me.fg.SheetBorder = System.Drawing.SystemColors.Window
        Me.fg.Size = New System.Drawing.Size(372, 182)
        Me.fg.StyleInfo = resources.GetString("fg.StyleInfo")
        Me.fg.TabIndex = 4
        Me.fg.Tree.Style = C1.Win.C1FlexGrid.TreeStyleFlags.None
        Me.fg.TreeColor = System.Drawing.Color.DarkGray
        '
        'fgNoList
        '
        Me.fgNoList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fgNoList.ColumnInfo = "10,1,0,0,0,105,Columns:"
        Me.fgNoList.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.fgNoList.GridColorFixed = System.Drawing.SystemColors.ControlDark
        Me.fgNoList.Location = New System.Drawing.Point(3, 112)
        Me.fgNoList.Name = "fgNoList"
        Me.fgNoList.NodeClosedPicture = Nothing
        Me.fgNoList.NodeOpenPicture = Nothing
        Me.fgNoList.OutlineCol = -1
        Me.fgNoList.Size = New System.Drawing.Size(371, 182)
        Me.fgNoList.StyleInfo = resources.GetString("fgNoList.StyleInfo")
        Me.fgNoList.TabIndex = 5
        Me.fgNoList.TreeColor = System.Drawing.Color.DarkGray
        '
        'fgSort
        '
        Me.fgSort.AllowUserResizing = CType(4, C1.Win.C1FlexGrid.Classic.AllowUserResizeSettings)
        Me.fgSort.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.fgSort.AutoResize = True
        Me.fgSort.BackColor = System.Drawing.SystemColors.ScrollBar
        Me.fgSort.BackColorAlternate = System.Drawing.SystemColors.ScrollBar
        Me.fgSort.BackColorBkg = System.Drawing.SystemColors.Window
        Me.fgSort.BackColorFixed = System.Drawing.SystemColors.Window
        Me.fgSort.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle
        Me.fgSort.Cols = 1
        Me.fgSort.ColumnInfo = "1,0,0,0,0,105,Columns:"
        Me.fgSort.ExplorerBar = C1.Win.C1FlexGrid.Classic.ExplorerBarSettings.flexExNone
        Me.fgSort.ExtendLastCol = True
        Me.fgSort.FixedCols = 0
        Me.fgSort.FixedRows = 0
        Me.fgSort.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None
        Me.fgSort.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.fgSort.GridColor = System.Drawing.Color.Black
        Me.fgSort.GridColorFixed = System.Drawing.SystemColors.ControlDark
        Me.fgSort.GridLines = C1.Win.C1FlexGrid.Classic.GridStyleSettings.flexGridNone
        Me.fgSort.Location = New System.Drawing.Point(17, 138)
        Me.fgSort.Name = "fgSort"
        Me.fgSort.NodeClosedPicture = Nothing
        Me.fgSort.NodeOpenPicture = Nothing
        Me.fgSort.OutlineBar = C1.Win.C1FlexGrid.Classic.OutlineBarSettings.flexOutlineBarNone
        Me.fgSort.OutlineCol = -1
        Me.fgSort.Rows = 1
        Me.fgSort.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.fgSort.ScrollOptions = CType((C1.Win.C1FlexGrid.ScrollFlags.DelayedScroll Or C1.Win.C1FlexGrid.ScrollFlags.ScrollByRowColumn), C1.Win.C1FlexGrid.ScrollFlags)
        Me.fgSort.SelectionMode = C1.Win.C1FlexGrid.Classic.SelModeSettings.flexSelectionListBox
        Me.fgSort.SheetBorder = System.Drawing.SystemColors.Window
        Me.fgSort.Size = New System.Drawing.Size(171, 60)
        Me.fgSort.StyleInfo = resources.GetString("fgSort.StyleInfo")
        Me.fgSort.TabIndex = 6
        Me.fgSort.Tree.Style = C1.Win.C1FlexGrid.TreeStyleFlags.None
        Me.fgSort.TreeColor = System.Drawing.Color.DarkGray
        Me.fgSort.Visible = False
        '
        'imlToolbar
        '
        Me.imlToolbar.ImageStream = CType(resources.GetObject("imlToolbar.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imlToolbar.TransparentColor = System.Drawing.Color.Transparent
        Me.imlToolbar.Images.SetKeyName(0, "filter")
        Me.imlToolbar.Images.SetKeyName(1, "filter_clear")
        Me.imlToolbar.Images.SetKeyName(2, "filter_with")
        Me.imlToolbar.Images.SetKeyName(3, "filter_without")
        Me.imlToolbar.Images.SetKeyName(4, "group_add")
        Me.imlToolbar.Images.SetKeyName(5, "group_remove")
        Me.imlToolbar.Images.SetKeyName(6, "masterlist")
        Me.imlToolbar.Images.SetKeyName(7, "masterlist_add")
        Me.imlToolbar.Images.SetKeyName(8, "masterlist_remove")
        Me.imlToolbar.Images.SetKeyName(9, "cat_assign")
        Me.imlToolbar.Images.SetKeyName(10, "cat_paste")
        Me.imlToolbar.Images.SetKeyName(11, "cat_unassign")
        Me.imlToolbar.Images.SetKeyName(12, "email")
        Me.imlToolbar.Images.SetKeyName(13, "group")
        Me.imlToolbar.Images.SetKeyName(14, "cat_copy")
        '
        'imlColor
        '
        Me.imlColor.ImageStream = CType(resources.GetObject("imlColor.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imlColor.TransparentColor = System.Drawing.Color.Transparent
        Me.imlColor.Images.SetKeyName(0, "1")
        Me.imlColor.Images.SetKeyName(1, "2")
        Me.imlColor.Images.SetKeyName(2, "3")
        Me.imlColor.Images.SetKeyName(3, "4")
        Me.imlColor.Images.SetKeyName(4, "5")
        Me.imlColor.Images.SetKeyName(5, "6")
        Me.imlColor.Images.SetKeyName(6, "7")
        Me.imlColor.Images.SetKeyName(7, "8")
        Me.imlColor.Images.SetKeyName(8, "9")
        Me.imlColor.Images.SetKeyName(9, "10")
        Me.imlColor.Images.SetKeyName(10, "11")
        Me.imlColor.Images.SetKeyName(11, "12")
        Me.imlColor.Images.SetKeyName(12, "13")
        Me.imlColor.Images.SetKeyName(13, "14")
        Me.imlColor.Images.SetKeyName(14, "15")
        Me.imlColor.Images.SetKeyName(15, "16")
        Me.imlColor.Images.SetKeyName(16, "17")
        Me.imlColor.Images.SetKeyName(17, "18")
        Me.imlColor.Images.SetKeyName(18, "19")
        Me.imlColor.Images.SetKeyName(19, "20")
        Me.imlColor.Images.SetKeyName(20, "21")
        Me.imlColor.Images.SetKeyName(21, "22")
        Me.imlColor.Images.SetKeyName(22, "23")
        Me.imlColor.Images.SetKeyName(23, "24")
        Me.imlColor.Images.SetKeyName(24, "25")
        '
        'QCCtrl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CausesValidation = False
        Me.Controls.Add(Me.fgSort)
        Me.Controls.Add(Me.txtFree)
        Me.Controls.Add(Me.Toolbar)
        Me.Controls.Add(Me.cboSearch)
        Me.Controls.Add(Me.cboGroups)
        Me.Controls.Add(Me.fg)
        Me.Controls.Add(Me.fgNoList)
        Me.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "QCCtrl"
        Me.Size = New System.Drawing.Size(378, 297)
        Me.Toolbar.ResumeLayout(False)
        Me.Toolbar.PerformLayout()
        CType(Me.fg, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fgNoList, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fgSort, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cboGroups As System.Windows.Forms.ComboBox
End Class

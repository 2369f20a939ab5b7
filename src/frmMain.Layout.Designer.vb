Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.Menubar = New System.Windows.Forms.MenuStrip()
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileSave = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuFileClose = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEdit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuUndo = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRedo = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuNewCat = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEditCat = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDelFromItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDelFromML = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuFind = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuAssign = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuUnassign = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuView = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFilter = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuFolder = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSelectFolder = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEditFolder = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator18 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuCloseFolder = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuRefresh = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTools = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCatGroups = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuCatList = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPrintCats = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuExport = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuImport = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuCopyList = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuSettings = New System.Windows.Forms.ToolStripMenuItem()
        Me.Toolbar = New System.Windows.Forms.ToolStrip()
        Me.tdFolder = New System.Windows.Forms.ToolStripDropDownButton()
        Me.tbSelectFolder = New System.Windows.Forms.ToolStripMenuItem()
        Me.tbEditFolder = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator20 = New System.Windows.Forms.ToolStripSeparator()
        Me.tbCloseFolder = New System.Windows.Forms.ToolStripMenuItem()
        Me.tbRefresh = New System.Windows.Forms.ToolStripButton()
        Me.tbFileSave = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator12 = New System.Windows.Forms.ToolStripSeparator()
        Me.tbNewCat = New System.Windows.Forms.ToolStripButton()
        Me.tbEditCat = New System.Windows.Forms.ToolStripButton()
        Me.tdDelete = New System.Windows.Forms.ToolStripDropDownButton()
        Me.tbDelFromItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.tbDelFromML = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator13 = New System.Windows.Forms.ToolStripSeparator()
        Me.tbUndo = New System.Windows.Forms.ToolStripButton()
        Me.tbRedo = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator14 = New System.Windows.Forms.ToolStripSeparator()
        Me.tbAssign = New System.Windows.Forms.ToolStripButton()
        Me.tbUnassign = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator15 = New System.Windows.Forms.ToolStripSeparator()
        Me.tbFind = New System.Windows.Forms.ToolStripButton()
        Me.tbFilter = New System.Windows.Forms.ToolStripButton()
        Me.Statusbar = New System.Windows.Forms.StatusStrip()
        Me.stlCategoryCount = New System.Windows.Forms.ToolStripStatusLabel()
        Me.stlItemCount = New System.Windows.Forms.ToolStripStatusLabel()
        Me.stlSyncStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ProgressLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.Progressbar = New System.Windows.Forms.ToolStripProgressBar()
        Me.spOuter = New System.Windows.Forms.SplitContainer()
        Me.spInner = New System.Windows.Forms.SplitContainer()
        Me.fgCat = New C1.Win.C1FlexGrid.Classic.C1FlexGridClassic()
        Me.fraViewCat = New System.Windows.Forms.GroupBox()
        Me.fra1 = New System.Windows.Forms.GroupBox()
        Me.optNotInList = New System.Windows.Forms.RadioButton()
        Me.optInList = New System.Windows.Forms.RadioButton()
        Me.optInListAll = New System.Windows.Forms.RadioButton()
        Me.fra0 = New System.Windows.Forms.GroupBox()
        Me.optNotInUse = New System.Windows.Forms.RadioButton()
        Me.optInUse = New System.Windows.Forms.RadioButton()
        Me.optInUseAll = New System.Windows.Forms.RadioButton()
        Me.fraViewItem = New System.Windows.Forms.GroupBox()
        Me.udFilterCatCount = New System.Windows.Forms.NumericUpDown()
        Me.lstItemFilter = New System.Windows.Forms.CheckedListBox()
        Me.cboCompareCatCount = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.fgItem = New C1.Win.C1FlexGrid.Classic.C1FlexGridClassic()
        Me.FileSaveDlg = New System.Windows.Forms.SaveFileDialog()
        Me.FileOpenDlg = New System.Windows.Forms.OpenFileDialog()
        Me.ctxItem = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ctxOpenItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator()
        Me.ctxAssign = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxUnassign = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator16 = New System.Windows.Forms.ToolStripSeparator()
        Me.ctxCancelItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxCat = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ctxAddML = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxEdit = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxDelFromItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxDelFromML = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator17 = New System.Windows.Forms.ToolStripSeparator()
        Me.ctxCancelCat = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxDrop = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ctxCopyItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxMoveItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator19 = New System.Windows.Forms.ToolStripSeparator()
        Me.ctxCancelDragDrop = New System.Windows.Forms.ToolStripMenuItem()
        Me.imlOutlookItems = New System.Windows.Forms.ImageList(Me.components)
        Me.imlCheckMark = New System.Windows.Forms.ImageList(Me.components)
        Me.imlColor = New System.Windows.Forms.ImageList(Me.components)
        Me.imlToolbar = New System.Windows.Forms.ImageList(Me.components)
        Me.mnuMapFolders = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menubar.SuspendLayout()
        Me.Toolbar.SuspendLayout()
        Me.Statusbar.SuspendLayout()
        CType(Me.spOuter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spOuter.Panel1.SuspendLayout()
        Me.spOuter.Panel2.SuspendLayout()
        Me.spOuter.SuspendLayout()
        CType(Me.spInner, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spInner.Panel1.SuspendLayout()
        Me.spInner.Panel2.SuspendLayout()
        Me.spInner.SuspendLayout()
        CType(Me.fgCat, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraViewCat.SuspendLayout()
        Me.fra1.SuspendLayout()
        Me.fra0.SuspendLayout()
        Me.fraViewItem.SuspendLayout()
        CType(Me.udFilterCatCount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fgItem, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ctxItem.SuspendLayout()
        Me.ctxCat.SuspendLayout()
        Me.ctxDrop.SuspendLayout()
        Me.SuspendLayout()
        '
        'Menubar
        '
        Me.Menubar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuEdit, Me.mnuView, Me.mnuTools})
        Me.Menubar.Location = New System.Drawing.Point(0, 0)
        Me.Menubar.Name = "Menubar"
        Me.Menubar.Size = New System.Drawing.Size(722, 24)
        Me.Menubar.TabIndex = 1
        Me.Menubar.Text = "MenuStrip1"
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFileSave, Me.ToolStripSeparator6, Me.mnuFileClose})
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Size = New System.Drawing.Size(46, 20)
        Me.mnuFile.Text = "Datei"
        '
        'mnuFileSave
        '
        Me.mnuFileSave.Name = "mnuFileSave"
        Me.mnuFileSave.Size = New System.Drawing.Size(126, 22)
        Me.mnuFileSave.Text = "Speichern"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(123, 6)
        '
        'mnuFileClose
        '
        Me.mnuFileClose.Name = "mnuFileClose"
        Me.mnuFileClose.Size = New System.Drawing.Size(126, 22)
        Me.mnuFileClose.Text = "Schließen"
        '
        'mnuEdit
        '
        Me.mnuEdit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuUndo, Me.mnuRedo, Me.ToolStripSeparator1, Me.mnuNewCat, Me.mnuEditCat, Me.mnuDelete, Me.ToolStripSeparator2, Me.mnuFind, Me.ToolStripSeparator3, Me.mnuAssign, Me.mnuUnassign})
        Me.mnuEdit.Name = "mnuEdit"
        Me.mnuEdit.Size = New System.Drawing.Size(75, 20)
        Me.mnuEdit.Text = "Bearbeiten"
        '
        'mnuUndo
        '
        Me.mnuUndo.Name = "mnuUndo"
        Me.mnuUndo.Size = New System.Drawing.Size(210, 22)
        Me.mnuUndo.Text = "Rückgängig"
        '
        'mnuRedo
        '
        Me.mnuRedo.Name = "mnuRedo"
        Me.mnuRedo.Size = New System.Drawing.Size(210, 22)
        Me.mnuRedo.Text = "Wiederholen"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(207, 6)
        '
        'mnuNewCat
        '
        Me.mnuNewCat.Name = "mnuNewCat"
        Me.mnuNewCat.Size = New System.Drawing.Size(210, 22)
        Me.mnuNewCat.Text = "Neue Kategorie..."
        '
        'mnuEditCat
        '
        Me.mnuEditCat.Name = "mnuEditCat"
        Me.mnuEditCat.Size = New System.Drawing.Size(210, 22)
        Me.mnuEditCat.Text = "Kategorie bearbeiten..."
        '
        'mnuDelete
        '
        Me.mnuDelete.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuDelFromItem, Me.mnuDelFromML})
        Me.mnuDelete.Name = "mnuDelete"
        Me.mnuDelete.Size = New System.Drawing.Size(210, 22)
        Me.mnuDelete.Text = "Löschen"
        '
        'mnuDelFromItem
        '
        Me.mnuDelFromItem.Name = "mnuDelFromItem"
        Me.mnuDelFromItem.Size = New System.Drawing.Size(165, 22)
        Me.mnuDelFromItem.Text = "Aus Item löschen"
        '
        'mnuDelFromML
        '
        Me.mnuDelFromML.Name = "mnuDelFromML"
        Me.mnuDelFromML.Size = New System.Drawing.Size(165, 22)
        Me.mnuDelFromML.Text = "Aus ML löschen"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(207, 6)
        '
        'mnuFind
        '
        Me.mnuFind.Name = "mnuFind"
        Me.mnuFind.Size = New System.Drawing.Size(210, 22)
        Me.mnuFind.Text = "Suchen..."
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(207, 6)
        '
        'mnuAssign
        '
        Me.mnuAssign.Name = "mnuAssign"
        Me.mnuAssign.Size = New System.Drawing.Size(210, 22)
        Me.mnuAssign.Text = "Kategorien zuordnen..."
        '
        'mnuUnassign
        '
        Me.mnuUnassign.Name = "mnuUnassign"
        Me.mnuUnassign.Size = New System.Drawing.Size(210, 22)
        Me.mnuUnassign.Text = "Zuordnungen entfernen..."
        '
        'mnuView
        '
        Me.mnuView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFilter, Me.ToolStripSeparator4, Me.mnuFolder, Me.ToolStripSeparator5, Me.mnuRefresh})
        Me.mnuView.Name = "mnuView"
        Me.mnuView.Size = New System.Drawing.Size(59, 20)
        Me.mnuView.Text = "Ansicht"
        '
        'mnuFilter
        '
        Me.mnuFilter.CheckOnClick = True
        Me.mnuFilter.Name = "mnuFilter"
        Me.mnuFilter.Size = New System.Drawing.Size(171, 22)
        Me.mnuFilter.Text = "Filtereinstellungen"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(168, 6)
        '
        'mnuFolder
        '
        Me.mnuFolder.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSelectFolder, Me.mnuEditFolder, Me.ToolStripSeparator18, Me.mnuCloseFolder})
        Me.mnuFolder.Name = "mnuFolder"
        Me.mnuFolder.Size = New System.Drawing.Size(171, 22)
        Me.mnuFolder.Text = "Outlookordner"
        '
        'mnuSelectFolder
        '
        Me.mnuSelectFolder.Name = "mnuSelectFolder"
        Me.mnuSelectFolder.Size = New System.Drawing.Size(205, 22)
        Me.mnuSelectFolder.Text = "Outlookordner öffnen..."
        '
        'mnuEditFolder
        '
        Me.mnuEditFolder.Name = "mnuEditFolder"
        Me.mnuEditFolder.Size = New System.Drawing.Size(205, 22)
        Me.mnuEditFolder.Text = "Auswahl ändern"
        '
        'ToolStripSeparator18
        '
        Me.ToolStripSeparator18.Name = "ToolStripSeparator18"
        Me.ToolStripSeparator18.Size = New System.Drawing.Size(202, 6)
        '
        'mnuCloseFolder
        '
        Me.mnuCloseFolder.Name = "mnuCloseFolder"
        Me.mnuCloseFolder.Size = New System.Drawing.Size(205, 22)
        Me.mnuCloseFolder.Text = "Outlookordner schließen"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(168, 6)
        '
        'mnuRefresh
        '
        Me.mnuRefresh.Name = "mnuRefresh"
        Me.mnuRefresh.Size = New System.Drawing.Size(171, 22)
        Me.mnuRefresh.Text = "Aktualisieren"
        '
        'mnuTools
        '
        Me.mnuTools.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuCatGroups, Me.mnuMapFolders, Me.ToolStripSeparator8, Me.mnuCatList, Me.ToolStripSeparator7, Me.mnuSettings})
        Me.mnuTools.Name = "mnuTools"
        Me.mnuTools.Size = New System.Drawing.Size(49, 20)
        Me.mnuTools.Text = "Extras"
        '
        'mnuCatGroups
        '
        Me.mnuCatGroups.Name = "mnuCatGroups"
        Me.mnuCatGroups.Size = New System.Drawing.Size(232, 22)
        Me.mnuCatGroups.Text = "Kategoriegruppen..."
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(229, 6)
        '
        'mnuCatList
        '
        Me.mnuCatList.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuPrintCats, Me.ToolStripSeparator9, Me.mnuExport, Me.mnuImport, Me.ToolStripSeparator10, Me.mnuCopyList})
        Me.mnuCatList.Name = "mnuCatList"
        Me.mnuCatList.Size = New System.Drawing.Size(232, 22)
        Me.mnuCatList.Text = "Kategorienliste"
        '
        'mnuPrintCats
        '
        Me.mnuPrintCats.Name = "mnuPrintCats"
        Me.mnuPrintCats.Size = New System.Drawing.Size(152, 22)
        Me.mnuPrintCats.Text = "Drucken"
        '
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        Me.ToolStripSeparator9.Size = New System.Drawing.Size(149, 6)
        '
        'mnuExport
        '
        Me.mnuExport.Name = "mnuExport"
        Me.mnuExport.Size = New System.Drawing.Size(152, 22)
        Me.mnuExport.Text = "Exportieren"
        '
        'mnuImport
        '
        Me.mnuImport.Name = "mnuImport"
        Me.mnuImport.Size = New System.Drawing.Size(152, 22)
        Me.mnuImport.Text = "Importieren"
        '
        'ToolStripSeparator10
        '
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        Me.ToolStripSeparator10.Size = New System.Drawing.Size(149, 6)
        '
        'mnuCopyList
        '
        Me.mnuCopyList.Name = "mnuCopyList"
        Me.mnuCopyList.Size = New System.Drawing.Size(152, 22)
        Me.mnuCopyList.Text = "Kopieren..."
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(229, 6)
        '
        'mnuSettings
        '
        Me.mnuSettings.Name = "mnuSettings"
        Me.mnuSettings.Size = New System.Drawing.Size(232, 22)
        Me.mnuSettings.Text = "Einstellungen..."
        '
        'Toolbar
        '
        Me.Toolbar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tdFolder, Me.tbRefresh, Me.tbFileSave, Me.ToolStripSeparator12, Me.tbNewCat, Me.tbEditCat, Me.tdDelete, Me.ToolStripSeparator13, Me.tbUndo, Me.tbRedo, Me.ToolStripSeparator14, Me.tbAssign, Me.tbUnassign, Me.ToolStripSeparator15, Me.tbFind, Me.tbFilter})
        Me.Toolbar.Location = New System.Drawing.Point(0, 24)
        Me.Toolbar.Name = "Toolbar"
        Me.Toolbar.Size = New System.Drawing.Size(722, 25)
        Me.Toolbar.TabIndex = 2
        Me.Toolbar.Text = "ToolStrip1"
        '
        'tdFolder
        '
        Me.tdFolder.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tdFolder.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tbSelectFolder, Me.tbEditFolder, Me.ToolStripSeparator20, Me.tbCloseFolder})
        Me.tdFolder.Image = CType(resources.GetObject("tdFolder.Image"), System.Drawing.Image)
        Me.tdFolder.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tdFolder.Name = "tdFolder"
        Me.tdFolder.Size = New System.Drawing.Size(29, 22)
        Me.tdFolder.Text = "Ordner"
        '
        'tbSelectFolder
        '
        Me.tbSelectFolder.Name = "tbSelectFolder"
        Me.tbSelectFolder.Size = New System.Drawing.Size(164, 22)
        Me.tbSelectFolder.Text = "Ordner öffnen"
        '
        'tbEditFolder
        '
        Me.tbEditFolder.Name = "tbEditFolder"
        Me.tbEditFolder.Size = New System.Drawing.Size(164, 22)
        Me.tbEditFolder.Text = "Auswahl ändern"
        '
        'ToolStripSeparator20
        '
        Me.ToolStripSeparator20.Name = "ToolStripSeparator20"
        Me.ToolStripSeparator20.Size = New System.Drawing.Size(161, 6)
        '
        'tbCloseFolder
        '
        Me.tbCloseFolder.Name = "tbCloseFolder"
        Me.tbCloseFolder.Size = New System.Drawing.Size(164, 22)
        Me.tbCloseFolder.Text = "Ordner schließen"
        '
        'tbRefresh
        '
        Me.tbRefresh.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbRefresh.Image = CType(resources.GetObject("tbRefresh.Image"), System.Drawing.Image)
        Me.tbRefresh.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbRefresh.Name = "tbRefresh"
        Me.tbRefresh.Size = New System.Drawing.Size(23, 22)
        Me.tbRefresh.Text = "ToolStripButton1"
        '
        'tbFileSave
        '
        Me.tbFileSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbFileSave.Image = CType(resources.GetObject("tbFileSave.Image"), System.Drawing.Image)
        Me.tbFileSave.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbFileSave.Name = "tbFileSave"
        Me.tbFileSave.Size = New System.Drawing.Size(23, 22)
        Me.tbFileSave.Text = "ToolStripButton1"
        '
        'ToolStripSeparator12
        '
        Me.ToolStripSeparator12.Name = "ToolStripSeparator12"
        Me.ToolStripSeparator12.Size = New System.Drawing.Size(6, 25)
        '
        'tbNewCat
        '
        Me.tbNewCat.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbNewCat.Image = CType(resources.GetObject("tbNewCat.Image"), System.Drawing.Image)
        Me.tbNewCat.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbNewCat.Name = "tbNewCat"
        Me.tbNewCat.Size = New System.Drawing.Size(23, 22)
        Me.tbNewCat.Text = "ToolStripButton1"
        '
        'tbEditCat
        '
        Me.tbEditCat.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbEditCat.Image = CType(resources.GetObject("tbEditCat.Image"), System.Drawing.Image)
        Me.tbEditCat.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbEditCat.Name = "tbEditCat"
        Me.tbEditCat.Size = New System.Drawing.Size(23, 22)
        Me.tbEditCat.Text = "ToolStripButton1"
        '
        'tdDelete
        '
        Me.tdDelete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tdDelete.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tbDelFromItem, Me.tbDelFromML})
        Me.tdDelete.Image = CType(resources.GetObject("tdDelete.Image"), System.Drawing.Image)
        Me.tdDelete.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tdDelete.Name = "tdDelete"
        Me.tdDelete.Size = New System.Drawing.Size(29, 22)
        Me.tdDelete.Text = "Löschen"
        '
        'tbDelFromItem
        '
        Me.tbDelFromItem.Name = "tbDelFromItem"
        Me.tbDelFromItem.Size = New System.Drawing.Size(219, 22)
        Me.tbDelFromItem.Text = "Aus Item löschen"
        '
        'tbDelFromML
        '
        Me.tbDelFromML.Name = "tbDelFromML"
        Me.tbDelFromML.Size = New System.Drawing.Size(219, 22)
        Me.tbDelFromML.Text = "Aus Kategorienliste löschen"
        '
        'ToolStripSeparator13
        '
        Me.ToolStripSeparator13.Name = "ToolStripSeparator13"
        Me.ToolStripSeparator13.Size = New System.Drawing.Size(6, 25)
        '
        'tbUndo
        '
        Me.tbUndo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbUndo.Image = CType(resources.GetObject("tbUndo.Image"), System.Drawing.Image)
        Me.tbUndo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbUndo.Name = "tbUndo"
        Me.tbUndo.Size = New System.Drawing.Size(23, 22)
        Me.tbUndo.Text = "ToolStripButton1"
        '
        'tbRedo
        '
        Me.tbRedo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbRedo.Image = CType(resources.GetObject("tbRedo.Image"), System.Drawing.Image)
        Me.tbRedo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbRedo.Name = "tbRedo"
        Me.tbRedo.Size = New System.Drawing.Size(23, 22)
        Me.tbRedo.Text = "ToolStripButton1"
        '
        'ToolStripSeparator14
        '
        Me.ToolStripSeparator14.Name = "ToolStripSeparator14"
        Me.ToolStripSeparator14.Size = New System.Drawing.Size(6, 25)
        '
        'tbAssign
        '
        Me.tbAssign.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbAssign.Image = CType(resources.GetObject("tbAssign.Image"), System.Drawing.Image)
        Me.tbAssign.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbAssign.Name = "tbAssign"
        Me.tbAssign.Size = New System.Drawing.Size(23, 22)
        Me.tbAssign.Text = "ToolStripButton1"
        '
        'tbUnassign
        '
        Me.tbUnassign.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbUnassign.Image = CType(resources.GetObject("tbUnassign.Image"), System.Drawing.Image)
        Me.tbUnassign.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbUnassign.Name = "tbUnassign"
        Me.tbUnassign.Size = New System.Drawing.Size(23, 22)
        Me.tbUnassign.Text = "ToolStripButton1"
        '
        'ToolStripSeparator15
        '
        Me.ToolStripSeparator15.Name = "ToolStripSeparator15"
        Me.ToolStripSeparator15.Size = New System.Drawing.Size(6, 25)
        '
        'tbFind
        '
        Me.tbFind.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbFind.Image = CType(resources.GetObject("tbFind.Image"), System.Drawing.Image)
        Me.tbFind.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbFind.Name = "tbFind"
        Me.tbFind.Size = New System.Drawing.Size(23, 22)
        Me.tbFind.Text = "ToolStripButton1"
        '
        'tbFilter
        '
        Me.tbFilter.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbFilter.Image = CType(resources.GetObject("tbFilter.Image"), System.Drawing.Image)
        Me.tbFilter.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbFilter.Name = "tbFilter"
        Me.tbFilter.Size = New System.Drawing.Size(23, 22)
        Me.tbFilter.Text = "ToolStripButton1"
        '
        'Statusbar
        '
        Me.Statusbar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.stlCategoryCount, Me.stlItemCount, Me.stlSyncStatus, Me.ProgressLabel, Me.Progressbar})
        Me.Statusbar.Location = New System.Drawing.Point(0, 488)
        Me.Statusbar.Name = "Statusbar"
        Me.Statusbar.Size = New System.Drawing.Size(722, 24)
        Me.Statusbar.TabIndex = 3
        '
        'stlCategoryCount
        '
        Me.stlCategoryCount.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
        Me.stlCategoryCount.Name = "stlCategoryCount"
        Me.stlCategoryCount.Size = New System.Drawing.Size(88, 19)
        Me.stlCategoryCount.Text = "Kategorien: {0}"
        Me.stlCategoryCount.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'stlItemCount
        '
        Me.stlItemCount.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
        Me.stlItemCount.Name = "stlItemCount"
        Me.stlItemCount.Size = New System.Drawing.Size(80, 19)
        Me.stlItemCount.Text = "Elemente: {0}"
        Me.stlItemCount.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'stlSyncStatus
        '
        Me.stlSyncStatus.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
        Me.stlSyncStatus.Name = "stlSyncStatus"
        Me.stlSyncStatus.Size = New System.Drawing.Size(123, 19)
        Me.stlSyncStatus.Text = "Synchronisierung: {0}"
        Me.stlSyncStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ProgressLabel
        '
        Me.ProgressLabel.Name = "ProgressLabel"
        Me.ProgressLabel.Size = New System.Drawing.Size(0, 19)
        '
        'Progressbar
        '
        Me.Progressbar.Name = "Progressbar"
        Me.Progressbar.Size = New System.Drawing.Size(100, 18)
        '
        'spOuter
        '
        Me.spOuter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.spOuter.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.spOuter.Location = New System.Drawing.Point(0, 49)
        Me.spOuter.Name = "spOuter"
        Me.spOuter.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spOuter.Panel1
        '
        Me.spOuter.Panel1.Controls.Add(Me.spInner)
        '
        'spOuter.Panel2
        '
        Me.spOuter.Panel2.Controls.Add(Me.fgItem)
        Me.spOuter.Size = New System.Drawing.Size(722, 438)
        Me.spOuter.SplitterDistance = 270
        Me.spOuter.TabIndex = 4
        '
        'spInner
        '
        Me.spInner.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.spInner.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.spInner.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.spInner.IsSplitterFixed = True
        Me.spInner.Location = New System.Drawing.Point(0, 0)
        Me.spInner.Name = "spInner"
        '
        'spInner.Panel1
        '
        Me.spInner.Panel1.Controls.Add(Me.fgCat)
        '
        'spInner.Panel2
        '
        Me.spInner.Panel2.Controls.Add(Me.fraViewCat)
        Me.spInner.Panel2.Controls.Add(Me.fraViewItem)
        Me.spInner.Size = New System.Drawing.Size(722, 270)
        Me.spInner.SplitterDistance = 341
        Me.spInner.TabIndex = 5
        '
        'fgCat
        '
        Me.fgCat.AllowBigSelection = False
        Me.fgCat.AllowSelection = False
        Me.fgCat.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.fgCat.BackColorBkg = System.Drawing.SystemColors.Window
        Me.fgCat.BackColorFixed = System.Drawing.SystemColors.ActiveCaption
        Me.fgCat.BackColorSel = System.Drawing.SystemColors.GradientActiveCaption
        Me.fgCat.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.None
        Me.fgCat.ColumnInfo = "10,0,0,0,0,105,Columns:"
        Me.fgCat.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.fgCat.ExplorerBar = C1.Win.C1FlexGrid.Classic.ExplorerBarSettings.flexExNone
        Me.fgCat.ExtendLastCol = True
        Me.fgCat.FixedCols = 0
        Me.fgCat.FixedRows = 0
        Me.fgCat.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None
        Me.fgCat.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.fgCat.ForeColorFixed = System.Drawing.SystemColors.ActiveCaptionText
        Me.fgCat.ForeColorSel = System.Drawing.SystemColors.WindowText
        Me.fgCat.GridColor = System.Drawing.Color.Transparent
        Me.fgCat.GridColorFixed = System.Drawing.Color.SteelBlue
        Me.fgCat.GridLinesFixed = C1.Win.C1FlexGrid.Classic.GridStyleSettings.flexGridFlat
        Me.fgCat.Location = New System.Drawing.Point(0, 0)
        Me.fgCat.Name = "fgCat"
        Me.fgCat.NodeClosedPicture = Nothing
        Me.fgCat.NodeOpenPicture = Nothing
        Me.fgCat.OutlineBar = C1.Win.C1FlexGrid.Classic.OutlineBarSettings.flexOutlineBarNone
        Me.fgCat.OutlineCol = 0
        Me.fgCat.SheetBorder = System.Drawing.SystemColors.Window
        Me.fgCat.Size = New System.Drawing.Size(337, 266)
        Me.fgCat.StyleInfo = resources.GetString("fgCat.StyleInfo")
        Me.fgCat.TabIndex = 5
        Me.fgCat.Tree.Column = 0
        Me.fgCat.Tree.Style = C1.Win.C1FlexGrid.TreeStyleFlags.None
        Me.fgCat.TreeColor = System.Drawing.Color.DarkGray
        '
        'fraViewCat
        '
        Me.fraViewCat.Controls.Add(Me.fra1)
        Me.fraViewCat.Controls.Add(Me.fra0)
        Me.fraViewCat.Location = New System.Drawing.Point(3, 10)
        Me.fraViewCat.Name = "fraViewCat"
        Me.fraViewCat.Size = New System.Drawing.Size(205, 238)
        Me.fraViewCat.TabIndex = 5
        Me.fraViewCat.TabStop = False
        Me.fraViewCat.Text = "Kategorienfilter"
        '
        'fra1
        '
        Me.fra1.Controls.Add(Me.optNotInList)
        Me.fra1.Controls.Add(Me.optInList)
        Me.fra1.Controls.Add(Me.optInListAll)
        Me.fra1.Location = New System.Drawing.Point(6, 110)
        Me.fra1.Name = "fra1"
        Me.fra1.Size = New System.Drawing.Size(190, 85)
        Me.fra1.TabIndex = 5
        Me.fra1.TabStop = False
        '
        'optNotInList
        '
        Me.optNotInList.Location = New System.Drawing.Point(6, 60)
        Me.optNotInList.Name = "optNotInList"
        Me.optNotInList.Size = New System.Drawing.Size(170, 18)
        Me.optNotInList.TabIndex = 0
        Me.optNotInList.TabStop = True
        Me.optNotInList.Text = "Nicht in Kategorienliste"
        Me.optNotInList.UseVisualStyleBackColor = True
        '
        'optInList
        '
        Me.optInList.Location = New System.Drawing.Point(6, 36)
        Me.optInList.Name = "optInList"
        Me.optInList.Size = New System.Drawing.Size(170, 18)
        Me.optInList.TabIndex = 0
        Me.optInList.TabStop = True
        Me.optInList.Text = "In Kategorienliste"
        Me.optInList.UseVisualStyleBackColor = True
        '
        'optInListAll
        '
        Me.optInListAll.Location = New System.Drawing.Point(6, 12)
        Me.optInListAll.Name = "optInListAll"
        Me.optInListAll.Size = New System.Drawing.Size(170, 18)
        Me.optInListAll.TabIndex = 0
        Me.optInListAll.TabStop = True
        Me.optInListAll.Text = "Alle"
        Me.optInListAll.UseVisualStyleBackColor = True
        '
        'fra0
        '
        Me.fra0.Controls.Add(Me.optNotInUse)
        Me.fra0.Controls.Add(Me.optInUse)
        Me.fra0.Controls.Add(Me.optInUseAll)
        Me.fra0.Location = New System.Drawing.Point(6, 15)
        Me.fra0.Name = "fra0"
        Me.fra0.Size = New System.Drawing.Size(190, 85)
        Me.fra0.TabIndex = 4
        Me.fra0.TabStop = False
        '
        'optNotInUse
        '
        Me.optNotInUse.Location = New System.Drawing.Point(6, 60)
        Me.optNotInUse.Name = "optNotInUse"
        Me.optNotInUse.Size = New System.Drawing.Size(170, 18)
        Me.optNotInUse.TabIndex = 0
        Me.optNotInUse.TabStop = True
        Me.optNotInUse.Text = "Nicht in Verwendung"
        Me.optNotInUse.UseVisualStyleBackColor = True
        '
        'optInUse
        '
        Me.optInUse.Location = New System.Drawing.Point(6, 36)
        Me.optInUse.Name = "optInUse"
        Me.optInUse.Size = New System.Drawing.Size(170, 18)
        Me.optInUse.TabIndex = 0
        Me.optInUse.TabStop = True
        Me.optInUse.Text = "In Verwendung"
        Me.optInUse.UseVisualStyleBackColor = True
        '
        'optInUseAll
        '
        Me.optInUseAll.Location = New System.Drawing.Point(6, 12)
        Me.optInUseAll.Name = "optInUseAll"
        Me.optInUseAll.Size = New System.Drawing.Size(170, 18)
        Me.optInUseAll.TabIndex = 0
        Me.optInUseAll.TabStop = True
        Me.optInUseAll.Text = "Alle"
        Me.optInUseAll.UseVisualStyleBackColor = True
        '
        'fraViewItem
        '
        Me.fraViewItem.Controls.Add(Me.udFilterCatCount)
        Me.fraViewItem.Controls.Add(Me.lstItemFilter)
        Me.fraViewItem.Controls.Add(Me.cboCompareCatCount)
        Me.fraViewItem.Controls.Add(Me.Label5)
        Me.fraViewItem.Location = New System.Drawing.Point(214, 10)
        Me.fraViewItem.Name = "fraViewItem"
        Me.fraViewItem.Size = New System.Drawing.Size(158, 238)
        Me.fraViewItem.TabIndex = 4
        Me.fraViewItem.TabStop = False
        Me.fraViewItem.Text = "Elementfilter"
        '
        'udFilterCatCount
        '
        Me.udFilterCatCount.Location = New System.Drawing.Point(112, 207)
        Me.udFilterCatCount.Maximum = New Decimal(New Integer() {99, 0, 0, 0})
        Me.udFilterCatCount.Name = "udFilterCatCount"
        Me.udFilterCatCount.Size = New System.Drawing.Size(40, 22)
        Me.udFilterCatCount.TabIndex = 5
        Me.udFilterCatCount.Value = New Decimal(New Integer() {99, 0, 0, 0})
        '
        'lstItemFilter
        '
        Me.lstItemFilter.CheckOnClick = True
        Me.lstItemFilter.FormattingEnabled = True
        Me.lstItemFilter.HorizontalScrollbar = True
        Me.lstItemFilter.Location = New System.Drawing.Point(6, 20)
        Me.lstItemFilter.Name = "lstItemFilter"
        Me.lstItemFilter.Size = New System.Drawing.Size(146, 157)
        Me.lstItemFilter.TabIndex = 4
        '
        'cboCompareCatCount
        '
        Me.cboCompareCatCount.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCompareCatCount.FormattingEnabled = True
        Me.cboCompareCatCount.Location = New System.Drawing.Point(6, 207)
        Me.cboCompareCatCount.Name = "cboCompareCatCount"
        Me.cboCompareCatCount.Size = New System.Drawing.Size(105, 22)
        Me.cboCompareCatCount.TabIndex = 2
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(6, 186)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(143, 18)
        Me.Label5.TabIndex = 1
        Me.Label5.Tag = ""
        Me.Label5.Text = "Anzahl Kategorien"
        '
        'fgItem
        '
        Me.fgItem.AllowBigSelection = False
        Me.fgItem.AllowSelection = False
        Me.fgItem.AllowUserResizing = C1.Win.C1FlexGrid.Classic.AllowUserResizeSettings.flexResizeNone
        Me.fgItem.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.fgItem.BackColorBkg = System.Drawing.SystemColors.Window
        Me.fgItem.BackColorFixed = System.Drawing.SystemColors.ActiveCaption
        Me.fgItem.BackColorSel = System.Drawing.SystemColors.GradientActiveCaption
        Me.fgItem.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.None
        Me.fgItem.ColumnInfo = "10,0,0,0,0,105,Columns:"
        Me.fgItem.ExplorerBar = C1.Win.C1FlexGrid.Classic.ExplorerBarSettings.flexExNone
        Me.fgItem.ExtendLastCol = True
        Me.fgItem.FixedCols = 0
        Me.fgItem.FixedRows = 0
        Me.fgItem.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None
        Me.fgItem.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.fgItem.ForeColorFixed = System.Drawing.SystemColors.ActiveCaptionText
        Me.fgItem.ForeColorSel = System.Drawing.SystemColors.WindowText
        Me.fgItem.GridColor = System.Drawing.Color.Transparent
        Me.fgItem.GridColorFixed = System.Drawing.Color.SteelBlue
        Me.fgItem.GridLinesFixed = C1.Win.C1FlexGrid.Classic.GridStyleSettings.flexGridFlat
        Me.fgItem.Location = New System.Drawing.Point(0, 0)
        Me.fgItem.Name = "fgItem"
        Me.fgItem.NodeClosedPicture = Nothing
        Me.fgItem.NodeOpenPicture = Nothing
        Me.fgItem.OutlineBar = C1.Win.C1FlexGrid.Classic.OutlineBarSettings.flexOutlineBarNone
        Me.fgItem.OutlineCol = 0
        Me.fgItem.SheetBorder = System.Drawing.SystemColors.Window
        Me.fgItem.Size = New System.Drawing.Size(714, 159)
        Me.fgItem.StyleInfo = resources.GetString("fgItem.StyleInfo")
        Me.fgItem.TabIndex = 6
        Me.fgItem.Tree.Column = 0
        Me.fgItem.Tree.Style = C1.Win.C1FlexGrid.TreeStyleFlags.None
        Me.fgItem.TreeColor = System.Drawing.Color.DarkGray
        '
        'ctxItem
        '
        Me.ctxItem.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ctxOpenItem, Me.ToolStripSeparator11, Me.ctxAssign, Me.ctxUnassign, Me.ToolStripSeparator16, Me.ctxCancelItem})
        Me.ctxItem.Name = "ContextMenuStrip1"
        Me.ctxItem.Size = New System.Drawing.Size(187, 104)
        Me.ctxItem.Text = "ContextMenuStrip1"
        '
        'ctxOpenItem
        '
        Me.ctxOpenItem.Name = "ctxOpenItem"
        Me.ctxOpenItem.Size = New System.Drawing.Size(186, 22)
        Me.ctxOpenItem.Text = "Öffnen"
        '
        'ToolStripSeparator11
        '
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        Me.ToolStripSeparator11.Size = New System.Drawing.Size(183, 6)
        '
        'ctxAssign
        '
        Me.ctxAssign.Name = "ctxAssign"
        Me.ctxAssign.Size = New System.Drawing.Size(186, 22)
        Me.ctxAssign.Text = "Zuweisen"
        '
        'ctxUnassign
        '
        Me.ctxUnassign.Name = "ctxUnassign"
        Me.ctxUnassign.Size = New System.Drawing.Size(186, 22)
        Me.ctxUnassign.Text = "Zuweisung entfernen"
        '
        'ToolStripSeparator16
        '
        Me.ToolStripSeparator16.Name = "ToolStripSeparator16"
        Me.ToolStripSeparator16.Size = New System.Drawing.Size(183, 6)
        '
        'ctxCancelItem
        '
        Me.ctxCancelItem.Name = "ctxCancelItem"
        Me.ctxCancelItem.Size = New System.Drawing.Size(186, 22)
        Me.ctxCancelItem.Text = "Abbrechen"
        '
        'ctxCat
        '
        Me.ctxCat.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ctxAddML, Me.ctxEdit, Me.ctxDelete, Me.ToolStripSeparator17, Me.ctxCancelCat})
        Me.ctxCat.Name = "ctxCat"
        Me.ctxCat.Size = New System.Drawing.Size(237, 98)
        '
        'ctxAddML
        '
        Me.ctxAddML.Name = "ctxAddML"
        Me.ctxAddML.Size = New System.Drawing.Size(236, 22)
        Me.ctxAddML.Text = "Zur Kategorienliste hinzufügen"
        '
        'ctxEdit
        '
        Me.ctxEdit.Name = "ctxEdit"
        Me.ctxEdit.Size = New System.Drawing.Size(236, 22)
        Me.ctxEdit.Text = "Bearbeiten"
        '
        'ctxDelete
        '
        Me.ctxDelete.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ctxDelFromItem, Me.ctxDelFromML})
        Me.ctxDelete.Name = "ctxDelete"
        Me.ctxDelete.Size = New System.Drawing.Size(236, 22)
        Me.ctxDelete.Text = "Löschen"
        '
        'ctxDelFromItem
        '
        Me.ctxDelFromItem.Name = "ctxDelFromItem"
        Me.ctxDelFromItem.Size = New System.Drawing.Size(165, 22)
        Me.ctxDelFromItem.Text = "Aus Item löschen"
        '
        'ctxDelFromML
        '
        Me.ctxDelFromML.Name = "ctxDelFromML"
        Me.ctxDelFromML.Size = New System.Drawing.Size(165, 22)
        Me.ctxDelFromML.Text = "Aus ML löschen"
        '
        'ToolStripSeparator17
        '
        Me.ToolStripSeparator17.Name = "ToolStripSeparator17"
        Me.ToolStripSeparator17.Size = New System.Drawing.Size(233, 6)
        '
        'ctxCancelCat
        '
        Me.ctxCancelCat.Name = "ctxCancelCat"
        Me.ctxCancelCat.Size = New System.Drawing.Size(236, 22)
        Me.ctxCancelCat.Text = "Abbrechen"
        '
        'ctxDrop
        '
        Me.ctxDrop.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ctxCopyItem, Me.ctxMoveItem, Me.ToolStripSeparator19, Me.ctxCancelDragDrop})
        Me.ctxDrop.Name = "ctxDrop"
        Me.ctxDrop.Size = New System.Drawing.Size(139, 76)
        Me.ctxDrop.Text = "ctxDrop"
        '
        'ctxCopyItem
        '
        Me.ctxCopyItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ctxCopyItem.Name = "ctxCopyItem"
        Me.ctxCopyItem.Size = New System.Drawing.Size(138, 22)
        Me.ctxCopyItem.Text = "Kopieren"
        '
        'ctxMoveItem
        '
        Me.ctxMoveItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ctxMoveItem.Name = "ctxMoveItem"
        Me.ctxMoveItem.Size = New System.Drawing.Size(138, 22)
        Me.ctxMoveItem.Text = "Verschieben"
        '
        'ToolStripSeparator19
        '
        Me.ToolStripSeparator19.Name = "ToolStripSeparator19"
        Me.ToolStripSeparator19.Size = New System.Drawing.Size(135, 6)
        '
        'ctxCancelDragDrop
        '
        Me.ctxCancelDragDrop.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ctxCancelDragDrop.Name = "ctxCancelDragDrop"
        Me.ctxCancelDragDrop.Size = New System.Drawing.Size(138, 22)
        Me.ctxCancelDragDrop.Text = "Abbrechen"
        '
        'imlOutlookItems
        '
        Me.imlOutlookItems.ImageStream = CType(resources.GetObject("imlOutlookItems.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imlOutlookItems.TransparentColor = System.Drawing.Color.Transparent
        Me.imlOutlookItems.Images.SetKeyName(0, "Appointment")
        Me.imlOutlookItems.Images.SetKeyName(1, "Contact")
        Me.imlOutlookItems.Images.SetKeyName(2, "Distlist")
        Me.imlOutlookItems.Images.SetKeyName(3, "Journal")
        Me.imlOutlookItems.Images.SetKeyName(4, "Mail")
        Me.imlOutlookItems.Images.SetKeyName(5, "Note")
        Me.imlOutlookItems.Images.SetKeyName(6, "PersFolder")
        Me.imlOutlookItems.Images.SetKeyName(7, "Post")
        Me.imlOutlookItems.Images.SetKeyName(8, "Task")
        '
        'imlCheckMark
        '
        Me.imlCheckMark.ImageStream = CType(resources.GetObject("imlCheckMark.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imlCheckMark.TransparentColor = System.Drawing.Color.Transparent
        Me.imlCheckMark.Images.SetKeyName(0, "1")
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
        'imlToolbar
        '
        Me.imlToolbar.ImageStream = CType(resources.GetObject("imlToolbar.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imlToolbar.TransparentColor = System.Drawing.Color.Transparent
        Me.imlToolbar.Images.SetKeyName(0, "filter")
        Me.imlToolbar.Images.SetKeyName(1, "arrow_redo")
        Me.imlToolbar.Images.SetKeyName(2, "arrow_refresh")
        Me.imlToolbar.Images.SetKeyName(3, "arrow_undo")
        Me.imlToolbar.Images.SetKeyName(4, "printer")
        Me.imlToolbar.Images.SetKeyName(5, "wrench")
        Me.imlToolbar.Images.SetKeyName(6, "email_open_image")
        Me.imlToolbar.Images.SetKeyName(7, "page_export")
        Me.imlToolbar.Images.SetKeyName(8, "page_import")
        Me.imlToolbar.Images.SetKeyName(9, "folder")
        Me.imlToolbar.Images.SetKeyName(10, "folder_edit")
        Me.imlToolbar.Images.SetKeyName(11, "folder_close")
        Me.imlToolbar.Images.SetKeyName(12, "folder_open")
        Me.imlToolbar.Images.SetKeyName(13, "cat_add")
        Me.imlToolbar.Images.SetKeyName(14, "cat_assign")
        Me.imlToolbar.Images.SetKeyName(15, "cat_delete")
        Me.imlToolbar.Images.SetKeyName(16, "cat_edit")
        Me.imlToolbar.Images.SetKeyName(17, "cat_find")
        Me.imlToolbar.Images.SetKeyName(18, "cat_unassign")
        Me.imlToolbar.Images.SetKeyName(19, "disk")
        Me.imlToolbar.Images.SetKeyName(20, "masterlist")
        Me.imlToolbar.Images.SetKeyName(21, "group")
        '
        'mnuMapFolders
        '
        Me.mnuMapFolders.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.mnuMapFolders.Name = "mnuMapFolders"
        Me.mnuMapFolders.Size = New System.Drawing.Size(232, 22)
        Me.mnuMapFolders.Text = "Mapping Ordner->Kategorien"
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(722, 512)
        Me.Controls.Add(Me.Toolbar)
        Me.Controls.Add(Me.Menubar)
        Me.Controls.Add(Me.spOuter)
        Me.Controls.Add(Me.Statusbar)
        Me.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.Menubar
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = ""
        Me.Text = "Eigenschaft hinzufügen"
        Me.Menubar.ResumeLayout(False)
        Me.Menubar.PerformLayout()
        Me.Toolbar.ResumeLayout(False)
        Me.Toolbar.PerformLayout()
        Me.Statusbar.ResumeLayout(False)
        Me.Statusbar.PerformLayout()
        Me.spOuter.Panel1.ResumeLayout(False)
        Me.spOuter.Panel2.ResumeLayout(False)
        CType(Me.spOuter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spOuter.ResumeLayout(False)
        Me.spInner.Panel1.ResumeLayout(False)
        Me.spInner.Panel2.ResumeLayout(False)
        CType(Me.spInner, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spInner.ResumeLayout(False)
        CType(Me.fgCat, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraViewCat.ResumeLayout(False)
        Me.fra1.ResumeLayout(False)
        Me.fra0.ResumeLayout(False)
        Me.fraViewItem.ResumeLayout(False)
        CType(Me.udFilterCatCount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fgItem, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ctxItem.ResumeLayout(False)
        Me.ctxCat.ResumeLayout(False)
        Me.ctxDrop.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class

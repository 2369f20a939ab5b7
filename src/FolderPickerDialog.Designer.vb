<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FolderPickerDialog
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FolderPickerDialog))
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.fg = New C1.Win.C1FlexGrid.Classic.C1FlexGridClassic()
        Me.chkSubfolder = New System.Windows.Forms.CheckBox()
        Me.cmdReset = New System.Windows.Forms.Button()
        Me.FolderIcons = New System.Windows.Forms.ImageList(Me.components)
        Me.lblCount = New System.Windows.Forms.Label()
        CType(Me.fg, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(302, 46)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(109, 28)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Tag = ""
        Me.cmdCancel.Text = "Abbrechen"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(302, 12)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(109, 28)
        Me.cmdOK.TabIndex = 2
        Me.cmdOK.Tag = ""
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'fg
        '
        Me.fg.AllowBigSelection = False
        Me.fg.AllowSelection = False
        Me.fg.AllowUserResizing = C1.Win.C1FlexGrid.Classic.AllowUserResizeSettings.None
        Me.fg.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fg.BackColorBkg = System.Drawing.SystemColors.Window
        Me.fg.BackColorFixed = System.Drawing.SystemColors.Window
        Me.fg.BackColorSel = System.Drawing.SystemColors.GradientActiveCaption
        Me.fg.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.None
        Me.fg.ColumnInfo = "10,0,0,0,0,105,Columns:"
        Me.fg.Editable = C1.Win.C1FlexGrid.Classic.EditableSettings.KbdMouse
        Me.fg.ExplorerBar = C1.Win.C1FlexGrid.Classic.ExplorerBarSettings.None
        Me.fg.ExtendLastCol = True
        Me.fg.FixedCols = 0
        Me.fg.FixedRows = 0
        Me.fg.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None
        Me.fg.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.fg.ForeColorFixed = System.Drawing.SystemColors.Window
        Me.fg.ForeColorSel = System.Drawing.SystemColors.WindowText
        Me.fg.GridColor = System.Drawing.Color.Transparent
        Me.fg.GridColorFixed = System.Drawing.Color.Transparent
        Me.fg.GridLinesFixed = C1.Win.C1FlexGrid.Classic.GridStyleSettings.Flat
        Me.fg.Location = New System.Drawing.Point(6, 12)
        Me.fg.Name = "fg"
        Me.fg.NodeClosedPicture = Nothing
        Me.fg.NodeOpenPicture = Nothing
        Me.fg.OutlineBar = C1.Win.C1FlexGrid.Classic.OutlineBarSettings.None
        Me.fg.OutlineCol = 0
        Me.fg.SheetBorder = System.Drawing.SystemColors.Window
        Me.fg.Size = New System.Drawing.Size(278, 303)
        Me.fg.StyleInfo = resources.GetString("fg.StyleInfo")
        Me.fg.TabIndex = 0
        Me.fg.Tree.Column = 0
        Me.fg.Tree.Style = C1.Win.C1FlexGrid.TreeStyleFlags.None
        Me.fg.TreeColor = System.Drawing.Color.DarkGray
        '
        'chkSubfolder
        '
        Me.chkSubfolder.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkSubfolder.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.chkSubfolder.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkSubfolder.Location = New System.Drawing.Point(302, 123)
        Me.chkSubfolder.Name = "chkSubfolder"
        Me.chkSubfolder.Size = New System.Drawing.Size(105, 36)
        Me.chkSubfolder.TabIndex = 1
        Me.chkSubfolder.Text = "Inklusive Unterordner"
        Me.chkSubfolder.UseVisualStyleBackColor = True
        '
        'cmdReset
        '
        Me.cmdReset.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdReset.Location = New System.Drawing.Point(302, 80)
        Me.cmdReset.Name = "cmdReset"
        Me.cmdReset.Size = New System.Drawing.Size(109, 28)
        Me.cmdReset.TabIndex = 4
        Me.cmdReset.Tag = ""
        Me.cmdReset.Text = "Zurücksetzen"
        Me.cmdReset.UseVisualStyleBackColor = True
        '
        'FolderIcons
        '
        Me.FolderIcons.ImageStream = CType(resources.GetObject("FolderIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.FolderIcons.TransparentColor = System.Drawing.Color.Transparent
        Me.FolderIcons.Images.SetKeyName(0, "Calendar")
        Me.FolderIcons.Images.SetKeyName(1, "Contacts")
        Me.FolderIcons.Images.SetKeyName(2, "DeletedItems")
        Me.FolderIcons.Images.SetKeyName(3, "Drafts")
        Me.FolderIcons.Images.SetKeyName(4, "ExtraDataStore")
        Me.FolderIcons.Images.SetKeyName(5, "Folder")
        Me.FolderIcons.Images.SetKeyName(6, "Inbox")
        Me.FolderIcons.Images.SetKeyName(7, "Journal")
        Me.FolderIcons.Images.SetKeyName(8, "Junk")
        Me.FolderIcons.Images.SetKeyName(9, "MainMailboxStore")
        Me.FolderIcons.Images.SetKeyName(10, "Notes")
        Me.FolderIcons.Images.SetKeyName(11, "Outbox")
        Me.FolderIcons.Images.SetKeyName(12, "RSSFeeds")
        Me.FolderIcons.Images.SetKeyName(13, "SearchFolder")
        Me.FolderIcons.Images.SetKeyName(14, "SentItems")
        Me.FolderIcons.Images.SetKeyName(15, "SyncIssuesConflicts")
        Me.FolderIcons.Images.SetKeyName(16, "SyncIssuesFailures")
        Me.FolderIcons.Images.SetKeyName(17, "Tasks")
        '
        'lblCount
        '
        Me.lblCount.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCount.AutoEllipsis = True
        Me.lblCount.Location = New System.Drawing.Point(299, 290)
        Me.lblCount.Name = "lblCount"
        Me.lblCount.Size = New System.Drawing.Size(112, 25)
        Me.lblCount.TabIndex = 5
        Me.lblCount.Text = "Label1"
        Me.lblCount.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FolderPickerDialog
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(419, 327)
        Me.Controls.Add(Me.lblCount)
        Me.Controls.Add(Me.chkSubfolder)
        Me.Controls.Add(Me.fg)
        Me.Controls.Add(Me.cmdReset)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "FolderPickerDialog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = ""
        Me.Text = "Eigenschaft hinzufügen"
        CType(Me.fg, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents fg As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
    Friend WithEvents chkSubfolder As System.Windows.Forms.CheckBox
    Friend WithEvents cmdReset As System.Windows.Forms.Button
    Friend WithEvents FolderIcons As System.Windows.Forms.ImageList
    Friend WithEvents lblCount As System.Windows.Forms.Label
End Class

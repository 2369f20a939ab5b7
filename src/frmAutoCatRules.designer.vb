<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAutoCatRules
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAutoCatRules))
        Me.lbl = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.fg = New C1.Win.C1FlexGrid.Classic.C1FlexGridClassic()
        Me.cmdSelectAll = New System.Windows.Forms.Button()
        Me.cmdSelectNone = New System.Windows.Forms.Button()
        Me.optAll = New System.Windows.Forms.RadioButton()
        Me.optSelected = New System.Windows.Forms.RadioButton()
        Me.optNotSelected = New System.Windows.Forms.RadioButton()
        CType(Me.fg, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lbl
        '
        Me.lbl.Location = New System.Drawing.Point(9, 9)
        Me.lbl.Name = "lbl"
        Me.lbl.Size = New System.Drawing.Size(362, 39)
        Me.lbl.TabIndex = 0
        Me.lbl.Tag = ""
        Me.lbl.Text = "&Wählen Sie die Regeln aus, die nach der automatischen Kategorisierung ausgeführt " & _
    "werden sollen:"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(279, 244)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(92, 28)
        Me.cmdCancel.TabIndex = 8
        Me.cmdCancel.Tag = ""
        Me.cmdCancel.Text = "Abbrechen"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(181, 244)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(92, 28)
        Me.cmdOK.TabIndex = 7
        Me.cmdOK.Tag = ""
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'fg
        '
        Me.fg.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fg.BackColorBkg = System.Drawing.SystemColors.Window
        Me.fg.Cols = 2
        Me.fg.ColumnInfo = "2,0,0,0,0,105,Columns:"
        Me.fg.Editable = C1.Win.C1FlexGrid.Classic.EditableSettings.flexEDKbdMouse
        Me.fg.ExtendLastCol = True
        Me.fg.FixedCols = 0
        Me.fg.FixedRows = 0
        Me.fg.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.fg.ForeColorFixed = System.Drawing.SystemColors.Window
        Me.fg.GridColor = System.Drawing.Color.Black
        Me.fg.GridColorFixed = System.Drawing.SystemColors.Window
        Me.fg.GridLines = C1.Win.C1FlexGrid.Classic.GridStyleSettings.flexGridNone
        Me.fg.Location = New System.Drawing.Point(12, 51)
        Me.fg.Name = "fg"
        Me.fg.NodeClosedPicture = Nothing
        Me.fg.NodeOpenPicture = Nothing
        Me.fg.OutlineCol = -1
        Me.fg.ScrollOptions = CType(((C1.Win.C1FlexGrid.ScrollFlags.DelayedScroll Or C1.Win.C1FlexGrid.ScrollFlags.ShowScrollTips) _
            Or C1.Win.C1FlexGrid.ScrollFlags.ScrollByRowColumn), C1.Win.C1FlexGrid.ScrollFlags)
        Me.fg.SelectionMode = C1.Win.C1FlexGrid.Classic.SelModeSettings.flexSelectionListBox
        Me.fg.Size = New System.Drawing.Size(359, 154)
        Me.fg.StyleInfo = resources.GetString("fg.StyleInfo")
        Me.fg.TabIndex = 1
        Me.fg.TreeColor = System.Drawing.Color.DarkGray
        '
        'cmdSelectAll
        '
        Me.cmdSelectAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdSelectAll.Location = New System.Drawing.Point(12, 244)
        Me.cmdSelectAll.Name = "cmdSelectAll"
        Me.cmdSelectAll.Size = New System.Drawing.Size(70, 28)
        Me.cmdSelectAll.TabIndex = 5
        Me.cmdSelectAll.Tag = ""
        Me.cmdSelectAll.Text = "&Alle"
        Me.cmdSelectAll.UseVisualStyleBackColor = True
        '
        'cmdSelectNone
        '
        Me.cmdSelectNone.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdSelectNone.Location = New System.Drawing.Point(88, 244)
        Me.cmdSelectNone.Name = "cmdSelectNone"
        Me.cmdSelectNone.Size = New System.Drawing.Size(70, 28)
        Me.cmdSelectNone.TabIndex = 6
        Me.cmdSelectNone.Tag = ""
        Me.cmdSelectNone.Text = "&Keine"
        Me.cmdSelectNone.UseVisualStyleBackColor = True
        '
        'optAll
        '
        Me.optAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.optAll.AutoSize = True
        Me.optAll.Location = New System.Drawing.Point(12, 211)
        Me.optAll.Name = "optAll"
        Me.optAll.Size = New System.Drawing.Size(86, 18)
        Me.optAll.TabIndex = 2
        Me.optAll.TabStop = True
        Me.optAll.Text = "&Zeige alle"
        Me.optAll.UseVisualStyleBackColor = True
        '
        'optSelected
        '
        Me.optSelected.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.optSelected.AutoSize = True
        Me.optSelected.Location = New System.Drawing.Point(117, 211)
        Me.optSelected.Name = "optSelected"
        Me.optSelected.Size = New System.Drawing.Size(99, 18)
        Me.optSelected.TabIndex = 3
        Me.optSelected.TabStop = True
        Me.optSelected.Text = "Ausge&wählt"
        Me.optSelected.UseVisualStyleBackColor = True
        '
        'optNotSelected
        '
        Me.optNotSelected.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.optNotSelected.AutoSize = True
        Me.optNotSelected.Location = New System.Drawing.Point(237, 211)
        Me.optNotSelected.Name = "optNotSelected"
        Me.optNotSelected.Size = New System.Drawing.Size(134, 18)
        Me.optNotSelected.TabIndex = 4
        Me.optNotSelected.TabStop = True
        Me.optNotSelected.Text = "N&icht ausgewählt"
        Me.optNotSelected.UseVisualStyleBackColor = True
        '
        'frmAutoCatRules
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(383, 284)
        Me.Controls.Add(Me.optNotSelected)
        Me.Controls.Add(Me.optSelected)
        Me.Controls.Add(Me.optAll)
        Me.Controls.Add(Me.fg)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdSelectNone)
        Me.Controls.Add(Me.cmdSelectAll)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.lbl)
        Me.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(389, 312)
        Me.Name = "frmAutoCatRules"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = ""
        Me.Text = "Eigenschaft hinzufügen"
        CType(Me.fg, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lbl As System.Windows.Forms.Label
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents fg As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
    Friend WithEvents cmdSelectAll As System.Windows.Forms.Button
    Friend WithEvents cmdSelectNone As System.Windows.Forms.Button
    Friend WithEvents optAll As System.Windows.Forms.RadioButton
    Friend WithEvents optSelected As System.Windows.Forms.RadioButton
    Friend WithEvents optNotSelected As System.Windows.Forms.RadioButton
End Class

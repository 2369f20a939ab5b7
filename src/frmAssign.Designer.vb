<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAssign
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAssign))
        Me.lbl = New System.Windows.Forms.Label
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.fg = New C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
        Me.optAll = New System.Windows.Forms.RadioButton
        Me.optSelected = New System.Windows.Forms.RadioButton
        Me.optNotSelected = New System.Windows.Forms.RadioButton
        Me.imlColor = New System.Windows.Forms.ImageList(Me.components)
        CType(Me.fg, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lbl
        '
        Me.lbl.Location = New System.Drawing.Point(9, 9)
        Me.lbl.Name = "lbl"
        Me.lbl.Size = New System.Drawing.Size(113, 18)
        Me.lbl.TabIndex = 0
        Me.lbl.Tag = ""
        Me.lbl.Text = "Alle Ka&tegorien"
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
        Me.fg.BackColorFixed = System.Drawing.SystemColors.ActiveCaption
        Me.fg.BackColorSel = System.Drawing.SystemColors.GradientActiveCaption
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
        Me.fg.Location = New System.Drawing.Point(12, 30)
        Me.fg.Name = "fg"
        Me.fg.NodeClosedPicture = Nothing
        Me.fg.NodeOpenPicture = Nothing
        Me.fg.OutlineCol = -1
        Me.fg.ScrollOptions = CType(11, C1.Win.C1FlexGrid.ScrollFlags)
        Me.fg.SelectionMode = C1.Win.C1FlexGrid.Classic.SelModeSettings.flexSelectionListBox
        Me.fg.Size = New System.Drawing.Size(359, 175)
        Me.fg.StyleInfo = resources.GetString("fg.StyleInfo")
        Me.fg.TabIndex = 1
        Me.fg.TreeColor = System.Drawing.Color.DarkGray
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
        'frmAssign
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
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.lbl)
        Me.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(389, 312)
        Me.Name = "frmAssign"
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
    Friend WithEvents optAll As System.Windows.Forms.RadioButton
    Friend WithEvents optSelected As System.Windows.Forms.RadioButton
    Friend WithEvents optNotSelected As System.Windows.Forms.RadioButton
    Friend WithEvents imlColor As System.Windows.Forms.ImageList

End Class

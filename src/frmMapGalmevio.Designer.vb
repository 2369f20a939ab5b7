Imports C1.Win.C1FlexGrid.Classic

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMapGalmevio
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMapGalmevio))
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.fg = New C1.Win.C1FlexGrid.Classic.C1FlexGridClassic()
        Me.lblColor = New System.Windows.Forms.Label()
        Me.cmdRoot = New System.Windows.Forms.Button()
        Me.imlColor = New System.Windows.Forms.ImageList(Me.components)
        CType(Me.fg, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblInfo
        '
        Me.lblInfo.Location = New System.Drawing.Point(9, 280)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(357, 94)
        Me.lblInfo.TabIndex = 4
        Me.lblInfo.Tag = ""
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(279, 395)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(92, 28)
        Me.cmdCancel.TabIndex = 6
        Me.cmdCancel.Tag = ""
        Me.cmdCancel.Text = "Beenden"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(117, 395)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(156, 28)
        Me.cmdOK.TabIndex = 5
        Me.cmdOK.Tag = ""
        Me.cmdOK.Text = "&Kategorien erstellen"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'fg
        '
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
        Me.fg.Size = New System.Drawing.Size(359, 182)
        Me.fg.StyleInfo = resources.GetString("fg.StyleInfo")
        Me.fg.TabIndex = 1
        Me.fg.TreeColor = System.Drawing.Color.DarkGray
        '
        'lblColor
        '
        Me.lblColor.AutoSize = True
        Me.lblColor.Location = New System.Drawing.Point(9, 9)
        Me.lblColor.Name = "lblColor"
        Me.lblColor.Size = New System.Drawing.Size(103, 14)
        Me.lblColor.TabIndex = 0
        Me.lblColor.Tag = ""
        Me.lblColor.Text = "Farbzuweisung"
        '
        'cmdRoot
        '
        Me.cmdRoot.Location = New System.Drawing.Point(12, 231)
        Me.cmdRoot.Name = "cmdRoot"
        Me.cmdRoot.Size = New System.Drawing.Size(357, 28)
        Me.cmdRoot.TabIndex = 2
        Me.cmdRoot.Text = "Stammverzeichnis..."
        Me.cmdRoot.UseVisualStyleBackColor = True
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
        'frmMapGalmevio
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(382, 435)
        Me.Controls.Add(Me.cmdRoot)
        Me.Controls.Add(Me.fg)
        Me.Controls.Add(Me.lblColor)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.lblInfo)
        Me.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMapGalmevio"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = ""
        Me.Text = "Mapping von Ordnern zu Kategorien"
        CType(Me.fg, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents fg As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
    Friend WithEvents lblColor As System.Windows.Forms.Label
    Friend WithEvents cmdRoot As System.Windows.Forms.Button
    Friend WithEvents imlColor As System.Windows.Forms.ImageList

End Class

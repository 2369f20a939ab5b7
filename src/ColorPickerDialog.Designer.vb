<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ColorPickerDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ColorPickerDialog))
        Me.fg = New C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
        Me.imlColor = New System.Windows.Forms.ImageList(Me.components)
        Me.imlHover = New System.Windows.Forms.ImageList(Me.components)
        Me.imlSelected = New System.Windows.Forms.ImageList(Me.components)
        Me.imlSelectedHover = New System.Windows.Forms.ImageList(Me.components)
        CType(Me.fg, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'fg
        '
        Me.fg.AllowBigSelection = False
        Me.fg.AllowUserResizing = C1.Win.C1FlexGrid.Classic.AllowUserResizeSettings.flexResizeNone
        Me.fg.AutoResize = True
        Me.fg.BackColorBkg = System.Drawing.SystemColors.Window
        Me.fg.BackColorFixed = System.Drawing.SystemColors.Window
        Me.fg.BackColorSel = System.Drawing.SystemColors.Window
        Me.fg.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.None
        Me.fg.Cols = 5
        Me.fg.ColumnInfo = "5,0,0,0,0,105,Columns:"
        Me.fg.ExplorerBar = C1.Win.C1FlexGrid.Classic.ExplorerBarSettings.flexExNone
        Me.fg.FixedCols = 0
        Me.fg.FixedRows = 0
        Me.fg.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None
        Me.fg.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.fg.ForeColorSel = System.Drawing.SystemColors.WindowText
        Me.fg.GridColor = System.Drawing.Color.Black
        Me.fg.GridColorFixed = System.Drawing.Color.Black
        Me.fg.GridLines = C1.Win.C1FlexGrid.Classic.GridStyleSettings.flexGridNone
        Me.fg.GridLinesFixed = C1.Win.C1FlexGrid.Classic.GridStyleSettings.flexGridNone
        Me.fg.Location = New System.Drawing.Point(0, 0)
        Me.fg.Name = "fg"
        Me.fg.NodeClosedPicture = Nothing
        Me.fg.NodeOpenPicture = Nothing
        Me.fg.OutlineBar = C1.Win.C1FlexGrid.Classic.OutlineBarSettings.flexOutlineBarNone
        Me.fg.OutlineCol = -1
        Me.fg.Rows = 6
        Me.fg.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.fg.SheetBorder = System.Drawing.SystemColors.Window
        Me.fg.Size = New System.Drawing.Size(95, 127)
        Me.fg.StyleInfo = resources.GetString("fg.StyleInfo")
        Me.fg.TabIndex = 4
        Me.fg.Tree.Style = C1.Win.C1FlexGrid.TreeStyleFlags.None
        Me.fg.TreeColor = System.Drawing.Color.DarkGray
        '
        'imlColor
        '
        Me.imlColor.ImageStream = CType(resources.GetObject("imlColor.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imlColor.TransparentColor = System.Drawing.Color.Transparent
        Me.imlColor.Images.SetKeyName(0, "1.bmp")
        Me.imlColor.Images.SetKeyName(1, "2.bmp")
        Me.imlColor.Images.SetKeyName(2, "3.bmp")
        Me.imlColor.Images.SetKeyName(3, "4.bmp")
        Me.imlColor.Images.SetKeyName(4, "5.bmp")
        Me.imlColor.Images.SetKeyName(5, "6.bmp")
        Me.imlColor.Images.SetKeyName(6, "7.bmp")
        Me.imlColor.Images.SetKeyName(7, "8.bmp")
        Me.imlColor.Images.SetKeyName(8, "9.bmp")
        Me.imlColor.Images.SetKeyName(9, "10.bmp")
        Me.imlColor.Images.SetKeyName(10, "11.bmp")
        Me.imlColor.Images.SetKeyName(11, "12.bmp")
        Me.imlColor.Images.SetKeyName(12, "13.bmp")
        Me.imlColor.Images.SetKeyName(13, "14.bmp")
        Me.imlColor.Images.SetKeyName(14, "15.bmp")
        Me.imlColor.Images.SetKeyName(15, "16.bmp")
        Me.imlColor.Images.SetKeyName(16, "17.bmp")
        Me.imlColor.Images.SetKeyName(17, "18.bmp")
        Me.imlColor.Images.SetKeyName(18, "19.bmp")
        Me.imlColor.Images.SetKeyName(19, "20.bmp")
        Me.imlColor.Images.SetKeyName(20, "21.bmp")
        Me.imlColor.Images.SetKeyName(21, "22.bmp")
        Me.imlColor.Images.SetKeyName(22, "23.bmp")
        Me.imlColor.Images.SetKeyName(23, "24.bmp")
        Me.imlColor.Images.SetKeyName(24, "25.bmp")
        '
        'imlHover
        '
        Me.imlHover.ImageStream = CType(resources.GetObject("imlHover.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imlHover.TransparentColor = System.Drawing.Color.Transparent
        Me.imlHover.Images.SetKeyName(0, "1_hover.bmp")
        Me.imlHover.Images.SetKeyName(1, "2_hover.bmp")
        Me.imlHover.Images.SetKeyName(2, "3_hover.bmp")
        Me.imlHover.Images.SetKeyName(3, "4_hover.bmp")
        Me.imlHover.Images.SetKeyName(4, "5_hover.bmp")
        Me.imlHover.Images.SetKeyName(5, "6_hover.bmp")
        Me.imlHover.Images.SetKeyName(6, "7_hover.bmp")
        Me.imlHover.Images.SetKeyName(7, "8_hover.bmp")
        Me.imlHover.Images.SetKeyName(8, "9_hover.bmp")
        Me.imlHover.Images.SetKeyName(9, "10_hover.bmp")
        Me.imlHover.Images.SetKeyName(10, "11_hover.bmp")
        Me.imlHover.Images.SetKeyName(11, "12_hover.bmp")
        Me.imlHover.Images.SetKeyName(12, "13_hover.bmp")
        Me.imlHover.Images.SetKeyName(13, "14_hover.bmp")
        Me.imlHover.Images.SetKeyName(14, "15_hover.bmp")
        Me.imlHover.Images.SetKeyName(15, "16_hover.bmp")
        Me.imlHover.Images.SetKeyName(16, "17_hover.bmp")
        Me.imlHover.Images.SetKeyName(17, "18_hover.bmp")
        Me.imlHover.Images.SetKeyName(18, "19_hover.bmp")
        Me.imlHover.Images.SetKeyName(19, "20_hover.bmp")
        Me.imlHover.Images.SetKeyName(20, "21_hover.bmp")
        Me.imlHover.Images.SetKeyName(21, "22_hover.bmp")
        Me.imlHover.Images.SetKeyName(22, "23_hover.bmp")
        Me.imlHover.Images.SetKeyName(23, "24_hover.bmp")
        Me.imlHover.Images.SetKeyName(24, "25_hover.bmp")
        Me.imlHover.Images.SetKeyName(25, "none_hover.bmp")
        '
        'imlSelected
        '
        Me.imlSelected.ImageStream = CType(resources.GetObject("imlSelected.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imlSelected.TransparentColor = System.Drawing.Color.Transparent
        Me.imlSelected.Images.SetKeyName(0, "1_selected.bmp")
        Me.imlSelected.Images.SetKeyName(1, "2_selected.bmp")
        Me.imlSelected.Images.SetKeyName(2, "3_selected.bmp")
        Me.imlSelected.Images.SetKeyName(3, "4_selected.bmp")
        Me.imlSelected.Images.SetKeyName(4, "5_selected.bmp")
        Me.imlSelected.Images.SetKeyName(5, "6_selected.bmp")
        Me.imlSelected.Images.SetKeyName(6, "7_selected.bmp")
        Me.imlSelected.Images.SetKeyName(7, "8_selected.bmp")
        Me.imlSelected.Images.SetKeyName(8, "9_selected.bmp")
        Me.imlSelected.Images.SetKeyName(9, "10_selected.bmp")
        Me.imlSelected.Images.SetKeyName(10, "11_selected.bmp")
        Me.imlSelected.Images.SetKeyName(11, "12_selected.bmp")
        Me.imlSelected.Images.SetKeyName(12, "13_selected.bmp")
        Me.imlSelected.Images.SetKeyName(13, "14_selected.bmp")
        Me.imlSelected.Images.SetKeyName(14, "15_selected.bmp")
        Me.imlSelected.Images.SetKeyName(15, "16_selected.bmp")
        Me.imlSelected.Images.SetKeyName(16, "17_selected.bmp")
        Me.imlSelected.Images.SetKeyName(17, "18_selected.bmp")
        Me.imlSelected.Images.SetKeyName(18, "19_selected.bmp")
        Me.imlSelected.Images.SetKeyName(19, "20_selectedhover.bmp")
        Me.imlSelected.Images.SetKeyName(20, "21_selectedhover.bmp")
        Me.imlSelected.Images.SetKeyName(21, "22_selectedhover.bmp")
        Me.imlSelected.Images.SetKeyName(22, "23_selectedhover.bmp")
        Me.imlSelected.Images.SetKeyName(23, "24_selectedhover.bmp")
        Me.imlSelected.Images.SetKeyName(24, "25_selectedhover.bmp")
        Me.imlSelected.Images.SetKeyName(25, "none_selected.bmp")
        '
        'imlSelectedHover
        '
        Me.imlSelectedHover.ImageStream = CType(resources.GetObject("imlSelectedHover.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imlSelectedHover.TransparentColor = System.Drawing.Color.Transparent
        Me.imlSelectedHover.Images.SetKeyName(0, "1_selectedhover.bmp")
        Me.imlSelectedHover.Images.SetKeyName(1, "2_selectedhover.bmp")
        Me.imlSelectedHover.Images.SetKeyName(2, "3_selectedhover.bmp")
        Me.imlSelectedHover.Images.SetKeyName(3, "4_selectedhover.bmp")
        Me.imlSelectedHover.Images.SetKeyName(4, "5_selectedhover.bmp")
        Me.imlSelectedHover.Images.SetKeyName(5, "6_selectedhover.bmp")
        Me.imlSelectedHover.Images.SetKeyName(6, "7_selectedhover.bmp")
        Me.imlSelectedHover.Images.SetKeyName(7, "8_selectedhover.bmp")
        Me.imlSelectedHover.Images.SetKeyName(8, "9_selectedhover.bmp")
        Me.imlSelectedHover.Images.SetKeyName(9, "10_selectedhover.bmp")
        Me.imlSelectedHover.Images.SetKeyName(10, "11_selectedhover.bmp")
        Me.imlSelectedHover.Images.SetKeyName(11, "12_selectedhover.bmp")
        Me.imlSelectedHover.Images.SetKeyName(12, "13_selectedhover.bmp")
        Me.imlSelectedHover.Images.SetKeyName(13, "14_selectedhover.bmp")
        Me.imlSelectedHover.Images.SetKeyName(14, "15_selectedhover.bmp")
        Me.imlSelectedHover.Images.SetKeyName(15, "16_selectedhover.bmp")
        Me.imlSelectedHover.Images.SetKeyName(16, "17_selectedhover.bmp")
        Me.imlSelectedHover.Images.SetKeyName(17, "18_selectedhover.bmp")
        Me.imlSelectedHover.Images.SetKeyName(18, "19_selectedhover.bmp")
        Me.imlSelectedHover.Images.SetKeyName(19, "20_selectedhover.bmp")
        Me.imlSelectedHover.Images.SetKeyName(20, "21_selectedhover.bmp")
        Me.imlSelectedHover.Images.SetKeyName(21, "22_selectedhover.bmp")
        Me.imlSelectedHover.Images.SetKeyName(22, "23_selectedhover.bmp")
        Me.imlSelectedHover.Images.SetKeyName(23, "24_selectedhover.bmp")
        Me.imlSelectedHover.Images.SetKeyName(24, "25_selectedhover.bmp")
        Me.imlSelectedHover.Images.SetKeyName(25, "none_hover.bmp")
        '
        'ColorPickerDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(95, 127)
        Me.ControlBox = False
        Me.Controls.Add(Me.fg)
        Me.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.MaximumSize = New System.Drawing.Size(95, 127)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(95, 127)
        Me.Name = "ColorPickerDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.TopMost = True
        CType(Me.fg, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents fg As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
    Friend WithEvents imlColor As System.Windows.Forms.ImageList
    Friend WithEvents imlHover As System.Windows.Forms.ImageList
    Friend WithEvents imlSelected As System.Windows.Forms.ImageList
    Friend WithEvents imlSelectedHover As System.Windows.Forms.ImageList
End Class

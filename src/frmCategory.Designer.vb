<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCategory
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCategory))
        Me.lbl = New System.Windows.Forms.Label()
        Me.txtNew = New System.Windows.Forms.TextBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdColor = New System.Windows.Forms.Button()
        Me.picColor = New System.Windows.Forms.PictureBox()
        Me.chkMasterlist = New System.Windows.Forms.CheckBox()
        Me.chkPrivate = New System.Windows.Forms.CheckBox()
        Me.picMixed = New System.Windows.Forms.PictureBox()
        CType(Me.picColor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picMixed, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lbl
        '
        Me.lbl.Location = New System.Drawing.Point(9, 9)
        Me.lbl.Name = "lbl"
        Me.lbl.Size = New System.Drawing.Size(113, 18)
        Me.lbl.TabIndex = 0
        Me.lbl.Tag = ""
        Me.lbl.Text = "&Name"
        '
        'txtNew
        '
        Me.txtNew.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNew.Location = New System.Drawing.Point(12, 30)
        Me.txtNew.Name = "txtNew"
        Me.txtNew.Size = New System.Drawing.Size(336, 22)
        Me.txtNew.TabIndex = 1
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(256, 107)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(92, 28)
        Me.cmdCancel.TabIndex = 10
        Me.cmdCancel.Tag = ""
        Me.cmdCancel.Text = "Abbrechen"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(158, 107)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(92, 28)
        Me.cmdOK.TabIndex = 9
        Me.cmdOK.Tag = ""
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdColor
        '
        Me.cmdColor.Location = New System.Drawing.Point(12, 107)
        Me.cmdColor.Name = "cmdColor"
        Me.cmdColor.Size = New System.Drawing.Size(92, 28)
        Me.cmdColor.TabIndex = 4
        Me.cmdColor.Text = "&Farbe"
        Me.cmdColor.UseVisualStyleBackColor = True
        '
        'picColor
        '
        Me.picColor.Location = New System.Drawing.Point(110, 113)
        Me.picColor.Name = "picColor"
        Me.picColor.Size = New System.Drawing.Size(16, 16)
        Me.picColor.TabIndex = 12
        Me.picColor.TabStop = False
        '
        'chkMasterlist
        '
        Me.chkMasterlist.AutoSize = True
        Me.chkMasterlist.Location = New System.Drawing.Point(12, 60)
        Me.chkMasterlist.Name = "chkMasterlist"
        Me.chkMasterlist.Size = New System.Drawing.Size(240, 18)
        Me.chkMasterlist.TabIndex = 2
        Me.chkMasterlist.Text = "In &Hauptkategorienliste eintragen"
        Me.chkMasterlist.UseVisualStyleBackColor = True
        '
        'chkPrivate
        '
        Me.chkPrivate.Location = New System.Drawing.Point(273, 61)
        Me.chkPrivate.Name = "chkPrivate"
        Me.chkPrivate.Size = New System.Drawing.Size(73, 17)
        Me.chkPrivate.TabIndex = 3
        Me.chkPrivate.Text = "&Privat"
        Me.chkPrivate.UseVisualStyleBackColor = True
        '
        'picMixed
        '
        Me.picMixed.Image = Global.CategoryManager.My.Resources.Resources.mixed_colors
        Me.picMixed.Location = New System.Drawing.Point(110, 113)
        Me.picMixed.Name = "picMixed"
        Me.picMixed.Size = New System.Drawing.Size(16, 16)
        Me.picMixed.TabIndex = 13
        Me.picMixed.TabStop = False
        '
        'frmCategory
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(360, 147)
        Me.Controls.Add(Me.picMixed)
        Me.Controls.Add(Me.chkPrivate)
        Me.Controls.Add(Me.chkMasterlist)
        Me.Controls.Add(Me.picColor)
        Me.Controls.Add(Me.cmdColor)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.txtNew)
        Me.Controls.Add(Me.lbl)
        Me.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCategory"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = ""
        Me.Text = "Eigenschaft hinzufügen"
        CType(Me.picColor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picMixed, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lbl As System.Windows.Forms.Label
    Friend WithEvents txtNew As System.Windows.Forms.TextBox
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdColor As System.Windows.Forms.Button
    Friend WithEvents picColor As System.Windows.Forms.PictureBox
    Friend WithEvents chkMasterlist As System.Windows.Forms.CheckBox
    Friend WithEvents chkPrivate As System.Windows.Forms.CheckBox
    Friend WithEvents picMixed As System.Windows.Forms.PictureBox
End Class

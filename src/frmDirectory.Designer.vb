<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDirectory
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDirectory))
        Me.lbl = New System.Windows.Forms.Label()
        Me.txtCMLPath = New System.Windows.Forms.TextBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCMLPath = New System.Windows.Forms.Button()
        Me.FolderBrowser = New System.Windows.Forms.FolderBrowserDialog()
        Me.lblCMLName = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lbl
        '
        Me.lbl.Location = New System.Drawing.Point(26, 52)
        Me.lbl.Name = "lbl"
        Me.lbl.Size = New System.Drawing.Size(113, 18)
        Me.lbl.TabIndex = 2
        Me.lbl.Tag = ""
        Me.lbl.Text = "Liste:"
        Me.lbl.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCMLPath
        '
        Me.txtCMLPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCMLPath.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.txtCMLPath.Location = New System.Drawing.Point(145, 15)
        Me.txtCMLPath.Name = "txtCMLPath"
        Me.txtCMLPath.Size = New System.Drawing.Size(277, 22)
        Me.txtCMLPath.TabIndex = 1
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(330, 88)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(92, 28)
        Me.cmdCancel.TabIndex = 5
        Me.cmdCancel.Tag = ""
        Me.cmdCancel.Text = "Abbrechen"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(232, 88)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(92, 28)
        Me.cmdOK.TabIndex = 4
        Me.cmdOK.Tag = ""
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCMLPath
        '
        Me.cmdCMLPath.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCMLPath.Location = New System.Drawing.Point(12, 12)
        Me.cmdCMLPath.Name = "cmdCMLPath"
        Me.cmdCMLPath.Size = New System.Drawing.Size(127, 28)
        Me.cmdCMLPath.TabIndex = 0
        Me.cmdCMLPath.Tag = ""
        Me.cmdCMLPath.Text = "&Auswählen..."
        Me.cmdCMLPath.UseVisualStyleBackColor = True
        '
        'lblCMLName
        '
        Me.lblCMLName.Location = New System.Drawing.Point(145, 52)
        Me.lblCMLName.Name = "lblCMLName"
        Me.lblCMLName.Size = New System.Drawing.Size(277, 18)
        Me.lblCMLName.TabIndex = 3
        Me.lblCMLName.Tag = ""
        Me.lblCMLName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'frmDirectory
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(434, 124)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdCMLPath)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.txtCMLPath)
        Me.Controls.Add(Me.lblCMLName)
        Me.Controls.Add(Me.lbl)
        Me.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDirectory"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = ""
        Me.Text = "Eigenschaft hinzufügen"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lbl As System.Windows.Forms.Label
    Friend WithEvents txtCMLPath As System.Windows.Forms.TextBox
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCMLPath As System.Windows.Forms.Button
    Friend WithEvents FolderBrowser As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents lblCMLName As System.Windows.Forms.Label
End Class

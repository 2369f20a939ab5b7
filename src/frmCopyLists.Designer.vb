<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCopyLists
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCopyLists))
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmdClose = New System.Windows.Forms.Button
        Me.cmdCopy = New System.Windows.Forms.Button
        Me.cmdSource = New System.Windows.Forms.Button
        Me.cmdTarget = New System.Windows.Forms.Button
        Me.lblSourceFolder = New System.Windows.Forms.Label
        Me.lblSourceList = New System.Windows.Forms.Label
        Me.lblTargetFolder = New System.Windows.Forms.Label
        Me.lblTargetList = New System.Windows.Forms.Label
        Me.lblCompare = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(9, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(363, 79)
        Me.Label1.TabIndex = 0
        Me.Label1.Tag = ""
        Me.Label1.Text = "&Name"
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Location = New System.Drawing.Point(282, 266)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(92, 28)
        Me.cmdClose.TabIndex = 4
        Me.cmdClose.Tag = ""
        Me.cmdClose.Text = "Abbrechen"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'cmdCopy
        '
        Me.cmdCopy.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCopy.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdCopy.Location = New System.Drawing.Point(184, 266)
        Me.cmdCopy.Name = "cmdCopy"
        Me.cmdCopy.Size = New System.Drawing.Size(92, 28)
        Me.cmdCopy.TabIndex = 3
        Me.cmdCopy.Tag = ""
        Me.cmdCopy.Text = "&OK"
        Me.cmdCopy.UseVisualStyleBackColor = True
        '
        'cmdSource
        '
        Me.cmdSource.Location = New System.Drawing.Point(12, 113)
        Me.cmdSource.Name = "cmdSource"
        Me.cmdSource.Size = New System.Drawing.Size(92, 28)
        Me.cmdSource.TabIndex = 1
        Me.cmdSource.Tag = ""
        Me.cmdSource.Text = "&Quelle..."
        Me.cmdSource.UseVisualStyleBackColor = True
        '
        'cmdTarget
        '
        Me.cmdTarget.Location = New System.Drawing.Point(12, 172)
        Me.cmdTarget.Name = "cmdTarget"
        Me.cmdTarget.Size = New System.Drawing.Size(92, 28)
        Me.cmdTarget.TabIndex = 2
        Me.cmdTarget.Tag = ""
        Me.cmdTarget.Text = "&Ziel..."
        Me.cmdTarget.UseVisualStyleBackColor = True
        '
        'lblSourceFolder
        '
        Me.lblSourceFolder.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSourceFolder.Location = New System.Drawing.Point(110, 113)
        Me.lblSourceFolder.Name = "lblSourceFolder"
        Me.lblSourceFolder.Size = New System.Drawing.Size(264, 22)
        Me.lblSourceFolder.TabIndex = 0
        Me.lblSourceFolder.Tag = ""
        '
        'lblSourceList
        '
        Me.lblSourceList.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSourceList.Location = New System.Drawing.Point(110, 135)
        Me.lblSourceList.Name = "lblSourceList"
        Me.lblSourceList.Size = New System.Drawing.Size(264, 22)
        Me.lblSourceList.TabIndex = 0
        Me.lblSourceList.Tag = ""
        '
        'lblTargetFolder
        '
        Me.lblTargetFolder.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTargetFolder.Location = New System.Drawing.Point(110, 172)
        Me.lblTargetFolder.Name = "lblTargetFolder"
        Me.lblTargetFolder.Size = New System.Drawing.Size(264, 22)
        Me.lblTargetFolder.TabIndex = 0
        Me.lblTargetFolder.Tag = ""
        Me.lblTargetFolder.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTargetList
        '
        Me.lblTargetList.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTargetList.Location = New System.Drawing.Point(110, 194)
        Me.lblTargetList.Name = "lblTargetList"
        Me.lblTargetList.Size = New System.Drawing.Size(264, 22)
        Me.lblTargetList.TabIndex = 0
        Me.lblTargetList.Tag = ""
        Me.lblTargetList.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCompare
        '
        Me.lblCompare.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCompare.Location = New System.Drawing.Point(12, 226)
        Me.lblCompare.Name = "lblCompare"
        Me.lblCompare.Size = New System.Drawing.Size(360, 27)
        Me.lblCompare.TabIndex = 0
        Me.lblCompare.Tag = ""
        Me.lblCompare.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'frmCopyLists
        '
        Me.AcceptButton = Me.cmdCopy
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(386, 306)
        Me.Controls.Add(Me.cmdTarget)
        Me.Controls.Add(Me.cmdSource)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdCopy)
        Me.Controls.Add(Me.lblTargetList)
        Me.Controls.Add(Me.lblCompare)
        Me.Controls.Add(Me.lblTargetFolder)
        Me.Controls.Add(Me.lblSourceList)
        Me.Controls.Add(Me.lblSourceFolder)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCopyLists"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = ""
        Me.Text = "Eigenschaft hinzufügen"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents cmdCopy As System.Windows.Forms.Button
    Friend WithEvents cmdSource As System.Windows.Forms.Button
    Friend WithEvents cmdTarget As System.Windows.Forms.Button
    Friend WithEvents lblSourceFolder As System.Windows.Forms.Label
    Friend WithEvents lblSourceList As System.Windows.Forms.Label
    Friend WithEvents lblTargetFolder As System.Windows.Forms.Label
    Friend WithEvents lblTargetList As System.Windows.Forms.Label
    Friend WithEvents lblCompare As System.Windows.Forms.Label
End Class

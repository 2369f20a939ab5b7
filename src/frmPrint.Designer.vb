<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPrint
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
        Me.fraWhat = New System.Windows.Forms.GroupBox()
        Me.optCategoryItems = New System.Windows.Forms.RadioButton()
        Me.optCategories = New System.Windows.Forms.RadioButton()
        Me.fraItems = New System.Windows.Forms.GroupBox()
        Me.optSelectedItems = New System.Windows.Forms.RadioButton()
        Me.optAllItems = New System.Windows.Forms.RadioButton()
        Me.cmdPreview = New System.Windows.Forms.Button()
        Me.cmdPrint = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.fraWhat.SuspendLayout()
        Me.fraItems.SuspendLayout()
        Me.SuspendLayout()
        '
        'fraWhat
        '
        Me.fraWhat.Controls.Add(Me.optCategoryItems)
        Me.fraWhat.Controls.Add(Me.optCategories)
        Me.fraWhat.Location = New System.Drawing.Point(12, 12)
        Me.fraWhat.Name = "fraWhat"
        Me.fraWhat.Size = New System.Drawing.Size(300, 72)
        Me.fraWhat.TabIndex = 0
        Me.fraWhat.TabStop = False
        Me.fraWhat.Text = "Was drucken"
        '
        'optCategoryItems
        '
        Me.optCategoryItems.Location = New System.Drawing.Point(12, 44)
        Me.optCategoryItems.Name = "optCategoryItems"
        Me.optCategoryItems.Size = New System.Drawing.Size(276, 20)
        Me.optCategoryItems.TabIndex = 1
        Me.optCategoryItems.Text = "Elemente der Kategorie"
        Me.optCategoryItems.UseVisualStyleBackColor = True
        '
        'optCategories
        '
        Me.optCategories.Location = New System.Drawing.Point(12, 20)
        Me.optCategories.Name = "optCategories"
        Me.optCategories.Size = New System.Drawing.Size(276, 20)
        Me.optCategories.TabIndex = 0
        Me.optCategories.Text = "Kategorienliste"
        Me.optCategories.UseVisualStyleBackColor = True
        '
        'fraItems
        '
        Me.fraItems.Controls.Add(Me.optSelectedItems)
        Me.fraItems.Controls.Add(Me.optAllItems)
        Me.fraItems.Location = New System.Drawing.Point(12, 90)
        Me.fraItems.Name = "fraItems"
        Me.fraItems.Size = New System.Drawing.Size(300, 72)
        Me.fraItems.TabIndex = 1
        Me.fraItems.TabStop = False
        Me.fraItems.Text = "Zeilen"
        '
        'optSelectedItems
        '
        Me.optSelectedItems.Location = New System.Drawing.Point(12, 44)
        Me.optSelectedItems.Name = "optSelectedItems"
        Me.optSelectedItems.Size = New System.Drawing.Size(276, 20)
        Me.optSelectedItems.TabIndex = 1
        Me.optSelectedItems.Text = "Nur ausgewählte"
        Me.optSelectedItems.UseVisualStyleBackColor = True
        '
        'optAllItems
        '
        Me.optAllItems.Location = New System.Drawing.Point(12, 20)
        Me.optAllItems.Name = "optAllItems"
        Me.optAllItems.Size = New System.Drawing.Size(276, 20)
        Me.optAllItems.TabIndex = 0
        Me.optAllItems.Text = "Alle"
        Me.optAllItems.UseVisualStyleBackColor = True
        '
        'cmdPreview
        '
        Me.cmdPreview.Location = New System.Drawing.Point(12, 174)
        Me.cmdPreview.Name = "cmdPreview"
        Me.cmdPreview.Size = New System.Drawing.Size(96, 28)
        Me.cmdPreview.TabIndex = 2
        Me.cmdPreview.Text = "Vorschau..."
        Me.cmdPreview.UseVisualStyleBackColor = True
        '
        'cmdPrint
        '
        Me.cmdPrint.Location = New System.Drawing.Point(114, 174)
        Me.cmdPrint.Name = "cmdPrint"
        Me.cmdPrint.Size = New System.Drawing.Size(96, 28)
        Me.cmdPrint.TabIndex = 3
        Me.cmdPrint.Text = "Drucken..."
        Me.cmdPrint.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(216, 174)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(96, 28)
        Me.cmdCancel.TabIndex = 4
        Me.cmdCancel.Text = "Abbrechen"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'frmPrint
        '
        Me.AcceptButton = Me.cmdPrint
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(324, 214)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdPrint)
        Me.Controls.Add(Me.cmdPreview)
        Me.Controls.Add(Me.fraItems)
        Me.Controls.Add(Me.fraWhat)
        Me.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPrint"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Drucken"
        Me.fraWhat.ResumeLayout(False)
        Me.fraItems.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents fraWhat As System.Windows.Forms.GroupBox
    Friend WithEvents optCategoryItems As System.Windows.Forms.RadioButton
    Friend WithEvents optCategories As System.Windows.Forms.RadioButton
    Friend WithEvents fraItems As System.Windows.Forms.GroupBox
    Friend WithEvents optSelectedItems As System.Windows.Forms.RadioButton
    Friend WithEvents optAllItems As System.Windows.Forms.RadioButton
    Friend WithEvents cmdPreview As System.Windows.Forms.Button
    Friend WithEvents cmdPrint As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
End Class

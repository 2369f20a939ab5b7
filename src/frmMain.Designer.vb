<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Overrides windows form dispose to clean up the component list.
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

    Friend WithEvents Menubar As System.Windows.Forms.MenuStrip
    Friend WithEvents Toolbar As System.Windows.Forms.ToolStrip
    Friend WithEvents Statusbar As System.Windows.Forms.StatusStrip
    Friend WithEvents spOuter As System.Windows.Forms.SplitContainer
    Friend WithEvents spInner As System.Windows.Forms.SplitContainer
    Friend WithEvents tbSelectFolder As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents fraViewItem As System.Windows.Forms.GroupBox
    Friend WithEvents cboCompareCatCount As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents udFilterCatCount As System.Windows.Forms.NumericUpDown
    Friend WithEvents lstItemFilter As System.Windows.Forms.CheckedListBox
    Friend WithEvents fgCat As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
    Friend WithEvents fgItem As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
    Friend WithEvents mnuView As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFilter As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tbFilter As System.Windows.Forms.ToolStripButton
    Friend WithEvents fraViewCat As System.Windows.Forms.GroupBox
    Friend WithEvents fra1 As System.Windows.Forms.GroupBox
    Friend WithEvents optNotInList As System.Windows.Forms.RadioButton
    Friend WithEvents optInList As System.Windows.Forms.RadioButton
    Friend WithEvents optInListAll As System.Windows.Forms.RadioButton
    Friend WithEvents fra0 As System.Windows.Forms.GroupBox
    Friend WithEvents optNotInUse As System.Windows.Forms.RadioButton
    Friend WithEvents optInUse As System.Windows.Forms.RadioButton
    Friend WithEvents optInUseAll As System.Windows.Forms.RadioButton
    Friend WithEvents stlCategoryCount As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents stlItemCount As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents stlSyncStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileSave As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileClose As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEdit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuUndo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRedo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuNewCat As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEditCat As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuFind As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuAssign As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuUnassign As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuFolder As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSelectFolder As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCloseFolder As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuRefresh As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTools As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCatGroups As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSettings As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuCatList As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPrintCats As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuExport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuImport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuCopyList As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tbRefresh As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbFileSave As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator12 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tbNewCat As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbEditCat As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator13 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tbUndo As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbRedo As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator14 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tbAssign As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbUnassign As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator15 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tbFind As System.Windows.Forms.ToolStripButton
    Friend WithEvents Progressbar As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents FileSaveDlg As System.Windows.Forms.SaveFileDialog
    Friend WithEvents FileOpenDlg As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ProgressLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ctxItem As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ctxOpenItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator11 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ctxAssign As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxUnassign As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator16 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ctxCancelItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxCat As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ctxEdit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator17 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ctxAddML As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxCancelCat As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxDrop As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ctxCopyItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxMoveItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator19 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ctxCancelDragDrop As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents imlOutlookItems As System.Windows.Forms.ImageList
    Friend WithEvents imlCheckMark As System.Windows.Forms.ImageList
    Friend WithEvents imlColor As System.Windows.Forms.ImageList
    Friend WithEvents imlToolbar As System.Windows.Forms.ImageList
    Friend WithEvents tdDelete As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents tbDelFromItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tbDelFromML As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDelFromItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDelFromML As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxDelFromItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxDelFromML As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tdFolder As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents tbEditFolder As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEditFolder As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tbCloseFolder As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator18 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator20 As System.Windows.Forms.ToolStripSeparator
End Class

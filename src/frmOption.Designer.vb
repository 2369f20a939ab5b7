<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOption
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
        Me.tabOptions = New System.Windows.Forms.TabControl()
        Me.tabGeneral = New System.Windows.Forms.TabPage()
        Me.tabForce = New System.Windows.Forms.TabPage()
        Me.tabAutoCat = New System.Windows.Forms.TabPage()
        Me.tabSync = New System.Windows.Forms.TabPage()
        Me.chkQcExplorer = New System.Windows.Forms.CheckBox()
        Me.chkQcInspector = New System.Windows.Forms.CheckBox()
        Me.chkExplorerCommandbar = New System.Windows.Forms.CheckBox()
        Me.chkInspectorCommandbar = New System.Windows.Forms.CheckBox()
        Me.chkKeepFoldersOpen = New System.Windows.Forms.CheckBox()
        Me.chkSkipImapSync = New System.Windows.Forms.CheckBox()
        Me.lblMaxCountHitlist = New System.Windows.Forms.Label()
        Me.udMaxCountHitlist = New System.Windows.Forms.NumericUpDown()
        Me.lblMaxCountCategoryFilter = New System.Windows.Forms.Label()
        Me.udMaxCountCategoryFilter = New System.Windows.Forms.NumericUpDown()
        Me.lblCSVDelimiter = New System.Windows.Forms.Label()
        Me.txtCSVDelimiter = New System.Windows.Forms.TextBox()
        Me.lblChunkSize = New System.Windows.Forms.Label()
        Me.udChunkSize = New System.Windows.Forms.NumericUpDown()
        Me.lblForce = New System.Windows.Forms.Label()
        Me.lblForceMail = New System.Windows.Forms.Label()
        Me.cboForceMail = New System.Windows.Forms.ComboBox()
        Me.lblForceAppointment = New System.Windows.Forms.Label()
        Me.cboForceAppointment = New System.Windows.Forms.ComboBox()
        Me.lblForceMeeting = New System.Windows.Forms.Label()
        Me.cboForceMeeting = New System.Windows.Forms.ComboBox()
        Me.lblForceTask = New System.Windows.Forms.Label()
        Me.cboForceTask = New System.Windows.Forms.ComboBox()
        Me.lblForceTaskRequest = New System.Windows.Forms.Label()
        Me.cboForceTaskRequest = New System.Windows.Forms.ComboBox()
        Me.lblForceContact = New System.Windows.Forms.Label()
        Me.cboForceContact = New System.Windows.Forms.ComboBox()
        Me.lblForceDistlist = New System.Windows.Forms.Label()
        Me.cboForceDistlist = New System.Windows.Forms.ComboBox()
        Me.lblForceJournal = New System.Windows.Forms.Label()
        Me.cboForceJournal = New System.Windows.Forms.ComboBox()
        Me.lblForcePost = New System.Windows.Forms.Label()
        Me.cboForcePost = New System.Windows.Forms.ComboBox()
        Me.lblForceReport = New System.Windows.Forms.Label()
        Me.cboForceReport = New System.Windows.Forms.ComboBox()
        Me.lblForceSharing = New System.Windows.Forms.Label()
        Me.cboForceSharing = New System.Windows.Forms.ComboBox()
        Me.chkDoAutoCat = New System.Windows.Forms.CheckBox()
        Me.chkDoNotAutoCatIf = New System.Windows.Forms.CheckBox()
        Me.lblFolder1 = New System.Windows.Forms.Label()
        Me.txtFolder1 = New System.Windows.Forms.TextBox()
        Me.cmdFolder1 = New System.Windows.Forms.Button()
        Me.cmdClearFolder1 = New System.Windows.Forms.Button()
        Me.lblFolder2 = New System.Windows.Forms.Label()
        Me.txtFolder2 = New System.Windows.Forms.TextBox()
        Me.cmdFolder2 = New System.Windows.Forms.Button()
        Me.cmdClearFolder2 = New System.Windows.Forms.Button()
        Me.lblInbox2 = New System.Windows.Forms.Label()
        Me.txtInbox2 = New System.Windows.Forms.TextBox()
        Me.cmdInbox2 = New System.Windows.Forms.Button()
        Me.cmdClearInbox2 = New System.Windows.Forms.Button()
        Me.lblUnknownAddress = New System.Windows.Forms.Label()
        Me.txtUnknownAddress = New System.Windows.Forms.TextBox()
        Me.cmdUnknownAddress = New System.Windows.Forms.Button()
        Me.lblBlacklist = New System.Windows.Forms.Label()
        Me.txtBlacklist = New System.Windows.Forms.TextBox()
        Me.cmdBlacklist = New System.Windows.Forms.Button()
        Me.lblItemsReceivedWithin = New System.Windows.Forms.Label()
        Me.udItemsReceivedWithin = New System.Windows.Forms.NumericUpDown()
        Me.lblDelayAutoCategorize = New System.Windows.Forms.Label()
        Me.udDelayAutoCategorize = New System.Windows.Forms.NumericUpDown()
        Me.chkExecuteDisabledRules = New System.Windows.Forms.CheckBox()
        Me.cmdAutoCatRules = New System.Windows.Forms.Button()
        Me.lblSyncRoot = New System.Windows.Forms.Label()
        Me.txtSyncRoot = New System.Windows.Forms.TextBox()
        Me.cmdSyncRoot = New System.Windows.Forms.Button()
        Me.lblSyncList = New System.Windows.Forms.Label()
        Me.lblSyncListName = New System.Windows.Forms.Label()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.tabOptions.SuspendLayout()
        Me.tabGeneral.SuspendLayout()
        Me.tabForce.SuspendLayout()
        Me.tabAutoCat.SuspendLayout()
        Me.tabSync.SuspendLayout()
        CType(Me.udMaxCountHitlist, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.udMaxCountCategoryFilter, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.udChunkSize, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.udItemsReceivedWithin, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.udDelayAutoCategorize, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tabOptions
        '
        Me.tabOptions.Controls.Add(Me.tabGeneral)
        Me.tabOptions.Controls.Add(Me.tabForce)
        Me.tabOptions.Controls.Add(Me.tabAutoCat)
        Me.tabOptions.Controls.Add(Me.tabSync)
        Me.tabOptions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabOptions.Location = New System.Drawing.Point(12, 12)
        Me.tabOptions.Name = "tabOptions"
        Me.tabOptions.SelectedIndex = 0
        Me.tabOptions.Size = New System.Drawing.Size(504, 384)
        Me.tabOptions.TabIndex = 0
        '
        'tabGeneral
        '
        Me.tabGeneral.Controls.Add(Me.chkQcExplorer)
        Me.tabGeneral.Controls.Add(Me.chkQcInspector)
        Me.tabGeneral.Controls.Add(Me.chkExplorerCommandbar)
        Me.tabGeneral.Controls.Add(Me.chkInspectorCommandbar)
        Me.tabGeneral.Controls.Add(Me.chkKeepFoldersOpen)
        Me.tabGeneral.Controls.Add(Me.chkSkipImapSync)
        Me.tabGeneral.Controls.Add(Me.lblMaxCountHitlist)
        Me.tabGeneral.Controls.Add(Me.udMaxCountHitlist)
        Me.tabGeneral.Controls.Add(Me.lblMaxCountCategoryFilter)
        Me.tabGeneral.Controls.Add(Me.udMaxCountCategoryFilter)
        Me.tabGeneral.Controls.Add(Me.lblCSVDelimiter)
        Me.tabGeneral.Controls.Add(Me.txtCSVDelimiter)
        Me.tabGeneral.Controls.Add(Me.lblChunkSize)
        Me.tabGeneral.Controls.Add(Me.udChunkSize)
        Me.tabGeneral.Location = New System.Drawing.Point(4, 25)
        Me.tabGeneral.Name = "tabGeneral"
        Me.tabGeneral.Padding = New System.Windows.Forms.Padding(3)
        Me.tabGeneral.Size = New System.Drawing.Size(496, 355)
        Me.tabGeneral.TabIndex = 0
        Me.tabGeneral.Text = "General"
        Me.tabGeneral.UseVisualStyleBackColor = True
        '
        'tabForce
        '
        Me.tabForce.Controls.Add(Me.lblForce)
        Me.tabForce.Controls.Add(Me.lblForceMail)
        Me.tabForce.Controls.Add(Me.cboForceMail)
        Me.tabForce.Controls.Add(Me.lblForceAppointment)
        Me.tabForce.Controls.Add(Me.cboForceAppointment)
        Me.tabForce.Controls.Add(Me.lblForceMeeting)
        Me.tabForce.Controls.Add(Me.cboForceMeeting)
        Me.tabForce.Controls.Add(Me.lblForceTask)
        Me.tabForce.Controls.Add(Me.cboForceTask)
        Me.tabForce.Controls.Add(Me.lblForceTaskRequest)
        Me.tabForce.Controls.Add(Me.cboForceTaskRequest)
        Me.tabForce.Controls.Add(Me.lblForceContact)
        Me.tabForce.Controls.Add(Me.cboForceContact)
        Me.tabForce.Controls.Add(Me.lblForceDistlist)
        Me.tabForce.Controls.Add(Me.cboForceDistlist)
        Me.tabForce.Controls.Add(Me.lblForceJournal)
        Me.tabForce.Controls.Add(Me.cboForceJournal)
        Me.tabForce.Controls.Add(Me.lblForcePost)
        Me.tabForce.Controls.Add(Me.cboForcePost)
        Me.tabForce.Controls.Add(Me.lblForceReport)
        Me.tabForce.Controls.Add(Me.cboForceReport)
        Me.tabForce.Controls.Add(Me.lblForceSharing)
        Me.tabForce.Controls.Add(Me.cboForceSharing)
        Me.tabForce.Location = New System.Drawing.Point(4, 25)
        Me.tabForce.Name = "tabForce"
        Me.tabForce.Padding = New System.Windows.Forms.Padding(3)
        Me.tabForce.Size = New System.Drawing.Size(496, 355)
        Me.tabForce.TabIndex = 1
        Me.tabForce.Text = "Force categorization"
        Me.tabForce.UseVisualStyleBackColor = True
        '
        'tabAutoCat
        '
        Me.tabAutoCat.Controls.Add(Me.chkDoAutoCat)
        Me.tabAutoCat.Controls.Add(Me.chkDoNotAutoCatIf)
        Me.tabAutoCat.Controls.Add(Me.lblFolder1)
        Me.tabAutoCat.Controls.Add(Me.txtFolder1)
        Me.tabAutoCat.Controls.Add(Me.cmdFolder1)
        Me.tabAutoCat.Controls.Add(Me.cmdClearFolder1)
        Me.tabAutoCat.Controls.Add(Me.lblFolder2)
        Me.tabAutoCat.Controls.Add(Me.txtFolder2)
        Me.tabAutoCat.Controls.Add(Me.cmdFolder2)
        Me.tabAutoCat.Controls.Add(Me.cmdClearFolder2)
        Me.tabAutoCat.Controls.Add(Me.lblInbox2)
        Me.tabAutoCat.Controls.Add(Me.txtInbox2)
        Me.tabAutoCat.Controls.Add(Me.cmdInbox2)
        Me.tabAutoCat.Controls.Add(Me.cmdClearInbox2)
        Me.tabAutoCat.Controls.Add(Me.lblUnknownAddress)
        Me.tabAutoCat.Controls.Add(Me.txtUnknownAddress)
        Me.tabAutoCat.Controls.Add(Me.cmdUnknownAddress)
        Me.tabAutoCat.Controls.Add(Me.lblBlacklist)
        Me.tabAutoCat.Controls.Add(Me.txtBlacklist)
        Me.tabAutoCat.Controls.Add(Me.cmdBlacklist)
        Me.tabAutoCat.Controls.Add(Me.lblItemsReceivedWithin)
        Me.tabAutoCat.Controls.Add(Me.udItemsReceivedWithin)
        Me.tabAutoCat.Controls.Add(Me.lblDelayAutoCategorize)
        Me.tabAutoCat.Controls.Add(Me.udDelayAutoCategorize)
        Me.tabAutoCat.Controls.Add(Me.chkExecuteDisabledRules)
        Me.tabAutoCat.Controls.Add(Me.cmdAutoCatRules)
        Me.tabAutoCat.Location = New System.Drawing.Point(4, 25)
        Me.tabAutoCat.Name = "tabAutoCat"
        Me.tabAutoCat.Padding = New System.Windows.Forms.Padding(3)
        Me.tabAutoCat.Size = New System.Drawing.Size(496, 355)
        Me.tabAutoCat.TabIndex = 2
        Me.tabAutoCat.Text = "Auto-categorize"
        Me.tabAutoCat.UseVisualStyleBackColor = True
        '
        'tabSync
        '
        Me.tabSync.Controls.Add(Me.lblSyncRoot)
        Me.tabSync.Controls.Add(Me.txtSyncRoot)
        Me.tabSync.Controls.Add(Me.cmdSyncRoot)
        Me.tabSync.Controls.Add(Me.lblSyncList)
        Me.tabSync.Controls.Add(Me.lblSyncListName)
        Me.tabSync.Location = New System.Drawing.Point(4, 25)
        Me.tabSync.Name = "tabSync"
        Me.tabSync.Padding = New System.Windows.Forms.Padding(3)
        Me.tabSync.Size = New System.Drawing.Size(496, 355)
        Me.tabSync.TabIndex = 3
        Me.tabSync.Text = "Synchronization"
        Me.tabSync.UseVisualStyleBackColor = True
        '
        'chkQcExplorer
        '
        Me.chkQcExplorer.Location = New System.Drawing.Point(12, 12)
        Me.chkQcExplorer.Size = New System.Drawing.Size(470, 22)
        Me.chkQcExplorer.Name = "chkQcExplorer"
        Me.chkQcExplorer.TabIndex = 0
        Me.chkQcExplorer.Text = "Show the sidebar when an &Explorer window opens"
        Me.chkQcExplorer.UseVisualStyleBackColor = True
        '
        'chkQcInspector
        '
        Me.chkQcInspector.Location = New System.Drawing.Point(12, 36)
        Me.chkQcInspector.Size = New System.Drawing.Size(470, 22)
        Me.chkQcInspector.Name = "chkQcInspector"
        Me.chkQcInspector.TabIndex = 1
        Me.chkQcInspector.Text = "Show the sidebar when an &item window opens"
        Me.chkQcInspector.UseVisualStyleBackColor = True
        '
        'chkExplorerCommandbar
        '
        Me.chkExplorerCommandbar.Location = New System.Drawing.Point(12, 60)
        Me.chkExplorerCommandbar.Size = New System.Drawing.Size(470, 22)
        Me.chkExplorerCommandbar.Name = "chkExplorerCommandbar"
        Me.chkExplorerCommandbar.TabIndex = 2
        Me.chkExplorerCommandbar.Text = "Show the Category Manager commands in Explorer windows"
        Me.chkExplorerCommandbar.UseVisualStyleBackColor = True
        '
        'chkInspectorCommandbar
        '
        Me.chkInspectorCommandbar.Location = New System.Drawing.Point(12, 84)
        Me.chkInspectorCommandbar.Size = New System.Drawing.Size(470, 22)
        Me.chkInspectorCommandbar.Name = "chkInspectorCommandbar"
        Me.chkInspectorCommandbar.TabIndex = 3
        Me.chkInspectorCommandbar.Text = "Show the Category Manager commands in item windows"
        Me.chkInspectorCommandbar.UseVisualStyleBackColor = True
        '
        'chkKeepFoldersOpen
        '
        Me.chkKeepFoldersOpen.Location = New System.Drawing.Point(12, 108)
        Me.chkKeepFoldersOpen.Size = New System.Drawing.Size(470, 22)
        Me.chkKeepFoldersOpen.Name = "chkKeepFoldersOpen"
        Me.chkKeepFoldersOpen.TabIndex = 4
        Me.chkKeepFoldersOpen.Text = "&Keep the folders of Manage Categories open for the next time"
        Me.chkKeepFoldersOpen.UseVisualStyleBackColor = True
        '
        'chkSkipImapSync
        '
        Me.chkSkipImapSync.Location = New System.Drawing.Point(12, 132)
        Me.chkSkipImapSync.Size = New System.Drawing.Size(470, 22)
        Me.chkSkipImapSync.Name = "chkSkipImapSync"
        Me.chkSkipImapSync.TabIndex = 5
        Me.chkSkipImapSync.Text = "Do not re-save IMAP items to synchronize their &categories"
        Me.chkSkipImapSync.UseVisualStyleBackColor = True
        '
        'lblMaxCountHitlist
        '
        Me.lblMaxCountHitlist.Location = New System.Drawing.Point(12, 168)
        Me.lblMaxCountHitlist.Size = New System.Drawing.Size(320, 18)
        Me.lblMaxCountHitlist.Name = "lblMaxCountHitlist"
        Me.lblMaxCountHitlist.TabIndex = 6
        Me.lblMaxCountHitlist.Text = "Entries in the &last used list:"
        '
        'udMaxCountHitlist
        '
        Me.udMaxCountHitlist.Location = New System.Drawing.Point(340, 166)
        Me.udMaxCountHitlist.Size = New System.Drawing.Size(80, 22)
        Me.udMaxCountHitlist.Name = "udMaxCountHitlist"
        Me.udMaxCountHitlist.TabIndex = 7
        Me.udMaxCountHitlist.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.udMaxCountHitlist.Maximum = New Decimal(New Integer() {500, 0, 0, 0})
        Me.udMaxCountHitlist.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lblMaxCountCategoryFilter
        '
        Me.lblMaxCountCategoryFilter.Location = New System.Drawing.Point(12, 198)
        Me.lblMaxCountCategoryFilter.Size = New System.Drawing.Size(320, 18)
        Me.lblMaxCountCategoryFilter.Name = "lblMaxCountCategoryFilter"
        Me.lblMaxCountCategoryFilter.TabIndex = 8
        Me.lblMaxCountCategoryFilter.Text = "Entries in the category &search history:"
        '
        'udMaxCountCategoryFilter
        '
        Me.udMaxCountCategoryFilter.Location = New System.Drawing.Point(340, 196)
        Me.udMaxCountCategoryFilter.Size = New System.Drawing.Size(80, 22)
        Me.udMaxCountCategoryFilter.Name = "udMaxCountCategoryFilter"
        Me.udMaxCountCategoryFilter.TabIndex = 9
        Me.udMaxCountCategoryFilter.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.udMaxCountCategoryFilter.Maximum = New Decimal(New Integer() {100, 0, 0, 0})
        Me.udMaxCountCategoryFilter.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lblCSVDelimiter
        '
        Me.lblCSVDelimiter.Location = New System.Drawing.Point(12, 228)
        Me.lblCSVDelimiter.Size = New System.Drawing.Size(320, 18)
        Me.lblCSVDelimiter.Name = "lblCSVDelimiter"
        Me.lblCSVDelimiter.TabIndex = 10
        Me.lblCSVDelimiter.Text = "CSV &delimiter:"
        '
        'txtCSVDelimiter
        '
        Me.txtCSVDelimiter.Location = New System.Drawing.Point(340, 226)
        Me.txtCSVDelimiter.Size = New System.Drawing.Size(80, 22)
        Me.txtCSVDelimiter.Name = "txtCSVDelimiter"
        Me.txtCSVDelimiter.TabIndex = 11
        Me.txtCSVDelimiter.MaxLength = 5
        '
        'lblChunkSize
        '
        Me.lblChunkSize.Location = New System.Drawing.Point(12, 258)
        Me.lblChunkSize.Size = New System.Drawing.Size(320, 18)
        Me.lblChunkSize.Name = "lblChunkSize"
        Me.lblChunkSize.TabIndex = 12
        Me.lblChunkSize.Text = "Outlook items read per &step:"
        '
        'udChunkSize
        '
        Me.udChunkSize.Location = New System.Drawing.Point(340, 256)
        Me.udChunkSize.Size = New System.Drawing.Size(80, 22)
        Me.udChunkSize.Name = "udChunkSize"
        Me.udChunkSize.TabIndex = 13
        Me.udChunkSize.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.udChunkSize.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.udChunkSize.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lblForce
        '
        Me.lblForce.Location = New System.Drawing.Point(12, 12)
        Me.lblForce.Size = New System.Drawing.Size(470, 18)
        Me.lblForce.Name = "lblForce"
        Me.lblForce.TabIndex = 14
        Me.lblForce.Text = "Ask for a category when an item without one is saved or sent:"
        '
        'lblForceMail
        '
        Me.lblForceMail.Location = New System.Drawing.Point(12, 43)
        Me.lblForceMail.Size = New System.Drawing.Size(200, 18)
        Me.lblForceMail.Name = "lblForceMail"
        Me.lblForceMail.TabIndex = 15
        Me.lblForceMail.Text = "E-mail:"
        '
        'cboForceMail
        '
        Me.cboForceMail.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboForceMail.Items.AddRange(New Object() {"Off", "Remind", "Enforce"})
        Me.cboForceMail.Location = New System.Drawing.Point(220, 40)
        Me.cboForceMail.Size = New System.Drawing.Size(200, 22)
        Me.cboForceMail.Name = "cboForceMail"
        Me.cboForceMail.TabIndex = 16
        '
        'lblForceAppointment
        '
        Me.lblForceAppointment.Location = New System.Drawing.Point(12, 71)
        Me.lblForceAppointment.Size = New System.Drawing.Size(200, 18)
        Me.lblForceAppointment.Name = "lblForceAppointment"
        Me.lblForceAppointment.TabIndex = 17
        Me.lblForceAppointment.Text = "Appointment:"
        '
        'cboForceAppointment
        '
        Me.cboForceAppointment.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboForceAppointment.Items.AddRange(New Object() {"Off", "Remind", "Enforce"})
        Me.cboForceAppointment.Location = New System.Drawing.Point(220, 68)
        Me.cboForceAppointment.Size = New System.Drawing.Size(200, 22)
        Me.cboForceAppointment.Name = "cboForceAppointment"
        Me.cboForceAppointment.TabIndex = 18
        '
        'lblForceMeeting
        '
        Me.lblForceMeeting.Location = New System.Drawing.Point(12, 99)
        Me.lblForceMeeting.Size = New System.Drawing.Size(200, 18)
        Me.lblForceMeeting.Name = "lblForceMeeting"
        Me.lblForceMeeting.TabIndex = 19
        Me.lblForceMeeting.Text = "Meeting request:"
        '
        'cboForceMeeting
        '
        Me.cboForceMeeting.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboForceMeeting.Items.AddRange(New Object() {"Off", "Remind", "Enforce"})
        Me.cboForceMeeting.Location = New System.Drawing.Point(220, 96)
        Me.cboForceMeeting.Size = New System.Drawing.Size(200, 22)
        Me.cboForceMeeting.Name = "cboForceMeeting"
        Me.cboForceMeeting.TabIndex = 20
        '
        'lblForceTask
        '
        Me.lblForceTask.Location = New System.Drawing.Point(12, 127)
        Me.lblForceTask.Size = New System.Drawing.Size(200, 18)
        Me.lblForceTask.Name = "lblForceTask"
        Me.lblForceTask.TabIndex = 21
        Me.lblForceTask.Text = "Task:"
        '
        'cboForceTask
        '
        Me.cboForceTask.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboForceTask.Items.AddRange(New Object() {"Off", "Remind", "Enforce"})
        Me.cboForceTask.Location = New System.Drawing.Point(220, 124)
        Me.cboForceTask.Size = New System.Drawing.Size(200, 22)
        Me.cboForceTask.Name = "cboForceTask"
        Me.cboForceTask.TabIndex = 22
        '
        'lblForceTaskRequest
        '
        Me.lblForceTaskRequest.Location = New System.Drawing.Point(12, 155)
        Me.lblForceTaskRequest.Size = New System.Drawing.Size(200, 18)
        Me.lblForceTaskRequest.Name = "lblForceTaskRequest"
        Me.lblForceTaskRequest.TabIndex = 23
        Me.lblForceTaskRequest.Text = "Task request:"
        '
        'cboForceTaskRequest
        '
        Me.cboForceTaskRequest.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboForceTaskRequest.Items.AddRange(New Object() {"Off", "Remind", "Enforce"})
        Me.cboForceTaskRequest.Location = New System.Drawing.Point(220, 152)
        Me.cboForceTaskRequest.Size = New System.Drawing.Size(200, 22)
        Me.cboForceTaskRequest.Name = "cboForceTaskRequest"
        Me.cboForceTaskRequest.TabIndex = 24
        '
        'lblForceContact
        '
        Me.lblForceContact.Location = New System.Drawing.Point(12, 183)
        Me.lblForceContact.Size = New System.Drawing.Size(200, 18)
        Me.lblForceContact.Name = "lblForceContact"
        Me.lblForceContact.TabIndex = 25
        Me.lblForceContact.Text = "Contact:"
        '
        'cboForceContact
        '
        Me.cboForceContact.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboForceContact.Items.AddRange(New Object() {"Off", "Remind", "Enforce"})
        Me.cboForceContact.Location = New System.Drawing.Point(220, 180)
        Me.cboForceContact.Size = New System.Drawing.Size(200, 22)
        Me.cboForceContact.Name = "cboForceContact"
        Me.cboForceContact.TabIndex = 26
        '
        'lblForceDistlist
        '
        Me.lblForceDistlist.Location = New System.Drawing.Point(12, 211)
        Me.lblForceDistlist.Size = New System.Drawing.Size(200, 18)
        Me.lblForceDistlist.Name = "lblForceDistlist"
        Me.lblForceDistlist.TabIndex = 27
        Me.lblForceDistlist.Text = "Distribution list:"
        '
        'cboForceDistlist
        '
        Me.cboForceDistlist.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboForceDistlist.Items.AddRange(New Object() {"Off", "Remind", "Enforce"})
        Me.cboForceDistlist.Location = New System.Drawing.Point(220, 208)
        Me.cboForceDistlist.Size = New System.Drawing.Size(200, 22)
        Me.cboForceDistlist.Name = "cboForceDistlist"
        Me.cboForceDistlist.TabIndex = 28
        '
        'lblForceJournal
        '
        Me.lblForceJournal.Location = New System.Drawing.Point(12, 239)
        Me.lblForceJournal.Size = New System.Drawing.Size(200, 18)
        Me.lblForceJournal.Name = "lblForceJournal"
        Me.lblForceJournal.TabIndex = 29
        Me.lblForceJournal.Text = "Journal entry:"
        '
        'cboForceJournal
        '
        Me.cboForceJournal.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboForceJournal.Items.AddRange(New Object() {"Off", "Remind", "Enforce"})
        Me.cboForceJournal.Location = New System.Drawing.Point(220, 236)
        Me.cboForceJournal.Size = New System.Drawing.Size(200, 22)
        Me.cboForceJournal.Name = "cboForceJournal"
        Me.cboForceJournal.TabIndex = 30
        '
        'lblForcePost
        '
        Me.lblForcePost.Location = New System.Drawing.Point(12, 267)
        Me.lblForcePost.Size = New System.Drawing.Size(200, 18)
        Me.lblForcePost.Name = "lblForcePost"
        Me.lblForcePost.TabIndex = 31
        Me.lblForcePost.Text = "Post:"
        '
        'cboForcePost
        '
        Me.cboForcePost.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboForcePost.Items.AddRange(New Object() {"Off", "Remind", "Enforce"})
        Me.cboForcePost.Location = New System.Drawing.Point(220, 264)
        Me.cboForcePost.Size = New System.Drawing.Size(200, 22)
        Me.cboForcePost.Name = "cboForcePost"
        Me.cboForcePost.TabIndex = 32
        '
        'lblForceReport
        '
        Me.lblForceReport.Location = New System.Drawing.Point(12, 295)
        Me.lblForceReport.Size = New System.Drawing.Size(200, 18)
        Me.lblForceReport.Name = "lblForceReport"
        Me.lblForceReport.TabIndex = 33
        Me.lblForceReport.Text = "Report:"
        '
        'cboForceReport
        '
        Me.cboForceReport.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboForceReport.Items.AddRange(New Object() {"Off", "Remind", "Enforce"})
        Me.cboForceReport.Location = New System.Drawing.Point(220, 292)
        Me.cboForceReport.Size = New System.Drawing.Size(200, 22)
        Me.cboForceReport.Name = "cboForceReport"
        Me.cboForceReport.TabIndex = 34
        '
        'lblForceSharing
        '
        Me.lblForceSharing.Location = New System.Drawing.Point(12, 323)
        Me.lblForceSharing.Size = New System.Drawing.Size(200, 18)
        Me.lblForceSharing.Name = "lblForceSharing"
        Me.lblForceSharing.TabIndex = 35
        Me.lblForceSharing.Text = "Sharing message:"
        '
        'cboForceSharing
        '
        Me.cboForceSharing.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboForceSharing.Items.AddRange(New Object() {"Off", "Remind", "Enforce"})
        Me.cboForceSharing.Location = New System.Drawing.Point(220, 320)
        Me.cboForceSharing.Size = New System.Drawing.Size(200, 22)
        Me.cboForceSharing.Name = "cboForceSharing"
        Me.cboForceSharing.TabIndex = 36
        '
        'chkDoAutoCat
        '
        Me.chkDoAutoCat.Location = New System.Drawing.Point(12, 12)
        Me.chkDoAutoCat.Size = New System.Drawing.Size(470, 22)
        Me.chkDoAutoCat.Name = "chkDoAutoCat"
        Me.chkDoAutoCat.TabIndex = 37
        Me.chkDoAutoCat.Text = "Categorize &incoming e-mails with the categories of the sender's contact"
        Me.chkDoAutoCat.UseVisualStyleBackColor = True
        '
        'chkDoNotAutoCatIf
        '
        Me.chkDoNotAutoCatIf.Location = New System.Drawing.Point(30, 36)
        Me.chkDoNotAutoCatIf.Size = New System.Drawing.Size(450, 22)
        Me.chkDoNotAutoCatIf.Name = "chkDoNotAutoCatIf"
        Me.chkDoNotAutoCatIf.TabIndex = 38
        Me.chkDoNotAutoCatIf.Text = "Skip e-mails that already have a &category"
        Me.chkDoNotAutoCatIf.UseVisualStyleBackColor = True
        '
        'lblFolder1
        '
        Me.lblFolder1.Location = New System.Drawing.Point(12, 71)
        Me.lblFolder1.Size = New System.Drawing.Size(170, 18)
        Me.lblFolder1.Name = "lblFolder1"
        Me.lblFolder1.TabIndex = 39
        Me.lblFolder1.Text = "First contact folder:"
        '
        'txtFolder1
        '
        Me.txtFolder1.Location = New System.Drawing.Point(186, 68)
        Me.txtFolder1.Size = New System.Drawing.Size(226, 22)
        Me.txtFolder1.Name = "txtFolder1"
        Me.txtFolder1.TabIndex = 40
        Me.txtFolder1.ReadOnly = True
        '
        'cmdFolder1
        '
        Me.cmdFolder1.Location = New System.Drawing.Point(416, 67)
        Me.cmdFolder1.Size = New System.Drawing.Size(32, 24)
        Me.cmdFolder1.Name = "cmdFolder1"
        Me.cmdFolder1.TabIndex = 41
        Me.cmdFolder1.Text = "..."
        Me.cmdFolder1.UseVisualStyleBackColor = True
        '
        'cmdClearFolder1
        '
        Me.cmdClearFolder1.Location = New System.Drawing.Point(450, 67)
        Me.cmdClearFolder1.Size = New System.Drawing.Size(32, 24)
        Me.cmdClearFolder1.Name = "cmdClearFolder1"
        Me.cmdClearFolder1.TabIndex = 42
        Me.cmdClearFolder1.Text = "X"
        Me.cmdClearFolder1.UseVisualStyleBackColor = True
        '
        'lblFolder2
        '
        Me.lblFolder2.Location = New System.Drawing.Point(12, 101)
        Me.lblFolder2.Size = New System.Drawing.Size(170, 18)
        Me.lblFolder2.Name = "lblFolder2"
        Me.lblFolder2.TabIndex = 43
        Me.lblFolder2.Text = "Second contact folder:"
        '
        'txtFolder2
        '
        Me.txtFolder2.Location = New System.Drawing.Point(186, 98)
        Me.txtFolder2.Size = New System.Drawing.Size(226, 22)
        Me.txtFolder2.Name = "txtFolder2"
        Me.txtFolder2.TabIndex = 44
        Me.txtFolder2.ReadOnly = True
        '
        'cmdFolder2
        '
        Me.cmdFolder2.Location = New System.Drawing.Point(416, 97)
        Me.cmdFolder2.Size = New System.Drawing.Size(32, 24)
        Me.cmdFolder2.Name = "cmdFolder2"
        Me.cmdFolder2.TabIndex = 45
        Me.cmdFolder2.Text = "..."
        Me.cmdFolder2.UseVisualStyleBackColor = True
        '
        'cmdClearFolder2
        '
        Me.cmdClearFolder2.Location = New System.Drawing.Point(450, 97)
        Me.cmdClearFolder2.Size = New System.Drawing.Size(32, 24)
        Me.cmdClearFolder2.Name = "cmdClearFolder2"
        Me.cmdClearFolder2.TabIndex = 46
        Me.cmdClearFolder2.Text = "X"
        Me.cmdClearFolder2.UseVisualStyleBackColor = True
        '
        'lblInbox2
        '
        Me.lblInbox2.Location = New System.Drawing.Point(12, 131)
        Me.lblInbox2.Size = New System.Drawing.Size(170, 18)
        Me.lblInbox2.Name = "lblInbox2"
        Me.lblInbox2.TabIndex = 47
        Me.lblInbox2.Text = "Incoming folder (empty: Inbox):"
        '
        'txtInbox2
        '
        Me.txtInbox2.Location = New System.Drawing.Point(186, 128)
        Me.txtInbox2.Size = New System.Drawing.Size(226, 22)
        Me.txtInbox2.Name = "txtInbox2"
        Me.txtInbox2.TabIndex = 48
        Me.txtInbox2.ReadOnly = True
        '
        'cmdInbox2
        '
        Me.cmdInbox2.Location = New System.Drawing.Point(416, 127)
        Me.cmdInbox2.Size = New System.Drawing.Size(32, 24)
        Me.cmdInbox2.Name = "cmdInbox2"
        Me.cmdInbox2.TabIndex = 49
        Me.cmdInbox2.Text = "..."
        Me.cmdInbox2.UseVisualStyleBackColor = True
        '
        'cmdClearInbox2
        '
        Me.cmdClearInbox2.Location = New System.Drawing.Point(450, 127)
        Me.cmdClearInbox2.Size = New System.Drawing.Size(32, 24)
        Me.cmdClearInbox2.Name = "cmdClearInbox2"
        Me.cmdClearInbox2.TabIndex = 50
        Me.cmdClearInbox2.Text = "X"
        Me.cmdClearInbox2.UseVisualStyleBackColor = True
        '
        'lblUnknownAddress
        '
        Me.lblUnknownAddress.Location = New System.Drawing.Point(12, 161)
        Me.lblUnknownAddress.Size = New System.Drawing.Size(170, 18)
        Me.lblUnknownAddress.Name = "lblUnknownAddress"
        Me.lblUnknownAddress.TabIndex = 51
        Me.lblUnknownAddress.Text = "Categories for unknown senders:"
        '
        'txtUnknownAddress
        '
        Me.txtUnknownAddress.Location = New System.Drawing.Point(186, 158)
        Me.txtUnknownAddress.Size = New System.Drawing.Size(260, 22)
        Me.txtUnknownAddress.Name = "txtUnknownAddress"
        Me.txtUnknownAddress.TabIndex = 52
        Me.txtUnknownAddress.ReadOnly = True
        '
        'cmdUnknownAddress
        '
        Me.cmdUnknownAddress.Location = New System.Drawing.Point(450, 157)
        Me.cmdUnknownAddress.Size = New System.Drawing.Size(32, 24)
        Me.cmdUnknownAddress.Name = "cmdUnknownAddress"
        Me.cmdUnknownAddress.TabIndex = 53
        Me.cmdUnknownAddress.Text = "..."
        Me.cmdUnknownAddress.UseVisualStyleBackColor = True
        '
        'lblBlacklist
        '
        Me.lblBlacklist.Location = New System.Drawing.Point(12, 191)
        Me.lblBlacklist.Size = New System.Drawing.Size(170, 18)
        Me.lblBlacklist.Name = "lblBlacklist"
        Me.lblBlacklist.TabIndex = 54
        Me.lblBlacklist.Text = "Contact categories not assigned:"
        '
        'txtBlacklist
        '
        Me.txtBlacklist.Location = New System.Drawing.Point(186, 188)
        Me.txtBlacklist.Size = New System.Drawing.Size(260, 22)
        Me.txtBlacklist.Name = "txtBlacklist"
        Me.txtBlacklist.TabIndex = 55
        Me.txtBlacklist.ReadOnly = True
        '
        'cmdBlacklist
        '
        Me.cmdBlacklist.Location = New System.Drawing.Point(450, 187)
        Me.cmdBlacklist.Size = New System.Drawing.Size(32, 24)
        Me.cmdBlacklist.Name = "cmdBlacklist"
        Me.cmdBlacklist.TabIndex = 56
        Me.cmdBlacklist.Text = "..."
        Me.cmdBlacklist.UseVisualStyleBackColor = True
        '
        'lblItemsReceivedWithin
        '
        Me.lblItemsReceivedWithin.Location = New System.Drawing.Point(12, 223)
        Me.lblItemsReceivedWithin.Size = New System.Drawing.Size(330, 18)
        Me.lblItemsReceivedWithin.Name = "lblItemsReceivedWithin"
        Me.lblItemsReceivedWithin.TabIndex = 57
        Me.lblItemsReceivedWithin.Text = "At start-up, e-mails received within (&days):"
        '
        'udItemsReceivedWithin
        '
        Me.udItemsReceivedWithin.Location = New System.Drawing.Point(350, 221)
        Me.udItemsReceivedWithin.Size = New System.Drawing.Size(80, 22)
        Me.udItemsReceivedWithin.Name = "udItemsReceivedWithin"
        Me.udItemsReceivedWithin.TabIndex = 58
        Me.udItemsReceivedWithin.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.udItemsReceivedWithin.Maximum = New Decimal(New Integer() {60, 0, 0, 0})
        Me.udItemsReceivedWithin.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'lblDelayAutoCategorize
        '
        Me.lblDelayAutoCategorize.Location = New System.Drawing.Point(12, 253)
        Me.lblDelayAutoCategorize.Size = New System.Drawing.Size(330, 18)
        Me.lblDelayAutoCategorize.Name = "lblDelayAutoCategorize"
        Me.lblDelayAutoCategorize.TabIndex = 59
        Me.lblDelayAutoCategorize.Text = "Delay before categorizing (milliseconds):"
        '
        'udDelayAutoCategorize
        '
        Me.udDelayAutoCategorize.Location = New System.Drawing.Point(350, 251)
        Me.udDelayAutoCategorize.Size = New System.Drawing.Size(80, 22)
        Me.udDelayAutoCategorize.Name = "udDelayAutoCategorize"
        Me.udDelayAutoCategorize.TabIndex = 60
        Me.udDelayAutoCategorize.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.udDelayAutoCategorize.Maximum = New Decimal(New Integer() {60000, 0, 0, 0})
        Me.udDelayAutoCategorize.Increment = New Decimal(New Integer() {500, 0, 0, 0})
        Me.udDelayAutoCategorize.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'chkExecuteDisabledRules
        '
        Me.chkExecuteDisabledRules.Location = New System.Drawing.Point(12, 282)
        Me.chkExecuteDisabledRules.Size = New System.Drawing.Size(470, 22)
        Me.chkExecuteDisabledRules.Name = "chkExecuteDisabledRules"
        Me.chkExecuteDisabledRules.TabIndex = 61
        Me.chkExecuteDisabledRules.Text = "E&xecute disabled rules too"
        Me.chkExecuteDisabledRules.UseVisualStyleBackColor = True
        '
        'cmdAutoCatRules
        '
        Me.cmdAutoCatRules.Location = New System.Drawing.Point(12, 310)
        Me.cmdAutoCatRules.Size = New System.Drawing.Size(200, 28)
        Me.cmdAutoCatRules.Name = "cmdAutoCatRules"
        Me.cmdAutoCatRules.TabIndex = 62
        Me.cmdAutoCatRules.Text = "Outlook &rules..."
        Me.cmdAutoCatRules.UseVisualStyleBackColor = True
        '
        'lblSyncRoot
        '
        Me.lblSyncRoot.Location = New System.Drawing.Point(12, 12)
        Me.lblSyncRoot.Size = New System.Drawing.Size(470, 18)
        Me.lblSyncRoot.Name = "lblSyncRoot"
        Me.lblSyncRoot.TabIndex = 63
        Me.lblSyncRoot.Text = "Shared folder of the category lists:"
        '
        'txtSyncRoot
        '
        Me.txtSyncRoot.Location = New System.Drawing.Point(12, 34)
        Me.txtSyncRoot.Size = New System.Drawing.Size(374, 22)
        Me.txtSyncRoot.Name = "txtSyncRoot"
        Me.txtSyncRoot.TabIndex = 64
        Me.txtSyncRoot.ReadOnly = True
        '
        'cmdSyncRoot
        '
        Me.cmdSyncRoot.Location = New System.Drawing.Point(392, 32)
        Me.cmdSyncRoot.Size = New System.Drawing.Size(90, 26)
        Me.cmdSyncRoot.Name = "cmdSyncRoot"
        Me.cmdSyncRoot.TabIndex = 65
        Me.cmdSyncRoot.Text = "C&hange..."
        Me.cmdSyncRoot.UseVisualStyleBackColor = True
        '
        'lblSyncList
        '
        Me.lblSyncList.Location = New System.Drawing.Point(12, 70)
        Me.lblSyncList.Size = New System.Drawing.Size(60, 18)
        Me.lblSyncList.Name = "lblSyncList"
        Me.lblSyncList.TabIndex = 66
        Me.lblSyncList.Text = "List:"
        '
        'lblSyncListName
        '
        Me.lblSyncListName.Location = New System.Drawing.Point(76, 70)
        Me.lblSyncListName.Size = New System.Drawing.Size(400, 18)
        Me.lblSyncListName.Name = "lblSyncListName"
        Me.lblSyncListName.TabIndex = 67
        Me.lblSyncListName.Text = ""
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(326, 404)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(92, 28)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(424, 404)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(92, 28)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'frmOption
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(528, 444)
        Me.Controls.Add(Me.tabOptions)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmOption"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Settings"
        CType(Me.udMaxCountHitlist, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.udMaxCountCategoryFilter, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.udChunkSize, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.udItemsReceivedWithin, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.udDelayAutoCategorize, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabGeneral.ResumeLayout(False)
        Me.tabGeneral.PerformLayout()
        Me.tabForce.ResumeLayout(False)
        Me.tabForce.PerformLayout()
        Me.tabAutoCat.ResumeLayout(False)
        Me.tabAutoCat.PerformLayout()
        Me.tabSync.ResumeLayout(False)
        Me.tabSync.PerformLayout()
        Me.tabOptions.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tabOptions As System.Windows.Forms.TabControl
    Friend WithEvents tabGeneral As System.Windows.Forms.TabPage
    Friend WithEvents tabForce As System.Windows.Forms.TabPage
    Friend WithEvents tabAutoCat As System.Windows.Forms.TabPage
    Friend WithEvents tabSync As System.Windows.Forms.TabPage
    Friend WithEvents chkQcExplorer As System.Windows.Forms.CheckBox
    Friend WithEvents chkQcInspector As System.Windows.Forms.CheckBox
    Friend WithEvents chkExplorerCommandbar As System.Windows.Forms.CheckBox
    Friend WithEvents chkInspectorCommandbar As System.Windows.Forms.CheckBox
    Friend WithEvents chkKeepFoldersOpen As System.Windows.Forms.CheckBox
    Friend WithEvents chkSkipImapSync As System.Windows.Forms.CheckBox
    Friend WithEvents lblMaxCountHitlist As System.Windows.Forms.Label
    Friend WithEvents udMaxCountHitlist As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblMaxCountCategoryFilter As System.Windows.Forms.Label
    Friend WithEvents udMaxCountCategoryFilter As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblCSVDelimiter As System.Windows.Forms.Label
    Friend WithEvents txtCSVDelimiter As System.Windows.Forms.TextBox
    Friend WithEvents lblChunkSize As System.Windows.Forms.Label
    Friend WithEvents udChunkSize As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblForce As System.Windows.Forms.Label
    Friend WithEvents lblForceMail As System.Windows.Forms.Label
    Friend WithEvents cboForceMail As System.Windows.Forms.ComboBox
    Friend WithEvents lblForceAppointment As System.Windows.Forms.Label
    Friend WithEvents cboForceAppointment As System.Windows.Forms.ComboBox
    Friend WithEvents lblForceMeeting As System.Windows.Forms.Label
    Friend WithEvents cboForceMeeting As System.Windows.Forms.ComboBox
    Friend WithEvents lblForceTask As System.Windows.Forms.Label
    Friend WithEvents cboForceTask As System.Windows.Forms.ComboBox
    Friend WithEvents lblForceTaskRequest As System.Windows.Forms.Label
    Friend WithEvents cboForceTaskRequest As System.Windows.Forms.ComboBox
    Friend WithEvents lblForceContact As System.Windows.Forms.Label
    Friend WithEvents cboForceContact As System.Windows.Forms.ComboBox
    Friend WithEvents lblForceDistlist As System.Windows.Forms.Label
    Friend WithEvents cboForceDistlist As System.Windows.Forms.ComboBox
    Friend WithEvents lblForceJournal As System.Windows.Forms.Label
    Friend WithEvents cboForceJournal As System.Windows.Forms.ComboBox
    Friend WithEvents lblForcePost As System.Windows.Forms.Label
    Friend WithEvents cboForcePost As System.Windows.Forms.ComboBox
    Friend WithEvents lblForceReport As System.Windows.Forms.Label
    Friend WithEvents cboForceReport As System.Windows.Forms.ComboBox
    Friend WithEvents lblForceSharing As System.Windows.Forms.Label
    Friend WithEvents cboForceSharing As System.Windows.Forms.ComboBox
    Friend WithEvents chkDoAutoCat As System.Windows.Forms.CheckBox
    Friend WithEvents chkDoNotAutoCatIf As System.Windows.Forms.CheckBox
    Friend WithEvents lblFolder1 As System.Windows.Forms.Label
    Friend WithEvents txtFolder1 As System.Windows.Forms.TextBox
    Friend WithEvents cmdFolder1 As System.Windows.Forms.Button
    Friend WithEvents cmdClearFolder1 As System.Windows.Forms.Button
    Friend WithEvents lblFolder2 As System.Windows.Forms.Label
    Friend WithEvents txtFolder2 As System.Windows.Forms.TextBox
    Friend WithEvents cmdFolder2 As System.Windows.Forms.Button
    Friend WithEvents cmdClearFolder2 As System.Windows.Forms.Button
    Friend WithEvents lblInbox2 As System.Windows.Forms.Label
    Friend WithEvents txtInbox2 As System.Windows.Forms.TextBox
    Friend WithEvents cmdInbox2 As System.Windows.Forms.Button
    Friend WithEvents cmdClearInbox2 As System.Windows.Forms.Button
    Friend WithEvents lblUnknownAddress As System.Windows.Forms.Label
    Friend WithEvents txtUnknownAddress As System.Windows.Forms.TextBox
    Friend WithEvents cmdUnknownAddress As System.Windows.Forms.Button
    Friend WithEvents lblBlacklist As System.Windows.Forms.Label
    Friend WithEvents txtBlacklist As System.Windows.Forms.TextBox
    Friend WithEvents cmdBlacklist As System.Windows.Forms.Button
    Friend WithEvents lblItemsReceivedWithin As System.Windows.Forms.Label
    Friend WithEvents udItemsReceivedWithin As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblDelayAutoCategorize As System.Windows.Forms.Label
    Friend WithEvents udDelayAutoCategorize As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkExecuteDisabledRules As System.Windows.Forms.CheckBox
    Friend WithEvents cmdAutoCatRules As System.Windows.Forms.Button
    Friend WithEvents lblSyncRoot As System.Windows.Forms.Label
    Friend WithEvents txtSyncRoot As System.Windows.Forms.TextBox
    Friend WithEvents cmdSyncRoot As System.Windows.Forms.Button
    Friend WithEvents lblSyncList As System.Windows.Forms.Label
    Friend WithEvents lblSyncListName As System.Windows.Forms.Label
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
End Class

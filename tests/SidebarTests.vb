Imports System.Reflection
Imports System.Windows.Forms
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGrid.Classic
Imports CategoryManager
Imports Extensibility
Imports Microsoft.Office.Core
Imports Ol = Microsoft.Office.Interop.Outlook
Imports WinApp = System.Windows.Forms.Application

''' <summary>
''' Issue 8: the sidebar (the QCCtrl task pane) and the window events, driven as Outlook and the user
''' drive them: the stand-in explorer's list selection, its ribbon buttons, inspectors, and the
''' pane's own controls.
''' </summary>
Public Class SidebarTests

    Private Const COL_NAME As Integer = 7

#Region "Jobs"

    <Fact>
    Public Sub SidebarButtonShowsAndHidesThePaneAndItsPlaceOutlastsARestart()
        Using s As New Session()
            Assert.True(s.Pane.Visible)
            s.ClickRibbon("Sidebar")
            Assert.False(s.Pane.Visible)
            s.ClickRibbon("Sidebar")
            Assert.True(s.Pane.Visible)
            s.Pane.DockPosition = MsoCTPDockPosition.msoCTPDockPositionLeft
            s.Pane.Width = 260
            s.ClickRibbon("Sidebar")
            s.Restart()
            Dim ini As String = IniText(s.Host)
            Assert.Contains("DisplayQcOnStartupExplorer=0", ini)
            Assert.Contains("QcDockPosExplorer=0", ini)
            Assert.Contains("QcWidthExplorer=260", ini)
            Assert.False(s.Pane.Visible)
            Assert.Equal(MsoCTPDockPosition.msoCTPDockPositionLeft, s.Pane.DockPosition)
            Assert.Equal(260, s.Pane.Width)
        End Using
    End Sub

    <Fact>
    Public Sub SelectingItemsChecksSharedCategoriesGraysPartialOnesAndMarksUnknownOnes()
        Using s As New Session()
            s.Item("Second").Categories = "Blue, Orphan"
            s.SelectItems("First", "Second")
            Assert.Equal(CheckEnum.Checked, s.CheckOf("Blue"))
            Assert.Equal(CheckEnum.Grayed, s.CheckOf("Red"))
            Assert.Equal(CheckEnum.Unchecked, s.CheckOf("Green"))
            Dim orphan As Integer = s.RowOf("Orphan")
            Assert.Equal(CheckEnum.Grayed, s.CheckOf("Orphan"))
            Assert.Equal("Orphan (Not in Master Category List)", s.Qc.fg.TextMatrix(orphan, COL_NAME))
            Assert.True(CBool(s.Qc.fg.Cell(CellPropertySettings.flexcpFontItalic, orphan, COL_NAME)))
            Assert.False(CBool(s.Qc.fg.Cell(CellPropertySettings.flexcpFontItalic, s.RowOf("Red"), COL_NAME)))
        End Using
    End Sub

    <Fact>
    Public Sub CheckingOrUncheckingACategorySetsOrRemovesItOnEverySelectedItemClickAfterClick()
        Using s As New Session()
            s.SelectItems("First", "Second")
            s.ClickCheck("Red")
            Assert.Equal("Red, Blue", s.Item("First").Categories)
            Assert.Equal("Blue, Red", s.Item("Second").Categories)
            Assert.Equal(CheckEnum.Checked, s.CheckOf("Red"))
            ' The second click comes after the list refresh that ended the first edit.
            s.ClickCheck("Blue")
            Assert.Equal("Red", s.Item("First").Categories)
            Assert.Equal("Red", s.Item("Second").Categories)
            Assert.Equal(CheckEnum.Unchecked, s.CheckOf("Blue"))
            Assert.Equal("Red", s.ListText("Second"))
            s.Host.Mailbox.Save()
            Assert.Contains("subject=""Second"" categories=""Red""", File.ReadAllText(Path.Combine(s.Host.Root, "mailbox.xml")))
        End Using
    End Sub

    <Fact>
    Public Sub FreeTextAssignsNamesSplitByCommaOrSemicolonAndRefusesUnknownNamesWithoutPermission()
        Using s As New Session()
            s.SelectItems("Second", "Third")
            s.TypeFreeText("Green; Orphan, Red")
            Assert.Equal("Blue, Green, Orphan, Red", s.Item("Second").Categories)
            Assert.Equal("Green, Orphan, Red", s.Item("Third").Categories)
            Assert.Empty(s.Dialogs.Shown)
            ' Public categories only come from the server and private ones are not allowed.
            With ThisApp.Settings.SyncData.ServerData.ConfigUser
                .SyncDirection = SyncWorker.SyncDirection.Import
                .AllowPrivateCategories = False
            End With
            QcGlobal.NewPermissions(New MasterlistPermissions())
            s.Dialogs.Answer("OK")
            s.SelectItems("First")
            s.TypeFreeText("Stray, Green")
            Assert.Equal("Red, Blue, Green", s.Item("First").Categories)
            Assert.Contains("allow private categories", Assert.Single(s.Dialogs.Shown))
        End Using
    End Sub

    <Fact>
    Public Sub TheGroupBoxSwitchesTheListAndRemembersTheGroupForTheMessageClass()
        Using s As New Session()
            s.SelectItems("Third")
            s.ClickCheck("Green")
            s.ChooseGroup("*Last used")
            Assert.Equal({"Green"}, s.ShownNames())
            Assert.Equal("*Last used", ThisApp.Settings("IPM.Note"))
            ' An item of the same message class opens with that group in its own pane.
            s.Item("First").Display()
            Pump()
            Assert.Equal("*Last used", s.InspectorQc.cboGroups.Text)
        End Using
    End Sub

    <Fact>
    Public Sub SearchNarrowsTheListAndEscapeEndsIt()
        Using s As New Session()
            s.SelectItems("First")
            s.Qc.cboSearch.Text = "re"
            Assert.Equal({"Green", "Red"}, s.ShownNames())
            Press(s.Qc, Keys.Escape)
            Assert.Equal({"Blue", "Green", "Red"}, s.ShownNames())
            Assert.Equal("Search List (ESC)", s.Qc.cboSearch.Text)
        End Using
    End Sub

    <Fact>
    Public Sub EditMenuCopiesAndPastesRemovesAllAfterAskingAndAssignsTheWholeGroup()
        Using s As New Session()
            s.SelectItems("First")
            s.Qc.tbCopyCategories.PerformClick()
            s.SelectItems("Third")
            s.Qc.tbPasteCategories.PerformClick()
            Pump()
            Assert.Equal("Red, Blue", s.Item("Third").Categories)
            s.Dialogs.Answer("No", "Yes")
            s.Qc.tbDelFromItem.PerformClick()
            Assert.Equal("Red, Blue", s.Item("Third").Categories)
            s.Qc.tbDelFromItem.PerformClick()
            Assert.Equal("", s.Item("Third").Categories)
            Assert.Equal(2, s.Dialogs.Shown.Count)
            Assert.Contains("removes all categories", s.Dialogs.Shown(0))
            Pump()
            s.Qc.tbAssignGroup.PerformClick()
            Assert.Equal("Red, Blue, Green", s.Item("Third").Categories)
        End Using
    End Sub

    <Fact>
    Public Sub FilterMenuFiltersTheFolderViewToTheSelectedCategoriesAndResetsIt()
        Using s As New Session()
            s.SelectRow("Blue")
            s.Qc.tbFilterApply.PerformClick()
            Pump()
            Assert.Equal({"First", "Second"}, s.ListedSubjects())
            s.Qc.tbFilterCondUnequal.PerformClick()
            s.Qc.tdFilter.HideDropDown()
            s.Qc.tbFilterApply.PerformClick()
            Pump()
            Assert.Equal({"Third"}, s.ListedSubjects())
            Assert.True(s.Qc.tbFilterReset.Enabled)
            s.Qc.tbFilterReset.PerformClick()
            Pump()
            Assert.Equal({"First", "Second", "Third"}, s.ListedSubjects())
            Assert.False(s.Qc.tbFilterReset.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub SwitchingFoldersRestoresTheGroupAndTheFilterOfTheFolder()
        Using s As New Session()
            s.ChooseGroup("*Last used")
            s.Qc.tbFilterCondIsNotEmpty.PerformClick()
            Pump()
            Assert.Equal({"First", "Second"}, s.ListedSubjects())
            s.SwitchFolder(Ol.OlDefaultFolders.olFolderContacts)
            Assert.False(s.Qc.tbFilterReset.Enabled)
            s.ChooseGroup("*All categories")
            s.SwitchFolder(Ol.OlDefaultFolders.olFolderInbox)
            Assert.Equal("*Last used", s.Qc.cboGroups.Text)
            Assert.True(s.Qc.tbFilterReset.Enabled)
            Assert.True(s.Qc.tbFilterCondIsNotEmpty.Checked)
            Assert.Equal({"First", "Second"}, s.ListedSubjects())
            s.SwitchFolder(Ol.OlDefaultFolders.olFolderContacts)
            Assert.Equal("*All categories", s.Qc.cboGroups.Text)
        End Using
    End Sub

    <Fact>
    Public Sub AnOpenedItemHasItsOwnPaneThatChangesItAndFollowsItsChanges()
        Using s As New Session()
            Dim first As Ol.OutlookItemBase = s.Item("First")
            first.Display()
            Pump()
            Dim qc As QCCtrl = s.InspectorQc
            Assert.NotSame(s.Qc, qc)
            Assert.True(PrideTorOutlook.ActiveWindow.VbInspector.AppInspector.TaskPane.Visible)
            Assert.Equal(CheckEnum.Checked, s.CheckOf("Red", qc))
            s.ClickCheck("Green", qc)
            Assert.Equal("Red, Blue, Green", first.Categories)
            Assert.True(first.Saved)
            ' Another change of the item (its Categories field) raises PropertyChange.
            first.Categories = "Blue"
            Pump()
            Assert.Equal(CheckEnum.Unchecked, s.CheckOf("Red", qc))
            Assert.Equal(CheckEnum.Checked, s.CheckOf("Blue", qc))
        End Using
    End Sub

    <Fact>
    Public Sub AMeetingRequestsPaneFollowsACategoryChangeOfTheItem()
        Using s As New Session()
            Dim request As Ol.OutlookItemBase = Ol.OutlookItemBase.CreateForMessageClass("IPM.Schedule.Meeting.Request")
            request.Subject = "Supplier review"
            request.Categories = "Red"
            s.Host.Mailbox.DefaultStore.GetDefaultFolder(Ol.OlDefaultFolders.olFolderInbox).AddItem(request)
            request.Display()
            Pump()
            Dim qc As QCCtrl = s.InspectorQc
            Assert.Equal(CheckEnum.Checked, s.CheckOf("Red", qc))
            request.Categories = "Blue, Green"
            Pump()
            Assert.Equal(CheckEnum.Unchecked, s.CheckOf("Red", qc))
            Assert.Equal(CheckEnum.Checked, s.CheckOf("Green", qc))
        End Using
    End Sub

    <Fact>
    Public Sub ClosingOrSendingAnUncategorizedMailShowsTheReminder()
        Using s As New Session()
            ThisApp.Settings.ForceCategoryForMailItem = Settings.ForceCategory.Reminder
            ThisApp.Settings.DisplayQcOnStartupInspector = False
            Dim third As Ol.OutlookItemBase = s.Item("Third")
            third.Display()
            Pump()
            Dim window As Form = s.InspectorWindow()
            s.Dialogs.Answer("Yes", "No")
            window.Close()
            Pump()
            Assert.Contains("assign a category to the email?", Assert.Single(s.Dialogs.Shown))
            Assert.True(window.Visible)
            Assert.NotEmpty(s.InspectorQc.cboGroups.Items)
            window.Close()
            Pump()
            Assert.False(window.Visible)
            third.Display()
            Pump()
            s.InspectorWindow().Close()
            Pump()
            Assert.Equal(2, s.Dialogs.Shown.Count)
            Dim mail As Ol.MailItem = CType(s.Host.Outlook.CreateItem(Ol.OlItemType.olMailItem), Ol.MailItem)
            mail.Subject = "Hello"
            mail.Display()
            Pump()
            s.Dialogs.Answer("Later")
            s.ClickRibbon("Send", s.InspectorWindow())
            Assert.Equal(3, s.Dialogs.Shown.Count)
            Assert.True(mail.Sent)
        End Using
    End Sub

    <Fact>
    Public Sub LeavingAnUncategorizedItemInTheExplorerAsksOnceUntilNoIsAnswered()
        Using s As New Session()
            ThisApp.Settings.ForceCategoryForMailItem = Settings.ForceCategory.Reminder
            s.Dialogs.Answer("Later", "No")
            s.SelectItems("Third")
            s.SelectItems("Second")
            Assert.Contains("assign a category to the last email?", Assert.Single(s.Dialogs.Shown))
            s.SelectItems("Third")
            s.SelectItems("Second")
            Assert.Equal(2, s.Dialogs.Shown.Count)
            s.SelectItems("Third")
            s.SelectItems("Second")
            Assert.Equal(2, s.Dialogs.Shown.Count)
        End Using
    End Sub

    <Fact>
    Public Sub NavigationCommandsSkipTheNextReminderAndDeleteStillDeletesWithoutOne()
        Using s As New Session()
            ThisApp.Settings.ForceCategoryForMailItem = Settings.ForceCategory.Reminder
            s.SelectItems("Third")
            Assert.False(s.RepurposedCommand("ViewNextUnreadItem"))
            s.SelectItems("Second")
            Assert.Empty(s.Dialogs.Shown)
            s.Dialogs.Answer("Later")
            s.SelectItems("Third")
            s.SelectItems("Second")
            Assert.Single(s.Dialogs.Shown)
            s.SelectItems("Third")
            s.ClickRibbon("Delete")
            Pump()
            Assert.Equal({"First", "Second"}, s.ListedSubjects())
            Assert.Single(s.Dialogs.Shown)
        End Using
    End Sub

#End Region

#Region "Rules"

    <Fact>
    Public Sub CheckStatesCountEachSelectedItemOnce()
        Using s As New Session()
            s.Item("Second").Categories = "blue; BLUE, Orphan"
            s.SelectItems("First", "Second")
            Assert.Equal(CheckEnum.Checked, s.CheckOf("Blue"))
            Assert.Equal(CheckEnum.Grayed, s.CheckOf("Red"))
            s.SelectItems("First", "Second", "Third")
            Assert.Equal(CheckEnum.Grayed, s.CheckOf("Blue"))
            s.SelectItems()
            Assert.Equal(CheckEnum.Unchecked, s.CheckOf("Blue"))
            Assert.Equal(-1, s.RowOf("Orphan"))
            Assert.False(s.Qc.tbCopyCategories.Enabled)
            ' A check on an item naming a category twice keeps the name once.
            s.SelectItems("Second")
            s.ClickCheck("Green")
            Assert.Equal("blue, Orphan, Green", s.Item("Second").Categories)
        End Using
    End Sub

    <Fact>
    Public Sub FreeTextSkipsBlanksAndRepeatedNames()
        Using s As New Session()
            s.SelectItems("Third")
            s.TypeFreeText(" Green ;; , Red;red ,")
            Assert.Equal("Green, Red", s.Item("Third").Categories)
            Assert.Empty(s.Dialogs.Shown)
        End Using
    End Sub

    <Fact>
    Public Sub TheLastUsedGroupKeepsOnlyTheNewestEntries()
        Using s As New Session()
            ThisApp.Settings.MaxCountHitlist = 2
            s.SelectItems("Third")
            s.ClickCheck("Red")
            s.ClickCheck("Blue")
            s.ClickCheck("Green")
            s.ChooseGroup("*Last used")
            Assert.Equal({"Blue", "Green"}, HitlistNames())
            s.SelectItems()
            QcGlobal.SetHitlistMaxCount(1)
            Assert.Equal({"Green"}, HitlistNames())
            Assert.Equal({"Green"}, s.ShownNames())
        End Using
    End Sub

    <Fact>
    Public Sub ViewFilterWritesAndReadsBackTheFilterStrings()
        Using s As New Session()
            Const K As String = """urn:schemas-microsoft-com:office:office#Keywords"""
            Dim vf As ViewFilter = s.AppExplorer.ViewFilter
            Dim inbox As Ol.Folder = s.Host.Mailbox.DefaultStore.GetDefaultFolder(Ol.OlDefaultFolders.olFolderInbox)
            Dim cases = {
                (ViewFilter.RestrictSetting.Equal, ViewFilter.JoinSetting.JoinAND, "(" & K & " = 'Red') AND (" & K & " = 'O''Brien')"),
                (ViewFilter.RestrictSetting.Unequal, ViewFilter.JoinSetting.JoinOR, "(" & K & " <> 'Red') OR (" & K & " <> 'O''Brien')"),
                (ViewFilter.RestrictSetting.ContainsNot, ViewFilter.JoinSetting.JoinAND, "NOT(" & K & " LIKE 'Red') AND NOT(" & K & " LIKE 'O''Brien')"),
                (ViewFilter.RestrictSetting.Empty, ViewFilter.JoinSetting.JoinAND, "(" & K & " IS NULL)"),
                (ViewFilter.RestrictSetting.NotEmpty, ViewFilter.JoinSetting.JoinAND, "NOT(" & K & " IS NULL)")}
            For Each c In cases
                vf.Restriction = c.Item1
                vf.Join = c.Item2
                vf.CategoryNames.Data = "Red;O'Brien"
                vf.Apply()
                Assert.Equal("PrideTorCategories", inbox.CurrentView.Name)
                Assert.Equal(c.Item3, inbox.CurrentView.Filter)
            Next
            ' A filter view switched to from elsewhere is read back into the pane's menu.
            For Each c In cases.Reverse()
                inbox.CurrentView.Filter = c.Item3
                inbox.CurrentView.Apply()
                Pump()
                Assert.Equal(c.Item1, vf.Restriction)
                Assert.Equal(c.Item2, vf.Join)
            Next
            Assert.True(s.Qc.tbFilterCondEqual.Checked)
        End Using
    End Sub

    <Fact>
    Public Sub ADoubleClickCopiesThePlainNameOfACategoryOutsideTheMasterList()
        Using s As New Session()
            s.Item("Second").Categories = "Orphan"
            s.SelectItems("Second")
            s.SelectRow("Orphan")
            GetType(Control).GetMethod("OnDoubleClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(s.Qc.fg, New Object() {EventArgs.Empty})
            s.SelectItems("Third")
            s.Qc.tbPasteCategories.PerformClick()
            Pump()
            Assert.Equal("Orphan", s.Item("Third").Categories)
        End Using
    End Sub

    <Fact>
    Public Sub TheSearchHistoryShowsTheNewestFirstAlsoAfterARestartAndDropsTheOldest()
        Using s As New Session()
            For Each text As String In {"sup", "pro"}
                s.Qc.cboSearch.Text = text
                GetType(Control).GetMethod("OnLostFocus", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(s.Qc.cboSearch, New Object() {EventArgs.Empty})
                Press(s.Qc, Keys.Escape)
            Next
            Assert.Equal({"pro", "sup"}, s.Qc.cboSearch.Items.Cast(Of String)().ToArray())
            s.Restart()
            Assert.Equal({"pro", "sup"}, s.Qc.cboSearch.Items.Cast(Of String)().ToArray())
            GetType(Settings).GetProperty("MaxCountCategoryFilter", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(ThisApp.Settings, 2)
            s.Qc.cboSearch.Text = "fin"
            GetType(Control).GetMethod("OnLostFocus", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(s.Qc.cboSearch, New Object() {EventArgs.Empty})
            s.Restart()
            Assert.Equal("fin;pro;", File.ReadAllText(Path.Combine(s.Host.UserData, "QcFilter.txt")))
        End Using
    End Sub

    Private Shared Function HitlistNames() As String()
        Dim list As CategoryList = ThisApp.Application.PrivateGroups.Hitlist.CategoryList
        Return Enumerable.Range(1, list.Count).Select(Function(i) list(i).Name).ToArray()
    End Function

#End Region

#Region "Session"

    ''' <summary>
    ''' The add-in running in the stand-in Outlook (AddinHost) with its explorer window shown and the
    ''' add-in's ribbon loaded, as the start does it; a timer answers the dialogs the code shows.
    ''' </summary>
    Private NotInheritable Class Session
        Implements IDisposable

        Friend Host As AddinHost
        Friend ReadOnly Dialogs As New DialogAnswers()
        Friend Window As Form
        Private _AddIn As Object
        Private _Custom As Array = New Object() {}

        Friend Sub New()
            Host = New AddinHost()
            _AddIn = Host.AddIn
            LoadRibbon(Host.RibbonXml)
            Host.Explorer.Display()
            Pump()
            Window = WinApp.OpenForms.Cast(Of Form)().Last(Function(f) AllControls(f).OfType(Of ListView)().Any())
        End Sub

        Private Sub LoadRibbon(xml As String)
            Dim ribbon As RibbonUI = Host.Outlook.LoadRibbon(_AddIn, "Microsoft.Outlook.Explorer", xml)
            CType(_AddIn, Connect).OnLoad(ribbon)
        End Sub

        ''' <summary>
        ''' Outlook unloads the add-in and loads it again (settings are written and read back).
        ''' </summary>
        Friend Sub Restart()
            Quit()
            _AddIn = CreateObject("CategoryManager.Connect")
            Dim c As IDTExtensibility2 = CType(_AddIn, IDTExtensibility2)
            c.OnConnection(Host.Outlook, ext_ConnectMode.ext_cm_Startup, Host.Outlook.COMAddIns.Add("CategoryManager.Connect", "Category Manager", _AddIn), _Custom)
            CType(_AddIn, ICustomTaskPaneConsumer).CTPFactoryAvailable(New CTPFactory(Host.Outlook))
            CType(_AddIn, IRibbonExtensibility).GetCustomUI("Microsoft.Outlook.Explorer")
            c.OnStartupComplete(_Custom)
            Pump()
        End Sub

        Private Sub Quit()
            If _AddIn Is Host.AddIn Then
                Host.Quit()
            ElseIf _AddIn IsNot Nothing Then
                CType(_AddIn, IDTExtensibility2).OnBeginShutdown(_Custom)
                CType(_AddIn, IDTExtensibility2).OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, _Custom)
            End If
            _AddIn = Nothing
        End Sub

        Friend ReadOnly Property AppExplorer As ThisApp.Explorer
            Get
                Return PrideTorOutlook.ActiveWindow.VbExplorer.AppExplorer
            End Get
        End Property

        Friend ReadOnly Property Pane As CustomTaskPane
            Get
                Return AppExplorer.TaskPane
            End Get
        End Property

        Friend ReadOnly Property Qc As QCCtrl
            Get
                Return AppExplorer.QcCtrl
            End Get
        End Property

        Friend ReadOnly Property Item(subject As String) As Ol.OutlookItemBase
            Get
                Return Host.Mailbox.DefaultStore.GetDefaultFolder(Ol.OlDefaultFolders.olFolderInbox).ItemList.First(Function(i) i.Subject = subject)
            End Get
        End Property

        ''' <summary>
        ''' Selects the items of these subjects in the explorer's list, as a click and Ctrl+clicks do.
        ''' </summary>
        Friend Sub SelectItems(ParamArray subjects As String())
            TestUi.SelectItems(Window, subjects)
        End Sub

        ''' <summary>
        ''' Clicks a button of the explorer's ribbon by its label.
        ''' </summary>
        Friend Sub ClickRibbon(label As String, Optional win As Form = Nothing)
            TestUi.ClickRibbon(If(win, Window), label)
        End Sub

        Friend Function RowOf(name As String, Optional pane As QCCtrl = Nothing) As Integer
            Dim fg As C1FlexGridClassic = If(pane, Qc).fg
            For r As Integer = fg.FixedRows To fg.Rows - 1
                If String.Equals(CStr(fg.RowData(r)), name, StringComparison.OrdinalIgnoreCase) Then Return r
            Next
            Return -1
        End Function

        Friend Function CheckOf(name As String, Optional pane As QCCtrl = Nothing) As CheckEnum
            Return If(pane, Qc).fg.GetCellCheck(RowOf(name, pane), 0)
        End Function

        ''' <summary>
        ''' The category names the pane's grid shows, top to bottom.
        ''' </summary>
        Friend Function ShownNames() As String()
            Dim fg As C1FlexGridClassic = Qc.fg
            Return Enumerable.Range(fg.FixedRows, fg.Rows - fg.FixedRows).Where(Function(r) Not fg.RowHidden(r)).Select(Function(r) CStr(fg.RowData(r))).ToArray()
        End Function

        ''' <summary>
        ''' Picks a group in the pane's group box.
        ''' </summary>
        Friend Sub ChooseGroup(name As String)
            Qc.cboGroups.SelectedIndex = Qc.cboGroups.Items.Cast(Of Object)().Select(Function(o) o.ToString()).ToList().IndexOf(name)
            Pump()
        End Sub

        ''' <summary>
        ''' Selects one row of the pane's grid, as a click on the category name does.
        ''' </summary>
        Friend Sub SelectRow(name As String)
            Qc.fg.Select(RowOf(name), COL_NAME)
            Pump()
        End Sub

        Friend Function ListedSubjects() As String()
            Dim list As ListView = AllControls(Window).OfType(Of ListView)().First()
            Return list.Items.Cast(Of ListViewItem)().Select(Function(li) li.Text).OrderBy(Function(t) t).ToArray()
        End Function

        Friend Sub SwitchFolder(kind As Ol.OlDefaultFolders)
            Host.Explorer.CurrentFolder = Host.Mailbox.DefaultStore.GetDefaultFolder(kind)
            Pump()
        End Sub

        ''' <summary>
        ''' The pane of the active inspector, and that inspector's window.
        ''' </summary>
        Friend ReadOnly Property InspectorQc As QCCtrl
            Get
                Return PrideTorOutlook.ActiveWindow.VbInspector.AppInspector.QcCtrl
            End Get
        End Property

        Friend Function InspectorWindow() As Form
            Return InspectorQc.FindForm()
        End Function

        ''' <summary>
        ''' A built-in command the add-in repurposes (its onAction, as Outlook calls it before the
        ''' command); returns the cancel flag the add-in leaves.
        ''' </summary>
        Friend Function RepurposedCommand(idMso As String) As Boolean
            Dim cancel As Boolean = False
            CType(_AddIn, Connect).MsoButtonClick(New RibbonButton(idMso, Host.Explorer), cancel)
            Pump()
            Return cancel
        End Function

        ''' <summary>
        ''' Clicks the check box of a category in the pane's grid (the Space key on its check cell).
        ''' </summary>
        Friend Sub ClickCheck(name As String, Optional pane As QCCtrl = Nothing)
            Dim fg As C1FlexGridClassic = If(pane, Qc).fg
            fg.Row = RowOf(name, pane)
            fg.Col = 0
            Press(fg, Keys.Space)
        End Sub

        Friend Function ListText(subject As String) As String
            Dim list As ListView = AllControls(Window).OfType(Of ListView)().First()
            Return list.Items.Cast(Of ListViewItem)().First(Function(li) li.Text = subject).SubItems(2).Text
        End Function

        ''' <summary>
        ''' Types into the pane's free-text box and presses Enter.
        ''' </summary>
        Friend Sub TypeFreeText(text As String)
            Qc.txtFree.Text = text
            Press(Qc.txtFree, Keys.Enter)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dialogs.Dispose()
            Quit()
            For Each f As Form In WinApp.OpenForms.Cast(Of Form)().ToArray()
                f.Dispose()
            Next
        End Sub
    End Class

    ''' <summary>
    ''' Answers the modal dialogs shown while it runs (a WinForms timer fires inside their message
    ''' loop): records each dialog's text and clicks the button named next, "No" when none is named.
    ''' </summary>
    Private NotInheritable Class DialogAnswers
        Implements IDisposable

        Friend ReadOnly Shown As New List(Of String)
        Private ReadOnly _Answers As New Queue(Of String)
        Private ReadOnly _Timer As New Timer With {.Interval = 100}

        Friend Sub New()
            AddHandler _Timer.Tick, AddressOf Tick
            _Timer.Start()
        End Sub

        Friend Sub Answer(ParamArray buttons As String())
            For Each b As String In buttons
                _Answers.Enqueue(b)
            Next
        End Sub

        Private Sub Tick(sender As Object, e As EventArgs)
            Dim dialog As Form = WinApp.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Modal AndAlso f.Visible)
            If dialog Is Nothing Then Return
            Shown.Add(TextOf(dialog))
            Dim wanted As String = If(_Answers.Count > 0, _Answers.Dequeue(), "No")
            Dim b As Button = AllControls(dialog).OfType(Of Button)().FirstOrDefault(Function(x) x.Visible AndAlso x.Text.Replace("&", "").Equals(wanted, StringComparison.OrdinalIgnoreCase))
            If b IsNot Nothing Then b.PerformClick() Else dialog.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _Timer.Stop()
            _Timer.Dispose()
        End Sub
    End Class

    Private Shared Function IniText(host As AddinHost) As String
        Return File.ReadAllText(Path.Combine(host.UserData, "settings.ini"))
    End Function

#End Region

End Class

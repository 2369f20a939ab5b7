Imports System.Reflection
Imports System.Windows.Forms
Imports C1.Win.C1FlexGrid
Imports CategoryManager
Imports Microsoft.Office.Core
Imports Ol = Microsoft.Office.Interop.Outlook
Imports WinApp = System.Windows.Forms.Application

''' <summary>
''' Issue 7: the category groups dialog (frmCatGroups) opened from the ribbon's "Category Groups"
''' button, its name prompt (frmCatGroup) and category picker, the files it saves and the task
''' pane's group box; and issue 2's command bar of an Outlook below version 14.
''' </summary>
Public Class GroupsTests

#Region "Jobs"

    <Fact>
    Public Sub NewGroupIsSavedToPrivateGroupsXmlAndListedInThePane()
        Using s As New Session()
            s.Dialogs.On(Of frmCatGroups)(Sub(f) f.cmdNew.PerformClick())
            s.Dialogs.On(Of frmCatGroup)(Sub(f)
                                              f.txtName.Text = " Work "
                                              f.cmdOK.PerformClick()
                                          End Sub)
            s.Dialogs.On(Of frmCatGroups)(Sub(f) f.cmdOK.PerformClick())
            s.OpenGroups()
            Assert.Contains("""Work""", s.GroupsXml(True))
            Assert.Contains("Work", s.PaneGroups())
        End Using
    End Sub

    <Fact>
    Public Sub AddPicksCategoriesIntoTheGroup()
        Using s As New Session()
            s.MakeGroup("Work")
            Dim shown As String() = Nothing
            s.Dialogs.On(Of frmCatGroups)(Sub(f) f.cmdAdd.PerformClick())
            s.Dialogs.On(Of CategoryPickerDialog)(Sub(f) Pick(f, "Red", "Green"))
            s.Dialogs.On(Of frmCatGroups)(Sub(f)
                                               shown = Items(f.lstCategories)
                                               f.cmdOK.PerformClick()
                                           End Sub)
            s.OpenGroups()
            Assert.Equal({"Green", "Red"}, shown)
            Assert.Equal({"Green", "Red"}, s.Members("Work"))
            Assert.Equal({"Green", "Red"}, s.MembersInFile(True, "Work"))
        End Using
    End Sub

    <Fact>
    Public Sub RemoveTakesTheSelectedCategoryOutOfTheGroup()
        Using s As New Session()
            s.MakeGroup("Work", "Red", "Blue")
            s.Dialogs.On(Of frmCatGroups)(Sub(f)
                                               f.lstCategories.SelectedItem = "Red"
                                               f.cmdRemove.PerformClick()
                                               f.cmdOK.PerformClick()
                                           End Sub)
            s.OpenGroups()
            Assert.Equal({"Blue"}, s.MembersInFile(True, "Work"))
        End Using
    End Sub

    <Fact>
    Public Sub RenameKeepsTheMembersUnderTheNewName()
        Using s As New Session()
            s.MakeGroup("Work", "Red", "Blue")
            s.Dialogs.On(Of frmCatGroups)(Sub(f)
                                               f.txtName.Text = "Office"
                                               f.cmdRename.PerformClick()
                                               f.cmdOK.PerformClick()
                                           End Sub)
            s.OpenGroups()
            Assert.Null(ThisApp.Application.PrivateGroups.Item("Work"))
            Assert.Equal({"Blue", "Red"}, s.MembersInFile(True, "Office"))
            Assert.DoesNotContain("""Work""", s.GroupsXml(True))
            Assert.Contains("Office", s.PaneGroups())
            Assert.DoesNotContain("Work", s.PaneGroups())
        End Using
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheGroupFromTheFileAndThePane()
        Using s As New Session()
            s.MakeGroup("Work", "Red")
            s.MakeGroup("Home", "Blue")
            s.Dialogs.On(Of frmCatGroups)(Sub(f)
                                               f.lstGroups.SelectedItem = "Work"
                                               f.cmdDelete.PerformClick()
                                               f.cmdOK.PerformClick()
                                           End Sub)
            s.OpenGroups()
            Assert.DoesNotContain("""Work""", s.GroupsXml(True))
            Assert.Contains("""Home""", s.GroupsXml(True))
            Assert.DoesNotContain("Work", s.PaneGroups())
        End Using
    End Sub

    <Fact>
    Public Sub CancelDropsEveryChangeMadeInTheDialog()
        Using s As New Session()
            s.MakeGroup("Work", "Red", "Blue")
            s.MakeGroup("Home", "Green")
            Dim before As String = s.GroupsXml(True)
            s.Dialogs.On(Of frmCatGroups)(Sub(f)
                                               f.lstCategories.SelectedItem = "Red"
                                               f.cmdRemove.PerformClick()
                                               f.txtName.Text = "Office"
                                               f.cmdRename.PerformClick()
                                               f.lstGroups.SelectedItem = "Home"
                                               f.cmdDelete.PerformClick()
                                               f.cmdNew.PerformClick()
                                           End Sub)
            s.Dialogs.On(Of frmCatGroup)(Sub(f)
                                              f.txtName.Text = "Later"
                                              f.cmdOK.PerformClick()
                                          End Sub)
            s.Dialogs.On(Of frmCatGroups)(Sub(f) f.cmdCancel.PerformClick())
            s.OpenGroups()
            Assert.Equal(before, s.GroupsXml(True))
            Dim groups As CategoryGroups = ThisApp.Application.PrivateGroups
            Assert.Null(groups.Item("Office"))
            Assert.Null(groups.Item("Later"))
            Assert.Equal({"Blue", "Red"}, s.Members("Work"))
            Assert.Equal({"Green"}, s.Members("Home"))
            Assert.False(groups.Changed)
        End Using
    End Sub

    <Fact>
    Public Sub PublicGroupsAreSavedToPublicGroupsXmlAndListedInThePane()
        Using s As New Session()
            s.AllowPublicGroupEdits()
            s.Dialogs.On(Of frmCatGroups)(Sub(f)
                                               f.optPublic.Checked = True
                                               f.cmdNew.PerformClick()
                                           End Sub)
            s.Dialogs.On(Of frmCatGroup)(Sub(f)
                                              f.txtName.Text = "Team"
                                              f.cmdOK.PerformClick()
                                          End Sub)
            s.Dialogs.On(Of frmCatGroups)(Sub(f) f.cmdAdd.PerformClick())
            s.Dialogs.On(Of CategoryPickerDialog)(Sub(f) Pick(f, "Blue"))
            s.Dialogs.On(Of frmCatGroups)(Sub(f) f.cmdOK.PerformClick())
            s.OpenGroups()
            Assert.Equal({"Blue"}, s.MembersInFile(False, "Team"))
            Assert.DoesNotContain("""Team""", s.GroupsXml(True))
            Assert.Contains("Team", s.PaneGroups())
        End Using
    End Sub

    ''' <summary>
    ''' Issue 2: an Outlook below version 14 gets the add-in's command bar instead of the ribbon tab;
    ''' its buttons lead to the same jobs.
    ''' </summary>
    <Fact>
    Public Sub OldOutlookGetsTheCommandBarWhoseGroupsButtonOpensTheGroupsDialog()
        ' The add-in keeps the first Outlook version it reads for the whole process; here each test
        ' is a new Outlook.
        Dim cachedVersion As FieldInfo = GetType(PrideTor.Outlook).GetField("_Version", BindingFlags.Static Or BindingFlags.NonPublic)
        cachedVersion.SetValue(Nothing, 0)
        Try
            Using host As New AddinHost(AddinHost.SampleMailbox.Replace("version=""16.0.0.0""", "version=""12.0.0.0"""))
                Dim bar As CommandBar = host.Explorer.CommandBars.Item(ThisApp.DisplayName)
                Assert.NotNull(bar)
                Assert.True(bar.Visible)
                Dim captions As String() = bar.Controls.Cast(Of CommandBarControl)().Select(Function(c) c.Caption.Replace("&", "")).ToArray()
                Assert.Equal({"Manage Categories", "Category Groups", "Sidebar", "Settings", "About", "License Management", "Support", "Help"}, captions)
                Using d As New Dialogs()
                    Dim opened As Boolean
                    d.On(Of frmCatGroups)(Sub(f)
                                              opened = True
                                              f.cmdCancel.PerformClick()
                                          End Sub)
                    bar.Controls.Item("Category Groups").Execute()
                    Assert.True(opened)
                    Assert.True(d.Done)
                End Using
            End Using
        Finally
            cachedVersion.SetValue(Nothing, 0)
        End Try
    End Sub

#End Region

#Region "Rules"

    <Fact>
    Public Sub ABlankOrTakenNameIsRefusedAndNoGroupIsMade()
        Using s As New Session()
            s.MakeGroup("Work")
            Dim okEnabled As Boolean = True
            s.Dialogs.On(Of frmCatGroups)(Sub(f) f.cmdNew.PerformClick())
            s.Dialogs.On(Of frmCatGroup)(Sub(f)
                                              okEnabled = f.cmdOK.Enabled
                                              f.txtName.Text = "   "
                                              f.cmdOK.PerformClick()
                                          End Sub)
            s.Dialogs.OnMessage()
            s.Dialogs.On(Of frmCatGroups)(Sub(f) f.cmdNew.PerformClick())
            s.Dialogs.On(Of frmCatGroup)(Sub(f)
                                              f.txtName.Text = "WORK"
                                              f.cmdOK.PerformClick()
                                          End Sub)
            s.Dialogs.OnMessage()
            s.Dialogs.On(Of frmCatGroups)(Sub(f)
                                               f.lstGroups.SelectedItem = "Work"
                                               f.txtName.Text = "  "
                                               s.Dialogs.Note(f.cmdRename.Enabled.ToString())
                                               f.cmdOK.PerformClick()
                                           End Sub)
            s.OpenGroups()
            Assert.False(okEnabled)
            Assert.Equal(3, s.Dialogs.Messages.Count)
            Assert.Contains("The name must not be empty.", s.Dialogs.Messages(0))
            Assert.Contains("WORK", s.Dialogs.Messages(1))
            Assert.Equal("False", s.Dialogs.Messages(2))
            Assert.Equal({"*All categories", "*Last used", "Work"}, s.GroupNames(True))
        End Using
    End Sub

    <Fact>
    Public Sub PublicGroupsRefusePrivateCategoriesAndAreReadOnlyUnlessExported()
        Using s As New Session(privateCategories:="Green")
            s.MakeGroupIn(False, "Team", "Blue")
            Dim readOnlyShown As Boolean, addEnabled As Boolean = True
            s.Dialogs.On(Of frmCatGroups)(Sub(f)
                                               f.optPublic.Checked = True
                                               readOnlyShown = f.lblReadOnly.Visible
                                               addEnabled = f.cmdAdd.Enabled
                                               f.cmdCancel.PerformClick()
                                           End Sub)
            s.OpenGroups()
            Assert.True(readOnlyShown)
            Assert.False(addEnabled)

            s.AllowPublicGroupEdits()
            s.Dialogs.On(Of frmCatGroups)(Sub(f)
                                               f.optPublic.Checked = True
                                               f.cmdAdd.PerformClick()
                                           End Sub)
            s.Dialogs.On(Of CategoryPickerDialog)(Sub(f) Pick(f, "Blue", "Green", "Red"))
            s.Dialogs.OnMessage()
            s.Dialogs.On(Of frmCatGroups)(Sub(f) f.cmdOK.PerformClick())
            s.OpenGroups()
            Assert.Contains("Not all categories have been added", Assert.Single(s.Dialogs.Messages))
            Assert.Equal({"Blue", "Red"}, s.MembersInFile(False, "Team"))
        End Using
    End Sub

    <Fact>
    Public Sub LastUsedKeepsItsSizeHiddenFromTheDialogAndShrinksWithTheSetting()
        Using s As New Session()
            ThisApp.Settings.MaxCountHitlist = 2
            s.SelectItems("Third")
            For Each name In {"Red", "Blue", "Green"}
                s.ClickCheck(name)
            Next
            Assert.Equal({"Blue", "Green"}, s.Members("*Last used"))
            Dim listed As String() = Nothing
            s.Dialogs.On(Of frmCatGroups)(Sub(f)
                                               listed = Items(f.lstGroups)
                                               f.cmdNew.PerformClick()
                                           End Sub)
            s.Dialogs.On(Of frmCatGroup)(Sub(f)
                                              f.txtName.Text = "Work"
                                              f.cmdOK.PerformClick()
                                          End Sub)
            s.Dialogs.On(Of frmCatGroups)(Sub(f) f.cmdOK.PerformClick())
            s.OpenGroups()
            Assert.Empty(listed)
            Assert.Equal({"Blue", "Green"}, s.MembersInFile(True, "*Last used"))
            ' A lower maximum chosen in the settings dialog shortens the saved list too.
            s.Dialogs.On(Of frmOption)(Sub(f)
                                           f.udMaxCountHitlist.Value = 1
                                           f.cmdOK.PerformClick()
                                       End Sub)
            s.ClickRibbon("Settings")
            Assert.True(s.Dialogs.Done)
            Assert.Equal({"Green"}, s.MembersInFile(True, "*Last used"))
            Assert.Equal({"Green"}, s.Members("*Last used"))
        End Using
    End Sub

#End Region

#Region "Helpers"

    ''' <summary>
    ''' Checks exactly these categories in the picker's grid and clicks OK.
    ''' </summary>
    Private Shared Sub Pick(f As CategoryPickerDialog, ParamArray names As String())
        For r As Integer = f.fg.FixedRows To f.fg.Rows - 1
            Dim name As String = f.fg.TextMatrix(r, 2)
            f.fg.SetCellCheck(r, 0, If(names.Contains(name), CheckEnum.Checked, CheckEnum.Unchecked))
        Next
        f.cmdOK.PerformClick()
    End Sub

    Private Shared Function Items(list As ListBox) As String()
        Return list.Items.Cast(Of Object)().Select(Function(o) CStr(o)).ToArray()
    End Function

    ''' <summary>
    ''' The add-in in the stand-in Outlook with its explorer window and ribbon shown, as the start
    ''' runs it. privateCategories is written as the user's PrivateCategories.txt before a restart of
    ''' the add-in reads it.
    ''' </summary>
    Private NotInheritable Class Session
        Implements IDisposable

        Friend ReadOnly Host As AddinHost
        Friend ReadOnly Dialogs As New Dialogs()
        Friend ReadOnly Window As Form
        Private ReadOnly _Custom As Array = New Object() {}
        Private _AddIn As Object

        Friend Sub New(Optional privateCategories As String = Nothing)
            Host = New AddinHost()
            _AddIn = Host.AddIn
            If privateCategories IsNot Nothing Then
                Host.Quit()
                File.WriteAllText(Path.Combine(Host.UserData, "PrivateCategories.txt"), privateCategories)
                _AddIn = CreateObject("CategoryManager.Connect")
                Dim c = CType(_AddIn, Extensibility.IDTExtensibility2)
                c.OnConnection(Host.Outlook, Extensibility.ext_ConnectMode.ext_cm_Startup, Host.Outlook.COMAddIns.Add("CategoryManager.Connect", "Category Manager", _AddIn), _Custom)
                CType(_AddIn, ICustomTaskPaneConsumer).CTPFactoryAvailable(New CTPFactory(Host.Outlook))
                CType(_AddIn, IRibbonExtensibility).GetCustomUI("Microsoft.Outlook.Explorer")
                c.OnStartupComplete(_Custom)
            End If
            Dim xml As String = CType(_AddIn, IRibbonExtensibility).GetCustomUI("Microsoft.Outlook.Explorer")
            CType(_AddIn, Connect).OnLoad(Host.Outlook.LoadRibbon(_AddIn, "Microsoft.Outlook.Explorer", xml))
            Host.Explorer.Display()
            Pump()
            Window = WinApp.OpenForms.Cast(Of Form)().Last(Function(f) AllControls(f).OfType(Of ListView)().Any())
        End Sub

        ''' <summary>
        ''' The ribbon's "Category Groups" button; the queued steps drive the dialog.
        ''' </summary>
        Friend Sub OpenGroups()
            ClickRibbon("Category Groups")
            Assert.True(Dialogs.Done, "a queued dialog step did not run")
        End Sub

        Friend Sub ClickRibbon(label As String)
            TestUi.ClickRibbon(Window, label)
        End Sub

        ''' <summary>
        ''' A group made and saved as the dialog's OK saves it (setup for the jobs on a group).
        ''' </summary>
        Friend Sub MakeGroup(name As String, ParamArray members As String())
            MakeGroupIn(True, name, members)
        End Sub

        Friend Sub MakeGroupIn(isPrivate As Boolean, name As String, ParamArray members As String())
            Dim app As CategoryManager.Application = ThisApp.Application
            Dim cg As CategoryGroup = If(isPrivate, app.PrivateGroups, app.PublicGroups).Add(name)
            For Each m In members
                cg.Append(app.Masterlist.Item(m).Copy)
            Next
            app.Categories.LockEdit(True)
            CategoryGroups.SaveGroups()
            app.Categories.UnlockEdit()
        End Sub

        ''' <summary>
        ''' Public groups are editable when this user exports the master list (sync direction Export).
        ''' </summary>
        Friend Sub AllowPublicGroupEdits()
            ThisApp.Settings.SyncData.ServerData.ConfigUser.SyncDirection = SyncWorker.SyncDirection.Export
        End Sub

        Friend Function GroupsXml(isPrivate As Boolean) As String
            Dim file As String = Path.Combine(Host.UserData, If(isPrivate, "PrivateGroups.xml", "PublicGroups.xml"))
            Return If(IO.File.Exists(file), IO.File.ReadAllText(file), "")
        End Function

        ''' <summary>
        ''' The members of a group as the groups file holds them (read back by the add-in's loader).
        ''' </summary>
        Friend Function MembersInFile(isPrivate As Boolean, group As String) As String()
            Dim groups As New CategoryGroups(isPrivate)
            ThisApp.Application.SyncHelper.LoadLocalCategoryGroups(groups)
            Return Names(groups.Item(group))
        End Function

        Friend Function Members(group As String) As String()
            Return Names(ThisApp.Application.PrivateGroups.Item(group))
        End Function

        Friend Function GroupNames(isPrivate As Boolean) As String()
            Dim app As CategoryManager.Application = ThisApp.Application
            Dim groups As CategoryGroups = If(isPrivate, app.PrivateGroups, app.PublicGroups)
            Return Enumerable.Range(1, groups.Count).Select(Function(i) groups.Item(i).Name).OrderBy(Function(n) n).ToArray()
        End Function

        Private Shared Function Names(cg As CategoryGroup) As String()
            Assert.NotNull(cg)
            Dim list As CategoryList = cg.CategoryList
            Return Enumerable.Range(1, list.Count).Select(Function(i) list.Item(i).Name).OrderBy(Function(n) n).ToArray()
        End Function

        ''' <summary>
        ''' The group box of the explorer's task pane.
        ''' </summary>
        Friend Function PaneGroups() As String()
            Dim qc As QCCtrl = PrideTorOutlook.ActiveWindow.VbExplorer.AppExplorer.QcCtrl
            Return qc.cboGroups.Items.Cast(Of Object)().Select(Function(o) o.ToString()).ToArray()
        End Function

        Friend Sub SelectItems(ParamArray subjects As String())
            TestUi.SelectItems(Window, subjects)
        End Sub

        ''' <summary>
        ''' The Space key on a category's check box in the pane's grid.
        ''' </summary>
        Friend Sub ClickCheck(name As String)
            Dim fg = PrideTorOutlook.ActiveWindow.VbExplorer.AppExplorer.QcCtrl.fg
            For r As Integer = fg.FixedRows To fg.Rows - 1
                If String.Equals(CStr(fg.RowData(r)), name, StringComparison.OrdinalIgnoreCase) Then fg.Row = r
            Next
            fg.Col = 0
            Press(fg, Keys.Space)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dialogs.Dispose()
            If _AddIn Is Host.AddIn Then
                Host.Quit()
            Else
                CType(_AddIn, Extensibility.IDTExtensibility2).OnBeginShutdown(_Custom)
                CType(_AddIn, Extensibility.IDTExtensibility2).OnDisconnection(Extensibility.ext_DisconnectMode.ext_dm_HostShutdown, _Custom)
            End If
            For Each f As Form In WinApp.OpenForms.Cast(Of Form)().ToArray()
                f.Dispose()
            Next
        End Sub
    End Class

    ''' <summary>
    ''' Drives the modal dialogs from a WinForms timer, which fires inside their message loops: each
    ''' queued step waits until its kind of dialog is the top one and then runs on it. A message box
    ''' step records the text and clicks OK. A dialog no step is waiting for is closed after a while,
    ''' so a test cannot hang.
    ''' </summary>
    Private NotInheritable Class Dialogs
        Implements IDisposable

        Friend ReadOnly Messages As New List(Of String)
        Private ReadOnly _Steps As New Queue(Of KeyValuePair(Of Type, Action(Of Form)))
        Private ReadOnly _Timer As New Timer With {.Interval = 50}
        Private _Waited As Integer

        Friend Sub New()
            AddHandler _Timer.Tick, AddressOf Tick
            _Timer.Start()
        End Sub

        Friend Sub [On](Of T As Form)(action As Action(Of T))
            _Steps.Enqueue(New KeyValuePair(Of Type, Action(Of Form))(GetType(T), Sub(f) action(CType(f, T))))
        End Sub

        Friend Sub OnMessage()
            _Steps.Enqueue(New KeyValuePair(Of Type, Action(Of Form))(Nothing, Sub(f)
                                                                                  Messages.Add(TextOf(f))
                                                                                  f.Close()
                                                                              End Sub))
        End Sub

        ''' <summary>
        ''' Records a value seen inside a step with the messages, in order.
        ''' </summary>
        Friend Sub Note(text As String)
            Messages.Add(text)
        End Sub

        Friend ReadOnly Property Done As Boolean
            Get
                Return _Steps.Count = 0
            End Get
        End Property

        Private Sub Tick(sender As Object, e As EventArgs)
            Dim top As Form = WinApp.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Modal AndAlso f.Visible)
            If top Is Nothing Then Return
            If _Steps.Count > 0 Then
                Dim kind As Type = _Steps.Peek().Key
                Dim fits As Boolean = If(kind Is Nothing, top.GetType().Name.Contains("MessageBox"), kind Is top.GetType())
                If fits Then
                    _Waited = 0
                    ' Run after the tick: a tick does not come again while its handler runs, and the
                    ' step may open the next dialog.
                    Dim stepAction As Action(Of Form) = _Steps.Dequeue().Value
                    top.BeginInvoke(New MethodInvoker(Sub() stepAction(top)))
                    Return
                End If
            End If
            _Waited += 1
            If _Waited > 60 Then
                _Waited = 0
                Messages.Add("unexpected: " & TextOf(top))
                top.Close()
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _Timer.Stop()
            _Timer.Dispose()
        End Sub
    End Class

#End Region

End Class

Imports System.Windows.Forms
Imports Extensibility
Imports Microsoft.Office.Core
Imports CategoryManager
Imports WinApp = System.Windows.Forms.Application
Imports Ol = Microsoft.Office.Interop.Outlook

''' <summary>
''' Issue 10: shared category lists through a shared root folder (SyncHelper, SyncWorker,
''' PrideTorLogon), with profiles that each have their own user-data folder and mailbox.
''' </summary>
Public Class SyncTests

#Region "Jobs"

    <Fact>
    Public Sub ChoosingTheRootFolderInSettingsCreatesTheStructureAndStartsSync()
        Using root As New SharedRoot(), host As New AddinHost()
            WaitTicks(1)
            WithDialogs(Sub() Click(host, "Settings"),
                        Sub(f)
                            Dim o = CType(f, frmOption)
                            o.tabOptions.SelectedTab = o.tabSync
                            o.cmdSyncRoot.PerformClick()
                        End Sub,
                        Sub(f)
                            ' The folder browser opens at once on the dialog; cancel it and type the path.
                            Dim d = CType(f, frmDirectory)
                            Dim browser = CType(GetType(CommonDialog).GetField("form", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(d.FolderBrowser), Form)
                            If browser IsNot Nothing Then browser.Close()
                            d.BeginInvoke(Sub()
                                              d.txtCMLPath.Text = root.Folder
                                              d.cmdOK.PerformClick()
                                          End Sub)
                        End Sub,
                        Sub(f) CType(f, frmOption).cmdOK.PerformClick())
            For Each item In {"Lists/CategoryLists.xml", "Lists/_Config.ini", "Lists/Default/Categories", "Lists/Default/Config", "User"}
                Assert.True(File.Exists(root.Folder & item) OrElse Directory.Exists(root.Folder & item), item)
            Next
            Assert.Contains("<name><![CDATA[Default]]></name>", File.ReadAllText(root.Folder & "Lists/CategoryLists.xml"))
            Assert.Contains("Rootfolder=" & root.Folder, File.ReadAllText(root.CommonSettings))
            ' The default configuration's direction is None: sync is on but sends nothing.
            Assert.Equal(SyncWorker.SyncState.IsOn, ThisApp.Application.SyncHelper.CurrentSyncState)
            Assert.True(WaitFor(Function() File.Exists(root.Folder & "User/User.txt")))
        End Using
    End Sub

    <Fact>
    Public Sub ACategoryAddedRenamedAndDeletedInOneProfileReachesTheOtherButPrivateOnesStayLocal()
        Using root As New SharedRoot(), a As New Profile(), b As New Profile()
            root.Config(SyncWorker.SyncDirection.Both)
            a.Start()
            Join(root)
            Edit(Sub(c)
                     c.Add("Purple", True, False, , 8)
                     c.Add("Orange", True, False, , 1)
                     c.Add("Secret", True, True, , 2)
                 End Sub)
            Assert.True(WaitFor(Function() ServerNames(root).Contains("Orange")), String.Join(",", ServerNames(root)))
            a.Settle()
            a.Quit()

            b.Start()
            Assert.True(WaitFor(Function() b.Names.Contains("Purple") AndAlso b.Names.Contains("Orange")), String.Join(",", b.Names))
            Assert.DoesNotContain("Secret", b.Names)
            Edit(Sub(c)
                     c.RenameCategory(c.Item("Purple", True), "Violet", True, False, 8)
                     c.Delete("Orange")
                 End Sub)
            Assert.True(WaitFor(Function() ServerNames(root).Contains("Violet")), String.Join(",", ServerNames(root)))
            b.Settle()
            b.Quit()

            a.Start()
            Assert.True(WaitFor(Function() a.Names.Contains("Violet") AndAlso Not a.Names.Contains("Purple") AndAlso Not a.Names.Contains("Orange")), String.Join(",", a.Names))
            ' Private categories and the ones a new profile had before it joined never reach the server.
            Assert.Contains("Secret", a.Names)
            Assert.Equal({"Violet"}, ServerNames(root))
        End Using
    End Sub

    <Fact>
    Public Sub AProfileThatJoinsKeepsTheSharedCategoriesItAlsoHolds()
        Const Customer As String = "<category name=""Customer"" color=""7"" keyboardShortcut=""0"" guid=""{44444444-4444-4444-4444-444444444444}"" renameOnFirstUse=""0""/>"
        Using root As New SharedRoot(), a As New Profile(), b As New Profile(Customer)
            root.Config(SyncWorker.SyncDirection.Both)
            a.Start()
            Join(root)
            Dim groups = ThisApp.Application.PublicGroups
            Edit(Sub(c)
                     c.Add("Customer", True, False, , 7)
                     groups.Add("Team").Append(c.Item("Customer", True).GetCategoryListItem())
                     groups.Save()
                 End Sub)
            Assert.True(WaitFor(Function() ServerNames(root).Contains("Customer") AndAlso File.ReadAllText(root.ServerList).Contains("Team")))
            a.Settle()
            a.Quit()

            ' B's master list holds Customer too, private at its first start like all its categories.
            b.Start()
            Dim privateCats = ThisApp.Application.PrivateCategories
            Assert.True(privateCats.ItemExists("Customer"))
            Assert.True(WaitFor(Function() Not privateCats.ItemExists("Customer")))
            b.Settle()
            WaitTicks(2)
            Assert.Equal({"Customer"}, ServerNames(root))
            Assert.Contains("<group name=""Team""><categories><category name=""Customer""", File.ReadAllText(root.ServerList))
            Assert.True(privateCats.ItemExists("Red"))
        End Using
    End Sub

    <Fact>
    Public Sub AReadMadeForTheFolderBeforeASwitchIsNotTaken()
        Using root As New SharedRoot(), host As New AddinHost()
            root.Config(SyncWorker.SyncDirection.Both)
            ' Joined before the first tick takes the start-up read, which was made without a root folder.
            Join(root)
            WaitTicks(2)
            Assert.StartsWith(root.Folder, ThisApp.Settings.SyncData.ServerData.CurrentListFullname)
        End Using
    End Sub

    <Fact>
    Public Sub PublicGroupsTravelToTheOtherProfile()
        Using root As New SharedRoot(), a As New Profile(), b As New Profile()
            root.Config(SyncWorker.SyncDirection.Both)
            a.Start()
            Join(root)
            Edit(Sub(c) c.Add("Purple", True, False, , 8))
            Dim groups = ThisApp.Application.PublicGroups
            Edit(Sub(c)
                     groups.Add("Team").Append(c.Item("Purple", True).GetCategoryListItem())
                     groups.Save()
                 End Sub)
            Assert.True(WaitFor(Function() File.Exists(root.ServerList) AndAlso File.ReadAllText(root.ServerList).Contains("Team")))
            a.Settle()
            a.Quit()

            b.Start()
            Assert.True(WaitFor(Function() ThisApp.Application.PublicGroups("Team") IsNot Nothing))
            Assert.Equal("Purple", ThisApp.Application.PublicGroups("Team").CategoryList(1).Name)
        End Using
    End Sub

    <Fact>
    Public Sub ExportOnlySendsImportOnlyReceivesAndNoneDoesNeither()
        Dim seen As New List(Of String)
        For Each direction In {SyncWorker.SyncDirection.Export, SyncWorker.SyncDirection.Import, SyncWorker.SyncDirection.None}
            Using root As New SharedRoot(), host As New AddinHost()
                root.Config(direction)
                Directory.CreateDirectory(Path.GetDirectoryName(root.ServerList))
                File.WriteAllText(root.ServerList, "<root><categories><category name=""FromServer"" color=""5""/></categories><groups/></root>")
                Join(root)
                Edit(Sub(c) c.Add("FromClient", True, False, , 3))
                WaitTicks(7)
                Dim names = Enumerable.Range(1, host.Outlook.Session.Categories.Count).Select(Function(i) CStr(host.Outlook.Session.Categories.Item(i).Name)).ToList()
                seen.Add(direction.ToString() & ": sent=" & ServerNames(root).Contains("FromClient") & " received=" & names.Contains("FromServer"))
            End Using
        Next
        Assert.Equal({"Export: sent=True received=False", "Import: sent=False received=True", "None: sent=False received=False"}, seen)
    End Sub

    <Fact>
    Public Sub TheStatusBarOfManageCategoriesShowsTheSyncState()
        Using root As New SharedRoot(), host As New AddinHost()
            root.Config(SyncWorker.SyncDirection.Both)
            Join(root)
            Click(host, "ShowTools")
            Dim main = WinApp.OpenForms.OfType(Of frmMain).Single()
            Try
                Assert.True(WaitFor(Function() main.stlSyncStatus.Text = "Synchronization: On"), main.stlSyncStatus.Text)
                ThisApp.Application.SyncHelper.SyncHalt()
                Assert.Equal("Synchronization: Halted", main.stlSyncStatus.Text)
                ThisApp.Application.SyncHelper.SyncContinue()
                Assert.Equal("Synchronization: On", main.stlSyncStatus.Text)
                ThisApp.Application.SyncHelper.SyncStop(True)
                Assert.Equal("Synchronization: Off", main.stlSyncStatus.Text)
            Finally
                main.Close()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ABadFileInTempGoesToTempInvalid()
        Using root As New SharedRoot(), host As New AddinHost()
            root.Config(SyncWorker.SyncDirection.Both)
            Join(root)
            WaitTicks(5)
            Dim temp = ThisApp.Settings.SyncData.LocalDownloadPath
            Directory.CreateDirectory(temp)
            Dim invalid = temp & "invalid"
            ' One after the other: the import and the export side each take the next free name in invalid.
            File.WriteAllText(temp & "Categories [50].xml", "not a list")
            Assert.True(WaitFor(Function() Directory.Exists(invalid) AndAlso Directory.GetFiles(invalid).Length = 1))
            File.WriteAllText(temp & "Export [50].xml", "<other/>")
            Assert.True(WaitFor(Function() Directory.GetFiles(invalid).Length = 2))
            Assert.Equal({"<other/>", "not a list"}, Directory.GetFiles(invalid).Select(Function(f) File.ReadAllText(f)).OrderBy(Function(t) t))
            Assert.False(File.Exists(temp & "Categories [50].xml"))
            Assert.NotEqual(SyncWorker.SyncState.Off, ThisApp.Application.SyncHelper.CurrentSyncState)
        End Using
    End Sub

    <Fact>
    Public Sub AMissingRootFolderOrCatalogueIsReported()
        Using root As New SharedRoot()
            Dim missing = root.Folder & "gone"
            root.Publish(missing)
            Dim mark = ErrorLog().Length
            Using host As New AddinHost()
                Assert.True(WaitFor(Function() ErrorLog(mark).Contains("msg: The folder '" & missing) AndAlso ErrorLog(mark).Contains("' was not found.")), ErrorLog(mark))
                Assert.False(Directory.Exists(missing))
            End Using
            Directory.CreateDirectory(root.Folder & "Lists")
            root.Publish(root.Folder)
            mark = ErrorLog().Length
            Using host As New AddinHost()
                Assert.True(WaitFor(Function() ErrorLog(mark).Contains("msg: The catalog of category lists '" & root.Folder) AndAlso ErrorLog(mark).Contains("CategoryLists.xml' was not found.")), ErrorLog(mark))
                Assert.False(File.Exists(root.Folder & "Lists/CategoryLists.xml"))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub TheSeatLimitStopsSync()
        Using root As New SharedRoot(), host As New AddinHost()
            root.Config(SyncWorker.SyncDirection.Both)
            Join(root)
            Dim users = root.Folder & "User/User.txt"
            Dim other = "OTHER-PC;" & Now.ToString("yyyy-MM-ddTHH:mm:ss", Globalization.CultureInfo.InvariantCulture) & vbCrLf
            ' The trial has no seat limit: the program's own logon counts itself beside another computer.
            File.WriteAllText(users, other)
            Assert.True(WaitFor(Function() File.ReadAllText(users).Contains(PrideTor.Misc.GetComputerName() & ";"), 700))
            ' A licence of one seat with another computer logged on.
            WaitFor(Function() Not PrideTorLogon.AsyncMethod.IsRunning)
            Dim mark = ErrorLog().Length
            PrideTorLogon.AsyncMethod.Invoke(New PrideTorLogon.AsyncMethod.MethodData(ThisApp.Settings.SyncData.ServerLogonFullname, PrideTor.Misc.GetComputerName(), 1))
            Assert.True(WaitFor(Function() ThisApp.Application.SyncHelper.CurrentSyncState = SyncWorker.SyncState.Off))
            Assert.True(WaitFor(Function() ErrorLog(mark).Contains("The number of licenses is exceeded")), ErrorLog(mark))
        End Using
    End Sub

    <Fact>
    Public Sub TheWorkerMergesAddEditAndDeleteAndRetriesALockedList()
        Using root As New SharedRoot(), host As New AddinHost()
            root.Config(SyncWorker.SyncDirection.Both)
            Join(root)
            ThisApp.Application.SyncHelper.SyncStop(False)
            WaitFor(Function() Not SyncWorker.AsyncMethod.IsRunning)
            Dim data = ThisApp.Settings.SyncData.Copy()
            data.WaitForLockedDataMax = 1
            Dim temp = data.LocalDownloadPath
            Directory.CreateDirectory(temp)
            For Each f In Directory.GetFiles(temp) : File.Delete(f) : Next
            File.WriteAllText(root.ServerList, "<root><categories><category name=""A"" color=""1""/><category name=""B"" color=""2""/><category name=""C"" color=""3""/></categories>" &
                              "<groups><group name=""G""><categories><category name=""A""/><category name=""C""/></categories></group><group name=""H""><categories><category name=""A""/></categories></group></groups></root>")
            File.WriteAllText(temp & "Export [1].xml", "<root><categories><category name=""a"" color=""9"" cmaction=""add""/><category name=""D"" color=""4"" cmaction=""add""/>" &
                              "<category name=""B"" color=""7"" cmaction=""edit""/><category name=""E"" color=""5"" cmaction=""edit""/><category name=""C"" cmaction=""del""/></categories>" &
                              "<groups><group name=""G"" cmaction=""add""><categories><category name=""D""/></categories></group><group name=""H"" cmaction=""edit""><categories><category name=""B""/></categories></group><group name=""K"" cmaction=""del""/></groups></root>")
            File.WriteAllText(temp & "Export [2].xml", "<root><categories><category name=""D"" cmaction=""del""/></categories><groups><group name=""H"" cmaction=""del""/></groups></root>")
            Assert.True(RunWorker(data))
            Dim doc As New Xml.XmlDocument
            doc.LoadXml(File.ReadAllText(root.ServerList))
            Assert.Equal("A:1 B:7 E:5", String.Join(" ", doc.SelectNodes("/root/categories/category").Cast(Of Xml.XmlElement).Select(Function(e) e.GetAttribute("name") & ":" & e.GetAttribute("color"))))
            Assert.Equal("G=A", String.Join(" ", doc.SelectNodes("/root/groups/group").Cast(Of Xml.XmlElement).Select(Function(g) g.GetAttribute("name") & "=" & String.Join(",", g.SelectNodes("categories/category").Cast(Of Xml.XmlElement).Select(Function(e) e.GetAttribute("name"))))))
            Assert.Empty(Directory.GetFiles(temp, "Export*"))
            Assert.Single(Directory.GetFiles(temp, "Categories [*].xml"))

            ' The list held by another client: tried again after the wait, and taken once it is free.
            File.WriteAllText(temp & "Export [3].xml", "<root><categories><category name=""Late"" color=""2"" cmaction=""add""/></categories></root>")
            Dim held As New FileStream(root.ServerList, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
            Dim release As New Threading.Timer(Sub(s) held.Dispose(), Nothing, 1500, Threading.Timeout.Infinite)
            Assert.True(RunWorker(data))
            Assert.Contains("Late", File.ReadAllText(root.ServerList))

            ' Held for good: the pass fails after its attempts and the change waits in temp.
            File.WriteAllText(temp & "Export [4].xml", "<root><categories><category name=""Later"" color=""2"" cmaction=""add""/></categories></root>")
            Using held2 As New FileStream(root.ServerList, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
                RunWorker(data)
                Assert.ThrowsAny(Of Exception)(Sub() SyncWorker.AsyncMethod.ThrowLastException())
            End Using
            Assert.True(File.Exists(temp & "Export [4].xml"))
            Assert.DoesNotContain("Later", File.ReadAllText(root.ServerList))
        End Using
    End Sub

#End Region

#Region "Helpers"

    ''' <summary>Runs one pass of the transfer engine on the data and waits for it; True when a list was handed back.</summary>
    Private Shared Function RunWorker(data As SyncHelper.Data) As Boolean
        SyncWorker.Invoke(data.Copy())
        Assert.True(WaitFor(Function() Not SyncWorker.AsyncMethod.IsRunning))
        Dim result = SyncWorker.AsyncMethod.Result()
        Return result IsNot Nothing AndAlso result.Data
    End Function

    ''' <summary>The add-in's error log (one file for the process) from the given length on.</summary>
    Private Shared Function ErrorLog(Optional from As Integer = 0) As String
        Dim file As String = PrideTor.Log.Fullname
        Dim text As String = If(IO.File.Exists(file), IO.File.ReadAllText(file), "")
        Return text.Substring(Math.Min(from, text.Length))
    End Function

    ''' <summary>What DisplaySettings does after frmDirectory chose the folder: switch, read the settings again, start sync.</summary>
    Private Shared Sub Join(root As SharedRoot)
        ThisApp.Application.SyncHelper.switchDb(ThisApp.Settings, root.Folder, True)
        ThisApp.Settings.Read(False)
        ThisApp.Application.SyncHelper.SyncStart()
    End Sub

    ''' <summary>Changes the categories under the edit lock and saves them, as Manage Categories does.</summary>
    Private Shared Sub Edit(change As System.Action(Of Categories))
        Dim c = ThisApp.Application.Categories
        Assert.True(c.LockEdit(False))
        Try
            change(c)
            c.Save()
        Finally
            c.UnlockEdit()
        End Try
    End Sub

    Private Shared Function ServerNames(root As SharedRoot) As List(Of String)
        If Not File.Exists(root.ServerList) Then Return New List(Of String)
        Dim doc As New Xml.XmlDocument
        Try
            doc.LoadXml(File.ReadAllText(root.ServerList))
        Catch
            Return New List(Of String)
        End Try
        Return doc.SelectNodes("/root/categories/category").Cast(Of Xml.XmlElement).Select(Function(e) e.GetAttribute("name")).ToList()
    End Function

    ''' <summary>Lets the 2-second sync timer tick the given number of times.</summary>
    Private Shared Sub WaitTicks(n As Integer)
        Dim until As Date = Now.AddSeconds(2.2 * n)
        WaitFor(Function() Now > until)
    End Sub

    ''' <summary>
    ''' A temporary shared root folder; CommonData settings.ini is saved first and restored at the end.
    ''' </summary>
    Private Class SharedRoot
        Implements IDisposable
        Friend ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "cmsync-" & Guid.NewGuid().ToString("N")) & "/"
        Friend ReadOnly CommonSettings As String = PrideTor.Folder.GetFolderCommonAppData() & "settings.ini"
        Private ReadOnly _Saved As Byte()

        Friend Sub New()
            Directory.CreateDirectory(Folder)
            If File.Exists(CommonSettings) Then _Saved = File.ReadAllBytes(CommonSettings)
        End Sub

        ''' <summary>The server list of the default list.</summary>
        Friend ReadOnly Property ServerList As String
            Get
                Return Folder & "Lists/Default/Categories/Categories.xml"
            End Get
        End Property

        ''' <summary>Sets [SyncLan] RootFolder in CommonData settings.ini, as a chosen root folder is kept.</summary>
        Friend Sub Publish(rootFolder As String)
            Dim lines = If(File.Exists(CommonSettings), File.ReadAllLines(CommonSettings).Where(Function(l) Not l.ToLower().StartsWith("rootfolder=") AndAlso l.Trim().ToLower() <> "[synclan]").ToList(), New List(Of String))
            lines.Add("[SyncLan]")
            lines.Add("RootFolder=" & rootFolder)
            File.WriteAllText(CommonSettings, String.Join(vbCrLf, lines) & vbCrLf)
        End Sub

        ''' <summary>Writes the all-lists _Config.ini as an administrator would: direction, real-time interval.</summary>
        Friend Sub Config(direction As SyncWorker.SyncDirection, Optional allowPrivate As Integer = 1)
            Directory.CreateDirectory(Folder & "Lists")
            File.WriteAllText(Folder & "Lists/_Config.ini", "[Sync]" & vbCrLf & "SyncDirection=" & CInt(direction) & vbCrLf & "SyncAtInterval=0" & vbCrLf & "AllowPrivateCategories=" & allowPrivate & vbCrLf & "ReplaceUserColors=0" & vbCrLf)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If _Saved Is Nothing Then File.Delete(CommonSettings) Else File.WriteAllBytes(CommonSettings, _Saved)
            Try
                Directory.Delete(Folder, True)
            Catch
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' A user profile that can be started more than once: its own user-data folder and mailbox file,
    ''' started and shut down with the calls Outlook makes, as AddinHost does.
    ''' </summary>
    Private Class Profile
        Implements IDisposable
        Private ReadOnly _Root As String = Path.Combine(Path.GetTempPath(), "cmprofile-" & Guid.NewGuid().ToString("N"))
        Private _Mailbox As Ol.Mailbox
        Private _AddIn As Object
        Private _Custom As Array = New Object() {}

        ''' <summary>The add-in's user-data folder of this profile.</summary>
        Friend ReadOnly Property UserData As String
            Get
                Return Path.Combine(_Root, "PrideTor", "Category Manager")
            End Get
        End Property

        ''' <summary>Waits until the profile has taken the server settings once (LastConfig.ini), as a profile running for a while has.</summary>
        Friend Sub Settle()
            Assert.True(WaitFor(Function() File.Exists(Path.Combine(UserData, "LastConfig.ini"))), "no LastConfig.ini")
        End Sub

        Friend Sub New(Optional extraMasterlist As String = "")
            Directory.CreateDirectory(_Root)
            File.WriteAllText(Path.Combine(_Root, "mailbox.xml"), AddinHost.SampleMailbox.Replace("</categories>", extraMasterlist & "</categories>"))
        End Sub

        Friend Sub Start()
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", _Root)
            _Mailbox = Ol.Mailbox.Load(Path.Combine(_Root, "mailbox.xml"))
            Dim outlook As New Ol.Application(_Mailbox)
            outlook.Explorers.Add(_Mailbox.DefaultStore.GetDefaultFolder(Ol.OlDefaultFolders.olFolderInbox))
            _AddIn = CreateObject("CategoryManager.Connect")
            Dim connection = CType(_AddIn, IDTExtensibility2)
            connection.OnConnection(outlook, ext_ConnectMode.ext_cm_Startup, outlook.COMAddIns.Add("CategoryManager.Connect", "Category Manager", _AddIn), _Custom)
            CType(_AddIn, ICustomTaskPaneConsumer).CTPFactoryAvailable(New CTPFactory(outlook))
            CType(_AddIn, IRibbonExtensibility).GetCustomUI("Microsoft.Outlook.Explorer")
            connection.OnStartupComplete(_Custom)
        End Sub

        ''' <summary>The names in the mailbox's master list.</summary>
        Friend ReadOnly Property Names As List(Of String)
            Get
                Dim cats = _Mailbox.DefaultStore.Categories
                Return Enumerable.Range(1, cats.Count).Select(Function(i) CStr(cats.Item(i).Name)).ToList()
            End Get
        End Property

        Friend Sub Quit()
            If _AddIn Is Nothing Then Return
            Dim connection = CType(_AddIn, IDTExtensibility2)
            connection.OnBeginShutdown(_Custom)
            connection.OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, _Custom)
            _Mailbox.Save()
            _AddIn = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Quit()
        End Sub
    End Class

#End Region

End Class

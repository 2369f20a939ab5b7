Imports System.Reflection
Imports System.Windows.Forms
Imports CategoryManager
Imports Ol = Microsoft.Office.Interop.Outlook
Imports WinApp = System.Windows.Forms.Application

''' <summary>
''' Issue 9: the Settings dialog (ribbon Settings → Application.DisplaySettings → frmOption), the
''' rules dialog (frmAutoCatRules), the shared-folder dialog (frmDirectory) and the auto-categorizer
''' on mail the stand-in delivers to the Inbox.
''' </summary>
Public Class SettingsTests

#Region "Jobs"

    <Fact>
    Public Sub SettingsOkWritesTheIniAndRunsTheFollowUps()
        Using kept As New CommonSettingsKept(), host As New AddinHost(Mailbox())
            Dim hitlist As CategoryGroup = ThisApp.Application.PrivateGroups.Hitlist
            For Each name As String In {"Red", "Blue", "Green"}
                hitlist.Append(New CategoryListItem With {.Name = name})
            Next
            Assert.False(ThisApp.Application.IsAutoCategorizeTurnedOn)
            ' An existing CommonData settings.ini is writable here, so the dialog saves into it too.
            ThisApp.Settings.Write(False, True, False)
            WithDialogs(Sub() Click(host, "Settings"),
                  Sub(f As Form)
                      Dim o = DirectCast(f, frmOption)
                      Assert.Equal(20D, o.udMaxCountHitlist.Value)
                      Assert.False(o.chkDoAutoCat.Checked)
                      o.udMaxCountHitlist.Value = 2
                      o.chkDoAutoCat.Checked = True
                      o.udDelayAutoCategorize.Value = 1500
                      o.txtCSVDelimiter.Text = "|"
                      o.cboForceMail.SelectedIndex = 2
                      o.udChunkSize.Value = 50
                      o.cmdOK.PerformClick()
                  End Sub)
            Dim ini As String = IniText(host)
            Assert.Contains("MaxCountHitlist=2", ini)
            Assert.Contains("DoAutoCat=1", ini)
            Assert.Contains("DelayAutoCategorize=1500", ini)
            Assert.Contains("CSVDelimiter=|", ini)
            Assert.Contains("ForceCategoryForMailItem=2", ini)
            Assert.Contains("ChunkSize=50", File.ReadAllText(PrideTor.Folder.GetFolderCommonAppData() & "settings.ini"))
            Assert.Equal({"Blue", "Green"}, Names(ThisApp.Application.PrivateGroups.Hitlist.CategoryList))
            Assert.True(ThisApp.Application.IsAutoCategorizeTurnedOn)

            WithDialogs(Sub() Click(host, "Settings"),
                  Sub(f As Form)
                      Dim o = DirectCast(f, frmOption)
                      o.chkDoAutoCat.Checked = False
                      o.cmdOK.PerformClick()
                  End Sub)
            Assert.Contains("DoAutoCat=0", IniText(host))
            Assert.False(ThisApp.Application.IsAutoCategorizeTurnedOn)
        End Using
    End Sub

    <Fact>
    Public Sub CancelChangesNothingAndOutOfRangeNumbersAreRefused()
        Using kept As New CommonSettingsKept(), host As New AddinHost(Mailbox())
            ThisApp.Settings.Write(True, False, False)
            Dim before As String = IniText(host)
            WithDialogs(Sub() Click(host, "Settings"),
                  Sub(f As Form)
                      Dim o = DirectCast(f, frmOption)
                      o.udMaxCountHitlist.Value = 3
                      o.chkDoAutoCat.Checked = True
                      o.cmdCancel.PerformClick()
                  End Sub)
            Assert.Equal(before, IniText(host))
            Assert.Equal(20, ThisApp.Settings.MaxCountHitlist)
            Assert.False(ThisApp.Application.IsAutoCategorizeTurnedOn)

            ' Typed numbers: beyond the range they stop at its limit, text that is no number is dropped.
            WithDialogs(Sub() Click(host, "Settings"),
                  Sub(f As Form)
                      Dim o = DirectCast(f, frmOption)
                      Type(o.udMaxCountHitlist, "9999")
                      Type(o.udItemsReceivedWithin, "-4")
                      Type(o.udDelayAutoCategorize, "soon")
                      o.cmdOK.PerformClick()
                  End Sub)
            Dim ini As String = IniText(host)
            Assert.Contains("MaxCountHitlist=500", ini)
            Assert.Contains("AutoCatItemsReceivedWithin=0", ini)
            Assert.Contains("DelayAutoCategorize=3", ini)
        End Using
    End Sub

    <Fact>
    Public Sub RulesDialogListsTheRulesThatAssignCategoriesFiltersTogglesAndOkSavesThem()
        Using kept As New CommonSettingsKept(), host As New AddinHost(Mailbox())
            Dim shown As String() = Nothing
            WithDialogs(Sub() Click(host, "Settings"),
                  Sub(f As Form) PressOnTab(DirectCast(f, frmOption), "tabAutoCat", "cmdAutoCatRules"),
                  Sub(f As Form)
                      Dim r = DirectCast(f, frmAutoCatRules)
                      Dim fg = r.fg
                      shown = Enumerable.Range(0, fg.Rows).Select(Function(i) fg.TextMatrix(i, 1)).ToArray()
                      ' Space on the second row checks it; the filters show the checked and the unchecked.
                      fg.Row = 1
                      fg.Col = 0
                      Press(fg, Keys.Space)
                      r.optSelected.Checked = True
                      Assert.Equal({"Customers"}, Visible(fg))
                      r.optNotSelected.Checked = True
                      Assert.Equal({"Invoices"}, Visible(fg))
                      r.cmdSelectAll.PerformClick()
                      Assert.True(r.optAll.Checked)
                      Assert.Equal({"Invoices", "Customers"}, Visible(fg))
                      fg.Row = 1
                      Press(fg, Keys.Space)
                      r.cmdOK.PerformClick()
                  End Sub,
                  Sub(f As Form) DirectCast(f, frmOption).cmdOK.PerformClick())
            Assert.Equal({"Invoices", "Customers"}, shown)
            Assert.Equal("Invoices;", File.ReadAllText(Path.Combine(host.UserData, "AutoCatRules.txt")).Trim())
            Assert.Equal({"Invoices"}, ThisApp.Settings.AutoCatRules.Data.Split(";"c).Where(Function(s) s.Length > 0).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub NewMailGetsTheSendersContactCategoriesAfterTheDelayThenTheChosenRulesRun()
        Using kept As New CommonSettingsKept(), host As New AddinHost(Mailbox())
            TurnOn(host, 600)
            ThisApp.Settings.AutoCatRules.Add("Invoices")
            Dim mail = Deliver(host, "bob@contoso.test", "Invoice 7")
            Assert.Equal("", mail.Categories)
            Pump(1500)
            Assert.Equal("Red, Blue, Finance", mail.Categories)
        End Using
    End Sub

    <Fact>
    Public Sub DirectorySwitchesToTheSharedFolderAndCreatesItsStructure()
        Dim root As String = Path.Combine(Path.GetTempPath(), "cmshared-" & Guid.NewGuid().ToString("N"))
        Try
            Using kept As New CommonSettingsKept(), host As New AddinHost(Mailbox())
                WithDialogs(Sub() Click(host, "Settings"),
                      Sub(f As Form) PressOnTab(DirectCast(f, frmOption), "tabSync", "cmdSyncRoot"),
                      Sub(f As Form)
                          Dim d = DirectCast(f, frmDirectory)
                          d.txtCMLPath.Text = root
                          d.cmdOK.PerformClick()
                      End Sub,
                      Sub(f As Form)
                          Dim o = DirectCast(f, frmOption)
                          Assert.StartsWith(root, o.txtSyncRoot.Text)
                          o.cmdOK.PerformClick()
                      End Sub)
                Assert.StartsWith(root, ThisApp.Settings.SyncData.Rootfolder)
                Assert.True(Directory.Exists(root))
                Assert.True(File.Exists(Path.Combine(root, "Lists", "CategoryLists.xml")))
                Assert.True(Directory.Exists(Path.Combine(root, "Lists", "Default", "Categories")))
            End Using
        Finally
            If Directory.Exists(root) Then Directory.Delete(root, True)
        End Try
    End Sub

    <Fact>
    Public Sub TheSettingsDialogsAreDisposedOnceClosedAndAFailedChangeLeavesTheNextWorking()
        Dim root As String = Path.Combine(Path.GetTempPath(), "cmshared-" & Guid.NewGuid().ToString("N"))
        Dim underFile As String = Path.Combine(Path.GetTempFileName(), "shared")
        Try
            Using kept As New CommonSettingsKept(), host As New AddinHost(Mailbox())
                For round As Integer = 1 To 3
                    Dim shown As New List(Of Form)
                    Dim message As String = Nothing
                    Dim folder As String = root & round
                    Dim changeTo = Function(dir As String) Sub(f As Form)
                                                               shown.Add(f)
                                                               DirectCast(f, frmDirectory).txtCMLPath.Text = dir
                                                               DirectCast(f, frmDirectory).cmdOK.PerformClick()
                                                           End Sub
                    WithDialogs(Sub() Click(host, "Settings"),
                          Sub(f As Form) PressOnTab(DirectCast(f, frmOption), "tabAutoCat", "cmdAutoCatRules"),
                          Sub(f As Form)
                              shown.Add(f)
                              DirectCast(f, frmAutoCatRules).cmdCancel.PerformClick()
                          End Sub,
                          Sub(f As Form) PressOnTab(DirectCast(f, frmOption), "tabAutoCat", "cmdFolder1"),
                          Sub(f As Form)
                              shown.Add(f)
                              f.Close()
                          End Sub,
                          Sub(f As Form) PressOnTab(DirectCast(f, frmOption), "tabSync", "cmdSyncRoot"),
                          changeTo(underFile),
                          Sub(f As Form)
                              message = DialogText(f)
                              f.Close()
                          End Sub,
                          Sub(f As Form) PressOnTab(DirectCast(f, frmOption), "tabSync", "cmdSyncRoot"),
                          changeTo(folder),
                          Sub(f As Form)
                              shown.Add(f)
                              DirectCast(f, frmOption).cmdOK.PerformClick()
                          End Sub)
                    Assert.Contains("could not be created", message)
                    Assert.Equal({"frmAutoCatRules", "FolderPickerDialog", "frmDirectory", "frmDirectory", "frmOption"}, shown.Select(Function(f) f.GetType().Name).ToArray())
                    Assert.All(shown, Sub(f) Assert.True(f.IsDisposed, f.GetType().Name))
                    Assert.StartsWith(folder, ThisApp.Settings.SyncData.Rootfolder)
                    GC.Collect()
                    GC.WaitForPendingFinalizers()
                Next
            End Using
        Finally
            For round As Integer = 1 To 3
                If Directory.Exists(root & round) Then Directory.Delete(root & round, True)
            Next
            File.Delete(Path.GetDirectoryName(underFile))
        End Try
    End Sub

#End Region

#Region "Auto-categorizer rules"

    <Fact>
    Public Sub ContactsAreFoundByAnyAddressInEitherFolderTheBlacklistFiltersThemAndUnknownSendersGetTheDefaults()
        Using host As New AddinHost(Mailbox())
            TurnOn(host, 300)
            ThisApp.Settings.AutoCatBlacklist.Data = "Green"
            ThisApp.Settings.AutoCatForUnknownAddress.Data = "Green"
            Dim second = Deliver(host, "c@fabrikam.test", "Email2 of Carla")
            Dim partner = Deliver(host, "dan@partner.test", "In the second folder")
            Dim unknown = Deliver(host, "stranger@nowhere.test", "Unknown")
            Pump(1200)
            Assert.Equal("Blue", second.Categories)
            Assert.Equal("Red", partner.Categories)
            Assert.Equal("Green", unknown.Categories)
        End Using
    End Sub

    <Fact>
    Public Sub MailWithAMasterListCategoryIsSkippedWhenAskedAndWithoutDefaultsUnknownSendersAreLeft()
        Using host As New AddinHost(Mailbox())
            TurnOn(host, 300)
            ThisApp.Settings.DoNotAutoCatIf = True
            Dim listed = Deliver(host, "bob@contoso.test", "Has Green", "Green")
            Dim unlisted = Deliver(host, "bob@contoso.test", "Has Orphan", "Orphan")
            Dim unknown = Deliver(host, "stranger@nowhere.test", "Unknown")
            Pump(1200)
            Assert.Equal("Green", listed.Categories)
            Assert.Equal("Orphan, Red, Blue", unlisted.Categories)
            Assert.Equal("", unknown.Categories)
        End Using
    End Sub

    <Fact>
    Public Sub EachArrivalRestartsTheDelaySoABurstIsCategorizedTogether()
        Using host As New AddinHost(Mailbox())
            TurnOn(host, 900)
            Dim first = Deliver(host, "bob@contoso.test", "First of two")
            Pump(600)
            Dim second = Deliver(host, "dan@partner.test", "Second of two")
            Pump(600)
            Assert.Equal("", first.Categories)
            Pump(1000)
            Assert.Equal("Red, Blue", first.Categories)
            Assert.Equal("Red", second.Categories)

            ' No delay at all: the next turn of the message loop.
            ThisApp.Settings.DelayAutoCategorize = 0
            Dim third = Deliver(host, "bob@contoso.test", "Third")
            Pump(500)
            Assert.Equal("Red, Blue", third.Categories)
        End Using
    End Sub

    <Fact>
    Public Sub AtStartUpInboxMailReceivedWithinTheDaysIsCategorizedAndOlderMailIsNot()
        Using host As New AddinHost(Mailbox())
            Dim recent = Deliver(host, "bob@contoso.test", "Yesterday", received:=Now.AddDays(-1))
            Dim old = Deliver(host, "bob@contoso.test", "Ten days ago", received:=Now.AddDays(-10))
            TurnOn(host, 300)
            ThisApp.Settings.AutoCatItemsReceivedWithin = 3
            Dim categorizer = GetType(CategoryManager.Application).GetField("_AutoCategorizer", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(ThisApp.Application)
            DirectCast(categorizer, AutoCategorizer).Startup(300)
            Pump(1200)
            Assert.Equal("Red, Blue", recent.Categories)
            Assert.Equal("", old.Categories)
        End Using
    End Sub

#End Region

#Region "Helpers"

    ''' <summary>
    ''' The sample mailbox with contacts in the Contacts folder and in a second folder, and three
    ''' rules of the default store, two of which assign categories.
    ''' </summary>
    Private Shared Function Mailbox() As String
        Dim xml As String = AddinHost.SampleMailbox
        xml = xml.Replace("<folder id=""00000000AA02""",
            "<rule name=""Invoices"" order=""1""><condition kind=""subject"" values=""Invoice"" /><action kind=""assignToCategory"" values=""Finance"" /></rule>" &
            "<rule name=""Move newsletters"" order=""2""><condition kind=""from"" values=""news"" /></rule>" &
            "<rule name=""Customers"" order=""3""><condition kind=""category"" values=""Blue"" /><action kind=""assignToCategory"" values=""Follow up"" /></rule>" &
            "<folder id=""00000000AA02""")
        xml = xml.Replace("<folder id=""00000000AA05"" name=""Contacts"" defaultFolder=""olFolderContacts"" itemType=""olContactItem"" />",
            "<folder id=""00000000AA05"" name=""Contacts"" defaultFolder=""olFolderContacts"" itemType=""olContactItem"">" &
            "<item type=""ContactItem"" id=""00000000AA30"" messageClass=""IPM.Contact"" subject=""Bob"" categories=""Red, Blue"" fullName=""Bob"" email1Address=""bob@contoso.test"" />" &
            "<item type=""ContactItem"" id=""00000000AA31"" messageClass=""IPM.Contact"" subject=""Carla"" categories=""Green, Blue"" fullName=""Carla"" email1Address=""carla@fabrikam.test"" email2Address=""c@fabrikam.test"" />" &
            "</folder>" &
            "<folder id=""00000000AA07"" name=""Partners"" itemType=""olContactItem"">" &
            "<item type=""ContactItem"" id=""00000000AA32"" messageClass=""IPM.Contact"" subject=""Dan"" categories=""Red"" fullName=""Dan"" email1Address=""dan@partner.test"" />" &
            "</folder>")
        Return xml
    End Function

    Private Shared Function Folder(host As AddinHost, name As String) As Ol.Folder
        Return host.Mailbox.DefaultStore.AllFolders().First(Function(f) f.Name = name)
    End Function

    ''' <summary>Settings as the dialog leaves them for auto-categorizing, and the switch DisplaySettings makes.</summary>
    Private Shared Sub TurnOn(host As AddinHost, delay As Integer)
        With ThisApp.Settings
            .DoAutoCat = True
            .DelayAutoCategorize = delay
            .AutoCatFirstContactFolder = Folder(host, "Contacts")
            .AutoCatSecondContactFolder = Folder(host, "Partners")
        End With
        ThisApp.Application.AutoCategorizeTurnOn()
    End Sub

    ''' <summary>A new mail put into the Inbox as the stand-in's "Deliver New Mail" does (Items.ItemAdd).</summary>
    Friend Shared Function Deliver(host As AddinHost, sender As String, subject As String, Optional categories As String = "", Optional received As Date? = Nothing) As Ol.MailItem
        Dim mail As New Ol.MailItem()
        mail.SenderName = sender
        mail.SenderEmailAddress = sender
        mail.Subject = subject
        mail.Categories = categories
        mail.CreationTime = If(received, Now)
        mail.ReceivedTime = If(received, Now)
        mail.LastModificationTime = If(received, Now)
        mail.Sent = True
        Folder(host, "Inbox").AddItem(mail)
        Return mail
    End Function

    ''' <summary>Types a number box's text and leaves it, as the user does with Tab.</summary>
    Private Shared Sub Type(ud As NumericUpDown, text As String)
        ud.Text = text
        GetType(Control).GetMethod("OnLostFocus", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(ud, New Object() {EventArgs.Empty})
        GetType(Control).GetMethod("OnValidating", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(ud, New Object() {New System.ComponentModel.CancelEventArgs()})
    End Sub

    ''' <summary>Opens a tab of the Settings dialog and clicks a button on it.</summary>
    Private Shared Sub PressOnTab(o As frmOption, tab As String, button As String)
        o.tabOptions.SelectedTab = o.tabOptions.TabPages(tab)
        WinApp.DoEvents()
        DirectCast(o.tabOptions.TabPages(tab).Controls(button), Button).PerformClick()
    End Sub

    Private Shared Function Visible(fg As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic) As String()
        Return Enumerable.Range(0, fg.Rows).Where(Function(i) Not fg.RowHidden(i)).Select(Function(i) fg.TextMatrix(i, 1)).ToArray()
    End Function

    Private Shared Function Names(list As CategoryList) As String()
        Return Enumerable.Range(1, list.Count).Select(Function(i) list(i).Name).ToArray()
    End Function

    Private Shared Function IniText(host As AddinHost) As String
        Return File.ReadAllText(Path.Combine(host.UserData, "settings.ini"))
    End Function

    ''' <summary>CommonData settings.ini (shared by all runs), which OK in Settings and frmDirectory write, put back at the end.</summary>
    Private Class CommonSettingsKept
        Implements IDisposable
        Private ReadOnly _File As String = PrideTor.Folder.GetFolderCommonAppData() & "settings.ini"
        Private ReadOnly _Saved As Byte() = If(File.Exists(_File), File.ReadAllBytes(_File), Nothing)
        Public Sub Dispose() Implements IDisposable.Dispose
            If _Saved Is Nothing Then File.Delete(_File) Else File.WriteAllBytes(_File, _Saved)
        End Sub
    End Class

#End Region

End Class

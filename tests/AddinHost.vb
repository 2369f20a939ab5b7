Imports Extensibility
Imports Microsoft.Office.Core
Imports Ol = Microsoft.Office.Interop.Outlook

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the add-in on a mailbox file as Outlook (the stand-in host) does: CreateObject by ProgId,
''' OnConnection, CTPFactoryAvailable, GetCustomUI, OnStartupComplete; Quit does the shutdown calls.
''' Each run gets its own user-data folder (XDG_CONFIG_HOME), so files written there are the run's own.
''' </summary>
Friend Class AddinHost
    Implements IDisposable

    Friend ReadOnly Mailbox As Ol.Mailbox
    Friend ReadOnly Outlook As Ol.Application
    Friend ReadOnly Explorer As Ol.Explorer
    Friend ReadOnly AddIn As Object
    Friend ReadOnly RibbonXml As String
    Friend ReadOnly Root As String
    Private _custom As Array = New Object() {}
    Private _quit As Boolean

    Friend Sub New(Optional mailboxXml As String = Nothing)
        Root = Path.Combine(Path.GetTempPath(), "cmtest-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Root)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Root)
        Dim file As String = Path.Combine(Root, "mailbox.xml")
        IO.File.WriteAllText(file, If(mailboxXml, SampleMailbox))
        Mailbox = Ol.Mailbox.Load(file)
        Outlook = New Ol.Application(Mailbox)
        Explorer = Outlook.Explorers.Add(Mailbox.DefaultStore.GetDefaultFolder(Ol.OlDefaultFolders.olFolderInbox))
        Reflection.Assembly.Load("CategoryManager")
        AddIn = CreateObject("CategoryManager.Connect")
        Dim connection = CType(AddIn, IDTExtensibility2)
        connection.OnConnection(Outlook, ext_ConnectMode.ext_cm_Startup, Outlook.COMAddIns.Add("CategoryManager.Connect", "Category Manager", AddIn), _custom)
        CType(AddIn, ICustomTaskPaneConsumer).CTPFactoryAvailable(New CTPFactory(Outlook))
        RibbonXml = CType(AddIn, IRibbonExtensibility).GetCustomUI("Microsoft.Outlook.Explorer")
        connection.OnStartupComplete(_custom)
    End Sub

    ''' <summary>The add-in's user-data folder of this run.</summary>
    Friend ReadOnly Property UserData As String
        Get
            Return Path.Combine(Root, "PrideTor", "Category Manager")
        End Get
    End Property

    Friend Sub Quit()
        If _quit Then Return
        _quit = True
        Dim connection = CType(AddIn, IDTExtensibility2)
        connection.OnBeginShutdown(_custom)
        connection.OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, _custom)
        Mailbox.Save()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Quit()
    End Sub

    Private Shared _ListTimes As Integer

    ''' <summary>
    ''' The trial's reminder opens once a day before the first gated job (a modal form); the tests take it
    ''' as seen today, so their dialogs are the jobs' own. The trial itself stays in force.
    ''' </summary>
    Shared Sub New()
        Dim reminder As New CategoryManager.PrideTor.Misc.DailyCheck("LicenseReminder")
        reminder.CheckedToday = True
        ' CommonData, as the installer leaves it.
        Directory.CreateDirectory(CategoryManager.PrideTor.Folder.GetFolderCommonAppData())
    End Sub

    ''' <summary>
    ''' A small mailbox: Inbox with three mails, a Calendar holding the master list of three categories.
    ''' Each mailbox's list message gets its own modification time, because the add-in keeps the list
    ''' it read last for as long as the process runs and knows it again by that time.
    ''' </summary>
    Friend Shared ReadOnly Property SampleMailbox As String
        Get
            _ListTimes += 1
            Return "<?xml version=""1.0"" encoding=""utf-8""?>
<mailbox version=""16.0.0.0"" language=""1033"" userName=""Test User"" userAddress=""test.user@example.test"">
  <store id=""00000000AA01"" name=""Mailbox - Test"" kind=""PrimaryExchangeMailbox"" default=""true"">
    <folder id=""00000000AA02"" name=""Mailbox - Test"" itemType=""olMailItem"">
      <folder id=""00000000AA03"" name=""Inbox"" defaultFolder=""olFolderInbox"" itemType=""olMailItem"">
        <item type=""MailItem"" id=""00000000AA10"" messageClass=""IPM.Note"" subject=""First"" categories=""Red, Blue"" senderEmail=""a@example.test"" created=""2024-01-01T10:00:00"" modified=""2024-01-01T10:00:00"" received=""2024-01-01T10:00:00"" />
        <item type=""MailItem"" id=""00000000AA11"" messageClass=""IPM.Note"" subject=""Second"" categories=""Blue"" senderEmail=""b@example.test"" created=""2024-01-02T10:00:00"" modified=""2024-01-02T10:00:00"" received=""2024-01-02T10:00:00"" />
        <item type=""MailItem"" id=""00000000AA12"" messageClass=""IPM.Note"" subject=""Third"" senderEmail=""c@example.test"" created=""2024-01-03T10:00:00"" modified=""2024-01-03T10:00:00"" received=""2024-01-03T10:00:00"" />
      </folder>
      <folder id=""00000000AA04"" name=""Calendar"" defaultFolder=""olFolderCalendar"" itemType=""olAppointmentItem"">
        <item type=""StorageItem"" id=""00000000AA20"" hidden=""true"" messageClass=""IPM.Configuration.CategoryList"" subject=""IPM.Configuration.CategoryList"" created=""2024-01-01T08:00:00"" modified=""{ListTime}"" received=""2024-01-01T08:00:00"">
          <prop tag=""0x7C080102"" type=""text""><![CDATA[<?xml version=""1.0""?>
<categories default=""Red"" lastSavedSession=""1"" lastSavedTime=""2024-01-01T08:00:00.000"" xmlns=""CategoryList.xsd"">
<category name=""Red"" color=""0"" keyboardShortcut=""0"" guid=""{11111111-1111-1111-1111-111111111111}"" renameOnFirstUse=""0""/>
<category name=""Blue"" color=""7"" keyboardShortcut=""0"" guid=""{22222222-2222-2222-2222-222222222222}"" renameOnFirstUse=""0""/>
<category name=""Green"" color=""4"" keyboardShortcut=""0"" guid=""{33333333-3333-3333-3333-333333333333}"" renameOnFirstUse=""0""/>
</categories>]]></prop>
        </item>
      </folder>
      <folder id=""00000000AA05"" name=""Contacts"" defaultFolder=""olFolderContacts"" itemType=""olContactItem"" />
      <folder id=""00000000AA06"" name=""Deleted Items"" defaultFolder=""olFolderDeletedItems"" itemType=""olMailItem"" />
    </folder>
  </store>
</mailbox>".Replace("{ListTime}", New Date(2024, 1, 1, 8, 0, 0).AddMinutes(_ListTimes).ToString("s"))
        End Get
    End Property
End Class

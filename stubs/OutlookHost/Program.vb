' Part of the Outlook stand-in (host program) for running the add-in without Outlook.
' The start: does what Outlook does to load a COM add-in, and nothing of the add-in's own work.
' Usage: OutlookHost.exe mailbox.xml

Imports Extensibility
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Outlook

Module Program

    ''' <summary>The add-in as Outlook knows it: its assembly and ProgId.</summary>
    Private Const ADDIN_ASSEMBLY As String = "CategoryManager"
    Private Const ADDIN_PROGID As String = "CategoryManager.Connect"
    Private Const ADDIN_DESCRIPTION As String = "Category Manager"

    <STAThread>
    Function Main(args As String()) As Integer
        If args.Length < 1 Then
            Console.Error.WriteLine("Usage: OutlookHost.exe <mailbox.xml>")
            Return 2
        End If
        System.Windows.Forms.Application.EnableVisualStyles()
        ' Outlook survives an add-in's unhandled exception in an event handler.
        System.Windows.Forms.Application.SetUnhandledExceptionMode(UnhandledExceptionMode.CatchException)
        AddHandler System.Windows.Forms.Application.ThreadException, Sub(s, e) Console.Error.WriteLine(e.Exception.ToString())

        Dim mailbox As Mailbox = Mailbox.Load(args(0))
        Dim outlook As New Microsoft.Office.Interop.Outlook.Application(mailbox)
        Dim explorer As Explorer = outlook.Explorers.Add(mailbox.DefaultStore.GetDefaultFolder(OlDefaultFolders.olFolderInbox))

        ' Outlook loads the registered add-in's assembly and creates it by its ProgId.
        System.Reflection.Assembly.Load(ADDIN_ASSEMBLY)
        Dim addIn As Object = CreateObject(ADDIN_PROGID)
        Dim comAddIn As COMAddIn = outlook.COMAddIns.Add(ADDIN_PROGID, ADDIN_DESCRIPTION, addIn)
        Dim custom As Array = New Object() {}
        Dim connection As IDTExtensibility2 = CType(addIn, IDTExtensibility2)

        connection.OnConnection(outlook, ext_ConnectMode.ext_cm_Startup, comAddIn, custom)
        If TypeOf addIn Is ICustomTaskPaneConsumer Then
            CType(addIn, ICustomTaskPaneConsumer).CTPFactoryAvailable(New CTPFactory(outlook))
        End If
        If TypeOf addIn Is IRibbonExtensibility AndAlso Val(outlook.Version) >= 14 Then
            Dim xml As String = CType(addIn, IRibbonExtensibility).GetCustomUI("Microsoft.Outlook.Explorer")
            Dim ribbon As RibbonUI = outlook.LoadRibbon(addIn, "Microsoft.Outlook.Explorer", xml)
            If ribbon.OnLoad.Length > 0 Then CallByName(addIn, ribbon.OnLoad, CallType.Method, ribbon)
        End If
        connection.OnStartupComplete(custom)

        ' Outlook runs until its last explorer window is closed.
        explorer.Display()
        System.Windows.Forms.Application.Run()

        connection.OnBeginShutdown(custom)
        connection.OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, custom)
        mailbox.Save()
        Return 0
    End Function

End Module

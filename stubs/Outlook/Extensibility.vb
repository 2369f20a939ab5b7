' Part of the Outlook stand-in (host program) for running the add-in without Outlook.
' Extensibility (the COM add-in interface Outlook calls) and stdole.

Namespace Extensibility

    Public Enum ext_ConnectMode
        ext_cm_AfterStartup = 0
        ext_cm_Startup = 1
        ext_cm_External = 2
        ext_cm_CommandLine = 3
    End Enum

    Public Enum ext_DisconnectMode
        ext_dm_HostShutdown = 0
        ext_dm_UserClosed = 1
    End Enum

    ''' <summary>
    ''' What Outlook calls on a COM add-in: OnConnection when loading, OnStartupComplete once the
    ''' windows exist, OnBeginShutdown and OnDisconnection when Outlook quits.
    ''' </summary>
    Public Interface IDTExtensibility2
        Sub OnConnection(ByVal Application As Object, ByVal ConnectMode As ext_ConnectMode, ByVal AddInInst As Object, ByRef custom As System.Array)
        Sub OnDisconnection(ByVal RemoveMode As ext_DisconnectMode, ByRef custom As System.Array)
        Sub OnAddInsUpdate(ByRef custom As System.Array)
        Sub OnStartupComplete(ByRef custom As System.Array)
        Sub OnBeginShutdown(ByRef custom As System.Array)
    End Interface

End Namespace

Namespace stdole

    ''' <summary>
    ''' A picture as ribbon image callbacks may return it (the add-in returns Bitmaps instead).
    ''' </summary>
    Public Interface IPictureDisp
        ReadOnly Property Handle As Integer
    End Interface

End Namespace

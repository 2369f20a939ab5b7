''' <summary>
''' Serves as the COM entry point that an Office host loads. The host's connection calls drive setup
''' and teardown of PrideTorOutlook.Application, and each ribbon callback is forwarded to
''' ThisApp.Menu. OnConnection records the connect mode and initializes the application. Whichever
''' of GetCustomUI or OnStartupComplete runs first then calls Startup, guarded by _isAddinStarted.
''' The ribbon interface and task-pane factory handed over by the host are kept in shared fields,
''' reachable through the Friend Shared properties until OnDisconnection clears them. Every callback
''' logs any exception, shows its message and returns a neutral default, so nothing is thrown back
''' to the host.
''' </summary>
<ComClass(Connect.ClassId, Connect.InterfaceId, Connect.EventsId), System.Runtime.InteropServices.ProgId("CategoryManager.Connect")> _
Public Class Connect
    Implements Extensibility.IDTExtensibility2
    Implements Microsoft.Office.Core.ICustomTaskPaneConsumer
    Implements Microsoft.Office.Core.IRibbonExtensibility

    ''' <summary>
    ''' Set only by OnLoad and cleared on disconnection, so Ribbon is Nothing before the ribbon
    ''' loads and after unload; callers must check it.
    ''' </summary>
    Private Shared _Ribbon As Microsoft.Office.Core.IRibbonUI
    Private Shared _CTPFactoryInst As Microsoft.Office.Core.ICTPFactory
    ''' <summary>
    ''' Set only after Startup returns, so a Startup that threw is tried again on the next
    ''' GetCustomUI or OnStartupComplete call.
    ''' </summary>
    Private _isAddinStarted As Boolean

    Private _ConnectMode As Extensibility.ext_ConnectMode

    Public Const ClassId As String = "84622DDE-9379-46B0-AFDA-FDC00861B6EE"
    Public Const InterfaceId As String = "DA0794FE-B7ED-418B-81B6-5DBCB9E8A6B2"
    Public Const EventsId As String = "D7D2010C-A55F-4F0D-B8C3-C62348739919"


    ''' <summary>
    ''' Every exception is swallowed here, including one raised by the logger itself, so the
    ''' connection call never fails back to the host.
    ''' </summary>
    Private Sub OnConnection(ByVal Application As Object, ByVal ConnectMode As Extensibility.ext_ConnectMode, ByVal AddInInst As Object, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnConnection
        Try
            _ConnectMode = ConnectMode

            ' Called before Init so that any Windows Forms UI created during initialization uses
            ' visual styles.
            System.Windows.Forms.Application.EnableVisualStyles()
            PrideTorOutlook.Application.Init(Application)

        Catch ex As Exception
            Try
                PrideTor.Log.WriteMsg(ex)
            Catch
            End Try
        End Try
    End Sub

    Public Sub CTPFactoryAvailable(ByVal CTPFactoryInst As Microsoft.Office.Core.ICTPFactory) Implements Microsoft.Office.Core.ICustomTaskPaneConsumer.CTPFactoryAvailable
        _CTPFactoryInst = CTPFactoryInst
    End Sub

    Private Sub OnStartupComplete(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnStartupComplete
        Try
            If Not _isAddinStarted Then
                PrideTorOutlook.Application.Startup()
                _isAddinStarted = True
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    Private Function GetCustomUI(ByVal RibbonID As String) As String Implements Microsoft.Office.Core.IRibbonExtensibility.GetCustomUI
        Try
            ' The host asks for ribbon XML while loading, possibly before OnStartupComplete, so
            ' startup is also triggered here to have ThisApp.Menu ready.
            If Not _isAddinStarted Then
                PrideTorOutlook.Application.Startup()
                _isAddinStarted = True
            End If

            Return ThisApp.Menu.RibbonXml(RibbonID)
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
            ' An empty string gives the host no custom ribbon for this RibbonID.
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Like the callbacks below, this is not part of an implemented interface; the host resolves
    ''' ribbon callbacks by name at run time, so renaming them breaks the ribbon.
    ''' </summary>
    Public Sub OnLoad(ByVal Ribbon As Microsoft.Office.Core.IRibbonUI)
        _Ribbon = Ribbon
    End Sub

    Private Sub OnDisconnection(ByVal RemoveMode As Extensibility.ext_DisconnectMode, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnDisconnection
        Try
           ' Release errors are ignored; the Finally still drops the shared host references and
           ' clears _isAddinStarted, so a later connection starts the application afresh.
           PrideTorOutlook.Application.Release(RemoveMode)
        Catch
        Finally
            _Ribbon = Nothing
            _CTPFactoryInst = Nothing
            _isAddinStarted = False
        End Try
    End Sub

    Friend Shared ReadOnly Property Ribbon() As Microsoft.Office.Core.IRibbonUI
        Get
            Return _Ribbon
        End Get
    End Property

    Friend Shared ReadOnly Property CTPFactory() As Microsoft.Office.Core.ICTPFactory
        Get
            Return _CTPFactoryInst
        End Get
    End Property

    Private Sub OnAddInsUpdate(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnAddInsUpdate

    End Sub

    Private Sub OnBeginShutdown(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnBeginShutdown

    End Sub


    Public Sub MsoButtonClick(ByVal Control As Microsoft.Office.Core.IRibbonControl, ByRef Cancel As Boolean)
        Try
            ' Cancel is passed through ByRef, so ThisApp.Menu.ButtonClick can set it for the host.
            ThisApp.Menu.ButtonClick(Control, Cancel)
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    Public Sub MyButtonClick(ByVal Control As Microsoft.Office.Core.IRibbonControl)
        Try
            ' False is passed as a literal for the ByRef Cancel, so anything ButtonClick assigns
            ' to it is discarded.
            ThisApp.Menu.ButtonClick(Control, False)
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    Public Sub TextboxChange(ByVal Control As Microsoft.Office.Core.IRibbonControl, ByVal Text As String)
        Try
            ThisApp.Menu.TextboxChange(Control, Text)
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    Public Sub ToggleButtonClick(ByVal Control As Microsoft.Office.Core.IRibbonControl, ByRef pressed As Boolean)
        Try
            ThisApp.Menu.ToggleButtonClick(Control, pressed)
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    Public Function GetTogglePressed(ByVal Control As Microsoft.Office.Core.IRibbonControl) As Boolean
        Try
            Return ThisApp.Menu.GetTogglePressed(Control)
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' On error the control is reported as disabled, so a failing handler greys the control out
    ''' instead of breaking the ribbon.
    ''' </summary>
    Public Function GetEnabled(ByVal Control As Microsoft.Office.Core.IRibbonControl) As Boolean
        Try
            Return ThisApp.Menu.GetEnabled(Control)
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returning False on error hides the control.
    ''' </summary>
    Public Function GetVisible(ByVal Control As Microsoft.Office.Core.IRibbonControl) As Boolean
        Try
            Return ThisApp.Menu.GetVisible(Control)
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
            Return False
        End Try
    End Function

    Public Function GetImage(ByVal Control As Microsoft.Office.Core.IRibbonControl) As System.Drawing.Bitmap
        Try
            Return ThisApp.Menu.GetImage(Control)
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
            Return Nothing
        End Try
    End Function

    Public Function GetLabel(ByVal Control As Microsoft.Office.Core.IRibbonControl) As String
        Try
            Return ThisApp.Menu.GetLabel(Control)
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
            Return ""
        End Try
    End Function
End Class

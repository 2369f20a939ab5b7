' Part of the Outlook stand-in (host program) for running the add-in without Outlook.
' Microsoft.Office.Core (office.dll): ribbon and task-pane interfaces, custom task panes, the
' Office 2003 command bars, COM add-ins and the enumerations the add-in uses.

Imports Microsoft.Office.Interop.Outlook

Namespace Microsoft.Office.Core

#Region "Enumerations"

    Public Enum MsoCTPDockPosition
        msoCTPDockPositionLeft = 0
        msoCTPDockPositionTop = 1
        msoCTPDockPositionRight = 2
        msoCTPDockPositionBottom = 3
        msoCTPDockPositionFloating = 4
    End Enum

    Public Enum MsoButtonStyle
        msoButtonAutomatic = 0
        msoButtonIcon = 1
        msoButtonCaption = 2
        msoButtonIconAndCaption = 3
    End Enum

    Public Enum MsoBarPosition
        msoBarLeft = 0
        msoBarTop = 1
        msoBarRight = 2
        msoBarBottom = 3
        msoBarFloating = 4
        msoBarPopup = 5
        msoBarMenuBar = 6
    End Enum

    Public Enum MsoControlType
        msoControlCustom = 0
        msoControlButton = 1
        msoControlEdit = 2
        msoControlDropdown = 3
        msoControlComboBox = 4
        msoControlPopup = 10
    End Enum

    Public Enum MsoAppLanguageID
        msoLanguageIDInstall = 1
        msoLanguageIDUI = 2
        msoLanguageIDHelp = 3
        msoLanguageIDExeMode = 4
        msoLanguageIDUIPrevious = 5
    End Enum

#End Region

#Region "Ribbon and task-pane interfaces"

    Public Interface IRibbonExtensibility
        Function GetCustomUI(ByVal RibbonID As String) As String
    End Interface

    Public Interface ICustomTaskPaneConsumer
        Sub CTPFactoryAvailable(ByVal CTPFactoryInst As ICTPFactory)
    End Interface

    ''' <summary>
    ''' The control passed to every ribbon callback.
    ''' </summary>
    Public Interface IRibbonControl
        ReadOnly Property Id As String
        ''' <summary>The Explorer or Inspector the control belongs to.</summary>
        ReadOnly Property Context As Object
        ReadOnly Property Tag As String
    End Interface

    Public Interface IRibbonUI
        Sub Invalidate()
        Sub InvalidateControl(ByVal ControlID As String)
        Sub InvalidateControlMso(ByVal ControlID As String)
        Sub ActivateTab(ByVal ControlID As String)
    End Interface

    Public Interface ICTPFactory
        Function CreateCTP(ByVal CTPAxID As String, ByVal CTPTitle As String, Optional ByVal CTPParentWindow As Object = Nothing) As CustomTaskPane
    End Interface

#End Region

#Region "Custom task panes"

    ''' <summary>
    ''' Creates task panes: the content control is created by its ProgId (CreateObject) or, failing
    ''' that, by its full type name, and docked into the window given (default: the active window).
    ''' </summary>
    Public Class CTPFactory
        Implements ICTPFactory

        Private ReadOnly _App as Interop.Outlook.Application

        Public Sub New(app As Interop.Outlook.Application)
            _App = app
        End Sub

        Public Function CreateCTP(ByVal CTPAxID As String, ByVal CTPTitle As String, Optional ByVal CTPParentWindow As Object = Nothing) As CustomTaskPane Implements ICTPFactory.CreateCTP
            Dim window As Object = CTPParentWindow
            If window Is Nothing OrElse TypeOf window Is System.Reflection.Missing Then window = _App.ActiveWindow()
            Dim host As HostWindow
            If TypeOf window Is Explorer Then
                host = CType(window, Explorer).Window
            ElseIf TypeOf window Is Inspector Then
                host = CType(window, Inspector).Window
            Else
                Throw New ArgumentException("CTPParentWindow must be an Explorer or an Inspector.")
            End If
            Dim pane As CustomTaskPane = Nothing
            _App.UI(Sub()
                        Dim content As Control = CType(CreateContent(CTPAxID), Control)
                        pane = New CustomTaskPane(CTPTitle, content, window, host)
                    End Sub)
            Return pane
        End Function

        Private Shared Function CreateContent(progID As String) As Object
            Try
                Return CreateObject(progID)
            Catch ex As Exception
                For Each asm As System.Reflection.Assembly In AppDomain.CurrentDomain.GetAssemblies()
                    Dim t As Type = Nothing
                    Try
                        t = asm.GetType(progID, False, True)
                        If t Is Nothing Then
                            t = asm.GetTypes().FirstOrDefault(Function(x) x.GetCustomAttributes(GetType(System.Runtime.InteropServices.ProgIdAttribute), False).
                                Cast(Of System.Runtime.InteropServices.ProgIdAttribute)().Any(Function(a) String.Equals(a.Value, progID, StringComparison.OrdinalIgnoreCase)))
                        End If
                    Catch
                    End Try
                    If t IsNot Nothing Then Return Activator.CreateInstance(t)
                Next
                Throw
            End Try
        End Function

    End Class

    ''' <summary>
    ''' A task pane docked in an explorer or inspector window (or floating beside it).
    ''' </summary>
    Public Class CustomTaskPane

        Public Event VisibleStateChange(ByVal CustomTaskPaneInst As CustomTaskPane)
        Public Event DockPositionStateChange(ByVal CustomTaskPaneInst As CustomTaskPane)

        Private ReadOnly _Title As String
        Private ReadOnly _Content As Control
        Private ReadOnly _Window As Object
        Private ReadOnly _Host As HostWindow
        Friend ReadOnly Frame As TaskPaneFrame
        Private _Visible As Boolean
        Private _Dock As MsoCTPDockPosition = MsoCTPDockPosition.msoCTPDockPositionRight
        Private _Deleted As Boolean

        Friend Sub New(title As String, content As Control, window As Object, host As HostWindow)
            _Title = title
            _Content = content
            _Window = window
            _Host = host
            Frame = New TaskPaneFrame(Me, title, content)
            host.AddPane(Me)
        End Sub

        Public ReadOnly Property Title As String
            Get
                Return _Title
            End Get
        End Property

        Public ReadOnly Property Window As Object
            Get
                Return _Window
            End Get
        End Property

        Public ReadOnly Property ContentControl As Object
            Get
                Return _Content
            End Get
        End Property

        ''' <summary>
        ''' Shows or hides the pane; a change raises VisibleStateChange.
        ''' </summary>
        Public Property Visible As Boolean
            Get
                Return _Visible
            End Get
            Set(value As Boolean)
                If _Deleted Then Throw New InvalidOperationException("The task pane has been deleted.")
                If value = _Visible Then Return
                _Visible = value
                _Host.UI(Sub() _Host.LayoutPane(Me))
                RaiseEvent VisibleStateChange(Me)
            End Set
        End Property

        Public Property DockPosition As MsoCTPDockPosition
            Get
                Return _Dock
            End Get
            Set(value As MsoCTPDockPosition)
                If value = _Dock Then Return
                _Dock = value
                _Host.UI(Sub() _Host.LayoutPane(Me))
                RaiseEvent DockPositionStateChange(Me)
            End Set
        End Property

        Public Property Width As Integer
            Get
                Return Frame.PaneWidth
            End Get
            Set(value As Integer)
                Frame.PaneWidth = value
                _Host.UI(Sub() _Host.LayoutPane(Me))
            End Set
        End Property

        Public Property Height As Integer
            Get
                Return Frame.PaneHeight
            End Get
            Set(value As Integer)
                Frame.PaneHeight = value
                _Host.UI(Sub() _Host.LayoutPane(Me))
            End Set
        End Property

        ''' <summary>
        ''' Removes the pane from its window.
        ''' </summary>
        Public Sub Delete()
            If _Deleted Then Return
            _Deleted = True
            _Visible = False
            _Host.UI(Sub() _Host.RemovePane(Me))
        End Sub

        ''' <summary>
        ''' The pane's close button.
        ''' </summary>
        Friend Sub CloseFromUI()
            Visible = False
        End Sub

    End Class

#End Region

#Region "Command bars (Office 2003)"

    ''' <summary>
    ''' The command bars of an explorer or inspector; the window shows the visible ones as toolbars.
    ''' An explorer has the built-in Standard bar (New 1757, Reply 354, Reply to All 355,
    ''' Forward 356, Delete 478).
    ''' </summary>
    Public Class CommandBars
        Implements IEnumerable

        Public Event OnUpdate()
        ''' <summary>Bars or controls changed: the window redraws its toolbars.</summary>
        Friend Event Changed()

        Private ReadOnly _Owner As Object
        Private ReadOnly _List As New List(Of CommandBar)

        Friend Sub New(owner As Object)
            _Owner = owner
            If TypeOf owner Is Explorer Then
                Dim std As CommandBar = NewBar("Standard", True)
                std.Visible = True
                std.AddBuiltIn(1757, "New")
                std.AddBuiltIn(354, "Reply")
                std.AddBuiltIn(355, "Reply to All")
                std.AddBuiltIn(356, "Forward")
                std.AddBuiltIn(478, "Delete")
            End If
        End Sub

        Friend ReadOnly Property Owner As Object
            Get
                Return _Owner
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return _List.Count
            End Get
        End Property

        ''' <summary>
        ''' By 1-based position or by name.
        ''' </summary>
        Default Public ReadOnly Property Item(Index As Object) As CommandBar
            Get
                If TypeOf Index Is String Then Return _List.FirstOrDefault(Function(b) String.Equals(b.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                Return _List(CInt(Index) - 1)
            End Get
        End Property

        Public Function Add(Optional Name As Object = Nothing, Optional Position As Object = Nothing, Optional MenuBar As Object = Nothing, Optional Temporary As Object = Nothing) As CommandBar
            Dim n As String = If(IsGiven(Name), CStr(Name), "Custom " & (_List.Count + 1))
            If Item(n) IsNot Nothing Then Throw New ArgumentException("A command bar named '" & n & "' already exists.")
            Dim bar As CommandBar = NewBar(n, False)
            If IsGiven(Position) Then bar.Position = CType(CInt(Position), MsoBarPosition)
            bar.Temporary = IsGiven(Temporary) AndAlso CBool(Temporary)
            NotifyChanged()
            Return bar
        End Function

        ''' <summary>
        ''' First control of any bar matching the given type, id, tag and visibility.
        ''' </summary>
        Public Function FindControl(Optional Type As Object = Nothing, Optional Id As Object = Nothing, Optional Tag As Object = Nothing, Optional Visible As Object = Nothing) As CommandBarControl
            For Each bar As CommandBar In _List.ToArray()
                For Each c As CommandBarControl In bar.Controls
                    If IsGiven(Type) AndAlso c.Type <> CType(CInt(Type), MsoControlType) Then Continue For
                    If IsGiven(Id) AndAlso c.Id <> CInt(Id) Then Continue For
                    If IsGiven(Tag) AndAlso c.Tag <> CStr(Tag) Then Continue For
                    If IsGiven(Visible) AndAlso CBool(Visible) AndAlso Not (c.Visible AndAlso bar.Visible) Then Continue For
                    Return c
                Next
            Next
            Return Nothing
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _List.ToArray().GetEnumerator()
        End Function

        Private Function NewBar(name As String, builtIn As Boolean) As CommandBar
            Dim bar As New CommandBar(Me, name, builtIn)
            bar.RowIndex = _List.Count + 1
            _List.Add(bar)
            Return bar
        End Function

        Friend Sub RemoveBar(bar As CommandBar)
            _List.Remove(bar)
            NotifyChanged()
        End Sub

        Friend Sub NotifyChanged()
            RaiseEvent Changed()
        End Sub

        Friend Sub RaiseOnUpdate()
            RaiseEvent OnUpdate()
        End Sub

        Friend Shared Function IsGiven(o As Object) As Boolean
            Return o IsNot Nothing AndAlso Not TypeOf o Is System.Reflection.Missing
        End Function

    End Class

    Public Class CommandBar

        Private ReadOnly _Bars As CommandBars
        Private ReadOnly _Controls As CommandBarControls
        Private _Visible As Boolean

        Friend Sub New(bars As CommandBars, name As String, builtIn As Boolean)
            _Bars = bars
            Me.Name = name
            Me.BuiltIn = builtIn
            _Controls = New CommandBarControls(Me)
        End Sub

        Public Property Name As String
        Public ReadOnly Property BuiltIn As Boolean
        Public Property Enabled As Boolean = True
        Public Property Position As MsoBarPosition = MsoBarPosition.msoBarTop
        Public Property Left As Integer
        Public Property Top As Integer
        Public Property RowIndex As Integer
        Friend Temporary As Boolean

        Public ReadOnly Property NameLocal As String
            Get
                Return Name
            End Get
        End Property

        Public ReadOnly Property Parent As Object
            Get
                Return _Bars.Owner
            End Get
        End Property

        Friend ReadOnly Property Bars As CommandBars
            Get
                Return _Bars
            End Get
        End Property

        Public ReadOnly Property Controls As CommandBarControls
            Get
                Return _Controls
            End Get
        End Property

        Public Property Visible As Boolean
            Get
                Return _Visible
            End Get
            Set(value As Boolean)
                If value = _Visible Then Return
                _Visible = value
                _Bars.NotifyChanged()
            End Set
        End Property

        Public Sub Delete()
            _Bars.RemoveBar(Me)
        End Sub

        Friend Sub AddBuiltIn(id As Integer, caption As String)
            Dim b As CommandBarButton = CType(_Controls.Add(MsoControlType.msoControlButton), CommandBarButton)
            b.SetBuiltIn(id, caption)
        End Sub

    End Class

    Public Class CommandBarControls
        Implements IEnumerable

        Private ReadOnly _Bar As CommandBar
        Private ReadOnly _List As New List(Of CommandBarControl)

        Friend Sub New(bar As CommandBar)
            _Bar = bar
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _List.Count
            End Get
        End Property

        ''' <summary>
        ''' By 1-based position or by caption.
        ''' </summary>
        Default Public ReadOnly Property Item(Index As Object) As CommandBarControl
            Get
                If TypeOf Index Is String Then Return _List.FirstOrDefault(Function(c) String.Equals(c.Caption.Replace("&", ""), CStr(Index).Replace("&", ""), StringComparison.OrdinalIgnoreCase))
                Return _List(CInt(Index) - 1)
            End Get
        End Property

        ''' <summary>
        ''' Adds a button (msoControlButton, the default).
        ''' </summary>
        Public Function Add(Optional Type As Object = Nothing, Optional Id As Object = Nothing, Optional Parameter As Object = Nothing, Optional Before As Object = Nothing, Optional Temporary As Object = Nothing) As CommandBarControl
            Dim t As MsoControlType = If(CommandBars.IsGiven(Type), CType(CInt(Type), MsoControlType), MsoControlType.msoControlButton)
            If t <> MsoControlType.msoControlButton Then Throw New NotSupportedException("Only buttons can be added to a command bar here.")
            Dim c As New CommandBarButton(_Bar)
            If CommandBars.IsGiven(Id) Then c.Id = CInt(Id)
            If CommandBars.IsGiven(Parameter) Then c.Parameter = CStr(Parameter)
            If CommandBars.IsGiven(Before) AndAlso CInt(Before) >= 1 AndAlso CInt(Before) <= _List.Count Then
                _List.Insert(CInt(Before) - 1, c)
            Else
                _List.Add(c)
            End If
            _Bar.Bars.NotifyChanged()
            Return c
        End Function

        Friend Sub Remove(c As CommandBarControl)
            _List.Remove(c)
            _Bar.Bars.NotifyChanged()
        End Sub

        Friend Function IndexOf(c As CommandBarControl) As Integer
            Return _List.IndexOf(c) + 1
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _List.ToArray().GetEnumerator()
        End Function

    End Class

    Public Class CommandBarControl

        Private ReadOnly _Bar As CommandBar
        Private _Caption As String = ""
        Private _Tag As String = ""
        Private _BeginGroup As Boolean
        Private _Visible As Boolean = True
        Private _Enabled As Boolean = True
        Private _Tip As String = ""

        Friend Sub New(bar As CommandBar)
            _Bar = bar
        End Sub

        Public Property Id As Integer = 1
        Public Property Parameter As String = ""
        Public Property OnAction As String = ""
        Public Property BuiltIn As Boolean

        Public Overridable ReadOnly Property Type As MsoControlType
            Get
                Return MsoControlType.msoControlCustom
            End Get
        End Property

        Public ReadOnly Property Parent As CommandBar
            Get
                Return _Bar
            End Get
        End Property

        Public ReadOnly Property Index As Integer
            Get
                Return _Bar.Controls.IndexOf(Me)
            End Get
        End Property

        Public Property Caption As String
            Get
                Return _Caption
            End Get
            Set(value As String)
                _Caption = If(value, "")
                _Bar.Bars.NotifyChanged()
            End Set
        End Property

        Public Property Tag As String
            Get
                Return _Tag
            End Get
            Set(value As String)
                _Tag = If(value, "")
            End Set
        End Property

        Public Property TooltipText As String
            Get
                Return _Tip
            End Get
            Set(value As String)
                _Tip = If(value, "")
                _Bar.Bars.NotifyChanged()
            End Set
        End Property

        Public Property BeginGroup As Boolean
            Get
                Return _BeginGroup
            End Get
            Set(value As Boolean)
                _BeginGroup = value
                _Bar.Bars.NotifyChanged()
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return _Visible
            End Get
            Set(value As Boolean)
                _Visible = value
                _Bar.Bars.NotifyChanged()
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return _Enabled
            End Get
            Set(value As Boolean)
                _Enabled = value
                _Bar.Bars.NotifyChanged()
            End Set
        End Property

        Public Sub Delete(Optional Temporary As Object = Nothing)
            _Bar.Controls.Remove(Me)
        End Sub

        ''' <summary>
        ''' Runs the control as a click does.
        ''' </summary>
        Public Overridable Sub Execute()
        End Sub

    End Class

    ''' <summary>
    ''' A button; a click raises Click, and for a built-in button Outlook's own command then runs
    ''' unless a handler set CancelDefault.
    ''' </summary>
    Public Class CommandBarButton
        Inherits CommandBarControl

        Public Event Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)

        Private _Style As MsoButtonStyle = MsoButtonStyle.msoButtonAutomatic

        Friend Sub New(bar As CommandBar)
            MyBase.New(bar)
        End Sub

        Public Overrides ReadOnly Property Type As MsoControlType
            Get
                Return MsoControlType.msoControlButton
            End Get
        End Property

        Public Property Style As MsoButtonStyle
            Get
                Return _Style
            End Get
            Set(value As MsoButtonStyle)
                _Style = value
                Parent.Bars.NotifyChanged()
            End Set
        End Property

        Friend Sub SetBuiltIn(id As Integer, caption As String)
            Me.Id = id
            BuiltIn = True
            Me.Caption = caption
        End Sub

        Public Overrides Sub Execute()
            Dim cancel As Boolean = False
            RaiseEvent Click(Me, cancel)
            If Not cancel AndAlso BuiltIn Then
                Dim owner As Object = Parent.Bars.Owner
                If TypeOf owner Is Explorer Then CType(owner, Explorer).Window.RunBuiltInDefault(Id)
            End If
        End Sub

    End Class

#End Region

#Region "COM add-ins"

    Public Class COMAddIns
        Implements IEnumerable

        Private ReadOnly _List As New List(Of COMAddIn)

        Public ReadOnly Property Count As Integer
            Get
                Return _List.Count
            End Get
        End Property

        ''' <summary>
        ''' By 1-based position or by ProgId.
        ''' </summary>
        Default Public ReadOnly Property Item(Index As Object) As COMAddIn
            Get
                If TypeOf Index Is String Then Return _List.FirstOrDefault(Function(a) String.Equals(a.ProgId, CStr(Index), StringComparison.OrdinalIgnoreCase))
                Return _List(CInt(Index) - 1)
            End Get
        End Property

        ''' <summary>
        ''' Registers a loaded add-in (the host does this when it creates the add-in).
        ''' </summary>
        Public Function Add(progID As String, description As String, addIn As Object) As COMAddIn
            Dim a As New COMAddIn(progID, description, addIn)
            _List.Add(a)
            Return a
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _List.ToArray().GetEnumerator()
        End Function

    End Class

    Public Class COMAddIn

        Friend Sub New(progID As String, description As String, addIn As Object)
            Me.ProgId = progID
            Me.Description = description
            Me.Object = addIn
            Connect = True
        End Sub

        Public ReadOnly Property ProgId As String
        Public Property Description As String
        Public Property Connect As Boolean
        Public Property [Object] As Object

    End Class

#End Region

End Namespace

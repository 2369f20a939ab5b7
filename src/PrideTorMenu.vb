Imports Office = Microsoft.Office.Core

''' <summary>
''' The Office 2003 command bar of an Outlook window. It is used only while Outlook's version is
''' below 14; from 14 on the ribbon (ThisApp.Menu.RibbonXml) offers the same buttons.
''' </summary>
Friend Class PrideTorMenu

    ''' <summary>
    ''' One bar per explorer, named ThisApp.Menu.CommandbarName, with the buttons of
    ''' ThisApp.Menu.GetControls.
    ''' </summary>
    Friend Class Commandbar
        Private _Window As PrideTorOutlook.Explorer = Nothing
        Private _MsBar As Office.CommandBar = Nothing
        ''' <summary>
        ''' The PrideTorMenu.Button objects, kept for as long as the bar exists.
        ''' </summary>
        Private _Controls As Collection = Nothing

        Friend Sub New(ByVal Window As PrideTorOutlook.Explorer)
            _Window = Window
        End Sub

        Friend ReadOnly Property Window() As PrideTorOutlook.Explorer
            Get
                Return _Window
            End Get
        End Property

        Friend ReadOnly Property IsInspector() As Boolean
            Get
                Return _Window.IsInspector
            End Get
        End Property

        ''' <summary>
        ''' Nothing before CreateBar and after RemoveBar.
        ''' </summary>
        Friend ReadOnly Property MsBar() As Office.CommandBar
            Get
                Return _MsBar
            End Get
        End Property

        ''' <summary>
        ''' Builds the bar in the window's CommandBars, restores its saved position and shows it as
        ''' the settings say. Returns Nothing when the bar cannot be built; the error is logged.
        ''' </summary>
        Friend Function CreateBar() As Office.CommandBar
            Try
                Dim Bars As Office.CommandBars = _Window.MsExplorer.CommandBars
                ' A bar of the same name, left over from an earlier start, is replaced.
                RemoveBar(Bars)

                _MsBar = Bars.Add(ThisApp.Menu.CommandbarName, Office.MsoBarPosition.msoBarTop, False, True)
                ' Each Button adds itself to MsBar.
                _Controls = ThisApp.Menu.GetControls(Me)

                RestorePosition(_MsBar)
                If Me.IsInspector Then
                    _MsBar.Visible = ThisApp.Settings.ShowInspectorCommandbar
                Else
                    _MsBar.Visible = ThisApp.Settings.ShowExplorerCommandbar
                End If
                Return _MsBar

            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
                _MsBar = Nothing
                _Controls = Nothing
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Deletes the bar named ThisApp.Menu.CommandbarName from Bars, if there is one.
        ''' </summary>
        Friend Sub RemoveBar(ByVal Bars As Office.CommandBars)
            Dim Found As Office.CommandBar = Nothing
            For Each Bar As Office.CommandBar In Bars
                If String.Compare(Bar.Name, ThisApp.Menu.CommandbarName, True) = 0 Then
                    Found = Bar
                    Exit For
                End If
            Next
            If Found IsNot Nothing Then
                Found.Delete()
            End If
            _MsBar = Nothing
            _Controls = Nothing
        End Sub

        ''' <summary>
        ''' Value name under AppSettings for the bar position that PrideTorOutlook.Explorer saves on
        ''' CommandBars.OnUpdate.
        ''' </summary>
        Friend Function GetRegistryKey() As String
            If Me.IsInspector Then
                Return "CommandbarInspector"
            Else
                Return "CommandbarExplorer"
            End If
        End Function

        ''' <summary>
        ''' Reads the saved "position NUL left NUL row" (UTF-16 bytes) back. Nothing saved leaves
        ''' the bar at the top.
        ''' </summary>
        Private Sub RestorePosition(ByVal Bar As Office.CommandBar)
            Try
                Dim b As Byte() = TryCast(PrideTor.Registry.CurrentUser.AppSettings.GetValue(GetRegistryKey()), Byte())
                If b Is Nothing Then Exit Sub
                Dim s As String() = PrideTor.Convert.ByteToString(b).Split(Chr(0))
                If s.Length = 3 Then
                    Bar.Position = CType(CInt(s(0)), Office.MsoBarPosition)
                    Bar.Left = CInt(s(1))
                    Bar.RowIndex = CInt(s(2))
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' A caption button on the bar. Its click goes to ThisApp.Menu.ButtonClick like a ribbon
    ''' button of the same id, so the button passes itself as the ribbon control.
    ''' </summary>
    Friend Class Button
        Implements Office.IRibbonControl

        Private _Parent As Commandbar = Nothing
        Private _Id As String = ""
        Private WithEvents _MsButton As Office.CommandBarButton = Nothing

        ''' <summary>
        ''' CaptionTag and TooltipTag are ThisApp.Menu.GetResource ids; 0 means no text.
        ''' </summary>
        Friend Sub New(ByVal Parent As Commandbar, ByVal Id As String, ByVal BeginGroup As Boolean, ByVal CaptionTag As Integer, ByVal TooltipTag As Integer, ByVal Style As Office.MsoButtonStyle)
            _Parent = Parent
            _Id = Id
            _MsButton = CType(Parent.MsBar.Controls.Add(Office.MsoControlType.msoControlButton, , , , True), Office.CommandBarButton)
            With _MsButton
                .Style = Style
                .Caption = ThisApp.Menu.GetResource(CaptionTag)
                .TooltipText = ThisApp.Menu.GetResource(TooltipTag)
                .BeginGroup = BeginGroup
                ' Office raises Click for every button with the same tag, so the tag names the
                ' window as well.
                .Tag = Id & "." & Parent.Window.Key
            End With
        End Sub

        Private Sub MsButton_Click(ByVal Ctrl As Office.CommandBarButton, ByRef CancelDefault As Boolean) Handles _MsButton.Click
            Try
                ThisApp.Menu.ButtonClick(Me, CancelDefault)
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        Public ReadOnly Property Id() As String Implements Office.IRibbonControl.Id
            Get
                Return _Id
            End Get
        End Property

        ''' <summary>
        ''' The Outlook explorer of the bar, as a ribbon control gives its window.
        ''' </summary>
        Public ReadOnly Property Context() As Object Implements Office.IRibbonControl.Context
            Get
                Return _Parent.Window.MsExplorer
            End Get
        End Property

        Public ReadOnly Property Tag() As String Implements Office.IRibbonControl.Tag
            Get
                Return ""
            End Get
        End Property
    End Class

End Class

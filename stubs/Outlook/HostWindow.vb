' Part of the Outlook stand-in (host program) for running the add-in without Outlook.
' What explorer and inspector windows share: menu, ribbon or toolbars, the dock for custom task
' panes and the status bar.

Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.Outlook

    Friend MustInherit Class HostWindow
        Inherits Form

        Protected ReadOnly App As Application
        Protected ReadOnly MainMenu As New MenuStrip()
        Protected ReadOnly TopArea As New Panel With {.Dock = DockStyle.Top, .Height = 0}
        ''' <summary>The window's own content goes here; task panes dock around it.</summary>
        Protected ReadOnly ContentArea As New Panel With {.Dock = DockStyle.Fill}
        Protected ReadOnly Body As New Panel With {.Dock = DockStyle.Fill}
        Protected ReadOnly Status As New StatusStrip()
        Protected ReadOnly StatusText As New ToolStripStatusLabel()
        Protected Ribbon As RibbonBar
        Private ReadOnly _Panes As New List(Of CustomTaskPane)
        Private _Bars As CommandBars

        Protected Sub New(app As Application)
            Me.App = app
            Font = New Font(FontFamily.GenericSansSerif, 9.0F)
            ContentArea.Controls.Add(Body)
            Status.Items.Add(StatusText)
            Controls.Add(ContentArea)
            Controls.Add(TopArea)
            Controls.Add(MainMenu)
            Controls.Add(Status)
            MainMenuStrip = MainMenu
        End Sub

        ''' <summary>
        ''' Runs an action on this window's thread.
        ''' </summary>
        Friend Sub UI(action As Action)
            If IsHandleCreated AndAlso InvokeRequired Then Invoke(action) Else App.UI(action)
        End Sub

#Region "Ribbon or command bars"

        ''' <summary>
        ''' The Outlook version of the mailbox file decides: from firstRibbonVersion on the ribbon (Home
        ''' tab with the built-in commands plus the add-ins' tabs), below it the command bars as
        ''' toolbars (explorers got the ribbon in Outlook 14, inspectors in 12).
        ''' </summary>
        Protected Sub BuildCommandArea(context As Object, ribbonID As String, bars As CommandBars, builtIns As List(Of BuiltInCommand), homeLabel As String, firstRibbonVersion As Integer)
            If App.MajorVersion < firstRibbonVersion Then
                _Bars = bars
                AddHandler bars.Changed, Sub() UI(AddressOf RenderBars)
                RenderBars()
            Else
                Ribbon = New RibbonBar(context, App.RibbonsFor(ribbonID), builtIns, homeLabel)
                TopArea.Controls.Add(Ribbon)
                TopArea.Height = Ribbon.Height
            End If
        End Sub

        ''' <summary>
        ''' One toolbar per visible command bar, in RowIndex order.
        ''' </summary>
        Private Sub RenderBars()
            If IsDisposed Then Return
            TopArea.SuspendLayout()
            For Each c As Control In TopArea.Controls.Cast(Of Control)().ToArray()
                If TypeOf c Is ToolStrip Then TopArea.Controls.Remove(c) : c.Dispose()
            Next
            For Each bar As CommandBar In _Bars.Cast(Of CommandBar)().Where(Function(b) b.Visible).OrderByDescending(Function(b) b.RowIndex)
                Dim strip As New ToolStrip With {.Dock = DockStyle.Top, .GripStyle = ToolStripGripStyle.Visible, .Text = bar.Name}
                For Each c As CommandBarControl In bar.Controls
                    If Not c.Visible Then Continue For
                    If c.BeginGroup AndAlso strip.Items.Count > 0 Then strip.Items.Add(New ToolStripSeparator())
                    Dim item As New ToolStripButton(c.Caption.Replace("&", "")) With {.Enabled = c.Enabled, .ToolTipText = c.TooltipText}
                    Dim ctl As CommandBarControl = c
                    AddHandler item.Click, Sub() ctl.Execute()
                    strip.Items.Add(item)
                Next
                TopArea.Controls.Add(strip)
            Next
            TopArea.Height = TopArea.Controls.Cast(Of Control)().Sum(Function(c) c.Height)
            TopArea.ResumeLayout()
        End Sub

        ''' <summary>
        ''' The View menu entry that shows and hides the command bars (Office 2003 mode only).
        ''' </summary>
        Protected Function ToolbarsMenu() As ToolStripMenuItem
            Dim m As New ToolStripMenuItem("&Toolbars")
            AddHandler m.DropDownOpening, Sub()
                                              m.DropDownItems.Clear()
                                              If _Bars Is Nothing Then Return
                                              For Each bar As CommandBar In _Bars
                                                  Dim b As CommandBar = bar
                                                  Dim item As New ToolStripMenuItem(b.Name) With {.Checked = b.Visible}
                                                  AddHandler item.Click, Sub()
                                                                             b.Visible = Not b.Visible
                                                                             _Bars.RaiseOnUpdate()
                                                                         End Sub
                                                  m.DropDownItems.Add(item)
                                              Next
                                          End Sub
            Return m
        End Function

#End Region

#Region "Task panes"

        Friend Sub AddPane(pane As CustomTaskPane)
            _Panes.Add(pane)
            LayoutPane(pane)
        End Sub

        Friend Sub RemovePane(pane As CustomTaskPane)
            _Panes.Remove(pane)
            pane.Frame.Detach()
        End Sub

        ''' <summary>
        ''' Docks (or floats) the pane as its DockPosition, Width, Height and Visible say.
        ''' </summary>
        Friend Sub LayoutPane(pane As CustomTaskPane)
            pane.Frame.Place(Me, ContentArea, pane.DockPosition, pane.Visible)
        End Sub

        Protected Sub ClosePanes()
            For Each p As CustomTaskPane In _Panes.ToArray()
                p.Frame.Detach()
            Next
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' The frame around a task pane's control: title bar with a close button, and a splitter to
    ''' resize it against the window content.
    ''' </summary>
    Friend Class TaskPaneFrame
        Inherits Panel

        Private ReadOnly _Pane As CustomTaskPane
        Private ReadOnly _Splitter As New Splitter()
        Private _Float As Form
        Friend PaneWidth As Integer = 300
        Friend PaneHeight As Integer = 200

        Friend Sub New(pane As CustomTaskPane, title As String, content As Control)
            _Pane = pane
            BorderStyle = BorderStyle.FixedSingle
            Dim header As New Panel With {.Dock = DockStyle.Top, .Height = 22, .BackColor = Color.Gainsboro}
            Dim caption As New Label With {.Text = title, .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleLeft}
            Dim close As New Label With {.Text = "X", .Dock = DockStyle.Right, .Width = 22, .TextAlign = ContentAlignment.MiddleCenter, .Cursor = Cursors.Hand}
            AddHandler close.Click, Sub() _Pane.CloseFromUI()
            header.Controls.Add(caption)
            header.Controls.Add(close)
            content.Dock = DockStyle.Fill
            Controls.Add(content)
            Controls.Add(header)
            AddHandler _Splitter.SplitterMoved, Sub()
                                                    If Dock = DockStyle.Left OrElse Dock = DockStyle.Right Then PaneWidth = Width Else PaneHeight = Height
                                                End Sub
        End Sub

        Friend Sub Place(owner As Form, area As Panel, position As MsoCTPDockPosition, visible As Boolean)
            If position = MsoCTPDockPosition.msoCTPDockPositionFloating Then
                If area.Controls.Contains(Me) Then area.Controls.Remove(Me) : area.Controls.Remove(_Splitter)
                If _Float Is Nothing Then
                    _Float = New Form With {.FormBorderStyle = FormBorderStyle.SizableToolWindow, .Text = _Pane.Title, .ShowInTaskbar = False, .Owner = owner}
                    AddHandler _Float.FormClosing, Sub(s, e)
                                                       If e.CloseReason = CloseReason.UserClosing Then e.Cancel = True : _Pane.CloseFromUI()
                                                   End Sub
                End If
                Dock = DockStyle.Fill
                If Not _Float.Controls.Contains(Me) Then _Float.Controls.Add(Me)
                _Float.ClientSize = New Size(PaneWidth, PaneHeight)
                If visible Then _Float.Show() Else _Float.Hide()
                Return
            End If
            If _Float IsNot Nothing Then
                _Float.Controls.Remove(Me)
                _Float.Hide()
            End If
            Dim d As DockStyle
            Select Case position
                Case MsoCTPDockPosition.msoCTPDockPositionLeft : d = DockStyle.Left
                Case MsoCTPDockPosition.msoCTPDockPositionTop : d = DockStyle.Top
                Case MsoCTPDockPosition.msoCTPDockPositionBottom : d = DockStyle.Bottom
                Case Else : d = DockStyle.Right
            End Select
            Dock = d
            _Splitter.Dock = d
            If d = DockStyle.Left OrElse d = DockStyle.Right Then Width = PaneWidth Else Height = PaneHeight
            If Not area.Controls.Contains(Me) Then
                ' The splitter goes in first so the frame docks at the edge and the splitter beside it.
                area.Controls.Add(_Splitter)
                area.Controls.Add(Me)
            End If
            Me.Visible = visible
            _Splitter.Visible = visible
        End Sub

        Friend Sub Detach()
            If Parent IsNot Nothing Then
                Dim p As Control = Parent
                p.Controls.Remove(Me)
                p.Controls.Remove(_Splitter)
            End If
            If _Float IsNot Nothing Then _Float.Dispose() : _Float = Nothing
        End Sub

    End Class

End Namespace

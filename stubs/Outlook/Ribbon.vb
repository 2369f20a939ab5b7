' Part of the Outlook stand-in (host program) for running the add-in without Outlook.
' The ribbon: an add-in's customUI XML (RibbonUI), the control handed to callbacks, and the tab
' strip a window draws from it. Callbacks are called by name on the add-in object.

Imports System.Reflection
Imports System.Xml.Linq
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Core

    ''' <summary>
    ''' One add-in's customUI XML for one ribbon ID; handed to the add-in's onLoad callback.
    ''' </summary>
    Public Class RibbonUI
        Implements IRibbonUI

        ''' <summary>Nothing = all controls, otherwise the id of the control to refresh.</summary>
        Friend Event Invalidated(ByVal controlID As String)
        Friend Event TabActivated(ByVal tabID As String)

        Private ReadOnly _AddIn As Object
        Private ReadOnly _RibbonID As String
        Private ReadOnly _CustomUI As String
        Private ReadOnly _Root As XElement

        Friend Sub New(addIn As Object, ribbonID As String, customUI As String)
            _AddIn = addIn
            _RibbonID = ribbonID
            _CustomUI = If(customUI, "")
            If _CustomUI.Trim().Length > 0 Then _Root = XElement.Parse(_CustomUI)
        End Sub

        Public ReadOnly Property AddIn As Object
            Get
                Return _AddIn
            End Get
        End Property

        Public ReadOnly Property RibbonID As String
            Get
                Return _RibbonID
            End Get
        End Property

        Public ReadOnly Property CustomUI As String
            Get
                Return _CustomUI
            End Get
        End Property

        ''' <summary>
        ''' Name of the onLoad callback of the customUI element ("" when none).
        ''' </summary>
        Public ReadOnly Property OnLoad As String
            Get
                If _Root Is Nothing Then Return ""
                Return If(CStr(_Root.Attribute("onLoad")), "")
            End Get
        End Property

        Friend ReadOnly Property Root As XElement
            Get
                Return _Root
            End Get
        End Property

        ''' <summary>
        ''' The tab elements of the XML.
        ''' </summary>
        Friend Function Tabs() As List(Of XElement)
            If _Root Is Nothing Then Return New List(Of XElement)
            Return _Root.Descendants().Where(Function(e) e.Name.LocalName = "tab").ToList()
        End Function

        ''' <summary>
        ''' The onAction of a repurposed built-in command (&lt;command idMso="Delete" onAction=...&gt;).
        ''' </summary>
        Friend Function CommandAction(idMso As String) As String
            If _Root Is Nothing Then Return ""
            For Each e As XElement In _Root.Descendants()
                If e.Name.LocalName = "command" AndAlso String.Equals(CStr(e.Attribute("idMso")), idMso, StringComparison.OrdinalIgnoreCase) Then
                    Return If(CStr(e.Attribute("onAction")), "")
                End If
            Next
            Return ""
        End Function

        Public Sub Invalidate() Implements IRibbonUI.Invalidate
            RaiseEvent Invalidated(Nothing)
        End Sub

        Public Sub InvalidateControl(ControlID As String) Implements IRibbonUI.InvalidateControl
            RaiseEvent Invalidated(ControlID)
        End Sub

        Public Sub InvalidateControlMso(ControlID As String) Implements IRibbonUI.InvalidateControlMso
            RaiseEvent Invalidated(ControlID)
        End Sub

        Public Sub ActivateTab(ControlID As String) Implements IRibbonUI.ActivateTab
            RaiseEvent TabActivated(ControlID)
        End Sub

        ''' <summary>
        ''' Calls a public method of the add-in by name (as Office calls ribbon callbacks); ByRef
        ''' arguments come back in args.
        ''' </summary>
        Friend Shared Function Invoke(target As Object, name As String, args As Object()) As Object
            Dim m As MethodInfo = target.GetType().GetMethods(BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static).
                FirstOrDefault(Function(x) String.Equals(x.Name, name, StringComparison.OrdinalIgnoreCase) AndAlso x.GetParameters().Length = args.Length)
            If m Is Nothing Then Throw New MissingMethodException(target.GetType().FullName, name)
            Try
                Return m.Invoke(target, args)
            Catch ex As TargetInvocationException
                Throw ex.InnerException
            End Try
        End Function

    End Class

    ''' <summary>
    ''' The control argument of ribbon callbacks.
    ''' </summary>
    Friend Class RibbonControl
        Implements IRibbonControl

        Private ReadOnly _Id As String
        Private ReadOnly _Context As Object
        Private ReadOnly _Tag As String

        Friend Sub New(id As String, context As Object, tag As String)
            _Id = id
            _Context = context
            _Tag = If(tag, "")
        End Sub

        Public ReadOnly Property Id As String Implements IRibbonControl.Id
            Get
                Return _Id
            End Get
        End Property

        Public ReadOnly Property Context As Object Implements IRibbonControl.Context
            Get
                Return _Context
            End Get
        End Property

        Public ReadOnly Property Tag As String Implements IRibbonControl.Tag
            Get
                Return _Tag
            End Get
        End Property

    End Class

End Namespace

Namespace Microsoft.Office.Interop.Outlook

    ''' <summary>
    ''' A built-in command of a window (label and what it does), shown on the Home tab.
    ''' </summary>
    Friend Class BuiltInCommand
        Friend IdMso As String
        Friend Label As String
        Friend Action As Action
        Friend Sub New(idMso As String, label As String, action As Action)
            Me.IdMso = idMso
            Me.Label = label
            Me.Action = action
        End Sub
    End Class

    ''' <summary>
    ''' The ribbon of a window: the Home tab with the window's built-in commands and the tabs of the
    ''' add-ins' customUI XML (labels, images, enabled/visible state and actions by callback).
    ''' </summary>
    Friend Class RibbonBar
        Inherits TabControl

        Private ReadOnly _Context As Object
        Private ReadOnly _Ribbons As List(Of RibbonUI)
        Private ReadOnly _BuiltIns As List(Of BuiltInCommand)
        Private ReadOnly _Home As TabPage
        Private ReadOnly _Bound As New List(Of BoundControl)
        Private ReadOnly _Tips As New ToolTip()

        ''' <summary>
        ''' A drawn ribbon control with its XML element and add-in.
        ''' </summary>
        Private Class BoundControl
            Friend Element As XElement
            Friend Ribbon As RibbonUI
            Friend View As Control
        End Class

        Friend Sub New(context As Object, ribbons As List(Of RibbonUI), builtIns As List(Of BuiltInCommand), homeLabel As String)
            _Context = context
            _Ribbons = ribbons
            _BuiltIns = builtIns
            Dock = DockStyle.Top
            Height = 134
            _Home = New TabPage(homeLabel)
            TabPages.Add(_Home)
            Dim homeFlow As FlowLayoutPanel = NewStrip()
            _Home.Controls.Add(homeFlow)
            Dim group As Panel = NewGroup(homeLabel, homeFlow)
            Dim flow As FlowLayoutPanel = CType(group.Tag, FlowLayoutPanel)
            For Each b As BuiltInCommand In builtIns
                Dim cmd As BuiltInCommand = b
                Dim btn As Button = NewButton(b.Label, Glyph(b.Label, 32), True)
                AddHandler btn.Click, Sub() ExecuteCommand(cmd.IdMso, cmd.Action)
                flow.Controls.Add(btn)
            Next
            For Each r As RibbonUI In ribbons
                Dim ribbon As RibbonUI = r
                AddHandler r.Invalidated, Sub(id) BeginInvokeIfNeeded(Sub() RefreshControls(ribbon, id))
                AddHandler r.TabActivated, Sub(id) BeginInvokeIfNeeded(Sub() ActivateTab(id))
                For Each tabElement As XElement In r.Tabs()
                    BuildTab(r, tabElement, homeFlow)
                Next
            Next
            RefreshControls(Nothing, Nothing)
        End Sub

        Private Sub BeginInvokeIfNeeded(a As Action)
            If IsHandleCreated AndAlso InvokeRequired Then BeginInvoke(a) Else a()
        End Sub

#Region "Commands"

        ''' <summary>
        ''' Runs a built-in command: a repurposing add-in's onAction comes first and may cancel the
        ''' built-in behaviour through its ByRef cancelDefault argument.
        ''' </summary>
        Friend Sub ExecuteCommand(idMso As String, builtIn As Action)
            For Each r As RibbonUI In _Ribbons
                Dim name As String = r.CommandAction(idMso)
                If name.Length = 0 Then Continue For
                Dim args As Object() = {New RibbonControl(idMso, _Context, ""), False}
                Try
                    RibbonUI.Invoke(r.AddIn, name, args)
                Catch ex As Exception
                    MessageBox.Show(ex.Message, "Add-in error")
                End Try
                If CBool(args(1)) Then Return
            Next
            If builtIn IsNot Nothing Then builtIn()
        End Sub

#End Region

#Region "Building"

        Private Sub BuildTab(r As RibbonUI, tabElement As XElement, homeFlow As FlowLayoutPanel)
            Dim flow As FlowLayoutPanel
            Dim page As TabPage = Nothing
            If tabElement.Attribute("idMso") IsNot Nothing Then
                flow = homeFlow
            Else
                page = New TabPage()
                flow = NewStrip()
                page.Controls.Add(flow)
                TabPages.Add(page)
                _Bound.Add(New BoundControl With {.Element = tabElement, .Ribbon = r, .View = page})
            End If
            For Each g As XElement In tabElement.Elements().Where(Function(e) e.Name.LocalName = "group")
                Dim group As Panel = NewGroup("", flow)
                _Bound.Add(New BoundControl With {.Element = g, .Ribbon = r, .View = group})
                Dim inner As FlowLayoutPanel = CType(group.Tag, FlowLayoutPanel)
                ' Normal-size buttons stand in columns of three, as on Office's ribbon.
                Dim column As FlowLayoutPanel = Nothing
                For Each c As XElement In g.Elements()
                    Select Case c.Name.LocalName
                        Case "button"
                            Dim large As Boolean = String.Equals(CStr(c.Attribute("size")), "large", StringComparison.OrdinalIgnoreCase)
                            Dim btn As Button = NewButton("", Nothing, large)
                            Dim element As XElement = c
                            Dim ribbon As RibbonUI = r
                            AddHandler btn.Click, Sub() OnButton(ribbon, element)
                            If large Then
                                inner.Controls.Add(btn)
                                column = Nothing
                            Else
                                If column Is Nothing OrElse column.Controls.Count = 3 Then
                                    column = New FlowLayoutPanel With {.FlowDirection = FlowDirection.TopDown, .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink, .WrapContents = False, .Margin = New Padding(0)}
                                    inner.Controls.Add(column)
                                End If
                                column.Controls.Add(btn)
                            End If
                            _Bound.Add(New BoundControl With {.Element = c, .Ribbon = r, .View = btn})
                        Case "separator"
                            inner.Controls.Add(New Label With {.Width = 2, .Height = 64, .BorderStyle = BorderStyle.Fixed3D, .Margin = New Padding(4, 2, 4, 2)})
                            column = Nothing
                    End Select
                Next
            Next
        End Sub

        Private Sub OnButton(r As RibbonUI, e As XElement)
            Dim action As String = CStr(e.Attribute("onAction"))
            If String.IsNullOrEmpty(action) Then Return
            Try
                RibbonUI.Invoke(r.AddIn, action, New Object() {NewControl(e)})
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Add-in error")
            End Try
        End Sub

        Private Function NewControl(e As XElement) As RibbonControl
            Return New RibbonControl(If(CStr(e.Attribute("id")), If(CStr(e.Attribute("idMso")), "")), _Context, CStr(e.Attribute("tag")))
        End Function

        ''' <summary>
        ''' Reads labels, images, screentips, enabled and visible state again (all, or one control).
        ''' </summary>
        Private Sub RefreshControls(ribbon As RibbonUI, controlID As String)
            For Each b As BoundControl In _Bound
                If ribbon IsNot Nothing AndAlso b.Ribbon IsNot ribbon Then Continue For
                If controlID IsNot Nothing AndAlso Not String.Equals(CStr(b.Element.Attribute("id")), controlID, StringComparison.Ordinal) Then Continue For
                Dim label As String = CStr(Value(b, "label", ""))
                Dim visible As Boolean = CBool(Value(b, "visible", True))
                If TypeOf b.View Is TabPage Then
                    b.View.Text = label
                    If Not visible AndAlso TabPages.Contains(CType(b.View, TabPage)) Then TabPages.Remove(CType(b.View, TabPage))
                    If visible AndAlso Not TabPages.Contains(CType(b.View, TabPage)) Then TabPages.Add(CType(b.View, TabPage))
                ElseIf TypeOf b.View Is Button Then
                    Dim btn As Button = CType(b.View, Button)
                    btn.Text = label
                    btn.Enabled = CBool(Value(b, "enabled", True))
                    btn.Visible = visible
                    Dim large As Boolean = btn.Height > 40
                    btn.Image = ImageOf(b, If(large, 32, 16))
                    _Tips.SetToolTip(btn, CStr(Value(b, "screentip", "")))
                Else
                    b.View.Controls.OfType(Of Label)().First().Text = label
                    b.View.Visible = visible
                End If
            Next
        End Sub

        ''' <summary>
        ''' An attribute, or the result of its get... callback (getLabel for label, ...).
        ''' </summary>
        Private Function Value(b As BoundControl, name As String, def As Object) As Object
            Dim e As XElement = b.Element
            Dim callback As String = CStr(e.Attribute("get" & Char.ToUpperInvariant(name(0)) & name.Substring(1)))
            If Not String.IsNullOrEmpty(callback) Then
                Try
                    Dim result As Object = RibbonUI.Invoke(b.Ribbon.AddIn, callback, New Object() {NewControl(e)})
                    If result IsNot Nothing Then
                        If TypeOf def Is Boolean Then Return CBool(result)
                        Return CStr(result)
                    End If
                Catch ex As Exception
                    System.Diagnostics.Trace.WriteLine(ex.ToString())
                End Try
                Return def
            End If
            Dim a As XAttribute = e.Attribute(name)
            If a Is Nothing Then Return def
            If TypeOf def Is Boolean Then Return String.Equals(a.Value, "true", StringComparison.OrdinalIgnoreCase) OrElse a.Value = "1"
            Return a.Value
        End Function

        Private Function ImageOf(b As BoundControl, size As Integer) As Image
            Dim e As XElement = b.Element
            Dim callback As String = CStr(e.Attribute("getImage"))
            If Not String.IsNullOrEmpty(callback) Then
                Try
                    Dim img As Image = TryCast(RibbonUI.Invoke(b.Ribbon.AddIn, callback, New Object() {NewControl(e)}), Image)
                    If img IsNot Nothing Then Return New Bitmap(img, size, size)
                Catch ex As Exception
                    System.Diagnostics.Trace.WriteLine(ex.ToString())
                End Try
            End If
            Dim name As String = CStr(e.Attribute("image"))
            Dim loader As String = If(b.Ribbon.Root Is Nothing, Nothing, CStr(b.Ribbon.Root.Attribute("loadImage")))
            If Not String.IsNullOrEmpty(name) AndAlso Not String.IsNullOrEmpty(loader) Then
                Try
                    Dim img As Image = TryCast(RibbonUI.Invoke(b.Ribbon.AddIn, loader, New Object() {name}), Image)
                    If img IsNot Nothing Then Return New Bitmap(img, size, size)
                Catch ex As Exception
                    System.Diagnostics.Trace.WriteLine(ex.ToString())
                End Try
            End If
            Dim mso As String = CStr(e.Attribute("imageMso"))
            If Not String.IsNullOrEmpty(mso) Then Return Glyph(mso, size)
            Return Nothing
        End Function

        Private Sub ActivateTab(id As String)
            For Each b As BoundControl In _Bound
                If TypeOf b.View Is TabPage AndAlso String.Equals(CStr(b.Element.Attribute("id")), id, StringComparison.Ordinal) Then
                    If TabPages.Contains(CType(b.View, TabPage)) Then SelectedTab = CType(b.View, TabPage)
                End If
            Next
        End Sub

#End Region

#Region "Drawing"

        Private Shared Function NewStrip() As FlowLayoutPanel
            Return New FlowLayoutPanel With {.Dock = DockStyle.Fill, .WrapContents = False, .AutoScroll = True, .BackColor = Color.WhiteSmoke}
        End Function

        ''' <summary>
        ''' A group: its controls in a row, its label below; group.Tag is the row.
        ''' </summary>
        Private Shared Function NewGroup(label As String, parent As FlowLayoutPanel) As Panel
            Dim g As New FlowLayoutPanel With {.FlowDirection = FlowDirection.TopDown, .WrapContents = False, .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink, .Margin = New Padding(2, 2, 6, 2), .BorderStyle = BorderStyle.FixedSingle}
            Dim row As New FlowLayoutPanel With {.AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink, .WrapContents = False, .Margin = New Padding(0), .MinimumSize = New Size(0, 66)}
            Dim caption As New Label With {.Text = label, .AutoSize = True, .ForeColor = Color.DimGray, .Margin = New Padding(3, 0, 3, 2)}
            g.Controls.Add(row)
            g.Controls.Add(caption)
            g.Tag = row
            parent.Controls.Add(g)
            Return g
        End Function

        Private Shared Function NewButton(text As String, image As Image, large As Boolean) As Button
            Dim b As New Button With {.Text = text, .Image = image, .FlatStyle = FlatStyle.Flat, .Margin = New Padding(1)}
            b.FlatAppearance.BorderSize = 0
            If large Then
                b.Size = New Size(72, 64)
                b.TextImageRelation = TextImageRelation.ImageAboveText
            Else
                b.AutoSize = True
                b.Height = 22
                b.TextImageRelation = TextImageRelation.ImageBeforeText
                b.TextAlign = ContentAlignment.MiddleLeft
            End If
            Return b
        End Function

        ''' <summary>
        ''' Stand-in for Office's built-in images: a coloured tile with the initial of the image name.
        ''' </summary>
        Friend Shared Function Glyph(name As String, size As Integer) As Image
            Dim bmp As New Bitmap(size, size)
            Dim hue As Integer = Math.Abs(name.GetHashCode()) Mod 6
            Dim colors As Color() = {Color.SteelBlue, Color.SeaGreen, Color.DarkOrange, Color.MediumPurple, Color.IndianRed, Color.Teal}
            Using g As Graphics = Graphics.FromImage(bmp)
                g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                Using br As New SolidBrush(colors(hue))
                    g.FillRectangle(br, 1, 1, size - 2, size - 2)
                End Using
                Using f As New Font(FontFamily.GenericSansSerif, CSng(size * 0.45), FontStyle.Bold, GraphicsUnit.Pixel)
                    Dim sf As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
                    g.DrawString(name.Substring(0, 1).ToUpperInvariant(), f, Brushes.White, New RectangleF(0, 0, size, size), sf)
                End Using
            End Using
            Return bmp
        End Function

#End Region

    End Class

End Namespace

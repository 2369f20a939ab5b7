Imports System.Reflection
Imports System.Windows.Forms
Imports CategoryManager
Imports Microsoft.Office.Core
Imports WinApp = System.Windows.Forms.Application

''' <summary>What the tests use to drive the add-in's windows: dialogs, controls, messages, ribbon controls.</summary>
Friend Module TestUi

    ''' <summary>What a message box shows (Mono's message box keeps it in a field), else the title.</summary>
    Friend Function DialogText(f As Form) As String
        Dim field = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Return If(field Is Nothing, f.Text, CStr(field.GetValue(f)))
    End Function

    ''' <summary>
    ''' Runs a call that opens modal dialogs; a timer inside their message loop hands each new top
    ''' dialog to the next handler. A handler's failure, dialogs left over, or open after 30 s, are
    ''' closed and fail the test.
    ''' </summary>
    Friend Sub WithDialogs(action As System.Action, ParamArray handlers() As System.Action(Of Form))
        Dim before = WinApp.OpenForms.Cast(Of Form).ToList()
        Dim last As Form = Nothing, index As Integer = 0
        Dim extra As New List(Of String)
        Dim failure As Exception = Nothing
        Dim deadline As Date = Now.AddSeconds(30)
        Dim t As New Timer With {.Interval = 150}
        AddHandler t.Tick, Sub()
                               Dim top = WinApp.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Visible AndAlso Not before.Contains(f))
                               If top Is Nothing OrElse top Is last Then
                                   If top IsNot Nothing AndAlso Now > deadline Then top.Close()
                                   Return
                               End If
                               last = top
                               If index >= handlers.Length OrElse failure IsNot Nothing Then
                                   extra.Add(top.GetType().Name & ": " & DialogText(top))
                                   top.Close()
                                   Return
                               End If
                               Dim h = handlers(index)
                               index += 1
                               top.BeginInvoke(Sub()
                                                   Try
                                                       h(top)
                                                   Catch ex As Exception
                                                       failure = ex
                                                       top.Close()
                                                   End Try
                                               End Sub)
                           End Sub
        t.Start()
        Try
            action()
        Finally
            t.Stop()
            t.Dispose()
        End Try
        If failure IsNot Nothing Then Throw New Exception("in a dialog: " & failure.Message, failure)
        Assert.Empty(extra)
        Assert.Equal(handlers.Length, index)
    End Sub

    Friend Class RibbonButton
        Implements IRibbonControl
        Private ReadOnly _Id As String
        Private ReadOnly _Context As Object
        Friend Sub New(id As String, Optional context As Object = Nothing)
            _Id = id
            _Context = context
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
                Return ""
            End Get
        End Property
    End Class

    ''' <summary>A button of the add-in's ribbon tab, as Outlook calls its onAction.</summary>
    Friend Sub Click(host As AddinHost, id As String)
        CType(host.AddIn, Connect).MyButtonClick(New RibbonButton(id))
    End Sub

    ''' <summary>Clicks a button of a window's ribbon by its label, on its tab.</summary>
    Friend Sub ClickRibbon(window As Form, label As String)
        Dim b As Button = AllControls(window).OfType(Of Button)().First(Function(x) x.Text = label)
        Dim page As Control = b
        Do Until TypeOf page Is TabPage
            page = page.Parent
        Loop
        CType(page.Parent, TabControl).SelectedTab = CType(page, TabPage)
        b.PerformClick()
        Pump()
    End Sub

    ''' <summary>Selects the items of these subjects in an explorer's list, as a click and Ctrl+clicks do.</summary>
    Friend Sub SelectItems(window As Form, ParamArray subjects As String())
        Dim list As ListView = AllControls(window).OfType(Of ListView)().First()
        For Each li As ListViewItem In list.Items
            li.Selected = subjects.Contains(li.Text)
        Next
        Pump()
    End Sub

    ''' <summary>A key pressed on a control (its KeyDown as Windows Forms raises it).</summary>
    Friend Sub Press(c As Control, key As Keys)
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(c, New Object() {New KeyEventArgs(key)})
        Pump()
    End Sub

    ''' <summary>Pumps messages (the add-in's timers run on them) until the condition holds.</summary>
    Friend Function WaitFor(condition As Func(Of Boolean), Optional seconds As Integer = 40) As Boolean
        Dim deadline As Date = Now.AddSeconds(seconds)
        Do Until condition()
            If Now > deadline Then Return False
            WinApp.DoEvents()
            Threading.Thread.Sleep(50)
        Loop
        Return True
    End Function

    Friend Function TextOf(f As Form) As String
        Dim parts As New List(Of String) From {f.Text}
        parts.AddRange(AllControls(f).Select(Function(c) c.Text))
        For Each fi As FieldInfo In f.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
            If fi.FieldType Is GetType(String) AndAlso fi.DeclaringType IsNot GetType(Control) Then parts.Add(CStr(fi.GetValue(f)))
        Next
        Return String.Join(vbLf, parts.Where(Function(p) Not String.IsNullOrEmpty(p)))
    End Function

    Friend Function AllControls(parent As Control) As IEnumerable(Of Control)
        Dim result As New List(Of Control)
        For Each c As Control In parent.Controls
            result.Add(c)
            result.AddRange(AllControls(c))
        Next
        Return result
    End Function

    Friend Sub Pump(Optional ms As Integer = 200)
        Dim sw As Stopwatch = Stopwatch.StartNew()
        Do
            WinApp.DoEvents()
            Threading.Thread.Sleep(5)
        Loop While sw.ElapsedMilliseconds < ms
    End Sub

End Module

' Wraps a few Win32 window calls, and fills form captions, tooltips, menu texts, grid headers and
' combo lists from numbered resources supplied by an IControlResource. Controls reads numeric ids
' straight from Tag strings. ControlsTT expects ControlDescription or GridColDescription objects
' in the tags and also sets tooltips. In both, LabelControls starts at F.Formular, labels the
' form, then walks its control tree recursively, handing grids, combo boxes and strips to their
' own routines. Exceptions are caught inside each routine, so a failure ends only that routine's
' loop.
Imports SW = System.Windows
Imports WF = System.Windows.Forms
Imports C1.Win.C1FlexGrid.Classic

Partial Class PrideTor

  Partial Friend Class Window
    ''' <summary>
    ''' Passing this as the target window makes WinIniChange send its message to all top-level
    ''' windows.
    ''' </summary>
    Friend Const HWND_BROADCAST As Integer = &HFFFF

    ''' <summary>
    ''' Fields are kept in the Win32 RECT order of left, top, right and bottom; reordering them
    ''' would change the memory layout that native calls see.
    ''' </summary>
    Friend Structure RECT
      Dim Left As Integer
      Dim Top As Integer
      Dim Right As Integer
      Dim Bottom As Integer
    End Structure
    ''' <summary>
    ''' Holds two integers in x, y order, matching the Win32 POINT layout.
    ''' </summary>
    Friend Structure POINTAPI
      Dim x As Integer
      Dim y As Integer
    End Structure

    ''' <summary>
    ''' The wrappers below call SetWindowPosA with zero position and size, and differ only in the
    ''' insert-after value and the flag value they pass; this one discards the result, the others
    ''' return it.
    ''' </summary>
    Friend Shared Sub SetWindowTop(ByVal hWnd As Integer)
      SetWindowPosA(hWnd, 0, 0, 0, 0, 0, 83)
    End Sub
    Friend Shared Function SetWindowTopMostActivate(ByVal hWnd As Integer) As Integer
      Return SetWindowPosA(hWnd, -1, 0, 0, 0, 0, 67)
    End Function
    Friend Shared Function SetWindowTopMostNoActivate(ByVal hWnd As Integer) As Integer
      Return SetWindowPosA(hWnd, -1, 0, 0, 0, 0, 83)
    End Function
    Friend Shared Function SetWindowHide(ByVal hWnd As Integer) As Integer
      Return SetWindowPosA(hWnd, -2, 0, 0, 0, 0, 147)
    End Function
    ''' <summary>
    ''' Passes the fixed index -8 to SetWindowLongEx together with the owner handle, and returns its
    ''' result unchanged.
    ''' </summary>
    Friend Shared Function SetWindowOwner(ByVal hWnd As Integer, ByVal hwndOwner As Integer) As Integer
      Return SetWindowLongEx(hWnd, -8, hwndOwner)
    End Function
    ''' <summary>
    ''' Plain pass-through for callers that need their own insert-after handle, position, size and
    ''' flags.
    ''' </summary>
    Friend Shared Function SetWindowPos(ByVal hWnd As Integer, ByVal hWndInsertAfter As Integer, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer
      Return SetWindowPosA(hWnd, hWndInsertAfter, x, y, cx, cy, wFlags)
    End Function
    Friend Shared Sub Sleep(ByVal dwMilliseconds As Integer)
      SleepA(dwMilliseconds)
    End Sub
    ''' <summary>
    ''' A zero handle means no specific window and is replaced by HWND_BROADCAST. The text gets an
    ''' explicit trailing Chr(0) so the native side receives a null-terminated string, and the
    ''' call's result is returned as is.
    ''' </summary>
    Friend Shared Function WinIniChange(ByVal hWnd As Integer) As Integer
      If hWnd = 0 Then hWnd = HWND_BROADCAST
      ' Get the sys to refresh his environm. settings:
      Return SendMessageByRefStringA(hWnd, 26, 0, "AddSigToReplyNote" & Chr(0))
    End Function

  End Class

  Friend Class Controls

    ''' <summary>
    ''' Tags here are plain strings holding one resource id; a missing or non-numeric tag becomes 0
    ''' through GetTagValue. Text is replaced only when the looked-up string is non-empty, so
    ''' otherwise the designer text stays. Grids are matched by run-time type name and get column
    ''' headers instead of a caption. An exception anywhere ends the whole pass silently and leaves
    ''' later controls untouched.
    ''' </summary>
    Friend Shared Sub LabelControls(ByVal F As IControlResource)
      Dim ctl As WF.Control
      Dim frm As WF.Form = F.Formular
      Try
        Dim s As String = F.GetResource(GetTagValue(CStr(frm.Tag)))
        If s.Length > 0 Then frm.Text = s
        For Each ctl In frm.Controls
          If TypeName(ctl) <> "C1FlexGridClassic" Then
            s = F.GetResource(GetTagValue(CStr(ctl.Tag)))
            If s.Length > 0 Then ctl.Text = s
            ' Child containers are labelled by the recursive LabelControl, which applies the same
            ' rules one level down.
            If ctl.Controls.Count <> 0 Then LabelControl(F, ctl.Controls)
          Else
            LabelGridColumns(F, ctl)
          End If
        Next
      Catch ex As Exception
      End Try
    End Sub

    ''' <summary>
    ''' Applies the same per-control rules as LabelControls without a form caption, and recurses as
    ''' long as a control has children.
    ''' </summary>
    Private Shared Sub LabelControl(ByVal F As IControlResource, ByVal Controls As WF.Control.ControlCollection)
      Dim ctl As WF.Control
      Dim s As String
      Try
        For Each ctl In Controls
          If TypeName(ctl) <> "C1FlexGridClassic" Then
            s = F.GetResource(GetTagValue(CStr(ctl.Tag)))
            If s.Length > 0 Then ctl.Text = s
            If ctl.Controls.Count <> 0 Then LabelControl(F, ctl.Controls)
          Else
            LabelGridColumns(F, ctl)
          End If
        Next
      Catch ex As Exception
      End Try
    End Sub

    ''' <summary>
    ''' fg is late-bound, so any object with Tag and TextMatrix works. The tag is a comma list of
    ''' ids, one per column, written into header row 0; for example "12,,15" sets columns 0 and 2
    ''' and leaves column 1 untouched, because the empty entry is not numeric.
    ''' </summary>
    Friend Shared Sub LabelGridColumns(ByVal F As IControlResource, ByVal fg As Object)
      Try
        Dim sTag As String = CStr(fg.Tag)
        If sTag IsNot Nothing Then
          Dim ar() As String = sTag.Split(","c)
          For i As Integer = 0 To ar.Length - 1
            If IsNumeric(ar(i)) Then
              fg.TextMatrix(0, i) = F.GetResource(CInt(ar(i)))
            End If
          Next
        End If
      Catch ex As Exception
      End Try
    End Sub

    ''' <summary>
    ''' Items are appended and never cleared, so labelling the same box twice adds every entry
    ''' again. "0" adds an empty item and non-numeric entries are skipped, so "0,12,x,15" gives
    ''' three items: empty, resource 12 and resource 15.
    ''' </summary>
    Friend Shared Sub LabelCombobox(ByVal F As IControlResource, ByVal c As WF.ComboBox)
      Try
        Dim sTag As String = CStr(c.Tag)
        If sTag IsNot Nothing Then
          Dim ar() As String = sTag.Split(","c)
          For i As Integer = 0 To ar.Length - 1
            If ar(i) = "0" Then
              c.Items.Add("")
            ElseIf IsNumeric(ar(i)) Then
              c.Items.Add(F.GetResource(CInt(ar(i))))
            End If
          Next
        End If
      Catch ex As Exception
      End Try
    End Sub

    ''' <summary>
    ''' Builds a pipe-separated ColComboList for one grid column. "0" becomes a single space,
    ''' numeric ids become resource text, and any other entry stays as literal text, so "0,12,Yes"
    ''' yields " |&lt;text 12&gt;|Yes". A Nothing tag leaves the column's list as it is.
    ''' </summary>
    Friend Shared Sub LabelGridCombo(ByVal F As IControlResource, ByVal fg As Object, ByVal Col As Integer, ByVal Tag As String)
      Dim ar() As String
      Dim s As String
      If Tag IsNot Nothing Then
        Try
          ar = Tag.Split(","c)
          For i As Integer = 0 To ar.Length - 1
            If ar(i) = "0" Then
              ar(i) = " "
            ElseIf IsNumeric(ar(i)) Then
              ar(i) = F.GetResource(CInt(ar(i)))
            End If
          Next
          s = String.Join("|", ar)
          fg.ColComboList(Col) = s
        Catch ex As Exception
        End Try
      End If
    End Sub

    ''' <summary>
    ''' IsNumeric is False for Nothing and for empty strings, so untagged controls map to id 0.
    ''' </summary>
    Private Shared Function GetTagValue(ByVal Value As String) As Integer
      If IsNumeric(Value) Then
        Return CInt(Value)
      Else
        Return 0
      End If
    End Function

  End Class

  Friend Class ControlsTT
    'http://msdn.microsoft.com/en-us/library/vstudio/system.windows.forms.tooltip%28v=vs.95%29.aspx
    Friend Class ControlDescription
      Friend Caption As Integer = 0
      Friend CaptionParams() As String
      Friend ToolTip As Integer = 0
      Friend Sub New(ByVal sCaption As Integer)
        Caption = sCaption
      End Sub
      Friend Sub New(ByVal sCaption As Integer, ByVal sToolTip As Integer)
        Caption = sCaption
        ToolTip = sToolTip
      End Sub
      Friend Sub New(ByVal sCaption As Integer, ByVal sToolTip As Integer, ByVal ParamArray ar() As String)
        Caption = sCaption
        ToolTip = sToolTip
        CaptionParams = ar
      End Sub
    End Class
    ''' <summary>
    ''' Used for grids, combo boxes and checked list boxes: one tooltip id for the whole control,
    ''' plus one caption id per grid column or list item, in order.
    ''' </summary>
    Friend Class GridColDescription
      Friend Caption() As Integer
      Friend ToolTip As Integer
      ''' <summary>
      ''' The tooltip id comes first because the captions are a ParamArray; with no captions,
      ''' Caption is an empty array, not Nothing.
      ''' </summary>
      Friend Sub New(ByVal sToolTip As Integer, ByVal ParamArray sCaption() As Integer)
        Caption = sCaption
        ToolTip = sToolTip
      End Sub
    End Class

    ''' <summary>
    ''' The form's Tag is read as a ControlDescription; Nothing skips the caption but the controls
    ''' are still labelled. A Tag of another type makes DirectCast throw, which is caught here
    ''' before any child is labelled.
    ''' </summary>
    Friend Shared Sub LabelControls(ByVal F As IControlResource, ByVal tp As WF.ToolTip)
      Try
        Dim cd As ControlDescription
        Dim frm As WF.Form = F.Formular
        cd = DirectCast(frm.Tag, ControlDescription)
        If cd IsNot Nothing Then
          Dim s As String
          If cd.Caption <> 0 Then
            s = F.GetResource(cd.Caption)
            If cd.CaptionParams Is Nothing Then
              frm.Text = s
            Else
              frm.Text = String.Format(s, cd.CaptionParams)
            End If
          Else
            ' Caption id 0 clears the text instead of leaving it.
            frm.Text = ""
          End If
        End If
        LabelControl(F, frm.Controls, tp)
      Catch ex As Exception
      End Try
    End Sub

    ''' <summary>
    ''' Entry point for a user control's own collection, which has no form caption to set.
    ''' </summary>
    Friend Shared Sub LabelUserControl(ByVal F As IControlResource, ByVal Controls As WF.Control.ControlCollection, ByVal tp As WF.ToolTip)
      Try
        LabelControl(F, Controls, tp)
      Catch ex As Exception
      End Try
    End Sub

    ''' <summary>
    ''' The menu's tooltip id only acts as a switch: any non-zero value turns on item tooltips,
    ''' while each item's tooltip text comes from its own tag in LabelMenuStrip.
    ''' </summary>
    Friend Shared Sub LabelContextMenu(ByVal F As IControlResource, ByVal ms As WF.ContextMenuStrip)
      Dim cd As ControlDescription
      Dim s As String
      Try
        cd = Nothing
        s = ""
        cd = DirectCast(ms.Tag, ControlDescription)
        If cd IsNot Nothing Then
          If cd.Caption <> 0 Then
            s = F.GetResource(cd.Caption)
            If cd.CaptionParams Is Nothing Then
              ms.Text = s
            Else
              ms.Text = String.Format(s, cd.CaptionParams)
            End If
          Else
            ms.Text = ""
          End If
          If cd.ToolTip <> 0 Then ms.ShowItemToolTips = True
        End If
        If ms.Items.Count > 0 Then LabelMenuStrip(F, ms.Items)
      Catch ex As Exception
      End Try
    End Sub

    ''' <summary>
    ''' Dispatches each control by its run-time type name, so a derived class with a different name
    ''' falls to Case Else. Combo boxes and grids expect a GridColDescription tag, and all other
    ''' controls a ControlDescription. A tag of another type throws and ends this collection's loop;
    ''' this routine logs the error through Log.WriteMsg.
    ''' </summary>
    Private Shared Sub LabelControl(ByVal F As IControlResource, ByVal Controls As WF.Control.ControlCollection, ByVal tp As WF.ToolTip)
      Dim ctl As WF.Control
      Dim cd As ControlDescription
      Dim sType As String
      Dim isMenu, isTool As Boolean
      Dim ms As WF.MenuStrip
      Dim s As String
      Dim ts As WF.ToolStrip
      Try
        ctl = Nothing
        ts = Nothing
        ms = Nothing
        cd = Nothing
        s = ""
        sType = ""
        For Each ctl In Controls
          sType = TypeName(ctl)
          isMenu = (sType = "MenuStrip")
          isTool = (sType = "ToolStrip")
          Select Case sType
            Case "ComboBox"
              LabelComboBox(F, DirectCast(ctl, WF.ComboBox), tp)
            Case "C1FlexGridClassic"
              LabelGridColumns(F, ctl, tp)
            Case Else
              cd = DirectCast(ctl.Tag, ControlDescription)
              ' ms and ts are read only when isMenu or isTool is set for the same control, so
              ' values left from earlier iterations are not used.
              If isMenu Then
                ms = DirectCast(ctl, WF.MenuStrip)
              ElseIf isTool Then
                ts = DirectCast(ctl, WF.ToolStrip)
              End If
              If cd IsNot Nothing Then
                If cd.Caption <> 0 Then
                  s = F.GetResource(cd.Caption)
                  If cd.CaptionParams Is Nothing Then
                    ctl.Text = s
                  Else
                    ctl.Text = String.Format(s, cd.CaptionParams)
                  End If
                Else
                  ctl.Text = ""
                End If
                If cd.ToolTip <> 0 Then tp.SetToolTip(ctl, F.GetResource(cd.ToolTip))
              End If
              ' Menu and tool strips are walked through their Items rather than Controls; every
              ' other control recurses into its children with the same tooltip object.
              If isMenu Then
                If ms.Items.Count > 0 Then LabelMenuStrip(F, ms.Items)
              ElseIf isTool Then
                If ts.Items.Count > 0 Then LabelToolStrip(F, ts.Items)
              ElseIf ctl.Controls.Count <> 0 Then
                LabelControl(F, ctl.Controls, tp)
              End If
          End Select
        Next
      Catch ex As Exception
        Log.WriteMsg(ex)
      End Try
    End Sub

    ''' <summary>
    ''' A tagged item with tooltip id 0 gets its tooltip text cleared, whereas a plain control keeps
    ''' whatever tooltip it already had.
    ''' </summary>
    Private Shared Sub LabelToolStrip(ByVal F As IControlResource, ByVal Controls As WF.ToolStripItemCollection)
      Dim itm As WF.ToolStripItem
      Dim cb As WF.ToolStripComboBox
      Dim cd As ControlDescription
      Dim ddb As WF.ToolStripDropDownButton
      Dim ddi As WF.ToolStripDropDownItem
      Dim s As String
      Try
        ddb = Nothing
        ddi = Nothing
        cb = Nothing
        s = ""
        For Each itm In Controls
          cd = DirectCast(itm.Tag, ControlDescription)
          If cd IsNot Nothing Then
            If cd.Caption <> 0 Then
              s = F.GetResource(cd.Caption)
              If cd.CaptionParams Is Nothing Then
                itm.Text = s
              Else
                itm.Text = String.Format(s, cd.CaptionParams)
              End If
            Else
              itm.Text = ""
            End If
            If cd.ToolTip <> 0 Then
              itm.ToolTipText = F.GetResource(cd.ToolTip)
            Else
              itm.ToolTipText = ""
            End If
          End If
          ' ToolStripDropDownButton derives from ToolStripDropDownItem, so this test catches it
          ' before the next one; both branches recurse into the drop-down items the same way.
          If TypeOf itm Is WF.ToolStripDropDownButton Then
            ddb = DirectCast(itm, WF.ToolStripDropDownButton)
            If ddb.HasDropDownItems Then LabelToolStrip(F, ddb.DropDownItems)
          ElseIf TypeOf itm Is WF.ToolStripDropDownItem Then
            ddi = DirectCast(itm, WF.ToolStripDropDownItem)
            If ddi.HasDropDownItems Then LabelToolStrip(F, ddi.DropDownItems)
          ElseIf TypeOf itm Is WF.ToolStripComboBox Then
            cb = DirectCast(itm, WF.ToolStripComboBox)
            ' No ToolTip is passed, so LabelComboBox fills the items but sets no tooltip.
            LabelComboBox(F, cb.ComboBox, Nothing)
          End If
        Next
      Catch ex As Exception
        Log.WriteMsg(ex)
      End Try
    End Sub

    ''' <summary>
    ''' Walks by index and handles only ToolStripMenuItem entries; separators and other item types
    ''' are skipped, and their drop-downs are not visited.
    ''' </summary>
    Private Shared Sub LabelMenuStrip(ByVal F As IControlResource, ByVal Controls As WF.ToolStripItemCollection)
      Dim mi As WF.ToolStripMenuItem
      Dim cd As ControlDescription
      Dim s As String
      Dim i As Integer
      Try
        s = ""
        For i = 0 To Controls.Count - 1
          If TypeOf Controls(i) Is WF.ToolStripMenuItem Then
            mi = DirectCast(Controls(i), WF.ToolStripMenuItem)
            cd = DirectCast(mi.Tag, ControlDescription)
            If cd IsNot Nothing Then
              If cd.Caption <> 0 Then
                s = F.GetResource(cd.Caption)
                If cd.CaptionParams Is Nothing Then
                  mi.Text = s
                Else
                  mi.Text = String.Format(s, cd.CaptionParams)
                End If
              Else
                mi.Text = ""
              End If
              If cd.ToolTip <> 0 Then
                mi.ToolTipText = F.GetResource(cd.ToolTip)
              Else
                mi.ToolTipText = ""
              End If
            End If
            If mi.HasDropDownItems Then LabelMenuStrip(F, mi.DropDownItems)
          End If
        Next
      Catch ex As Exception
        Log.WriteMsg(ex)
      End Try
    End Sub

    ''' <summary>
    ''' Caption id 0 leaves that column header unchanged. The tooltip applies to the whole grid,
    ''' which is cast to WF.Control for SetToolTip. A tag that is not a GridColDescription makes
    ''' CType throw; the exception is caught and the grid stays as it was.
    ''' </summary>
    Friend Shared Sub LabelGridColumns(ByVal F As IControlResource, ByVal fg As Object, ByVal tp As WF.ToolTip)
      Dim gd As GridColDescription
      Dim i As Integer
      Try
        gd = CType(fg.Tag, GridColDescription)
        If gd IsNot Nothing Then
          If gd.ToolTip <> 0 Then tp.SetToolTip(CType(fg, WF.Control), F.GetResource(gd.ToolTip))
          For i = 0 To gd.Caption.Length - 1
            If gd.Caption(i) <> 0 Then
              fg.TextMatrix(0, i) = F.GetResource(gd.Caption(i))
            End If
          Next
        End If
      Catch ex As Exception
      End Try
    End Sub

    ''' <summary>
    ''' Entries of 0 become empty items so that item positions stay aligned with the caption array;
    ''' for example, captions (0, 7) give two items, an empty one and resource 7. The tooltip is
    ''' skipped when tp is Nothing, as LabelToolStrip passes it. Items are appended without
    ''' clearing.
    ''' </summary>
    Friend Shared Sub LabelComboBox(ByVal F As IControlResource, ByVal c As WF.ComboBox, ByVal tp As WF.ToolTip)
      Try
        Dim gd As GridColDescription = DirectCast(c.Tag, GridColDescription)
        If gd IsNot Nothing Then
          If gd.ToolTip <> 0 AndAlso tp IsNot Nothing Then tp.SetToolTip(c, F.GetResource(gd.ToolTip))
          For i As Integer = 0 To gd.Caption.Length - 1
            If gd.Caption(i) = 0 Then
              c.Items.Add("")
            Else
              c.Items.Add(F.GetResource(gd.Caption(i)))
            End If
          Next
        End If
      Catch ex As Exception
      End Try
    End Sub

    ''' <summary>
    ''' Uses the same item rules as LabelComboBox, but tp must be set whenever the tag has a
    ''' non-zero tooltip id; otherwise the exception is caught before any item is added.
    ''' </summary>
    Friend Shared Sub LabelCheckedListBox(ByVal F As IControlResource, ByVal c As WF.CheckedListBox, ByVal tp As WF.ToolTip)
      Try
        Dim gd As GridColDescription = DirectCast(c.Tag, GridColDescription)
        If gd IsNot Nothing Then
          If gd.ToolTip <> 0 Then tp.SetToolTip(c, F.GetResource(gd.ToolTip))
          For i As Integer = 0 To gd.Caption.Length - 1
            If gd.Caption(i) = 0 Then
              c.Items.Add("")
            Else
              c.Items.Add(F.GetResource(gd.Caption(i)))
            End If
          Next
        End If
      Catch ex As Exception
      End Try
    End Sub

    ''' <summary>
    ''' Returns a new ToolTip with the given delays in milliseconds; the defaults wait 500 ms before
    ''' showing and display for 5000 ms.
    ''' </summary>
    Friend Shared Function CreateToolTip(Optional ByVal AutoPopDelay As Integer = 5000, Optional ByVal InitialDelay As Integer = 500, Optional ByVal ReshowDelay As Integer = 500, Optional ByVal ShowAlways As Boolean = False, Optional ByVal IsBallon As Boolean = False) As WF.ToolTip
      Dim tt As New WF.ToolTip()
      tt.AutoPopDelay = AutoPopDelay
      tt.InitialDelay = InitialDelay
      tt.ReshowDelay = ReshowDelay
      tt.ShowAlways = ShowAlways
      tt.IsBalloon = IsBallon
      Return tt
    End Function

  End Class

End Class

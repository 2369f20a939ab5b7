#Region "Imports "
Option Strict Off
Imports System.IO
Imports C1.Win.C1FlexGrid
Imports CategoryManager.PrideTor.Window
Imports System.Security.Principal
Imports System.Security.AccessControl
Imports System.Reflection
Imports System.Text

#End Region

Partial Class PrideTor

#Region "Public Enums"

#End Region

#Region "Private Enums"
#End Region

#Region "UserAccessRights class"
  Partial Class UserAccessRights
    ''' <summary>
    ''' Records whether any matching rule allowed or denied one right.
    ''' </summary>
    Private Class AccessRight
      Private pAllow As Boolean
      Private pDeny As Boolean
      Public Property Deny() As Boolean
        Get
          Return pDeny
        End Get
        Set(ByVal value As Boolean)
          pDeny = value
        End Set
      End Property
      Public Property Allow() As Boolean
        Get
          Return pAllow
        End Get
        Set(ByVal value As Boolean)
          pAllow = value
        End Set
      End Property
    End Class

    Public ReadOnly Property CanDelete() As Boolean
      Get
        ' A right counts only when some rule allows it and no rule denies it, so a deny from any
        ' source wins. A right with no rule either way is also false. The lookup throws
        ' KeyNotFoundException if pRights has no entry under this enum name. The other Can*
        ' properties follow the same rule.
        Return Not pRights(FileSystemRights.Delete.ToString()).Deny AndAlso pRights(FileSystemRights.Delete.ToString()).Allow
      End Get
    End Property
    Public ReadOnly Property CanDeleteSubdirectoriesAndFiles() As Boolean
      Get
        Return Not pRights(FileSystemRights.DeleteSubdirectoriesAndFiles.ToString()).Deny AndAlso pRights(FileSystemRights.DeleteSubdirectoriesAndFiles.ToString()).Allow
      End Get
    End Property
    Public ReadOnly Property CanExecuteFile() As Boolean
      Get
        Return Not pRights(FileSystemRights.ExecuteFile.ToString()).Deny AndAlso pRights(FileSystemRights.ExecuteFile.ToString()).Allow
      End Get
    End Property
    Public ReadOnly Property CanFullControl() As Boolean
      Get
        Return Not pRights(FileSystemRights.FullControl.ToString()).Deny AndAlso pRights(FileSystemRights.FullControl.ToString()).Allow
      End Get
    End Property
    Public ReadOnly Property CanListDirectory() As Boolean
      Get
        Return Not pRights(FileSystemRights.ListDirectory.ToString()).Deny AndAlso pRights(FileSystemRights.ListDirectory.ToString()).Allow
      End Get
    End Property
    Public ReadOnly Property CanModify() As Boolean
      Get
        Return Not pRights(FileSystemRights.Modify.ToString()).Deny AndAlso pRights(FileSystemRights.Modify.ToString()).Allow
      End Get
    End Property
    Public ReadOnly Property CanRead() As Boolean
      Get
        Return Not pRights(FileSystemRights.Read.ToString()).Deny AndAlso pRights(FileSystemRights.Read.ToString()).Allow
      End Get
    End Property
    Public ReadOnly Property CanReadAndExecute() As Boolean
      Get
        Return Not pRights(FileSystemRights.ReadAndExecute.ToString()).Deny AndAlso pRights(FileSystemRights.ReadAndExecute.ToString()).Allow
      End Get
    End Property
    Public ReadOnly Property CanReadAttributes() As Boolean
      Get
        Return Not pRights(FileSystemRights.ReadAttributes.ToString()).Deny AndAlso pRights(FileSystemRights.ReadAttributes.ToString()).Allow
      End Get
    End Property
    Public ReadOnly Property CanReadData() As Boolean
      Get
        Return Not pRights(FileSystemRights.ReadData.ToString()).Deny AndAlso pRights(FileSystemRights.ReadData.ToString()).Allow
      End Get
    End Property
    Public ReadOnly Property CanReadExtendedAttributes() As Boolean
      Get
        Return Not pRights(FileSystemRights.ReadExtendedAttributes.ToString()).Deny AndAlso pRights(FileSystemRights.ReadExtendedAttributes.ToString()).Allow
      End Get
    End Property
    Public ReadOnly Property CanReadPermissions() As Boolean
      Get
        Return Not pRights(FileSystemRights.ReadPermissions.ToString()).Deny AndAlso pRights(FileSystemRights.ReadPermissions.ToString()).Allow
      End Get
    End Property
    Public ReadOnly Property CanSynchronize() As Boolean
      Get
        Return Not pRights(FileSystemRights.Synchronize.ToString()).Deny AndAlso pRights(FileSystemRights.Synchronize.ToString()).Allow
      End Get
    End Property
    Public ReadOnly Property CanTakeOwnership() As Boolean
      Get
        Return Not pRights(FileSystemRights.TakeOwnership.ToString()).Deny AndAlso pRights(FileSystemRights.TakeOwnership.ToString()).Allow
      End Get
    End Property
    Public ReadOnly Property CanTraverse() As Boolean
      Get
        Return Not pRights(FileSystemRights.Traverse.ToString()).Deny AndAlso pRights(FileSystemRights.Traverse.ToString()).Allow
      End Get
    End Property
    Public ReadOnly Property CanWrite() As Boolean
      Get
        Return Not pRights(FileSystemRights.Write.ToString()).Deny AndAlso pRights(FileSystemRights.Write.ToString()).Allow
      End Get
    End Property
    Public ReadOnly Property CanWriteAttributes() As Boolean
      Get
        Return Not pRights(FileSystemRights.WriteAttributes.ToString()).Deny AndAlso pRights(FileSystemRights.WriteAttributes.ToString()).Allow
      End Get
    End Property
    Public ReadOnly Property CanWriteData() As Boolean
      Get
        Return Not pRights(FileSystemRights.WriteData.ToString()).Deny AndAlso pRights(FileSystemRights.WriteData.ToString()).Allow
      End Get
    End Property
    Public ReadOnly Property CanWriteExtendedAttributes() As Boolean
      Get
        Return Not pRights(FileSystemRights.WriteExtendedAttributes.ToString()).Deny AndAlso pRights(FileSystemRights.WriteExtendedAttributes.ToString()).Allow
      End Get
    End Property

    Public Property Path() As String
      Get
        Return pFileInfo.FullName
      End Get
      Set(ByVal value As String)
        ' Setting the path immediately re-reads the ACL for the new file.
        pFileInfo = New FileInfo(value)
        InitializeRights()
      End Set
    End Property
    Private Function Contains(ByVal right As String, ByVal rule As FileSystemAccessRule) As Boolean
      Dim Fsr As FileSystemRights = CType([Enum].Parse(GetType(FileSystemRights), right), FileSystemRights)
      ' True only when every bit of the named right is present in the rule. For example, a rule
      ' granting only ReadData does not contain Read, because Read also needs the ReadAttributes,
      ' ReadExtendedAttributes and ReadPermissions bits. A FullControl rule contains every right.
      Return (Fsr And rule.FileSystemRights) = Fsr
    End Function
    Private Sub InitializeRights()
      ' With no user SID, nothing is read or reset.
      If pUser.User Is Nothing Then

      ElseIf String.IsNullOrEmpty(Me.Path) Then
        ResetRights()
      Else
          Dim access As AuthorizationRuleCollection
          ResetRights()
          Try
              ' Includes both explicit and inherited rules. Identities come back as
              ' SecurityIdentifier, so they can be compared with pUser.User and with the group
              ' SIDs below.
              access = pFileInfo.GetAccessControl().GetAccessRules(True, True, GetType(SecurityIdentifier))
          Catch ex As UnauthorizedAccessException
              ' If the ACL cannot be read, every flag stays cleared.
              Exit Sub
          End Try
          For i As Integer = 0 To access.Count - 1
              Dim fsar As FileSystemAccessRule = access(i)
              If pUser.User.Equals(fsar.IdentityReference) Then
                  ' GetNames also returns alias names that share a value, such as ListDirectory
                  ' and ReadData, or Traverse and ExecuteFile. Each name is parsed to the same
                  ' value, so aliases are always set together, each under its own key.
                  For Each right As String In [Enum].GetNames(GetType(FileSystemRights))
                      If Contains(right, fsar) Then
                          ' Flags are only ever set to True here, and ResetRights is the only
                          ' place that clears them. The order of user rules and group rules does
                          ' not matter, because Can* checks Deny before Allow.
                          If AccessControlType.Deny = fsar.AccessControlType Then
                              pRights(right).Deny = True
                          Else
                              pRights(right).Allow = True
                          End If
                      End If
                  Next
              End If
          Next

          ' Rules granted through any group the user belongs to count the same as rules granted to
          ' the user directly.
          Dim groups As IdentityReferenceCollection = pUser.Groups
          For i As Integer = 0 To groups.Count - 1
              For j As Integer = 0 To access.Count - 1
                  Dim fsar As FileSystemAccessRule = access(j)
                  If groups(i).Equals(fsar.IdentityReference) Then
                      For Each right As String In [Enum].GetNames(GetType(FileSystemRights))
                          If Contains(right, fsar) Then
                              If AccessControlType.Deny = fsar.AccessControlType Then
                                  pRights(right).Deny = True
                              Else
                                  pRights(right).Allow = True
                              End If
                          End If
                      Next
                  End If
              Next
          Next
      End If
    End Sub
    Private Sub ResetRights()
      For Each kvp As KeyValuePair(Of String, AccessRight) In pRights
        Dim right As AccessRight = kvp.Value
        right.Allow = False
        right.Deny = False
      Next
    End Sub
    Public Function GetAllowedRights() As String
      Return GetRights(True)
    End Function
    Public Function GetDeniedRights() As String
      Return GetRights(False)
    End Function
    Private Function GetRights(ByVal rightState As Boolean) As String
      Dim sb As New StringBuilder()
      For Each prop As PropertyInfo In [GetType]().GetProperties()
        ' Any public readable property whose name starts with "Can" is picked up. Values that do
        ' not parse as Boolean are skipped. GetProperties returns properties in no guaranteed
        ' order, so the order of the list can vary.
        If prop.Name.StartsWith("Can") AndAlso prop.CanRead Then
            Dim b As Boolean
            Dim value As String = prop.GetValue(Me, Nothing).ToString()
            If Boolean.TryParse(value, b) Then
                ' For False this lists every right that is not effective, including rights that
                ' were never granted, not just rights that were explicitly denied.
                If b = rightState Then
                    ' Strips the "Can" prefix, so the result looks like "Delete; Read" with no
                    ' trailing separator.
                    sb.Append(prop.Name.Substring(3) & "; ")
                End If
            End If
        End If
      Next

    ' The check is only true when at least one entry was added; this removes that entry's trailing
    ' "; ".
    If sb.Length > 2 Then
      sb.Remove(sb.Length - 2, 2)
    End If
    Return sb.ToString()
    End Function    
  End Class

#End Region

#Region "Window"

  Partial Class Window
    ''' <summary>
    ''' Declare statements marshal String as ANSI by default, which matches the A entry points used
    ''' here.
    ''' </summary>
    Private Declare Function _FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As Integer
    Private Declare Function GetClassNameA Lib "user32" (ByVal hWnd As Integer, ByVal lpClassName As String, ByVal nMaxCount As Integer) As Integer
    Private Declare Function GetCursorPosA Lib "user32" Alias "GetCursorPos" (ByRef lpPoint As POINTAPI) As Integer
    Private Declare Function GetDesktopWindowA Lib "user32" Alias "GetDesktopWindow" () As Integer
    Private Declare Function GetFocusA Lib "user32" Alias "GetFocus" () As Integer
    Private Declare Function GetForegroundWindowA Lib "user32" Alias "GetForegroundWindow" () As Integer
    Private Declare Function GetParentA Lib "user32" Alias "GetParent" (ByVal hWnd As Integer) As Integer
    Private Declare Function GetWindow Lib "user32" (ByVal hWnd As Integer, ByVal wCmd As Integer) As Integer
    Private Declare Function GetWindowRectA Lib "user32" Alias "GetWindowRect" (ByVal hWnd As Integer, ByRef lpRect As RECT) As Integer
    Private Declare Function GetWindowTextA Lib "user32" (ByVal hWnd As Integer, ByVal lpString As String, ByVal cch As Integer) As Integer
    Private Declare Function GetWindowThreadProcessId Lib "user32" Alias "GetWindowThreadProcessId" (ByVal hWnd As Integer, ByRef lpdwProcessId As Integer) As Integer
    Private Declare Function IsWindowA Lib "user32" Alias "IsWindow" (ByVal hWnd As Integer) As Integer
    Private Declare Function IsWindowVisibleA Lib "user32" Alias "IsWindowVisible" (ByVal hWnd As Integer) As Integer
    Private Declare Function LockWindowUpdateA Lib "user32" Alias "LockWindowUpdate" (ByVal hwndLock As Integer) As Integer
    Private Declare Sub MouseEvent Lib "user32" Alias "mouse_event" (ByVal dwFlags As Integer, ByVal dx As Integer, ByVal dy As Integer, ByVal cButtons As Integer, ByVal dwExtraInfo As Integer)
    Private Declare Sub KeyboardEvent Lib "user32" Alias "keybd_event" (ByVal bVk As Byte, ByVal bScan As Byte, ByVal dwFlags As Integer, ByVal dwExtraInfo As Integer)
    Private Declare Function PostMessageByLong Lib "user32" Alias "PostMessageA" (ByVal hWnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Private Declare Function SetFocusA Lib "user32" Alias "SetFocus" (ByVal hWnd As Integer) As Integer
    Private Declare Function SetForegroundWindowA Lib "user32" Alias "SetForegroundWindow" (ByVal hWnd As Integer) As Integer
    Private Declare Function SendMessageByLongA Lib "user32" Alias "SendMessageA" (ByVal hWnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Private Declare Function SendMessageByStringA Lib "user32" Alias "SendMessageA" (ByVal hWnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As String) As Integer
    Private Declare Function SendMessageByRefStringA Lib "user32" Alias "SendMessageA" (ByVal hWnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As String) As Integer
    Private Declare Function SetParentA Lib "user32" Alias "SetParent" (ByVal hWndChild As Integer, ByVal hWndNewParent As Integer) As Integer
    Private Declare Function SetWindowLongEx Lib "user32" Alias "SetWindowLongA" (ByVal hWnd As Integer, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
    Private Declare Function SetWindowPosA Lib "user32" Alias "SetWindowPos" (ByVal hWnd As Integer, ByVal hWndInsertAfter As Integer, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer
    Private Declare Sub SleepA Lib "kernel32" Alias "Sleep" (ByVal dwMilliseconds As Integer)
    Private Declare Function FlashWindowA Lib "user32" Alias "FlashWindow" (ByVal hWnd As Integer, ByVal bInvert As Integer) As Integer


    ' Mouse Event (Virtual)
    Friend Const MOUSEEVENTF_LEFTDOWN = &H2
    Friend Const MOUSEEVENTF_LEFTUP = &H4
    Friend Const MOUSEEVENTF_MIDDLEDOWN = &H20
    Friend Const MOUSEEVENTF_MIDDLEUP = &H40
    Friend Const MOUSEEVENTF_MOVE = &H1
    Friend Const MOUSEEVENTF_ABSOLUTE = &H8000
    Friend Const MOUSEEVENTF_RIGHTDOWN = &H8
    Friend Const MOUSEEVENTF_RIGHTUP = &H10

    ' Send Message
    Private Const VK_RETURN = &HD, VK_SHIFT = &H10, VK_CONTROL = &H11
    Private Const B_CLICK = &HF5 ' ClassName Button

    ' GetWindow
    Private Const GW_HWNDFIRST As Short = 0
    Private Const GW_HWNDLAST As Short = 1
    Private Const GW_HWNDNEXT As Short = 2
    Private Const GW_HWNDPREV As Short = 3
    Private Const GW_OWNER As Short = 4
    Private Const GW_CHILD As Short = 5
    Private Const GW_MAX As Short = 5

    ' GetWindowLong
    Private Const GWL_HWNDPARENT As Short = (-8)

    'NotePad Edit Control
    Private Const E_GETSEL = &HB0 ' 176
    Private Const E_REPLACESEL = &HC2 '194
    Private Const E_SETSEL = &HB1 '177
    Private Const E_GETMODIFY = &HB8 '184
    Private Const E_SETMODIFY = &HB9 '185

    'NotePad Window (Generic)
    Private Const W_GETTEXTLENGTH = &HE '14
    Private Const W_GETTEXT = &HD
    Private Const W_SETTEXT = &HC
    Private Const W_WININICHANGE = &H1A
    ''' <summary>
    ''' WM_SETTINGCHANGE and WM_WININICHANGE are the same message value.
    ''' </summary>
    Private Const W_SETTINGCHANGE = &H1A
    Private Const W_SETREDRAW = &HB
    Private Const W_KEYDOWN = &H100
    Private Const W_KEYUP = &H101

    ' SetWindowPos
    Friend Const HWND_TOP As Short = 0
    Friend Const HWND_TOPMOST = -1
    Friend Const HWND_NOTOPMOST = -2
    Friend Const SWP_NOACTIVATE = &H10
    Friend Const SWP_SHOWWINDOW = &H40
    Friend Const SWP_HIDEWINDOW = &H80
    Friend Const SWP_NOMOVE = &H2
    Friend Const SWP_NOSIZE = &H1

    ' List Box
    Private Const LB_GETCARETINDEX = &H19F
    Private Const LB_GETITEMRECT = &H198 ' Ownerdraw
    Private Const LB_GETCOUNT = &H18B

    ' Functions
    Friend Shared Function ButtonClick(ByVal lHwnd As Integer) As Integer
      ' Send a Click to a Button
      If IsWindowA(lHwnd) Then
        ' BM_CLICK through SendMessage waits until the button has processed the click. Returns 0
        ' if the handle is not a window.
        ButtonClick = SendMessageByLongA(lHwnd, B_CLICK, 0, 0)
      End If
    End Function
    Friend Shared Function ButtonClickAsyn(ByVal lHwnd As Integer) As Integer
      ' Post a Click to a Button
      If IsWindowA(lHwnd) Then
        ' PostMessage returns as soon as the click is queued, without waiting for the button's
        ' handler.
        ButtonClickAsyn = PostMessageByLong(lHwnd, B_CLICK, 0, 0)
      End If
    End Function
    Friend Shared Function FindChildClassName(ByVal lHwnd As Integer, ByVal sFind As String) As Integer
      ' Only direct children are searched, in sibling order; grandchildren are not visited.
      ' Returns the first case-insensitive exact class match, or 0.
      Dim lSib As Integer = GetWindow(lHwnd, GW_CHILD)
      Dim sTmp As String ' Holds String for Test

      If lSib Then
        sTmp = sFind.ToLower
        Do
          ' Test (Compare)
          If GetClassName(lSib).ToLower = sTmp Then
            Return lSib
          End If

          ' Next One
          lSib = GetWindow(lSib, GW_HWNDNEXT)
        Loop While lSib
      End If
      Return 0
    End Function
    Friend Shared Function FindChildWindowText(ByVal lHwnd As Integer, ByVal sFind As String) As Integer
      Dim lSib As Integer
      lSib = GetWindow(lHwnd, GW_CHILD)
      Dim sTmp As String ' Holds String for Test
      Dim lTmp As Integer ' To test For Wild Card

      If lSib Then
        sTmp = sFind.ToLower
        lTmp = sTmp.IndexOf("*")
        ' Only when the pattern contains "*" is Like used. In that case "?", "#" and "[...]" also
        ' act as wildcards. Without "*" the comparison is exact, so those characters match
        ' literally.
        If (lTmp > -1) Then
          ' Test and Test for First Match
          Do
            ' Test (Like)
            If GetWindowText(lSib).ToLower Like sTmp Then
              Return lSib
            End If

            ' Next One
            lSib = GetWindow(lSib, GW_HWNDNEXT)
          Loop While lSib
        Else
          ' Test and Test for First Match
          Do
            ' Test (Compare)
            If GetWindowText(lSib).ToLower = sTmp Then
              Return lSib
            End If

            ' Next One
            lSib = GetWindow(lSib, GW_HWNDNEXT)
          Loop While lSib
        End If
      End If


      Return 0
    End Function
    Friend Shared Function FindWindow(ByVal sClassName As String, ByVal sCaption As String) As Integer
      FindWindow = _FindWindow(sClassName, sCaption)
    End Function
    Friend Shared Sub FlashWindow(ByVal hWnd As Integer, ByVal Invert As Boolean)
      If IsWindow(hWnd) Then FlashWindowA(hWnd, Invert)

    End Sub
    Friend Shared Function GetChildWindow(ByVal lHwnd As Integer) As Integer
      GetChildWindow = GetWindow(lHwnd, GW_CHILD)
    End Function
    Friend Shared Function GetClassName(ByVal lHwnd As Integer) As String
      ' Returns the ClassName of a Window Handle
      Dim lLen As Integer ' Length of Return String
      ' The 256-character buffer includes the terminating null. The API returns the count without
      ' the null, so Substring stays in range.
      Dim sTmp As New String(vbNullChar, 256)

      lLen = GetClassNameA(lHwnd, sTmp, 256)
      If lLen > 0 Then
        Return sTmp.Substring(0, lLen)
      End If
      Return ""
    End Function
    Friend Shared Function GetCursorPos(ByRef x As Integer, ByRef y As Integer) As Boolean
      ' Get Current Cursor Position
      Dim lRet As Integer
      Dim ptHere As POINTAPI

      ' Return X,Y Coordinates
      lRet = GetCursorPosA(ptHere)
      If lRet Then
        x = ptHere.x
        y = ptHere.y
        Return True
      Else
        ' -1 can be a real coordinate on multi-monitor setups, so callers should check the return
        ' value instead of the coordinates.
        x = -1
        y = -1
        Return False
      End If

    End Function
    Friend Shared Function GetDesktopWindow() As Integer
      ' Returns the Window Handle to the Desktop
      GetDesktopWindow = GetDesktopWindowA()
    End Function
    Friend Shared Function GetFirstSibling(ByVal lHwnd As Integer) As Integer
      GetFirstSibling = GetWindow(lHwnd, GW_HWNDFIRST)
    End Function
    Friend Shared Function GetFocus() As Integer
      GetFocus = GetFocusA()
    End Function
    Friend Shared Function GetForegroundWindow() As Integer
      GetForegroundWindow = GetForegroundWindowA()
    End Function
    Friend Shared Function GetLastSibling(ByVal lHwnd As Integer) As Integer
      GetLastSibling = GetWindow(lHwnd, GW_HWNDLAST)
    End Function
    Friend Shared Function GetNextSibling(ByVal lHwnd As Integer) As Integer
      GetNextSibling = GetWindow(lHwnd, GW_HWNDNEXT)
    End Function
    Friend Shared Function GetOwnerWindow(ByVal lHwnd As Integer) As Integer
      GetOwnerWindow = GetWindow(lHwnd, GW_OWNER)
    End Function
    Friend Shared Function GetParent(ByVal lHwnd As Integer) As Integer
      GetParent = GetParentA(lHwnd)
    End Function
    Friend Shared Function GetPreviousSibling(ByVal lHwnd As Integer) As Integer
      GetPreviousSibling = GetWindow(lHwnd, GW_HWNDPREV)
    End Function
    Friend Shared Sub GetSelectedPosition(ByVal lHwnd As Integer, ByRef lStartPos As Integer, ByRef lEndPos As Integer)
      If IsWindow(lHwnd) Then
        Dim ret As Integer = SendMessageByLongA(lHwnd, E_GETSEL, 0, 0)
      End If
    End Sub

    Friend Shared Function GetText(ByVal hWnd As Integer) As String

      Dim sName As String = ""
      Dim lLen As Integer

      ' Check Window First
      If IsWindow(hWnd) Then
        ' Check Length of Name
        lLen = GetTextLength(hWnd)
        ' Return
        If lLen > 0 Then
          ' WM_GETTEXT takes a buffer size that includes the terminating null, so one is added.
          ' For example, text of length 5 needs a buffer of 6.
          lLen = lLen + 1
          Dim sTmp As New String(vbNullChar, lLen)
          ' The count actually copied is used, because the length from WM_GETTEXTLENGTH can be
          ' larger than the text returned.
          lLen = SendMessageByStringA(hWnd, W_GETTEXT, lLen, sTmp)
          If lLen > 0 Then sName = sTmp.Substring(0, lLen)
        End If

      End If

      ' Return Value
      GetText = sName

    End Function
    Friend Shared Function GetTextLength(ByVal hWnd As Integer) As Integer

      GetTextLength = SendMessageByLongA(hWnd, W_GETTEXTLENGTH, 0, 0)

    End Function
    Friend Shared Function GetThreadProcessId(ByVal hWnd As Integer, ByRef ProcId As Integer) As Integer
      GetThreadProcessId = GetWindowThreadProcessId(hWnd, ProcId)
    End Function
    Friend Function GetWindowRect(ByVal lHwnd As Integer, ByRef lpRect As RECT) As Integer
      GetWindowRect = GetWindowRectA(lHwnd, lpRect)
    End Function
    Friend Shared Function GetWindowText(ByVal lHwnd As Integer) As String
      Dim lLen As Integer
      Dim sTmp As New String(vbNullChar, 256)

      ' At most 255 characters plus the terminating null are returned.
      lLen = GetWindowTextA(lHwnd, sTmp, 256)
      If lLen > 0 Then
        Return sTmp.Substring(0, lLen)
      End If
      Return ""
    End Function
    Friend Shared Function IsWindow(ByVal lHwnd As Integer) As Integer
      IsWindow = IsWindowA(lHwnd)
    End Function
    Friend Shared Function IsWindowVisible(ByVal lHwnd As Integer) As Integer
      IsWindowVisible = IsWindowVisibleA(lHwnd)
    End Function
    Friend Shared Function ListBoxGetCaretIndex(ByVal lHwnd As Integer) As Integer
      If IsWindow(lHwnd) Then
        ' Like the other wrappers guarded by IsWindow, this returns 0 when the handle is not a
        ' window.
        ListBoxGetCaretIndex = SendMessageByLongA(lHwnd, LB_GETCARETINDEX, 0, 0)
      End If
    End Function

    Friend Shared Function LockWindowUpdate(ByVal lHwnd As Integer) As Integer
      If IsWindow(lHwnd) Then
        LockWindowUpdate = LockWindowUpdateA(lHwnd)
      End If
    End Function

    Friend Shared Function PostMessage(ByVal hWnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

      If IsWindowA(hWnd) Then
        PostMessage = PostMessageByLong(hWnd, wMsg, wParam, lParam)
      End If

    End Function
    Friend Shared Function ReplaceSelection(ByVal hWnd As Integer, ByVal sText As String) As Integer

      If IsWindowA(hWnd) Then
        ReplaceSelection = SendMessageByStringA(hWnd, E_REPLACESEL, 0, sText)
      End If

    End Function
    Friend Shared Function SendMessageLong(ByVal hWnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
      If IsWindow(hWnd) Then
        Return SendMessageByLongA(hWnd, wMsg, wParam, lParam)
      End If

    End Function
    Friend Shared Function SetFocus(ByVal lHwnd As Integer) As Integer

      ' SetFocus only takes effect for windows attached to the calling thread's message queue.
      If IsWindowA(lHwnd) Then SetFocus = SetFocusA(lHwnd)

    End Function
    Friend Shared Function SetForegroundWindow(ByVal lHwnd As Integer) As Integer

      If IsWindowA(lHwnd) Then SetForegroundWindow = SetForegroundWindowA(lHwnd)

    End Function
    Friend Shared Sub SendKeyDown(ByVal hWnd As Integer, ByVal VirtualKey As Integer)

      If IsWindow(hWnd) Then SendMessageByLongA(hWnd, W_KEYDOWN, VirtualKey, 0)

    End Sub
    Friend Shared Sub SendKeyUp(ByVal hWnd As Integer, ByVal VirtualKey As Integer)

      If IsWindow(hWnd) Then SendMessageByLongA(hWnd, W_KEYUP, VirtualKey, 0)

    End Sub
    Friend Shared Sub SendMouseClick(ByVal hWnd As Integer, ByRef eButton As Integer)

    End Sub
    Friend Shared Sub SendMouseClickToCoordinate(ByVal x As Single, ByVal y As Single, ByRef eButton As Integer)

    End Sub

    Friend Shared Function SetSelection(ByVal hWnd As Integer) As Integer

      ' A start of 0 and an end of -1 select all the text in the edit control.
      If IsWindow(hWnd) Then SetSelection = SendMessageByLongA(hWnd, E_SETSEL, 0, -1)

    End Function
    Friend Shared Function SetParent(ByVal hWndChild As Integer, ByVal hWndNewParent As Integer) As Integer
      SetParent = SetParentA(hWndChild, hWndNewParent)
    End Function

    Friend Shared Function SetRedraw(ByVal lHwnd As Integer, ByVal bUnlock As Boolean) As Integer

      If IsWindow(lHwnd) Then
        ' wParam 0 turns redraw off and 1 turns it back on. Pass True to resume painting.
        If bUnlock = False Then
          SetRedraw = SendMessageByLongA(lHwnd, W_SETREDRAW, 0, 0)
        Else
          SetRedraw = SendMessageByLongA(lHwnd, W_SETREDRAW, 1, 0)
        End If
      End If

    End Function
    Friend Shared Function SetText(ByVal hWnd As Integer, ByVal sText As String) As Integer

      If IsWindowA(hWnd) Then
        SetText = SendMessageByStringA(hWnd, W_SETTEXT, 0, sText)
      End If

    End Function

    Friend Shared Function SetWindowNoTopMost(ByVal hWnd As Integer) As Integer
      ' NOMOVE and NOSIZE make the zero position and size ignored. NOACTIVATE leaves activation
      ' unchanged.
      SetWindowNoTopMost = SetWindowPosA(hWnd, HWND_NOTOPMOST, 0, 0, 0, 0, SWP_NOACTIVATE Or SWP_NOMOVE Or SWP_NOSIZE)
    End Function

  End Class

#End Region

End Class

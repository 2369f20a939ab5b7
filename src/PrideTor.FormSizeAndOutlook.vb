' Saves and restores a form's window placement and grid column widths in per-user settings, and
' keeps shared handles to a running Outlook and to Redemption session objects. FormSize follows
' the attached form's events: Load gathers the form's grids and restores saved bounds, the resize
' events keep the last bounds current, and FormClosing writes them back. Outlook keeps one shared
' Application and MAPI NameSpace; Logon must succeed first, because most of its other methods read
' MsOutlook or MsSession without logging on. Logon also passes the namespace to Dimdo.MsSession,
' so Dimdo.Session can log on with Outlook's own MAPI object instead of a separate logon.
Option Explicit On

Partial Friend Class PrideTor

#Region "FormSize class"

    Partial Friend Class FormSize

        ''' <summary>
        ''' Declared WithEvents so the Handles clauses below receive this form's events; FormClosed
        ''' sets it to Nothing, which releases the form.
        ''' </summary>
        Private WithEvents _Form As Form
        ''' <summary>
        ''' The last bounds; Left and Top are only refreshed while the window is Normal, so a
        ''' maximized window keeps the position it returns to.
        ''' </summary>
        Private _LastLeft As Int32
        Private _LastTop As Int32
        Private _LastWidth As Int32
        Private _LastHeight As Int32
        ''' <summary>
        ''' Held as the integer value of FormWindowState (Normal 0, Minimized 1, Maximized 2) so it
        ''' can go straight into the saved string.
        ''' </summary>
        Private _WinState As Int32
        ''' <summary>
        ''' True only while LoadFormular runs, so the size events raised by setting the form's
        ''' bounds there do not overwrite the state being restored.
        ''' </summary>
        Private _IgnoreEvent As Boolean
        ''' <summary>
        ''' Set just before LoadFormular assigns WindowState, so ResizeEnd does not record bounds
        ''' until SizeChanged or the Finally block clears it.
        ''' </summary>
        Private _IgnoreState As Boolean
        Private _Grids() As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic

        ''' <summary>
        ''' Writes the fields, not the form's live values, so it saves what LoadFormular or
        ''' ResizeEnd last captured; a Normal window at 100,50 sized 800x600 is stored as
        ''' "0,100,50,800,600" under the form's name.
        ''' </summary>
        Friend Sub SaveFormular()
            Dim WinState As String = "{0},{1},{2},{3},{4}"
            Dim iGrid As Int32
            Dim ex As Exception

            Try
                WinState = String.Format(WinState, _
                                          _WinState, _
                                          _LastLeft, _
                                          _LastTop, _
                                          _LastWidth, _
                                          _LastHeight)
                Registry.CurrentUser.AppSettings.SetValue(_Form.Name, WinState)
                ' Grids are only set when the form's FlexGrids list was not Nothing at Load.
                If _Grids Is Nothing = False Then
                    For iGrid = 0 To _Grids.Length - 1
                        SaveGrid(_Grids(iGrid))
                    Next
                End If
            Catch ex
                ' Errors are logged and not rethrown, so a failed save never stops the form from
                ' closing.
                Log.WriteMsg(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Parses the "state,left,top,width,height" string written by SaveFormular; a value without
        ''' exactly five fields changes no bounds, but the grid widths are still restored.
        ''' </summary>
        Friend Sub LoadFormular()
            Dim S() As String
            Dim Top As Int32
            Dim Left As Int32
            Dim Width As Int32
            Dim Height As Int32
            Dim State As String
            Dim iGrid As Int32
            Dim ex As Exception
            Dim Screen As Screen
            Dim rScreen As Rectangle

            Try
                _IgnoreEvent = True

                State = Registry.CurrentUser.AppSettings.GetValueString(_Form.Name)
                If State.Length Then
                    S = State.Split(",")
                    If S.Length = 5 Then
                        ' A field that is not a number throws, so the Catch logs it and the grid
                        ' loop below is skipped as well.
                        Left = CType(S(1), Int32)
                        Top = CType(S(2), Int32)
                        Width = CType(S(3), Int32)
                        Height = CType(S(4), Int32)
                        ' The monitor is chosen from the saved rectangle, so the window returns to
                        ' the screen it was on, and its working area excludes the taskbar.
                        Screen = Screen.FromRectangle(New Rectangle(Left, Top, Width, Height))
                        rScreen = Screen.WorkingArea
                        ' Left is clamped first and right second: with a working area of 0 to
                        ' 1920, a saved left of 1800 and width of 400 ends at 2200, so Left
                        ' becomes 1520; a window wider than the area keeps the right-edge result.
                        If Left < rScreen.Left Then
                            Left = rScreen.Left
                        End If
                        If (Left + Width) > rScreen.Right Then
                            Left = rScreen.Right - Width
                        End If
                        If Top < rScreen.Top Then
                            Top = rScreen.Top
                        End If
                        If (Top + Height) > rScreen.Bottom Then
                            Top = rScreen.Bottom - Height
                        End If
                        _LastLeft = Left
                        _LastTop = Top
                        _LastWidth = Width
                        _LastHeight = Height
                        _WinState = CType(S(0), Int32)
                        ' Size is applied before position, so the clamped Left and Top are the
                        ' final placement.
                        _Form.Width = _LastWidth
                        _Form.Height = _LastHeight
                        _Form.Left = _LastLeft
                        _Form.Top = _LastTop
                        ' Must be set before WindowState is assigned, because that change raises
                        ' the events that would otherwise record the restored bounds again.
                        _IgnoreState = True
                        ' A window saved while minimized opens as Normal instead of only as a
                        ' taskbar button.
                        If _WinState = FormWindowState.Minimized Then
                            _WinState = FormWindowState.Normal
                        End If
                        _Form.WindowState = CType(_WinState, FormWindowState)
                    End If
                Else
                    ' With nothing saved, the fields start from the form's designed bounds, so
                    ' closing without moving still saves real values.
                    _WinState = _Form.WindowState
                    _LastWidth = _Form.Width
                    _LastHeight = _Form.Height
                    If _WinState = FormWindowState.Normal Then
                        _LastLeft = _Form.Left
                        _LastTop = _Form.Top
                    End If
                End If

                If _Grids Is Nothing = False Then
                    For iGrid = 0 To _Grids.Length - 1
                        LoadGrid(_Grids(iGrid))
                    Next
                End If

            Catch ex
                Log.WriteMsg(ex)
            Finally
                ' Cleared in Finally so that after a failed load the resize events are tracked
                ' again.
                _IgnoreEvent = False
                _IgnoreState = False
            End Try
        End Sub

        ''' <summary>
        ''' Saves every column width from index 0 to Cols - 1, joined by commas under
        ''' "FormName.GridName"; three columns of 50, 120 and 80 are stored as "50,120,80".
        ''' </summary>
        Friend Sub SaveGrid(ByVal fg As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic)
            Dim Value As String = ""
            Dim Values() As String
            Dim iCol As Int32
            Dim ex As Exception

            If fg Is Nothing Then
                Exit Sub
            End If

            ' With zero columns this gives an empty array, so an empty string is saved, which
            ' LoadGrid's length check then skips.
            ReDim Values(fg.Cols - 1)

            Try

                For iCol = 0 To fg.Cols - 1
                    Values(iCol) = fg.ColWidth(iCol)
                Next
                Value = String.Join(",", Values)

                Registry.CurrentUser.AppSettings.SetValue(_Form.Name & "." _
                        & fg.Name, Value)


            Catch ex
                Log.WriteMsg(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Widths are applied only when the saved count equals the grid's current Cols, so after a
        ''' column is added or removed the saved widths are ignored instead of shifted onto other
        ''' columns.
        ''' </summary>
        Friend Sub LoadGrid(ByVal fg As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic)
            Dim Value As String
            Dim Values() As String
            Dim iCol As Int32
            Dim ex As Exception

            If fg Is Nothing Then
                Exit Sub
            End If

            Try
                Value = Registry.CurrentUser.AppSettings.GetValueString(_Form.Name & "." _
                        & fg.Name)

                If Value.Length Then
                    Values = Value.Split(",")
                    If Values.Length = fg.Cols Then
                        For iCol = 0 To Values.Length - 1
                            ' A non-numeric entry throws part way through; the widths already set
                            ' stay and the error is logged.
                            fg.ColWidth(iCol) = CType(Values(iCol), Int32)
                        Next
                    End If
                End If

            Catch ex
                Log.WriteMsg(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Keeps the state current when the window is maximized or restored, which ResizeEnd does
        ''' not report.
        ''' </summary>
        Private Sub ClientSizeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _Form.ClientSizeChanged

            If _IgnoreEvent = False Then
                _WinState = _Form.WindowState
            End If

        End Sub

        ''' <summary>
        ''' Runs after FormClosing has saved, so clearing the references here cannot lose data.
        ''' </summary>
        Private Sub FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles _Form.FormClosed
            _Form = Nothing
            _Grids = Nothing
        End Sub

        ''' <summary>
        ''' Any exception is discarded so that nothing raised here propagates out of the form's
        ''' closing handler.
        ''' </summary>
        Private Sub FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles _Form.FormClosing
            Try
                SaveFormular()
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' The form must implement IFormSize; if the cast fails the error is logged and
        ''' LoadFormular is not reached, so no bounds are restored.
        ''' </summary>
        Private Sub Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _Form.Load
            Dim ctrls() As Control
            Dim iGrid As Int32
            Dim ex As Exception

            Try
                ctrls = CType(_Form, IFormSize).FlexGrids
                If ctrls Is Nothing = False Then
                    ' Array.Resize also creates the array when it is still Nothing.
                    Array.Resize(_Grids, ctrls.Length)
                    For iGrid = 0 To ctrls.Length - 1
                        ' Each control returned must be a C1FlexGridClassic, otherwise the cast
                        ' throws and loading stops here.
                        _Grids(iGrid) = CType(ctrls(iGrid), C1.Win.C1FlexGrid.Classic.C1FlexGridClassic)
                    Next
                End If

                LoadFormular()

            Catch ex
                Log.WriteMsg(ex)
            End Try
        End Sub

        ''' <summary>
        ''' ResizeEnd follows the end of a user's move or resize drag, so these are the bounds the
        ''' user chose; Left and Top are kept only for a Normal window.
        ''' </summary>
        Private Sub ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Form.ResizeEnd
            If _IgnoreEvent = False AndAlso _IgnoreState = False Then
                Try
                    _WinState = _Form.WindowState
                    _LastWidth = _Form.Width
                    _LastHeight = _Form.Height
                    If _WinState = FormWindowState.Normal Then
                        _LastLeft = _Form.Left
                        _LastTop = _Form.Top
                    End If
                Catch

                End Try
            End If
        End Sub

        Private Sub SizeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _Form.SizeChanged
            ' Any size change ends the suppression that LoadFormular set, so later user resizes
            ' are recorded.
            _IgnoreState = False
            If _IgnoreEvent = False Then
                _WinState = _Form.WindowState
            End If

        End Sub


    End Class

#End Region

#Region "Outlook class"

    ''' <summary>
    ''' Every member is Shared, so the whole program uses one Outlook connection.
    ''' </summary>
    Friend Class Outlook

        ''' <summary>
        ''' A value of zero means not yet found, so Version computes it again on each read until it
        ''' is nonzero.
        ''' </summary>
        Private Shared _Version As Int32
        Friend Shared MsOutlook As Microsoft.Office.Interop.Outlook.Application
        Friend Shared MsSession As Microsoft.Office.Interop.Outlook.NameSpace

        ''' <summary>
        ''' Attaches to a running Outlook first and starts one only when LaunchOutlook is True; each
        ''' failure is swallowed, so the result only tells whether an Application is held.
        ''' </summary>
        Friend Shared Function Logon(Optional ByVal LaunchOutlook As Boolean = True) As Boolean
            Dim ex As Exception

            Try
                If MsOutlook Is Nothing Then
                    ' GetObject with no path and a class name returns the running instance and
                    ' throws when none is running, which the empty Catch absorbs.
                    MsOutlook = GetObject(Nothing, "outlook.application")
                End If

            Catch ex
            End Try

            If MsOutlook Is Nothing AndAlso LaunchOutlook Then
                Try
                    MsOutlook = CType(CreateObject("outlook.application"), Microsoft.Office.Interop.Outlook.Application)

                Catch ex
                End Try
            End If

            If MsOutlook Is Nothing = False Then
                ' The namespace is fetched again on every successful call, and Dimdo receives the
                ' same object so both classes work in one MAPI session.
                MsSession = MsOutlook.GetNamespace("mapi")
                Dimdo.MsSession = MsSession
                Return True
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Items are equal when both are Nothing or when their EntryIds match ignoring case; the
        ''' late-bound EntryId read throws on objects without it, and after logging the function
        ''' ends with the default False.
        ''' </summary>
        Friend Shared Function CompareItems(ByVal item1 As Object, ByVal item2 As Object) As Boolean
            Dim sID1 As String
            Dim sID2 As String
            Dim ex As Exception

            Try
                If item1 Is Nothing AndAlso item2 Is Nothing Then
                    Return True
                ElseIf item1 Is Nothing OrElse item2 Is Nothing Then
                    Return False
                End If

                sID1 = CStr(item1.EntryId).ToLower
                sID2 = CStr(item2.EntryId).ToLower

                Return (sID1 = sID2)
            Catch ex
                Log.WriteMsg(ex)
            End Try
        End Function

        Friend Shared Function FolderIsOutbox(ByVal Folder As Microsoft.Office.Interop.Outlook.Folder) As Boolean
            Return FolderIsDefaultFolder(Folder, Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderOutbox)
        End Function

        ''' <summary>
        ''' Returns False for Nothing or on any error, including when MsSession was never set by
        ''' Logon.
        ''' </summary>
        Friend Shared Function FolderIsDefaultFolder(ByVal Folder As Microsoft.Office.Interop.Outlook.Folder, ByVal FolderType As Microsoft.Office.Interop.Outlook.OlDefaultFolders) As Boolean
            Dim DefaultFolder As Microsoft.Office.Interop.Outlook.Folder
            Dim ex As Exception

            Try
                If Folder Is Nothing = False Then
                    DefaultFolder = CType(MsSession.GetDefaultFolder(FolderType), Microsoft.Office.Interop.Outlook.Folder)
                    Return (Folder.EntryID.ToLower = DefaultFolder.EntryID.ToLower)
                End If


            Catch ex
                Log.WriteMsg(ex)
            End Try

            Return False
        End Function

        ''' <summary>
        ''' Turns comma lists into semicolon lists and removes one space after each semicolon: "Red,
        ''' Blue,Green" becomes "Red; Blue;Green" and then "Red;Blue;Green"; Nothing gives "".
        ''' </summary>
        Friend Shared Function GetCleanCategories(ByVal Categories As String) As String
            If Categories Is Nothing = False Then
                Categories = Categories.Replace(",", ";")
                Categories = Categories.Replace("; ", ";")
            Else
                Categories = ""
            End If
            Return Categories
        End Function

        Friend Shared Function GetCurrentItem() As Object
            ' Calls the overload with False only because a ByRef argument is needed; the flag it
            ' gets back is dropped.
            Return GetCurrentItem(False)
        End Function

        ''' <summary>
        ''' An Explorer window gives its first selected item and sets isInspector to False; any
        ''' other window gives the active inspector's item and sets it to True; isInspector is
        ''' untouched when there is no Outlook or active window, and errors give Nothing.
        ''' </summary>
        Friend Shared Function GetCurrentItem(ByRef isInspector As Boolean) As Object
            Dim Item As Object
            Dim Explorer As Microsoft.Office.Interop.Outlook.Explorer
            Dim Inspector As Object
            Dim Selection As Microsoft.Office.Interop.Outlook.Selection = Nothing

            Inspector = Nothing
            Item = Nothing

            Try
                If MsOutlook Is Nothing = False Then
                    Inspector = MsOutlook.ActiveWindow
                    If Inspector Is Nothing = False Then
                        If TypeOf Inspector Is Microsoft.Office.Interop.Outlook.Explorer Then
                            isInspector = False
                            Explorer = CType(Inspector, Microsoft.Office.Interop.Outlook.Explorer)
                            Selection = GetExplorerSelection(Explorer)
                            If Selection Is Nothing = False Then
                                If Selection.Count Then
                                    ' Selection is 1-based, so index 1 is the first selected item.
                                    Item = (Selection.Item(1))
                                End If
                            End If
                        Else
                            isInspector = True
                            Inspector = MsOutlook.ActiveInspector
                            If Inspector Is Nothing = False Then
                                Item = (Inspector.CurrentItem)
                            End If
                        End If
                    End If
                End If

            Catch
            End Try

            Return Item
        End Function

        Friend Shared Function GetCurrentItems() As Collection
            Dim isInspector As Boolean
            Return GetCurrentItems(isInspector)
        End Function

        ''' <summary>
        ''' Works like GetCurrentItem but collects every selected item; Finally returns the
        ''' collection even after an error, so the caller always gets one, empty or holding the
        ''' items added before the failure.
        ''' </summary>
        Friend Shared Function GetCurrentItems(ByRef isInspector As Boolean) As Collection
            Dim i As Int32
            Dim col As New Collection
            Dim ins As Object

            Dim Explorer As Microsoft.Office.Interop.Outlook.Explorer
            Dim Selection As Microsoft.Office.Interop.Outlook.Selection

            ins = Nothing
            Try
                If MsOutlook Is Nothing = False Then

                    ins = MsOutlook.ActiveWindow
                    If ins Is Nothing = False Then
                        If TypeOf ins Is Microsoft.Office.Interop.Outlook.Explorer Then
                            isInspector = False
                            Explorer = CType(ins, Microsoft.Office.Interop.Outlook.Explorer)
                            Selection = GetExplorerSelection(Explorer)
                            If Selection Is Nothing = False Then
                                For i = 1 To Selection.Count
                                    col.Add(Selection.Item(i))
                                Next
                            End If
                        Else
                            isInspector = True
                            ins = MsOutlook.ActiveInspector
                            If ins Is Nothing = False Then
                                col.Add((ins.CurrentItem))
                            End If
                        End If
                    End If
                End If
            Catch
            Finally
                GetCurrentItems = col
            End Try
        End Function

        ''' <summary>
        ''' Returns Nothing for a missing explorer or when the current folder cannot be read or cast
        ''' to Folder.
        ''' </summary>
        Friend Shared Function GetCurrentFolder(ByVal Exp As Microsoft.Office.Interop.Outlook.Explorer) As Microsoft.Office.Interop.Outlook.Folder
            Dim Folder As Microsoft.Office.Interop.Outlook.Folder
            Try
                If Exp Is Nothing Then
                    Folder = Nothing
                Else
                    Folder = CType(Exp.CurrentFolder, Microsoft.Office.Interop.Outlook.Folder)
                End If
            Catch
                Folder = Nothing
            End Try
            Return Folder
        End Function

        ''' <summary>
        ''' Reading Count inside the Try makes a selection that fails on use show up here, so it is
        ''' returned as Nothing instead of failing in the caller.
        ''' </summary>
        Friend Shared Function GetExplorerSelection(ByVal Exp As Microsoft.Office.Interop.Outlook.Explorer) As Microsoft.Office.Interop.Outlook.Selection
            Dim Selection As Microsoft.Office.Interop.Outlook.Selection = Nothing
            Dim Count As Int32
            Dim ex As Exception

            If Exp Is Nothing = False Then
                Try
                    Selection = Exp.Selection
                    If Selection Is Nothing = False Then
                        Count = Selection.Count
                    End If
                Catch ex
                    Selection = Nothing
                End Try
            End If

            Return Selection
        End Function

        ''' <summary>
        ''' Gives 0 when Outlook is not attached or the Explorers collection cannot be read.
        ''' </summary>
        Friend Shared Function GetExplorersCount() As Int32
            Dim Explorers As Microsoft.Office.Interop.Outlook.Explorers

            Try
                If MsOutlook Is Nothing = False Then
                    Explorers = MsOutlook.Explorers
                    If Explorers Is Nothing = False Then
                        Return Explorers.Count
                    End If
                End If
            Catch

            End Try
            Return 0
        End Function

        ''' <summary>
        ''' Walks active explorer, navigation pane, mail module and its favorites group with no
        ''' error handling, so a missing link such as no active explorer throws to the caller.
        ''' </summary>
        Friend Shared Function GetFavoritesGroup() As Microsoft.Office.Interop.Outlook.NavigationGroup
            Dim Exp As Microsoft.Office.Interop.Outlook.Explorer = _
                    MsOutlook.ActiveExplorer
            Dim Pane As Microsoft.Office.Interop.Outlook.NavigationPane = _
                    Exp.NavigationPane
            Dim Modules As Microsoft.Office.Interop.Outlook.NavigationModules = _
                    Pane.Modules
            Dim [Module] As Microsoft.Office.Interop.Outlook.MailModule = _
                    CType(Modules.GetNavigationModule(Microsoft.Office.Interop.Outlook.OlNavigationModuleType.olModuleMail), _
                         Microsoft.Office.Interop.Outlook.MailModule)
            Dim Groups As Microsoft.Office.Interop.Outlook.NavigationGroups = [Module].NavigationGroups

            Return Groups.GetDefaultNavigationGroup(Microsoft.Office.Interop.Outlook.OlGroupType.olFavoriteFoldersGroup)
        End Function

        ''' <summary>
        ''' Nothing or empty arguments are treated alike; no entry ID gives Nothing, and the store
        ''' ID is passed only when it is non-empty.
        ''' </summary>
        Friend Shared Function GetFolderByID(ByVal eid As String, Optional ByVal sid As String = "") As Microsoft.Office.Interop.Outlook.Folder
            Dim Folder As Microsoft.Office.Interop.Outlook.Folder

            Folder = Nothing

            If eid Is Nothing Then
                eid = ""
            End If
            If sid Is Nothing Then
                sid = ""
            End If

            If eid.Length > 0 Then
                If sid.Length > 0 Then
                    ' The cast to _NameSpace reaches GetFolderFromID on the shared session; an
                    ' unknown ID throws to the caller.
                    Folder = CType(CType(MsSession, Microsoft.Office.Interop.Outlook._NameSpace).GetFolderFromID(eid, sid), Microsoft.Office.Interop.Outlook.Folder)
                Else
                    Folder = CType(CType(MsSession, Microsoft.Office.Interop.Outlook._NameSpace).GetFolderFromID(eid), Microsoft.Office.Interop.Outlook.Folder)
                End If
            End If

            Return Folder
        End Function

        ''' <summary>
        ''' The first path segment names a store, matched to DisplayName ignoring case, and each
        ''' later segment names a child folder under that store's root.
        ''' </summary>
        Friend Shared Function GetFolderByPath(ByVal Path As String) As Microsoft.Office.Interop.Outlook.Folder
            Dim Stores As Microsoft.Office.Interop.Outlook.Stores = Nothing
            Dim Store As Microsoft.Office.Interop.Outlook.Store = Nothing
            Dim Folders As Microsoft.Office.Interop.Outlook.Folders = Nothing
            Dim Folder As Microsoft.Office.Interop.Outlook.Folder = Nothing
            Dim S() As String
            Dim Found As Boolean
            Dim i As Int32
            Dim sName As String
            Dim sOrig As String = ""

            sOrig = Path
            sName = ""

            ' Both slash styles are accepted by turning backslashes into forward slashes before
            ' splitting.
            Path = Path.Replace("\", "/")

            ' Leading separators are dropped one character at a time, so "\\Store\Inbox\Sub"
            ' becomes "Store/Inbox/Sub" and splits into a store name and two folder names.
            Do While Path.StartsWith("/")
                Path = Path.Substring(1)
            Loop

            If Path.Length = 0 Then
                Return Nothing
            End If

            S = Path.Split("/")
            If S.Length = 0 Then
                Return Nothing
            End If

            Stores = MsSession.Stores
            For i = 1 To Stores.Count
                ' Stores is 1-based; when the loop finds no match, Found stays False and Nothing
                ' is returned.
                Store = Stores(i)
                Try
                    sName = Store.DisplayName
                Catch
                    ' A store whose name cannot be read is treated as unnamed and skipped.
                    sName = ""
                End Try
                If sName.Length > 0 Then
                    If sName.ToLower = S(0).ToLower Then
                        '--- Store found
                        Found = True
                        Exit For
                    End If
                End If
            Next

            If Found = False Then
                Return Nothing
            End If

            ' Segments are resolved under the root folder, so a path naming only a store, like
            ' "Store", returns Nothing and not the root.
            Folders = Store.GetRootFolder().Folders

            For i = 1 To S.Length - 1
                ' An empty segment ends the walk and returns the last folder found, so
                ' "Store/Inbox/" and "Store/Inbox//Sub" both return Inbox.
                If S(i).Length = 0 Then
                    Exit For
                End If
                Try
                    Folder = CType(Folders(S(i)), Microsoft.Office.Interop.Outlook.Folder)
                Catch ex As Exception
                    ' A name that does not exist makes the lookup throw, which leaves Folder as
                    ' Nothing so the whole path resolves to Nothing.
                    Folder = Nothing
                End Try
                If Folder Is Nothing Then
                    Exit For
                End If

                Folders = Folder.Folders
            Next

            Return Folder
        End Function

        ''' <summary>
        ''' Compares the item's EntryId, ignoring case, with the item in each open inspector window.
        ''' </summary>
        Friend Shared Function ItemIsOpened(ByVal Item As Object) As Boolean
            Dim sID1 As String
            Dim sID2 As String
            Dim Inspector As Microsoft.Office.Interop.Outlook.Inspector
            Dim Inspectors As Microsoft.Office.Interop.Outlook.Inspectors
            Dim IspItem As Object
            Dim i As Integer
            Dim ex As Exception

            Try
                sID1 = CStr(Item.EntryId).ToLower
                sID2 = ""
                IspItem = Nothing
                Inspectors = MsOutlook.Inspectors
                Inspector = Nothing
                For i = 1 To Inspectors.Count
                    Inspector = Inspectors.Item(i)
                    IspItem = Inspector.CurrentItem
                    sID2 = CStr(IspItem.EntryId).ToLower
                    If sID1 = sID2 Then
                        Return True
                    End If
                Next i

                Return False

            Catch ex
                Log.WriteMsg(ex)
                ' On any error the item is reported as open, so a caller checking this takes the
                ' more cautious path.
                Return True
            End Try
        End Function

        ''' <summary>
        ''' Uses the first two characters of the version string: "16.0.0.1234" gives "16" and so 16,
        ''' while single-digit versions give "8." or "9." and are matched by the Case lines.
        ''' </summary>
        Friend Shared ReadOnly Property Version() As Int32
            Get
                Dim sVersion As String

                If _Version Then
                    Return _Version
                End If

                If MsOutlook Is Nothing = False Then
                    sVersion = MsOutlook.Version.Substring(0, 2)
                    Select Case sVersion
                        Case "8."
                            _Version = 8
                        Case "9."
                            _Version = 9
                        Case Else
                            If IsNumeric(sVersion) Then
                                _Version = CType(sVersion, Int32)
                            Else
                                _Version = 0
                            End If
                    End Select
                Else
                    ' Not cached while Outlook is absent, since zero makes the next read try
                    ' again.
                    _Version = 0
                End If

                Return _Version
            End Get
        End Property
    End Class

#End Region

#Region "Dimdo class"
    Partial Friend Class Dimdo

        ''' <summary>
        ''' Prefix for every ProgID this class passes to CreateObject.
        ''' </summary>
        Private Const PROG_ID As String = "dimdo."

        Friend Const USERPROP_GUID As String = "{00020329-0000-0000-C000-000000000046}"

        ''' <summary>
        ''' True only after this class logged the session on itself in stand-alone mode, so LogOff
        ''' never logs off a session that borrows Outlook's MAPI object.
        ''' </summary>
        Private Shared _LogoffSession As Boolean = False
        Private Shared _Session As Redemption.RDOSession = Nothing

        ''' <summary>
        ''' Set by Outlook.Logon; when not Nothing, its MAPIOBJECT is handed to the session instead
        ''' of a separate logon.
        ''' </summary>
        Friend Shared MsSession As Object = Nothing
        Private Shared _Utils As Redemption.MAPIUtils = Nothing

        ''' <summary>
        ''' Calls Cleanup before dropping the reference; the Utils property makes a new object on
        ''' its next read.
        ''' </summary>
        Friend Shared Sub DisposeMapiUtils()
            Try
                If _Utils Is Nothing = False Then
                    _Utils.Cleanup()
                    _Utils = Nothing
                End If
            Catch
            End Try
        End Sub

        Friend Shared ReadOnly Property Session() As Redemption.RDOSession
            Get
                ' Every read of the property checks the logon, so callers never have to log on
                ' first.
                Logon(_Session, MsSession)
                Return _Session
            End Get
        End Property

        ''' <summary>
        ''' Creates the session on first use; if it is not logged on, it borrows the namespace's
        ''' MAPI object when one is given, otherwise it logs on itself with the fourth argument
        ''' False.
        ''' </summary>
        Private Shared Sub Logon(ByRef Session As Redemption.RDOSession, Optional ByVal olNs As Object = Nothing)
            If Session Is Nothing Then
                Session = CType(CreateObject(PROG_ID & "dimdosession"), Redemption.RDOSession)
            End If
            If Session.LoggedOn = False Then
                If olNs Is Nothing = False Then
                    Session.MAPIOBJECT = olNs.MAPIOBJECT
                    _LogoffSession = False
                Else
                    Session.Logon(, , , False)
                    ' Logoff is owned by this class only in stand-alone mode.
                    If ThisApp.IsRedemptionStandAlone = False Then
                        _LogoffSession = False
                    Else
                        _LogoffSession = True
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Logs off only a session this class logged on itself; with Dispose True both references
        ''' are dropped, so the next Session read creates and logs on a fresh object.
        ''' </summary>
        Friend Shared Sub LogOff(Optional ByVal Dispose As Boolean = True)
            Try
                If _LogoffSession AndAlso _Session Is Nothing = False Then
                    _Session.Logoff()
                    _LogoffSession = False
                End If

                If Dispose Then
                    _Session = Nothing
                    MsSession = Nothing
                End If

            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Created on first read and kept until DisposeMapiUtils releases it.
        ''' </summary>
        Friend Shared ReadOnly Property Utils() As Redemption.MAPIUtils
            Get
                If _Utils Is Nothing Then
                    _Utils = CreateMapiUtils()
                End If
                Return _Utils
            End Get
        End Property

        ''' <summary>
        ''' Builds the ProgID from the item's type name: "MailItem" loses its "item" suffix, giving
        ''' "sfMail", with PROG_ID in front; a name without that suffix is used whole, and the new
        ''' object's Item is set to the given item by late binding.
        ''' </summary>
        Friend Shared Function CreateSafeObject(ByVal oItem As Object) As Object
            Dim Obj As Object = Nothing
            Dim ObjName As String = ""

            If oItem Is Nothing Then
                Return Nothing
            End If

            ObjName = TypeName(oItem)
            If ObjName.EndsWith("item", StringComparison.OrdinalIgnoreCase) Then
                ObjName = ObjName.Substring(0, ObjName.Length - 4)
            End If
            ObjName = "sf" & ObjName
            Obj = CreateObject(PROG_ID & ObjName)
            Obj.Item = oItem
            Return Obj
        End Function

        ''' <summary>
        ''' Wraps an existing raw table by setting its late-bound Item; the Object is converted to
        ''' MAPITable on return.
        ''' </summary>
        Friend Shared Function CreateMapiTable(ByVal RawTable As Object) As Redemption.MAPITable
            Dim Tbl As Object

            Tbl = CreateObject(PROG_ID & "sfTable")
            Tbl.Item = RawTable
            Return Tbl

        End Function

        ''' <summary>
        ''' Returns a table with no Item set, for the caller to fill.
        ''' </summary>
        Friend Shared Function CreateMapiTable() As Redemption.MAPITable
            Return CType(CreateObject(PROG_ID & "sfTable"), Redemption.MAPITable)
        End Function

        ''' <summary>
        ''' Each call makes a new instance, while the Utils property reuses one.
        ''' </summary>
        Friend Shared Function CreateMapiUtils() As Redemption.MAPIUtils
            Return CType(CreateObject(PROG_ID & "sfUtils"), Redemption.MAPIUtils)
        End Function

    End Class


#End Region

End Class

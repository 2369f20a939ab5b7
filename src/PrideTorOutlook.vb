''' <summary>
''' Connects the add-in to a running Outlook instance and tracks its windows for the lifetime of the
''' add-in. Application.Init stores the host and its MAPI namespace. Startup then finishes either at
''' once or when a delayed StartupHandler raises its event: it checks the stored version, the
''' licence, the settings and the Windows version, and wraps every explorer and inspector already
''' open. Explorers and Inspectors keep one wrapper per Outlook window, keyed by numbers from the
''' shared GetNextKey counter, and add more wrappers as Outlook raises NewExplorer and NewInspector.
''' Each wrapper records itself in ActiveWindow on creation and on activation, so the last entry
''' there is the window most recently activated. Application.Release disposes every wrapper before
''' dropping the Outlook references and runs only once.
''' </summary>
Friend Class PrideTorOutlook

    Friend Shared g_CmdBarCounter As Integer
    ''' <summary>
    ''' Startup clears this flag and Release sets it before any teardown step; Release checks it
    ''' first, so a second call does nothing.
    ''' </summary>
    Friend Shared UnloadingAddin As Boolean
    Private Shared p As Integer

    ''' <summary>
    ''' Hands out the keys "1", "2", "3" and so on, never reused within a session. Explorers and
    ''' inspectors share this counter, so keys are unique across both kinds of window, which
    ''' ActiveWindow's combined _All collection relies on when it stores both under these keys.
    ''' </summary>
    Friend Shared Function GetNextKey() As String
        p += 1
        GetNextKey = p.ToString
    End Function

    Friend Class Application
        ''' <summary>
        ''' Must run before Startup, because CompleteStartup, the window wrappers and Release all
        ''' read the PrideTor.Outlook.MsOutlook set here. The same MAPI namespace object is also
        ''' given to PrideTor.Dimdo, so both use one session.
        ''' </summary>
        Friend Shared Sub Init(ByVal Host As Microsoft.Office.Interop.Outlook.Application)
            PrideTor.Outlook.MsOutlook = Host
            PrideTor.Outlook.MsSession = Host.GetNamespace("mapi")
            PrideTor.Dimdo.MsSession = PrideTor.Outlook.MsSession
            ' The texts follow Outlook's user-interface language (German or English).
            PrideTor.Language.LangId = Host.LanguageSettings.LanguageID(Microsoft.Office.Core.MsoAppLanguageID.msoLanguageIDUI)

        End Sub

        ''' <summary>
        ''' With a positive ThisApp.AsyncStartupDelay the remaining work waits until the
        ''' StartupHandler object raises CompleteStartup, which reaches the method below through the
        ''' WithEvents field. Otherwise that work runs at once, within this call.
        ''' </summary>
        Friend Shared Sub Startup()
            UnloadingAddin = False
            If ThisApp.AsyncStartupDelay > 0 Then
                StartupHandler = New ThisApp.StartupHandler
            Else
                CompleteStartup()
            End If
        End Sub

        Private Shared Sub CompleteStartup() Handles StartupHandler.CompleteStartup
            ' Setting the WithEvents field to Nothing unhooks the handler, so the same
            ' StartupHandler cannot trigger this method a second time.
            StartupHandler = Nothing
            ' Each stage sits in its own Try, so a failure is logged and the later stages still
            ' run. The version check comes first, so VersionFirstStart and VersionDowngraded are
            ' already set when the licence, settings and ThisApp code run.
            Try
                CheckFirstStart()
                ' License.Init runs only while AppFirstInstalled is still unset, but Verify runs
                ' on every start.
                If PrideTorLicense.License.AppFirstInstalled Is Nothing Then
                    PrideTorLicense.License.Init()
                End If
                PrideTorLicense.License.Verify(False, False, True)
                PrideTorActivation.Current.SyncStart()
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try

            Try
                ThisApp.Init()
                With ThisApp.Settings
                    .Read(True)
                End With
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try

            Try
                ThisApp.Application.InitBeforeOutlookWindows()
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try

            ' Explorers.Init and Inspectors.Init catch their own errors. Open windows are wrapped
            ' between InitBeforeOutlookWindows and InitAfterOutlookWindows, so ThisApp code can
            ' prepare before any wrapper exists and can finish once all of them are in place.
            ' Inspectors are tracked only when ThisApp.UseInspector is True.
            With PrideTor.Outlook.MsOutlook
                PrideTorOutlook.Explorers.Init(.Explorers)
                If ThisApp.UseInspector = True Then
                    PrideTorOutlook.Inspectors.Init(.Inspectors)
                End If
            End With

            Try
                ThisApp.Application.InitAfterOutlookWindows()
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try

            Try
                ' Runs last. Its result is only recorded in SupportedVersionChecker's flags and
                ' Message, for other code to read.
                SupportedVersionChecker.Execute()
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try

        End Sub

        ''' <summary>
        ''' True when no version was stored yet, or when the running version is higher than the
        ''' stored one; set by CheckFirstStart.
        ''' </summary>
        Private Shared _VersionFirstStart As Boolean
        Friend Shared ReadOnly Property VersionFirstStart() As Boolean
            Get
                Return _VersionFirstStart
            End Get
        End Property

        ''' <summary>
        ''' True when the running version is lower than the stored one; set by CheckFirstStart.
        ''' </summary>
        Private Shared _VersionDowngraded As Boolean
        Friend Shared ReadOnly Property VersionDowngraded() As Boolean
            Get
                Return _VersionDowngraded
            End Get
        End Property

        ''' <summary>
        ''' The version string stored before this start, or Nothing if none was stored.
        ''' </summary>
        Private Shared _PreviousVersion As String
        Friend Shared ReadOnly Property PreviousVersion() As String
            Get
                Return _PreviousVersion
            End Get
        End Property

        ''' <summary>
        ''' Compares the running version with the "Version" value under the current user's AppRoot
        ''' key, part by part and numerically from the left; the first part that differs decides.
        ''' Example: running 3.2.0 against a stored 3.10.1 compares 3 with 3, then 2 with 10, so
        ''' Downgraded is set even though "3.2" sorts after "3.10" as text.
        ''' </summary>
        Private Shared Sub CheckFirstStart()
            Dim FirstStart As Boolean
            Dim Downgraded As Boolean
            Try
                Dim Version As String = PrideTor.App.GetVersion(True, True)
                Dim SettingsVersion As String = CType(PrideTor.Registry.CurrentUser.AppRoot.GetValue("Version"), String)
                Dim Current() As String
                Dim Previous() As String
                Dim Cur As Integer
                Dim Prev As Integer

                If SettingsVersion IsNot Nothing Then
                    _PreviousVersion = SettingsVersion
                    If Version <> SettingsVersion Then
                        ' Each part goes through Int32.Parse. A part that is not a number throws;
                        ' the error is logged, and the Finally block still publishes the flags
                        ' found so far.
                        Current = Version.Split(".")
                        Previous = SettingsVersion.ToString.Split(".")

                        ' The loop runs over the running version's parts only. A running version
                        ' with more parts counts as newer once the shared parts match, so 3.1.2
                        ' against 3.1 sets FirstStart. One with fewer parts and equal shared
                        ' parts, such as 3.1 against 3.1.2, sets neither flag.
                        For Ver As Integer = 0 To Current.Length - 1
                            If Previous.Length > Ver Then
                                Cur = Int32.Parse(Current(Ver))
                                Prev = Int32.Parse(Previous(Ver))
                                If Cur > Prev Then
                                    FirstStart = True
                                    Exit For
                                ElseIf Cur < Prev Then
                                    Downgraded = True
                                    Exit For
                                End If
                            Else
                                FirstStart = True
                                Exit For
                            End If
                        Next
                    End If
                Else
                    FirstStart = True
                End If

                ' Only a first start or an upgrade writes the running version back. After a
                ' downgrade the higher stored version is kept, so later returning to that version
                ' is not seen as a first start.
                If FirstStart = True Then
                    PrideTor.Registry.CurrentUser.AppRoot.SetValue("Version", Version)
                End If

            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            Finally
                _VersionFirstStart = FirstStart
                _VersionDowngraded = Downgraded
            End Try
        End Sub

        ''' <summary>
        ''' Holds an object only while a delayed startup is pending; its CompleteStartup event is
        ''' routed to the method of the same name.
        ''' </summary>
        Private Shared WithEvents StartupHandler As ThisApp.StartupHandler = Nothing
        Private Shared _WaitForCTPFactoryInst As Integer
        ''' <summary>
        ''' Tears down in the reverse order of startup. The wrappers go first, because their Dispose
        ''' closes the ThisApp window objects and unregisters them from ActiveWindow. ThisApp
        ''' follows, then the Dimdo logoff, and the Outlook references are dropped last.
        ''' UnloadingAddin is set before any step, so a later call, for example from another
        ''' explorer closing during teardown, is skipped.
        ''' </summary>
        Friend Shared Sub Release(Optional ByVal RemoveMode As Extensibility.ext_DisconnectMode = Extensibility.ext_DisconnectMode.ext_dm_HostShutdown)
            If UnloadingAddin = False Then
                Try
                    UnloadingAddin = True

                    PrideTorOutlook.Explorers.Release()
                    PrideTorOutlook.Inspectors.Release()

                    ThisApp.Release()

                    PrideTor.Dimdo.LogOff(True)
                    PrideTor.Dimdo.MsSession = Nothing
                    PrideTor.Outlook.MsSession = Nothing
                    PrideTor.Outlook.MsOutlook = Nothing

                Catch ex As Exception
                    PrideTor.Log.WriteMsg(ex)
                Finally
                    ' Forces a collection after the references are cleared, whether or not the
                    ' teardown failed, so COM wrappers that are no longer referenced can be
                    ' finalized.
                    System.GC.Collect()
                End Try
            End If
        End Sub
    End Class

    Friend Class SupportedVersionChecker
        ''' <summary>
        ''' Both flags start as True and are only ever cleared. Message keeps the text of the last
        ''' check that failed.
        ''' </summary>
        Friend Shared OutlookVersionSupported As Boolean = True
        Friend Shared WindowsVersionSupported As Boolean = True

        Friend Shared ReadOnly Property Issues() As Boolean
            Get
                ' True when either the Outlook check or the Windows check has failed.
                Return (Not OutlookVersionSupported) Or (Not WindowsVersionSupported)
            End Get
        End Property

        Private Shared _Message As String = ""
        Friend Shared Property Message() As String
            Get
                Return _Message
            End Get
            Private Set(value As String)
                ' Nothing is stored as an empty string, so readers never get Nothing back.
                If value = Nothing Then value = ""
                _Message = value
            End Set
        End Property

        Friend Shared Sub Execute()

            Try
                ' Compares the running Windows version with 10.0.16299 using MustBeNewer False and
                ' text resource 1. The comparison itself happens in IsOk, through
                ' PrideTorLicense.LicenseItem.
                CheckWindowsVersion("10.0.16299", False, 1)
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try

        End Sub

        ''' <summary>
        ''' Tag 0 gives "". The Tag plus PrideTor.Language.Offset must be 1 or 10001 to give text.
        ''' For Tag 1 that means an offset of 0 (German) or 10000 (English).
        ''' </summary>
        Private Shared Function GetResource(ByVal Tag As Integer) As String
            Dim ofs As Integer = 0
            Dim Msg As String = ""
            If Tag <> 0 Then
                ofs = Tag + PrideTor.Language.Offset
                ' Any other sum, for example Tag 2 with either offset, leaves Msg empty.
                Select Case ofs
                    Case 1
                        Msg = "Bei Ihrer Windows-Version kann es Probleme geben, die Fenster des Category-Manager korrekt anzuzeigen. "
                        Msg &= "Wenn Sie Probleme feststellen, aktualisieren Sie bitte Windows (nicht Outlook, auch nicht den Category-Manager)."
                    Case 10001
                        Msg = "Your version of Windows could have issues displaying Category Manager correctly." & vbCrLf
                        Msg &= "If you face issue, please update Windows (not Outlook, not Category Manager)."
                End Select
            End If
            Return Msg
        End Function

        ''' <summary>
        ''' Wraps both version strings in LicenseItem objects only to use their AppVersion
        ''' comparison; the running version comes from the Outlook Application object. When the
        ''' check fails, the flag is cleared and Message is replaced with the resource text. An
        ''' exception thrown before the comparison is logged and leaves both unchanged.
        ''' </summary>
        Friend Shared Sub CheckOutlookVersion(ByVal Version As String, ByVal MustBeNewer As Boolean, ByVal ResourceId As Integer)
            Try
                Dim RunningVersion As New PrideTorLicense.LicenseItem
                Dim CheckThis As New PrideTorLicense.LicenseItem

                CheckThis.AppVersion = Version
                RunningVersion.AppVersion = PrideTor.Outlook.MsOutlook.Version
                If Not IsOk(RunningVersion, CheckThis, MustBeNewer) Then
                    OutlookVersionSupported = False
                    Message = GetResource(ResourceId)
                End If

            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        Friend Shared Sub CheckWindowsVersion(ByVal Version As String, ByVal MustBeNewer As Boolean, ByVal ResourceId As Integer)
            Try
                Dim RunningVersion As New PrideTorLicense.LicenseItem
                Dim CheckThis As New PrideTorLicense.LicenseItem

                CheckThis.AppVersion = Version
                ' The running version is the operating system's Version rendered as a dotted
                ' string, so it takes part in the same LicenseItem comparison as the Outlook
                ' version.
                RunningVersion.AppVersion = System.Environment.OSVersion.Version.ToString
                If Not IsOk(RunningVersion, CheckThis, MustBeNewer) Then
                    WindowsVersionSupported = False
                    Message = GetResource(ResourceId)
                End If

            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        ''' <summary>
        ''' With MustBeNewer set, the running version passes only when IsEqual reports
        ''' VersionIsNewer against CheckThis. Without it, the check fails only when IsEqual reports
        ''' VersionEquals, and every other result passes.
        ''' </summary>
        Private Shared Function IsOk(ByVal RunningVersion As PrideTorLicense.LicenseItem, ByVal CheckThis As PrideTorLicense.LicenseItem, ByVal MustBeNewer As Boolean) As Boolean
            If MustBeNewer Then
                If RunningVersion.IsEqual(CheckThis) <> PrideTorLicense.LicenseItem.AppVersionCompare.VersionIsNewer Then Return False
            Else
                If RunningVersion.IsEqual(CheckThis) = PrideTorLicense.LicenseItem.AppVersionCompare.VersionEquals Then Return False
            End If
            Return True
        End Function
    End Class

    Friend Class ActiveWindow
        ''' <summary>
        ''' _All holds every tracked window in activation order, oldest first, and _VbExplorer and
        ''' _VbInspector keep the same order for each kind. Add removes and then re-appends, so the
        ''' last item of each list is the most recently activated window of that kind. Example:
        ''' activating A, B, C and then A again leaves B, C, A, so VbWindow is A and
        ''' PreviousVbWindow is C.
        ''' </summary>
        Private Shared _All As New Collection
        Private Shared _VbExplorer As New Collection
        Private Shared _VbInspector As New Collection

        ''' <summary>
        ''' Unwraps VbExplorer to the Outlook Explorer; returns Nothing when no explorer is tracked
        ''' or on any error.
        ''' </summary>
        Friend Shared ReadOnly Property MsExplorer() As Microsoft.Office.Interop.Outlook.Explorer
            Get
                Dim Win As Microsoft.Office.Interop.Outlook.Explorer = Nothing
                Try
                    Dim obj As PrideTorOutlook.Explorer = VbExplorer
                    If obj IsNot Nothing Then Win = obj.MsExplorer
                Catch
                End Try
                Return Win
            End Get
        End Property
        ''' <summary>
        ''' Collection is 1-based, so Item(Count) is the newest explorer entry.
        ''' </summary>
        Friend Shared ReadOnly Property VbExplorer() As PrideTorOutlook.Explorer
            Get
                Dim Win As PrideTorOutlook.Explorer = Nothing
                Try
                    Dim i As Integer = _VbExplorer.Count
                    If i > 0 Then Win = CType(_VbExplorer.Item(i), PrideTorOutlook.Explorer)
                Catch
                End Try
                Return Win
            End Get
        End Property

        Friend Shared ReadOnly Property MsInspector() As Microsoft.Office.Interop.Outlook.Inspector
            Get
                Dim Win As Microsoft.Office.Interop.Outlook.Inspector = Nothing
                Try
                    Dim obj As PrideTorOutlook.Inspector = VbInspector
                    If obj IsNot Nothing Then Win = obj.MsInspector
                Catch
                End Try
                Return Win
            End Get
        End Property
        ''' <summary>
        ''' Same rule as VbExplorer, applied to the inspector list.
        ''' </summary>
        Friend Shared ReadOnly Property VbInspector() As PrideTorOutlook.Inspector
            Get
                Dim Win As PrideTorOutlook.Inspector = Nothing
                Try
                    Dim i As Integer = _VbInspector.Count
                    If i > 0 Then Win = CType(_VbInspector.Item(i), PrideTorOutlook.Inspector)
                Catch
                End Try
                Return Win
            End Get
        End Property

        ''' <summary>
        ''' The Outlook Explorer or Inspector behind the most recently activated window of either
        ''' kind, returned as Object.
        ''' </summary>
        Friend Shared ReadOnly Property MsWindow() As Object
            Get
                Dim Win As Object = Nothing
                Try
                    Dim vbObj As PrideTor.IOutlookWindow = VbWindow
                    If vbObj IsNot Nothing Then Win = vbObj.MsWindow
                Catch
                End Try
                Return Win
            End Get
        End Property
        ''' <summary>
        ''' Reads the last entry of the combined list, so it can be an explorer or an inspector.
        ''' </summary>
        Friend Shared ReadOnly Property VbWindow() As PrideTor.IOutlookWindow
            Get
                Dim Win As PrideTor.IOutlookWindow = Nothing
                Try
                    Dim i As Integer = _All.Count
                    If i > 0 Then Win = CType(_All.Item(i), PrideTor.IOutlookWindow)
                Catch
                End Try
                Return Win
            End Get
        End Property

        Friend Shared ReadOnly Property PreviousMsWindow() As Object
            Get
                Dim Win As Object = Nothing
                Try
                    Dim vbObj As PrideTor.IOutlookWindow = PreviousVbWindow
                    If vbObj IsNot Nothing Then Win = vbObj.MsWindow
                Catch
                End Try
                Return Win
            End Get
        End Property

        ''' <summary>
        ''' Needs at least two entries; with only one tracked window it returns Nothing.
        ''' </summary>
        Friend Shared ReadOnly Property PreviousVbWindow() As PrideTor.IOutlookWindow
            Get
                Dim Win As PrideTor.IOutlookWindow = Nothing
                Try
                    Dim i As Integer = _All.Count
                    If i > 1 Then Win = CType(_All.Item(i - 1), PrideTor.IOutlookWindow)
                Catch
                End Try
                Return Win
            End Get
        End Property

        Friend Shared ReadOnly Property ListCount() As Integer
            Get
                Return _All.Count
            End Get
        End Property
        ''' <summary>
        ''' Index is 1-based, oldest first; an index above ListCount returns Nothing.
        ''' </summary>
        Friend Shared ReadOnly Property ListItemVb(ByVal Index As Integer) As PrideTor.IOutlookWindow
            Get
                Dim obj As PrideTor.IOutlookWindow = Nothing
                If _All.Count >= Index Then obj = CType(_All.Item(Index), PrideTor.IOutlookWindow)
                Return obj
            End Get
        End Property

        ''' <summary>
        ''' Removing the window first moves an entry that is already listed to the end, instead of
        ''' raising a duplicate-key error from Collection.Add. Anything that is not an Explorer is
        ''' cast to Inspector, so only these two wrapper types can be listed. The wrapper's own key
        ''' is the collection key in both lists.
        ''' </summary>
        Friend Shared Sub Add(obj As PrideTor.IOutlookWindow)
            Try
                If obj Is Nothing Then Exit Sub
                Remove(obj)

                Dim key As String = ""
                If TypeOf obj Is PrideTorOutlook.Explorer Then
                    key = CType(obj, PrideTorOutlook.Explorer).Key
                    _VbExplorer.Add(obj, key)

                Else
                    key = CType(obj, PrideTorOutlook.Inspector).Key
                    _VbInspector.Add(obj, key)
                End If
                _All.Add(obj, key)

            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Looks the entry up by the wrapper's key, so a window that was never added is ignored.
        ''' </summary>
        Friend Shared Sub Remove(obj As PrideTor.IOutlookWindow)
            If obj Is Nothing Then Exit Sub
            Try
                Dim key As String = ""
                If TypeOf obj Is PrideTorOutlook.Explorer Then
                    key = CType(obj, PrideTorOutlook.Explorer).Key
                    If _VbExplorer.Contains(key) Then _VbExplorer.Remove(key)
                Else
                    key = CType(obj, PrideTorOutlook.Inspector).Key
                    If _VbInspector.Contains(key) Then _VbInspector.Remove(key)
                End If
                If _All.Contains(key) Then _All.Remove(key)

            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        Private Shared q As Integer
        Private Shared Function GetNextKey() As String
            q += 1
            GetNextKey = q.ToString
        End Function

    End Class

    Friend Class Explorers
        ''' <summary>
        ''' One wrapper per explorer, stored under its key. Init creates it and Release sets it to
        ''' Nothing.
        ''' </summary>
        Private Shared _coll As Collection

        ''' <summary>
        ''' Hooks NewExplorer by assigning the WithEvents field, then wraps the explorers that are
        ''' already open. Only the first explorer that is the same object as Outlook's ActiveWindow
        ''' gets doActivate, so its activation logic runs from the constructor. When Outlook reports
        ''' no active window, no explorer gets it.
        ''' </summary>
        Friend Shared Sub Init(ByVal MsExplorers As Microsoft.Office.Interop.Outlook.Explorers)
            Try
                _coll = New Collection
                _MsExplorers = MsExplorers

                If _MsExplorers.Count > 0 Then
                    Dim i As Integer
                    Dim doActivate As Boolean
                    Dim Win As Microsoft.Office.Interop.Outlook.Explorer = Nothing
                    Dim ItemVb As PrideTorOutlook.Explorer = Nothing
                    Dim ActiveDoneOnce As Object = PrideTor.Outlook.MsOutlook.ActiveWindow
                    Dim DoCheckActive As Boolean = (ActiveDoneOnce IsNot Nothing)

                    For i = 1 To _MsExplorers.Count
                        doActivate = False
                        Win = _MsExplorers.Item(i)

                        ' A failure while wrapping one explorer is logged, and the loop goes on
                        ' with the next one.
                        Try
                            If DoCheckActive Then
                                If Win Is ActiveDoneOnce Then
                                    doActivate = True
                                    DoCheckActive = False
                                End If
                            End If
                            Add(Win, doActivate)

                        Catch ex As Exception
                            PrideTor.Log.WriteMsg(ex)
                        End Try

                    Next
                End If

            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
        ''' <summary>
        ''' Clearing _MsExplorers first unhooks NewExplorer. Dispose unregisters each wrapper from
        ''' ActiveWindow but not from _coll, so the loop indexes stay valid while it runs; _coll is
        ''' dropped afterwards in the Finally block.
        ''' </summary>
        Friend Shared Sub Release()
            Try
                _MsExplorers = Nothing
                If _coll IsNot Nothing Then
                    Dim o As PrideTorOutlook.Explorer
                    For i As Integer = 1 To _coll.Count
                        o = CType(_coll.Item(i), PrideTorOutlook.Explorer)
                        o.Dispose()
                    Next
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            Finally
                _coll = Nothing
            End Try
        End Sub

        ''' <summary>
        ''' The wrapper is stored under the key it was built with, and its Close handler later
        ''' passes that key to Remove. The constructor catches its own errors, so the wrapper is
        ''' added even when its setup failed.
        ''' </summary>
        Private Shared Sub Add(ByVal MsExplorer As Microsoft.Office.Interop.Outlook.Explorer, ByVal doActivate As Boolean)
            Dim key As String = PrideTorOutlook.GetNextKey
            Dim o As New PrideTorOutlook.Explorer(MsExplorer, key, doActivate)
            _coll.Add(o, o.Key)
        End Sub
        Friend Shared ReadOnly Property Count() As Integer
            Get
                Return _coll.Count
            End Get
        End Property
        ''' <summary>
        ''' A String key is looked up by name and an Integer by 1-based position. Any other key
        ''' type, an unknown name or a position above Count returns Nothing.
        ''' </summary>
        Friend Shared ReadOnly Property Item(key As Object) As PrideTorOutlook.Explorer
            Get
                If TypeOf key Is String AndAlso _coll.Contains(CType(key, String)) Then
                    Return CType(_coll.Item(key), PrideTorOutlook.Explorer)
                ElseIf TypeOf key Is Integer AndAlso _coll.Count >= key Then
                    Return CType(_coll.Item(key), PrideTorOutlook.Explorer)
                Else
                    Return Nothing
                End If
            End Get
        End Property
        ''' <summary>
        ''' Disposes the wrapper before removing it. An unknown key does nothing, so a repeated
        ''' Close for the same window has no effect.
        ''' </summary>
        Friend Shared Sub Remove(key As Object)
            Try
                Dim o As PrideTorOutlook.Explorer = Item(key)
                If o IsNot Nothing Then
                    o.Dispose()
                    _coll.Remove(key)
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        Private Shared WithEvents _MsExplorers As Microsoft.Office.Interop.Outlook.Explorers
        ''' <summary>
        ''' New explorers are not activated here; their wrapper's Activate handler runs when Outlook
        ''' raises Activate for them.
        ''' </summary>
        Private Shared Sub MsExplorers_NewExplorer(ByVal Explorer As Microsoft.Office.Interop.Outlook.Explorer) Handles _MsExplorers.NewExplorer
            Try
                Add(Explorer, False)

            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
    End Class

    Friend Class Explorer : Implements IDisposable, PrideTor.IOutlookWindow
        ''' <summary>
        ''' Set only after a bar was actually created, and from then on it delivers the OnUpdate
        ''' events.
        ''' </summary>
        Private WithEvents _MsCommandBars As Microsoft.Office.Core.CommandBars
        Private _CommandBar As PrideTorMenu.Commandbar
        Private WithEvents _MsExplorer As Microsoft.Office.Interop.Outlook.Explorer
        Private _AppExplorer As ThisApp.Explorer
        Private _Key As String = ""
        ''' <summary>
        ''' Passed to ThisApp.Explorer.Activate, where it is True only on the first activation.
        ''' </summary>
        Private _FirstActivation As Boolean = True
        ''' <summary>
        ''' True once a bar exists, or from the start on Outlook 14 and later, where no bar is
        ''' built.
        ''' </summary>
        Private _BarCreated As Boolean

        ''' <summary>
        ''' Registering in ActiveWindow before ThisApp.Explorer is created makes this wrapper the
        ''' current explorer while that object is built. Errors are logged, which can leave a partly
        ''' built wrapper that Explorers.Add still stores.
        ''' </summary>
        Friend Sub New(ByVal MsExplorer As Microsoft.Office.Interop.Outlook.Explorer, ByVal sKey As String, ByVal doActivate As Boolean)
            _Key = sKey
            Try
                _MsExplorer = MsExplorer
                If PrideTor.Outlook.Version < 14 Then
                    CreateCommandBar()
                Else
                    _BarCreated = True
                End If
                PrideTorOutlook.ActiveWindow.Add(Me)
                _AppExplorer = New ThisApp.Explorer(Me)
                If doActivate = True Then MsExplorer_Activate()

            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        Protected disposed As Boolean = False
        ''' <summary>
        ''' Runs its steps only once. A failure in any step skips the steps after it, but disposed
        ''' is still set, so a second call does nothing. The disposing argument does not change what
        ''' happens.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposed Then
                If disposing Then
                End If
                Try
                    _AppExplorer.Close()
                    _AppExplorer = Nothing
                    PrideTorOutlook.ActiveWindow.Remove(Me)
                    RemoveCommandBar()
                    _MsExplorer = Nothing

                Catch ex As Exception
                    PrideTor.Log.WriteMsg(ex)
                End Try
            End If
            Me.disposed = True
        End Sub

        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        Friend ReadOnly Property AppExplorer() As ThisApp.Explorer
            Get
                Return _AppExplorer
            End Get
        End Property

        Friend ReadOnly Property MsExplorer() As Microsoft.Office.Interop.Outlook.Explorer
            Get
                Return _MsExplorer
            End Get
        End Property

        Public ReadOnly Property MsWindow As Object Implements PrideTor.IOutlookWindow.MsWindow
            Get
                Return _MsExplorer
            End Get
        End Property

        Public ReadOnly Property IsInspector As Boolean Implements PrideTor.IOutlookWindow.IsInspector
            Get
                Return False
            End Get
        End Property
        ''' <summary>
        ''' The current folder's name; an empty string when there is no folder or the call fails.
        ''' </summary>
        Public ReadOnly Property Caption() As String Implements PrideTor.IOutlookWindow.Caption
            Get
                Dim Text As String = ""
                Try
                    Dim folder As Microsoft.Office.Interop.Outlook.Folder = CType(MsExplorer.CurrentFolder, Microsoft.Office.Interop.Outlook.Folder)
                    Text = folder.Name
                Catch ex As Exception
                End Try
                Return Text
            End Get
        End Property
        ''' <summary>
        ''' DefaultMessageClass of the current folder; an empty string on any failure.
        ''' </summary>
        Public ReadOnly Property MsgClass() As String Implements PrideTor.IOutlookWindow.MsgClass
            Get
                Dim Text As String = ""
                Try
                    Dim folder As Microsoft.Office.Interop.Outlook.Folder = CType(MsExplorer.CurrentFolder, Microsoft.Office.Interop.Outlook.Folder)
                    Text = folder.DefaultMessageClass
                Catch ex As Exception
                End Try
                Return Text
            End Get
        End Property
        Friend ReadOnly Property Key() As String
            Get
                Return _Key
            End Get
        End Property

        ''' <summary>
        ''' Re-adding moves this wrapper to the end of ActiveWindow's lists. On Outlook versions
        ''' before 14, a bar that could not be built earlier is retried on every activation until
        ''' one exists.
        ''' </summary>
        Private Sub MsExplorer_Activate() Handles _MsExplorer.Activate
            Try
                PrideTorOutlook.ActiveWindow.Add(Me)

                If _BarCreated = False Then
                    If PrideTor.Outlook.Version < 14 Then
                        CreateCommandBar()
                    End If
                End If

                _AppExplorer.Activate(_FirstActivation)
                _FirstActivation = False

            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Removing its own entry disposes this wrapper. When Outlook then reports no explorers
        ''' left, the whole add-in is released, and UnloadingAddin keeps that to a single run.
        ''' </summary>
        Private Sub MsExplorer_Close() Handles _MsExplorer.Close
            Try
                PrideTorOutlook.Explorers.Remove(_Key)
                Dim Host As Microsoft.Office.Interop.Outlook.Application = PrideTor.Outlook.MsOutlook
                If Host IsNot Nothing Then
                    Dim MsExplorers As Microsoft.Office.Interop.Outlook.Explorers = Host.Explorers
                    If MsExplorers IsNot Nothing AndAlso MsExplorers.Count = 0 Then PrideTorOutlook.Application.Release()
                End If

            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        ''' <summary>
        ''' The check for Nothing covers wrappers whose construction failed and wrappers that were
        ''' already disposed.
        ''' </summary>
        Private Sub MsExplorer_Deactivate() Handles _MsExplorer.Deactivate
            Try
                If _AppExplorer IsNot Nothing Then _AppExplorer.Deactivate()
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        Friend ReadOnly Property CommandBar() As PrideTorMenu.Commandbar
            Get
                Return _CommandBar
            End Get
        End Property

        Friend ReadOnly Property CommandbarCreated() As Boolean
            Get
                Return _BarCreated
            End Get
        End Property

        ''' <summary>
        ''' _BarCreated and the OnUpdate hook are set only when CreateBar returns a bar, so a failed
        ''' attempt is retried on the next activation.
        ''' </summary>
        Private Sub CreateCommandBar()
            ' Einrichten einer Standard CommandBar.
            _CommandBar = New PrideTorMenu.Commandbar(Me)
            Dim Bar As Microsoft.Office.Core.CommandBar = _CommandBar.CreateBar
            If Bar IsNot Nothing Then
                _BarCreated = True
                _MsCommandBars = _MsExplorer.CommandBars
            End If
        End Sub

        ''' <summary>
        ''' Errors while removing the bar are ignored, and both references are cleared in every
        ''' case.
        ''' </summary>
        Private Sub RemoveCommandBar()
            Try
                If _CommandBar IsNot Nothing Then
                    If _MsCommandBars IsNot Nothing Then
                        _CommandBar.RemoveBar(_MsCommandBars)
                    End If
                End If
            Catch ex As Exception
            Finally
                _MsCommandBars = Nothing
                _CommandBar = Nothing
            End Try
        End Sub

        ''' <summary>
        ''' Copies the bar's visibility into ShowExplorerCommandbar and writes the settings only
        ''' when that value changed, while the position is saved on every update. Nothing is saved
        ''' while the settings are read-only.
        ''' </summary>
        Private Sub MsCommandBars_OnUpdate() Handles _MsCommandBars.OnUpdate
            If _CommandBar Is Nothing Then Exit Sub
            Try
                With ThisApp.Settings
                    If .IsReadOnly = False Then
                        Dim Bar As Microsoft.Office.Core.CommandBar = _CommandBar.MsBar
                        If Bar IsNot Nothing Then
                            Dim b As Boolean = Bar.Visible
                            If Not (.ShowExplorerCommandbar = b) Then
                                .ShowExplorerCommandbar = b
                                .Write(True, False, False)
                            End If
                            SavePosition(Bar)
                        End If
                    End If
                End With

            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Joins Position, Left and RowIndex with NUL characters and stores the bytes from
        ''' PrideTor.Convert.StringToByte under the bar's own registry name. Example: a top bar
        ''' (msoBarTop, 1) at Left 250 in row 3 gives "1", NUL, "250", NUL, "3".
        ''' </summary>
        Private Sub SavePosition(ByVal Bar As Microsoft.Office.Core.CommandBar)
            Try
                Dim s As String = CInt(Bar.Position) & Chr(0)
                s &= Bar.Left & Chr(0)
                s &= Bar.RowIndex
                Dim b As Byte() = PrideTor.Convert.StringToByte(s)
                PrideTor.Registry.CurrentUser.AppSettings.SetValue(_CommandBar.GetRegistryKey(), b)
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
    End Class

    Friend Class Inspectors
        ''' <summary>
        ''' Created by Init, which runs only when ThisApp.UseInspector is True; otherwise it stays
        ''' Nothing, and Release skips the loop.
        ''' </summary>
        Private Shared _coll As Collection

        ''' <summary>
        ''' Works like Explorers.Init: it hooks NewInspector, wraps the inspectors already open and
        ''' activates only the first one that is Outlook's ActiveWindow.
        ''' </summary>
        Friend Shared Sub Init(ByVal MsInspectors As Microsoft.Office.Interop.Outlook.Inspectors)
            Try
                _coll = New Collection
                _MsInspectors = MsInspectors

                If _MsInspectors.Count > 0 Then
                    Dim i As Integer
                    Dim doActivate As Boolean
                    Dim Win As Microsoft.Office.Interop.Outlook.Inspector = Nothing
                    Dim ItemVb As PrideTorOutlook.Inspector = Nothing
                    Dim ActiveDoneOnce As Object = PrideTor.Outlook.MsOutlook.ActiveWindow
                    Dim DoCheckActive As Boolean = (ActiveDoneOnce IsNot Nothing)

                    For i = 1 To _MsInspectors.Count
                        doActivate = False
                        Win = _MsInspectors.Item(i)

                        Try
                            If DoCheckActive Then
                                If Win Is ActiveDoneOnce Then
                                    doActivate = True
                                    DoCheckActive = False
                                End If
                            End If
                            Add(Win, doActivate)

                        Catch ex As Exception
                            PrideTor.Log.WriteMsg(ex)
                        End Try

                    Next
                End If

            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
        ''' <summary>
        ''' As in Explorers.Release, Dispose leaves _coll unchanged, so the indexes stay valid while
        ''' the loop disposes the wrappers.
        ''' </summary>
        Friend Shared Sub Release()
            Try
                _MsInspectors = Nothing
                If _coll IsNot Nothing Then
                    Dim o As PrideTorOutlook.Inspector
                    For i As Integer = 1 To _coll.Count
                        o = CType(_coll.Item(i), PrideTorOutlook.Inspector)
                        o.Dispose()
                    Next
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            Finally
                _coll = Nothing
            End Try
        End Sub

        ''' <summary>
        ''' ThisApp.Inspector.CreateChild decides from the inspector's current item whether the
        ''' window is tracked. When it returns Nothing, the inspector gets no wrapper and never
        ''' appears in ActiveWindow, while its key number is still used up.
        ''' </summary>
        Private Shared Sub Add(ByVal MsInspector As Microsoft.Office.Interop.Outlook.Inspector, ByVal doActivate As Boolean)
            Dim key As String = PrideTorOutlook.GetNextKey
            Dim Child As PrideTor.IOutlookItem = ThisApp.Inspector.CreateChild(MsInspector.CurrentItem, key)
            If Child IsNot Nothing Then
                Dim o As New PrideTorOutlook.Inspector(MsInspector, key, Child, doActivate)
                _coll.Add(o, o.Key)
            End If
        End Sub
        Friend Shared ReadOnly Property Count() As Integer
            Get
                Return _coll.Count
            End Get
        End Property
        Friend Shared ReadOnly Property Item(key As Object) As PrideTorOutlook.Inspector
            Get
                If TypeOf key Is String AndAlso _coll.Contains(CType(key, String)) Then
                    Return CType(_coll.Item(key), PrideTorOutlook.Inspector)
                ElseIf TypeOf key Is Integer AndAlso _coll.Count >= key Then
                    Return CType(_coll.Item(key), PrideTorOutlook.Inspector)
                Else
                    Return Nothing
                End If
            End Get
        End Property
        Friend Shared Sub Remove(key As Object)
            Try
                Dim o As PrideTorOutlook.Inspector = Item(key)
                If o IsNot Nothing Then
                    o.Dispose()
                    _coll.Remove(key)
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        Private Shared WithEvents _MsInspectors As Microsoft.Office.Interop.Outlook.Inspectors
        ''' <summary>
        ''' Every new inspector goes through Add, so the same CreateChild filter applies to it.
        ''' </summary>
        Private Shared Sub MsInspectors_NewInspector(ByVal Inspector As Microsoft.Office.Interop.Outlook.Inspector) Handles _MsInspectors.NewInspector
            Try
                Add(Inspector, False)

            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
    End Class

    Friend Class Inspector : Implements IDisposable, PrideTor.IOutlookWindow
        Private WithEvents _MsInspector As Microsoft.Office.Interop.Outlook.Inspector
        Private _AppInspector As ThisApp.Inspector
        Private _Key As String = ""
        Private _FirstActivation As Boolean = True

        ''' <summary>
        ''' Follows the same order as the Explorer constructor but builds no command bar, and hands
        ''' the Child from CreateChild to ThisApp.Inspector. A failure is logged and also shown to
        ''' the user in a message box.
        ''' </summary>
        Friend Sub New(ByVal MsInspector As Microsoft.Office.Interop.Outlook.Inspector, ByVal sKey As String, ByVal Child As PrideTor.IOutlookItem, ByVal doActivate As Boolean)
            _Key = sKey
            Try
                _MsInspector = MsInspector
                PrideTorOutlook.ActiveWindow.Add(Me)
                _AppInspector = New ThisApp.Inspector(Me, Child)
                If doActivate Then MsInspector_Activate()

            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
                MsgBox(ex.Message, MsgBoxStyle.Exclamation)
            End Try
        End Sub

        Protected disposed As Boolean = False
        ''' <summary>
        ''' Same rules as Explorer.Dispose: it runs once, a failing step skips the rest, and
        ''' disposed is set either way.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposed Then
                If disposing Then
                End If
                Try
                    _AppInspector.Close()
                    _AppInspector = Nothing
                    PrideTorOutlook.ActiveWindow.Remove(Me)
                    _MsInspector = Nothing

                Catch ex As Exception
                    PrideTor.Log.WriteMsg(ex)
                End Try
            End If
            Me.disposed = True
        End Sub

        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            System.GC.SuppressFinalize(Me)
        End Sub

        Friend ReadOnly Property AppInspector() As ThisApp.Inspector
            Get
                Return _AppInspector
            End Get
        End Property

        Friend ReadOnly Property MsInspector() As Microsoft.Office.Interop.Outlook.Inspector
            Get
                Return _MsInspector
            End Get
        End Property

        Public ReadOnly Property MsWindow As Object Implements PrideTor.IOutlookWindow.MsWindow
            Get
                Return _MsInspector
            End Get
        End Property
        Public ReadOnly Property IsInspector As Boolean Implements PrideTor.IOutlookWindow.IsInspector
            Get
                Return True
            End Get
        End Property
        ''' <summary>
        ''' Unlike MsgClass, errors here are not caught and reach the caller.
        ''' </summary>
        Public ReadOnly Property Caption() As String Implements PrideTor.IOutlookWindow.Caption
            Get
                Return MsInspector.Caption
            End Get
        End Property
        ''' <summary>
        ''' Reads MessageClass through late binding on the current item, so it works for any item
        ''' type that has that property; it returns an empty string when the property is missing or
        ''' the call fails.
        ''' </summary>
        Public ReadOnly Property MsgClass() As String Implements PrideTor.IOutlookWindow.MsgClass
            Get
                Dim Text As String = ""
                Try
                    Dim folder As Object = MsInspector.CurrentItem
                    Text = folder.MessageClass
                Catch ex As Exception
                End Try
                Return Text
            End Get
        End Property
        Friend ReadOnly Property Key() As String
            Get
                Return _Key
            End Get
        End Property

        ''' <summary>
        ''' Moves this wrapper to the end of ActiveWindow's lists and passes True to
        ''' ThisApp.Inspector.Activate only on the first activation.
        ''' </summary>
        Private Sub MsInspector_Activate() Handles _MsInspector.Activate
            Try
                PrideTorOutlook.ActiveWindow.Add(Me)

                _AppInspector.Activate(_FirstActivation)
                _FirstActivation = False

            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Removing its own entry disposes this wrapper. Unlike an explorer, closing the last
        ''' inspector does not release the add-in.
        ''' </summary>
        Private Sub MsInspector_Close() Handles _MsInspector.Close
            Try
                PrideTorOutlook.Inspectors.Remove(_Key)
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub

        Private Sub MsInspector_Deactivate() Handles _MsInspector.Deactivate
            Try
                If _AppInspector IsNot Nothing Then _AppInspector.Deactivate()
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
        End Sub
    End Class
End Class

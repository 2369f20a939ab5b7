Imports CategoryManager

''' <summary>
''' Lizenz und Testzeit. The trial starts with the first start (Init) and runs as the full
''' (Enterprise) edition with the trial's own limits. A licence file (LicenseFileName in CommonData)
''' counts only once the activation server has confirmed its licence ID in this session
''' (PrideTorActivation); until then, and after a refusal, the trial rules apply.
''' </summary>
Namespace Global.PrideTorLicense

    ''' <summary>
    ''' What a confirmed licence allows. Limited: a licence of an older version after the update
    ''' trial, the features of the licensed version only.
    ''' </summary>
    Friend Enum AccessAllowedEnum
        None = 0
        Limited = 1
        Full = 2
    End Enum

    Friend Class LicenseExt
        ''' <summary>
        ''' The value is the major version that introduced the feature.
        ''' </summary>
        Friend Enum FeaturesEnum
            ''' <summary>Enterprise: gemeinsame (synchronisierte) Listen, öffentliche Gruppen, private Kategorien</summary>
            Ent5 = 5
        End Enum
    End Class

#Region "LicenseItem"

    ''' <summary>
    ''' A version number such as "4.0.1000.1000", compared part by part as numbers.
    ''' </summary>
    Friend Class LicenseItem

        Friend Enum AppVersionCompare
            VersionIsOlder = -1
            VersionEquals = 0
            VersionIsNewer = 1
        End Enum

        Private _AppVersion As String = ""

        Friend Property AppVersion() As String
            Get
                Return _AppVersion
            End Get
            Set(ByVal value As String)
                If value Is Nothing Then value = ""
                _AppVersion = value.Trim
            End Set
        End Property

        ''' <summary>
        ''' "4.0.1000.1000" gives "4.0"; a version with one part is returned as it is.
        ''' </summary>
        Friend ReadOnly Property AppMajorMinorVersion() As String
            Get
                Dim parts() As String = _AppVersion.Split("."c)
                If parts.Length < 2 Then Return _AppVersion
                Return parts(0) & "." & parts(1)
            End Get
        End Property

        Friend ReadOnly Property AppMajorVersion() As Integer
            Get
                Return GetParts()(0)
            End Get
        End Property

        ''' <summary>
        ''' How this version relates to Item. Only the parts present in both are compared, so
        ''' "10.0.16299.0" equals "10.0.16299".
        ''' </summary>
        Friend Function IsEqual(ByVal Item As LicenseItem) As AppVersionCompare
            Dim mine() As Integer = GetParts()
            Dim other() As Integer = Item.GetParts()
            For i As Integer = 0 To Math.Min(mine.Length, other.Length) - 1
                If mine(i) > other(i) Then Return AppVersionCompare.VersionIsNewer
                If mine(i) < other(i) Then Return AppVersionCompare.VersionIsOlder
            Next
            Return AppVersionCompare.VersionEquals
        End Function

        ''' <summary>
        ''' A part that is not a number counts as 0.
        ''' </summary>
        Private Function GetParts() As Integer()
            Dim parts() As String = _AppVersion.Split("."c)
            Dim res(parts.Length - 1) As Integer
            For i As Integer = 0 To parts.Length - 1
                Integer.TryParse(parts(i).Trim, res(i))
            Next
            Return res
        End Function

    End Class

#End Region

#Region "License"

    ''' <summary>
    ''' Called Shared everywhere; an instance exists only to receive the Change event
    ''' (QCCtrl: WithEvents License).
    ''' </summary>
    Friend Class License

        <Flags()>
        Friend Enum LicenseStateEnum
            lsNone = 0
            ''' <summary>No confirmed licence: the trial rules apply.</summary>
            lsDemo = 1
            lsDemoExpired = 2
            ''' <summary>The activation server has confirmed the licence in this session.</summary>
            lsLicensed = 4
            ''' <summary>A licence or trial-reset file is installed that the server has not confirmed.</summary>
            lsUnconfirmed = 8
            ''' <summary>Refused by the server, or a licence too old for the running version.</summary>
            lsLocked = 16
            lsUpdateTrial = 32
            lsUpdateTrialExpired = 64
            lsFreeBasic = 128
        End Enum

        Private Enum EditionEnum
            FreeBasic = 1
            Professional = 2
            Enterprise = 3
        End Enum

        ''' <summary>
        ''' Raised by Verify when the licence state has changed.
        ''' </summary>
        Public Shared Event Change()

        Friend Shared ReadOnly LicenseFileName As String = "License.ini"
        Friend Shared ReadOnly ResetTrialFileName As String = "ResetTrial.ini"

        Private Const TRIAL_PERIOD As Integer = 30
        Private Const UPDATE_TRIAL_PERIOD As Integer = 30
        Private Const REG_FIRST_INSTALLED As String = "FirstInstalled"
        Private Const REG_UPDATE_TRIAL As String = "UpdateTrial"
        Private Const SECTION As String = "[License]"

        Private Shared ReadOnly _ReminderCheck As New PrideTor.Misc.DailyCheck("LicenseReminder")

        Private Shared _Verified As Boolean
        Private Shared _State As LicenseStateEnum = LicenseStateEnum.lsNone
        Private Shared _DaysRemaining As Integer
        Private Shared _File As LicenseFile = Nothing
        Private Shared _ResetId As String = ""
        ''' <summary>Licence IDs the activation server answered in this session; never stored.</summary>
        Private Shared _ConfirmedId As String = Nothing
        Private Shared _RefusedId As String = Nothing

#Region "Trial"

        ''' <summary>
        ''' Day of the first start, Nothing before Init. A stored value that is not a date counts
        ''' as a trial started long ago.
        ''' </summary>
        Friend Shared ReadOnly Property AppFirstInstalled() As Date?
            Get
                Return ReadDate(PrideTor.Registry.CurrentUser.AppRoot.GetValueString(REG_FIRST_INSTALLED))
            End Get
        End Property

        ''' <summary>
        ''' Records the first start; the trial runs from this day.
        ''' </summary>
        Friend Shared Sub Init()
            If AppFirstInstalled Is Nothing Then
                PrideTor.Registry.CurrentUser.AppRoot.SetValue(REG_FIRST_INSTALLED, WriteDate(Today))
            End If
        End Sub

        ''' <summary>
        ''' Days left of the trial (or of the update trial); 0 = ends today, below 0 = expired.
        ''' </summary>
        Friend Shared ReadOnly Property DaysRemaining() As Integer
            Get
                EnsureVerified()
                Return _DaysRemaining
            End Get
        End Property

        ''' <summary>
        ''' A trial-reset file (ResetTrialFileName) is installed in CommonData; it restarts the
        ''' trial only when the activation server confirms its ID.
        ''' </summary>
        Friend Shared Sub ResetTrial(ByVal FullPath As String)
            Dim reset As LicenseFile = LicenseFile.Read(FullPath)
            If reset Is Nothing OrElse reset.LicenseID.Length = 0 Then
                Throw New ArgumentException(String.Format("{0}: no license ID", FullPath))
            End If
            Dim dest As String = PrideTor.Folder.GetFolderCommonAppData() & ResetTrialFileName
            If Not String.Equals(System.IO.Path.GetFullPath(FullPath), System.IO.Path.GetFullPath(dest), StringComparison.OrdinalIgnoreCase) Then
                Dim f As New PrideTor.File(FullPath)
                f.CopyTo(dest, True)
            End If
        End Sub

#End Region

#Region "Verify"

        ''' <summary>
        ''' Reads the licence file, the trial-reset file and the trial dates and sets the state.
        ''' UpdateCheck shows the update-trial prompts, ShowMessages the trial prompts (expired,
        ''' locked, daily reminder), NotifyChange raises Change when the state differs.
        ''' </summary>
        Friend Shared Sub Verify(ByVal UpdateCheck As Boolean, ByVal ShowMessages As Boolean, ByVal NotifyChange As Boolean)
            Dim oldState As LicenseStateEnum = _State
            Dim state As LicenseStateEnum = LicenseStateEnum.lsNone
            Dim folder As String = PrideTor.Folder.GetFolderCommonAppData()

            _File = LicenseFile.Read(folder & LicenseFileName)
            Dim reset As LicenseFile = LicenseFile.Read(folder & ResetTrialFileName)
            _ResetId = If(reset Is Nothing, "", reset.LicenseID)

            If _File IsNot Nothing AndAlso _File.LicenseID.Length > 0 AndAlso _File.LicenseID = _ConfirmedId Then
                state = LicenseStateEnum.lsLicensed
                If _File.Edition = EditionEnum.FreeBasic Then state = state Or LicenseStateEnum.lsFreeBasic

                Dim licensedMajor As Integer = _File.Version.AppMajorVersion
                Dim runningMajor As Integer = AppRunning.AppMajorVersion
                If runningMajor > licensedMajor Then
                    ' Ein kostenpflichtiges Update: eigene Testzeit ab dem ersten Start der Version
                    _DaysRemaining = UpdateDaysRemaining(runningMajor)
                    If _DaysRemaining >= 0 Then
                        state = state Or LicenseStateEnum.lsUpdateTrial
                    Else
                        state = state Or LicenseStateEnum.lsUpdateTrialExpired
                        ' The licence of the previous version keeps its features, an older one
                        ' needs a new licence.
                        If runningMajor > licensedMajor + 1 Then state = state Or LicenseStateEnum.lsLocked
                    End If
                Else
                    _DaysRemaining = 0
                End If
            Else
                state = LicenseStateEnum.lsDemo
                _DaysRemaining = TrialDaysRemaining()
                If _DaysRemaining < 0 Then state = state Or LicenseStateEnum.lsDemoExpired
                If _File IsNot Nothing OrElse _ResetId.Length > 0 Then state = state Or LicenseStateEnum.lsUnconfirmed
            End If

            _State = state
            _Verified = True

            If NotifyChange AndAlso state <> oldState Then RaiseEvent Change()
            ShowMessage(UpdateCheck, ShowMessages)
        End Sub

        ''' <summary>
        ''' Answer of the activation server for a licence or trial-reset ID (PrideTorActivation).
        ''' A confirmed reset restarts the trial; a reset file is removed once answered.
        ''' </summary>
        Friend Shared Sub Activated(ByVal LicenseId As String, ByVal Confirmed As Boolean)
            If String.IsNullOrEmpty(LicenseId) Then Return
            EnsureVerified()

            If LicenseId = _ResetId AndAlso (_File Is Nothing OrElse _File.LicenseID <> LicenseId) Then
                If Confirmed Then
                    PrideTor.Registry.CurrentUser.AppRoot.SetValue(REG_FIRST_INSTALLED, WriteDate(Today))
                End If
                Dim f As New PrideTor.File(PrideTor.Folder.GetFolderCommonAppData() & ResetTrialFileName)
                f.Delete()
            ElseIf Confirmed Then
                _ConfirmedId = LicenseId
                _RefusedId = Nothing
            Else
                _RefusedId = LicenseId
                _ConfirmedId = Nothing
            End If

            Verify(False, False, True)
        End Sub

        Private Shared Sub EnsureVerified()
            If Not _Verified Then Verify(False, False, False)
        End Sub

        ''' <summary>
        ''' Shows the licence form for the state. Expired and locked are shown every time, the
        ''' reminders once a day.
        ''' </summary>
        Private Shared Sub ShowMessage(ByVal UpdateCheck As Boolean, ByVal ShowMessages As Boolean)
            Dim mail As PrideTor.Support.SupportMail = Nothing

            If ShowMessages AndAlso IsStateSet(LicenseStateEnum.lsUpdateTrialExpired) Then
                mail = New PrideTorLicenseForm().DisplayUpdateTrialExpired(AppLastLicensed.AppMajorMinorVersion, IsStateSet(LicenseStateEnum.lsLocked))
            ElseIf ShowMessages AndAlso IsStateSet(LicenseStateEnum.lsDemoExpired) Then
                mail = New PrideTorLicenseForm().DisplayNormalTrialExpired()
            ElseIf ShowMessages AndAlso IsStateSet(LicenseStateEnum.lsLocked) Then
                mail = New PrideTorLicenseForm().DisplayLicenseManager(False)
            ElseIf UpdateCheck AndAlso IsStateSet(LicenseStateEnum.lsUpdateTrial) AndAlso Not _ReminderCheck.CheckedToday Then
                _ReminderCheck.CheckedToday = True
                If _DaysRemaining = UPDATE_TRIAL_PERIOD - 1 Then
                    mail = New PrideTorLicenseForm().DisplayUpdateTrial(UPDATE_TRIAL_PERIOD)
                Else
                    mail = New PrideTorLicenseForm().DisplayUpdateReminder(_DaysRemaining)
                End If
            ElseIf ShowMessages AndAlso IsStateSet(LicenseStateEnum.lsDemo) AndAlso Not _ReminderCheck.CheckedToday Then
                _ReminderCheck.CheckedToday = True
                mail = New PrideTorLicenseForm().DisplayNormalReminder(_DaysRemaining)
            End If

            If mail IsNot Nothing Then mail.Display()
        End Sub

#End Region

#Region "State"

        Friend Shared Function IsStateSet(ByVal State As LicenseStateEnum) As Boolean
            EnsureVerified()
            Return State <> LicenseStateEnum.lsNone AndAlso (_State And State) = State
        End Function

        ''' <summary>
        ''' Strict False: the program is a demo, no licence file is installed. Strict True: no
        ''' licence is confirmed, so the trial's limits apply (e.g. the 10-category import).
        ''' </summary>
        Friend Shared Function IsDemo(Optional ByVal Strict As Boolean = False, Optional ByVal ShowMessages As Boolean = False) As Boolean
            Dim res As Boolean = IsStateSet(LicenseStateEnum.lsDemo)
            If Not Strict AndAlso IsStateSet(LicenseStateEnum.lsUnconfirmed) Then res = False
            If res AndAlso ShowMessages Then ShowMessage(False, True)
            Return res
        End Function

        Friend Shared ReadOnly Property IsDemoExpired() As Boolean
            Get
                Return IsStateSet(LicenseStateEnum.lsDemoExpired)
            End Get
        End Property

        Friend Shared Function IsDemoExpiredOrLocked(Optional ByVal ShowMessages As Boolean = False, Optional ByVal UpdateCheck As Boolean = False) As Boolean
            EnsureVerified()
            If ShowMessages OrElse UpdateCheck Then ShowMessage(UpdateCheck, ShowMessages)
            Return IsStateSet(LicenseStateEnum.lsDemoExpired) OrElse IsStateSet(LicenseStateEnum.lsLocked)
        End Function

        ''' <summary>
        ''' Reads the state again (Verify) and shows the expiry message or the daily reminder.
        ''' True blocks the job.
        ''' </summary>
        Friend Shared Function IsDemoStillExpiredOrLocked(ByVal ShowMessages As Boolean, ByVal UpdateCheck As Boolean, ByVal DoVerify As Boolean) As Boolean
            If DoVerify Then
                Verify(False, False, True)
            Else
                EnsureVerified()
            End If
            ShowMessage(UpdateCheck, ShowMessages)
            Return IsDemoExpiredOrLocked()
        End Function

        ''' <summary>
        ''' During the trial the program runs as the Enterprise edition.
        ''' </summary>
        Friend Shared ReadOnly Property IsEnterprise() As Boolean
            Get
                If IsDemoExpiredOrLocked() Then Return False
                If IsStateSet(LicenseStateEnum.lsDemo) Then Return True
                Return _File.Edition = EditionEnum.Enterprise
            End Get
        End Property

        ''' <summary>
        ''' A confirmed Professional (or free) licence; OrHigher also counts Enterprise.
        ''' </summary>
        Friend Shared Function IsProfessional(Optional ByVal OrHigher As Boolean = False) As Boolean
            If OrHigher AndAlso IsEnterprise Then Return True
            If IsDemoExpiredOrLocked() OrElse IsStateSet(LicenseStateEnum.lsDemo) Then Return False
            Return _File.Edition = EditionEnum.Professional OrElse _File.Edition = EditionEnum.FreeBasic
        End Function

        Friend Shared ReadOnly Property AccessAllowed() As AccessAllowedEnum
            Get
                If Not IsStateSet(LicenseStateEnum.lsLicensed) OrElse IsStateSet(LicenseStateEnum.lsLocked) Then Return AccessAllowedEnum.None
                If IsStateSet(LicenseStateEnum.lsUpdateTrialExpired) Then Return AccessAllowedEnum.Limited
                Return AccessAllowedEnum.Full
            End Get
        End Property

        Friend Shared ReadOnly Property HasLimitedFeatures() As Boolean
            Get
                Return IsStateSet(LicenseStateEnum.lsFreeBasic) OrElse AccessAllowed = AccessAllowedEnum.Limited
            End Get
        End Property

        ''' <summary>
        ''' -1 = not in the edition or the licensed version, 0 = in it but the licence is not
        ''' usable now (expired, locked), 1 = available. DoVerify reads the state again first;
        ''' Version is the version asked for (Nothing = the running one).
        ''' </summary>
        Friend Shared Function FeatureStatus(ByVal Feature As LicenseExt.FeaturesEnum, Optional ByVal DoVerify As Boolean = False, Optional ByVal Version As LicenseItem = Nothing) As Integer
            If DoVerify Then Verify(False, False, True) Else EnsureVerified()
            If Version Is Nothing Then Version = AppRunning

            If IsStateSet(LicenseStateEnum.lsDemo) Then
                ' Die Testversion hat alle Funktionen
                Return If(IsDemoExpiredOrLocked(), 0, 1)
            End If

            Select Case Feature
                Case LicenseExt.FeaturesEnum.Ent5
                    If _File.Edition <> EditionEnum.Enterprise Then Return -1
            End Select

            ' A feature newer than the licensed version belongs to the update.
            Dim licensedMajor As Integer = _File.Version.AppMajorVersion
            Dim covered As Boolean = Version.AppMajorVersion <= licensedMajor OrElse IsStateSet(LicenseStateEnum.lsUpdateTrial)
            If Not covered AndAlso licensedMajor < CInt(Feature) Then Return -1

            If IsStateSet(LicenseStateEnum.lsLocked) Then Return 0
            Return 1
        End Function

        Friend Shared Function IsFeatureAllowed(ByVal Feature As LicenseExt.FeaturesEnum, ByVal ShowMessages As Boolean) As Boolean
            Dim res As Boolean = FeatureStatus(Feature) = 1
            If Not res AndAlso ShowMessages Then
                Dim mail As PrideTor.Support.SupportMail = New PrideTorLicenseForm().DisplayLicenseManager()
                If mail IsNot Nothing Then mail.Display()
            End If
            Return res
        End Function

#End Region

#Region "Licence data"

        ''' <summary>
        ''' ID of the installed licence file, else of a pending trial reset; sent to the
        ''' activation server.
        ''' </summary>
        Friend Shared ReadOnly Property LicenseID() As String
            Get
                EnsureVerified()
                If _File IsNot Nothing Then Return _File.LicenseID
                Return _ResetId
            End Get
        End Property

        Friend Shared ReadOnly Property Customer() As String
            Get
                EnsureVerified()
                If _File Is Nothing Then Return ""
                Return _File.Customer
            End Get
        End Property

        ''' <summary>
        ''' Number of licences of a confirmed licence, -1 = Firmenlizenz; 0 without one.
        ''' </summary>
        Friend Shared ReadOnly Property Cal() As Integer
            Get
                If Not IsStateSet(LicenseStateEnum.lsLicensed) Then Return 0
                Return _File.Cal
            End Get
        End Property

        Friend Shared ReadOnly Property LicenseDate() As Date?
            Get
                EnsureVerified()
                If _File Is Nothing Then Return Nothing
                Return _File.LicenseDate
            End Get
        End Property

        Friend Shared ReadOnly Property AppRunning() As LicenseItem
            Get
                Dim item As New LicenseItem
                item.AppVersion = PrideTor.App.GetVersion(True, True)
                Return item
            End Get
        End Property

        ''' <summary>
        ''' The version of the installed licence; empty without one.
        ''' </summary>
        Friend Shared ReadOnly Property AppLastLicensed() As LicenseItem
            Get
                EnsureVerified()
                If _File Is Nothing Then Return New LicenseItem
                Return _File.Version
            End Get
        End Property

        ''' <summary>
        ''' The edition the program runs as; empty when expired or locked.
        ''' </summary>
        Friend Shared ReadOnly Property AppRunsAsVersionName() As String
            Get
                If IsEnterprise Then Return "Enterprise"
                If IsProfessional() Then
                    If IsStateSet(LicenseStateEnum.lsFreeBasic) Then Return "Basic"
                    Return "Professional"
                End If
                Return ""
            End Get
        End Property

        ''' <summary>
        ''' Licence state for support and quote mails.
        ''' </summary>
        Friend Shared Function GetLicenseInfo() As String
            Dim parts As New List(Of String)
            If IsStateSet(LicenseStateEnum.lsDemo) Then
                If IsDemoExpired Then
                    parts.Add("Trial expired")
                Else
                    parts.Add(String.Format("Trial, {0} days remaining", DaysRemaining))
                End If
                If _File IsNot Nothing Then
                    parts.Add(String.Format("license {0} {1}", _File.LicenseID, If(_File.LicenseID = _RefusedId, "refused", "not confirmed")))
                ElseIf _ResetId.Length > 0 Then
                    parts.Add(String.Format("trial reset {0} not confirmed", _ResetId))
                End If
            Else
                parts.Add(_File.Edition.ToString)
                parts.Add(If(Cal = -1, "site license", String.Format("{0} licenses", Cal)))
                parts.Add("licensed version " & _File.Version.AppMajorMinorVersion)
                If IsStateSet(LicenseStateEnum.lsUpdateTrial) Then parts.Add(String.Format("update trial, {0} days remaining", DaysRemaining))
                If IsStateSet(LicenseStateEnum.lsUpdateTrialExpired) Then parts.Add("update trial expired")
                If IsStateSet(LicenseStateEnum.lsLocked) Then parts.Add("locked")
            End If
            Return String.Join(", ", parts)
        End Function

        Friend Shared Function GetCustomerInfo() As String
            EnsureVerified()
            If _File Is Nothing Then Return "Licensee: -"
            Dim licDate As String = If(_File.LicenseDate.HasValue, _File.LicenseDate.Value.ToString("dd.MM.yyyy"), "-")
            Return String.Format("Licensee: {0} (License ID: {1}, {2})", _File.Customer, _File.LicenseID, licDate)
        End Function

#End Region

#Region "Helper"

        Private Shared Function TrialDaysRemaining() As Integer
            Dim first As Date? = AppFirstInstalled
            If first Is Nothing Then Return TRIAL_PERIOD - 1
            Return DaysLeft(first.Value, TRIAL_PERIOD)
        End Function

        ''' <summary>
        ''' The update trial starts with the first start of a newer major version than licensed;
        ''' stored as "major;date".
        ''' </summary>
        Private Shared Function UpdateDaysRemaining(ByVal RunningMajor As Integer) As Integer
            Dim value() As String = PrideTor.Registry.CurrentUser.AppRoot.GetValueString(REG_UPDATE_TRIAL).Split(";"c)
            Dim started As Date? = Nothing
            If value.Length = 2 AndAlso value(0) = RunningMajor.ToString Then started = ReadDate(value(1))
            If started Is Nothing Then
                started = Today
                PrideTor.Registry.CurrentUser.AppRoot.SetValue(REG_UPDATE_TRIAL, RunningMajor.ToString & ";" & WriteDate(Today))
            End If
            Return DaysLeft(started.Value, UPDATE_TRIAL_PERIOD)
        End Function

        ''' <summary>
        ''' Period days from Started: Period - 1 on the first day, 0 on the last. A start in the
        ''' future counts as expired.
        ''' </summary>
        Private Shared Function DaysLeft(ByVal Started As Date, ByVal Period As Integer) As Integer
            If Started.Date > Today Then Return -1
            Return Period - 1 - CInt((Today - Started.Date).TotalDays)
        End Function

        Private Shared Function ReadDate(ByVal value As String) As Date?
            If String.IsNullOrEmpty(value) Then Return Nothing
            Dim d As Date
            If Date.TryParseExact(value, "yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, d) Then Return d
            Return Date.MinValue
        End Function

        Private Shared Function WriteDate(ByVal value As Date) As String
            Return value.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' Lizenzdatei, eine INI-Datei:
        ''' [License] LicenseID, Customer, Edition (Enterprise, Professional, FreeBasic),
        ''' Cal (-1 = Firmenlizenz), Version (e.g. 4.0), LicenseDate (yyyy-MM-dd).
        ''' A trial-reset file needs LicenseID only. Nothing in the file is trusted before the
        ''' activation server has confirmed LicenseID.
        ''' </summary>
        Private Class LicenseFile
            Friend LicenseID As String = ""
            Friend Customer As String = ""
            Friend Edition As EditionEnum = EditionEnum.FreeBasic
            Friend Cal As Integer = 1
            Friend Version As New LicenseItem
            Friend LicenseDate As Date? = Nothing

            ''' <summary>
            ''' Nothing when the file does not exist.
            ''' </summary>
            Friend Shared Function Read(ByVal FullName As String) As LicenseFile
                If Not System.IO.File.Exists(FullName) Then Return Nothing
                Dim ini As New PrideTorTask.IniFile(3, 200, 1000)
                ini.Read(FullName)

                Dim res As New LicenseFile
                res.LicenseID = ini("LicenseID", SECTION).Trim
                res.Customer = ini("Customer", SECTION).Trim
                Select Case ini("Edition", SECTION).Trim.ToLower
                    Case "enterprise"
                        res.Edition = EditionEnum.Enterprise
                    Case "professional"
                        res.Edition = EditionEnum.Professional
                End Select
                Dim cal As Integer
                If Integer.TryParse(ini("Cal", SECTION).Trim, cal) Then res.Cal = cal
                res.Version.AppVersion = ini("Version", SECTION)
                Dim d As Date? = ReadDate(ini("LicenseDate", SECTION).Trim)
                If d.HasValue AndAlso d.Value <> Date.MinValue Then res.LicenseDate = d
                Return res
            End Function
        End Class

#End Region

    End Class

#End Region

End Namespace

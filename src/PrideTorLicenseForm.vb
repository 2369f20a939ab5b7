' Shows the licensing dialog modally and reports back whether the user asked for a support or
' quote mail. Each public Display method sets the form mode, builds a message from the built-in
' text table and hands it to Display. Display re-verifies the license, sets the labels and button
' captions from the license state, then blocks in ShowDialog. While the dialog is open, the Help
' button fills _Mail according to the mode and closes the form, so the Display method returns that
' mail, or Nothing if the user left any other way. GetResource supplies every text, in German or
' English.
Imports License = PrideTorLicense.License
Imports LicenseItem = PrideTorLicense.LicenseItem
Imports LicenseExt = PrideTorLicense.LicenseExt

Friend Class PrideTorLicenseForm
    Inherits System.Windows.Forms.Form
    Implements PrideTor.IControlResource


    ''' <summary>
    ''' The mode decides what the Help button does: Default builds a support request, UpdateTrial
    ''' builds a quote request, and NormalTrial only shows a message box and builds no mail.
    ''' </summary>
    Private Enum FormularModeEnum
        FormModeDefault = 0
        FormModeNormalTrial = 1
        FormModeUpdateTrial = 2
    End Enum

    ''' <summary>
    ''' Each public Display method sets this before Display runs, because cmdHelp_Click reads it
    ''' while the dialog is open.
    ''' </summary>
    Dim _FormMode As FormularModeEnum
    ''' <summary>
    ''' This is the result handed back to callers. Display clears it on every call, so a mail from
    ''' an earlier showing is never returned again.
    ''' </summary>
    Dim _Mail As PrideTor.Support.SupportMail = Nothing


    ' - Tagged-Array, um verwendete Texte bereitzustellen. 
    ' Abschnitt 2000 oder 12000
    '
    Friend Function DisplayLicenseManager() As PrideTor.Support.SupportMail
        ' Default mode means Help opens a support request, and passing True lets Display show the
        ' licensee panel instead of the message panel.
        _FormMode = FormularModeEnum.FormModeDefault
        Dim msg As String = GetResource(3000)
        Display(msg, True)
        Return _Mail

    End Function

    Friend Function DisplayLicenseManager(showCloseOnly As Boolean) As PrideTor.Support.SupportMail
        ' With showCloseOnly set, the message stays empty and Display hides Buy, Install and Help,
        ' so Close is the only button left.
        _FormMode = FormularModeEnum.FormModeDefault
        Dim msg As String = ""
        If Not showCloseOnly Then msg = GetResource(3000)
        Display(msg, True, showCloseOnly)
        Return _Mail

    End Function

    ' Während der Testzeit wird ein Update als Demo installiert
    '
    Friend Function DisplayUpdateTrial(TrialPeriod As Integer) As PrideTor.Support.SupportMail
        _FormMode = FormularModeEnum.FormModeUpdateTrial
        Dim msg As String = GetResource(3001)
        ' The trial period fills the {0} of text 3001, so 30 gives "…für 30 Tage testen."
        msg = String.Format(msg, TrialPeriod)
        Display(msg, False)
        Return _Mail

    End Function

    'Die eine Lizenz ist veraltet
    '
    Friend Function DisplayUpdateTrialExpired(LicensedVersion As String, NewLicenseIsRequired As Boolean) As PrideTor.Support.SupportMail
        ' Both expiry texts use UpdateTrial mode, so Help here produces a quote request instead of
        ' a support request.
        _FormMode = FormularModeEnum.FormModeUpdateTrial
        Dim msg As String = ""
        If NewLicenseIsRequired Then
            msg = GetResource(3002)
            ' Only text 3002 has a placeholder, which takes the licensed version: "2.1" becomes
            ' "(2.1.*)". Text 3003 is used as it stands.
            msg = String.Format(msg, LicensedVersion)
        Else
            msg = GetResource(3003)
        End If
        Display(msg, False)
        Return _Mail

    End Function

    ' Die Testzeit ist abgelaufen und muss nicht verlängert werden:
    '
    Friend Function DisplayNormalTrialExpired() As PrideTor.Support.SupportMail
        _FormMode = FormularModeEnum.FormModeNormalTrial
        Dim msg As String = GetResource(3004)
        Display(msg, False)
        Return _Mail

    End Function

    ' Erinnerung, wenn die Installation noch nicht erworben wurde
    '
    Friend Function DisplayNormalReminder(DaysRemaining As Integer) As PrideTor.Support.SupportMail
        _FormMode = FormularModeEnum.FormModeDefault
        Dim msg As String = ""
        ' 0 and 1 get their own wording ("heute", "morgen"), and every other value, negative ones
        ' included, goes into the {0} of text 3007, so 5 gives "Die Testzeit endet in 5 Tagen."
        Select Case DaysRemaining
            Case 0
                msg = GetResource(3005)
            Case 1
                msg = GetResource(3006)
            Case Else
                msg = String.Format(GetResource(3007), DaysRemaining)
        End Select

        Display(msg, False)
        Return _Mail

    End Function

    'Erinnerung, wenn ein Update noch nicht erworben wurde
    '
    Friend Function DisplayUpdateReminder(DaysRemaining As Integer) As PrideTor.Support.SupportMail
        _FormMode = FormularModeEnum.FormModeUpdateTrial
        Dim msg As String = ""
        ' This uses the same split as DisplayNormalReminder but with the update texts 3008 to
        ' 3010, and the mode is UpdateTrial, so Help asks for a quote.
        Select Case DaysRemaining
            Case 0
                msg = GetResource(3008)
            Case 1
                msg = GetResource(3009)
            Case Else
                msg = String.Format(GetResource(3010), DaysRemaining)
        End Select

        Display(msg, False)
        Return _Mail

    End Function

    ' Ziemlich unnötige Selbstbeweihräucherung ;-)
    '
    Friend Function DisplayByApp(msg As String, Optional params As Object = Nothing) As PrideTor.Support.SupportMail

        _FormMode = FormularModeEnum.FormModeDefault

        ' A params value that is not an array is ignored, and msg is shown unformatted. An array
        ' of a value type such as Integer() fails the DirectCast to Object() and throws here,
        ' before the dialog opens.
        If (params IsNot Nothing AndAlso IsArray(params)) Then
            msg = String.Format(msg, DirectCast(params, Object()))
        End If
        Display(msg, False)
        Return _Mail

    End Function


    ''' <summary>
    ''' This is the shared body of every public Display method. It sets the captions, labels and
    ''' panels, then blocks in ShowDialog until the form closes. Any exception is shown in a message
    ''' box, and the caller then gets _Mail as Nothing.
    ''' </summary>
    Private Sub Display(ByVal msg As String, Optional ByVal DisplayLicenseInfo As Boolean = False, Optional showCloseOnly As Boolean = False)
        Dim DisplayDaysRemaining As Boolean = False
        Try
            _Mail = Nothing
            Me.Tag = Nothing

            PrideTorLicense.License.Verify(False, False, True) 'Kein Updatecheck, keine MessageBoxen anzeigen
            ' Order matters here, because the first matching state wins: an expired demo, then a
            ' running demo, then a site license (Cal = -1), then the free basic edition, and
            ' otherwise the license count. A running demo sets no tag, and its text comes from
            ' DisplayTrialRemaining further down.
            If License.IsDemoExpired Then
                lblLicense.Tag = New PrideTor.ControlsTT.ControlDescription(2014)
            ElseIf License.IsDemo(True) Then
                DisplayDaysRemaining = True
            ElseIf PrideTorLicense.License.Cal = -1 Then
                lblLicense.Tag = New PrideTor.ControlsTT.ControlDescription(2001)
            ElseIf License.IsStateSet(License.LicenseStateEnum.lsFreeBasic) Then
                lblLicense.Tag = New PrideTor.ControlsTT.ControlDescription(2013)
            Else
                ' The license count goes in as a format argument for the {0} of text 2002.
                lblLicense.Tag = New PrideTor.ControlsTT.ControlDescription(2002, 0, {PrideTorLicense.License.Cal.ToString})
            End If
            ' Each tag holds resource IDs for a caption and, where a second ID is given, its
            ' tooltip. LabelControls below then applies them, so the tags must all be set before
            ' that call.
            cmdBuy.Tag = New PrideTor.ControlsTT.ControlDescription(2003, 2004)
            cmdInstall.Tag = New PrideTor.ControlsTT.ControlDescription(2006, 2007)
            cmdHelp.Tag = New PrideTor.ControlsTT.ControlDescription(2009, 2010)
            cmdClose.Tag = New PrideTor.ControlsTT.ControlDescription(2011)

            lblLicensee.Tag = New PrideTor.ControlsTT.ControlDescription(2015)

            PrideTor.ControlsTT.LabelControls(Me, New ToolTip)

            If showCloseOnly Then
                cmdBuy.Visible = False
                cmdInstall.Visible = False
                cmdHelp.Visible = False
            End If
            ' This runs after LabelControls so the remaining-days text written to lblLicense is
            ' not replaced by a tag.
            If DisplayDaysRemaining = True Then
                DisplayTrialRemaining()
            End If

            Me.Text = ThisApp.DisplayNamePrideTor
            Dim lsi As LicenseItem = License.AppRunning
            ' The title line joins the display name, the major/minor version and the version name
            ' with single spaces.
            Dim paramsLsi(2) As String
            paramsLsi(0) = ThisApp.DisplayName
            paramsLsi(1) = lsi.AppMajorMinorVersion
            paramsLsi(2) = License.AppRunsAsVersionName

            lblProductName.Text = String.Format("{0} {1} {2}", paramsLsi)

            ' The "[eingeschränkt]" suffix (text 2012) is added only when features are limited and
            ' the demo has not expired.
            If Not License.IsDemoExpired AndAlso License.HasLimitedFeatures Then
                paramsLsi(0) = lsi.AppVersion
                paramsLsi(1) = PrideTor.App.GetBitness
                paramsLsi(2) = GetResource(2012)
                lblProductVersion.Text = String.Format("Version: {0} ({1}) {2}", paramsLsi)
            Else
                ' The array shrinks to two elements because this format string has only {0} and
                ' {1}.
                ReDim Preserve paramsLsi(1)
                paramsLsi(0) = lsi.AppVersion
                paramsLsi(1) = PrideTor.App.GetBitness
                lblProductVersion.Text = String.Format("Version: {0} ({1})", paramsLsi)
            End If


            ' Only DisplayLicenseManager asks for the licensee panel. A running demo or the free
            ' basic edition turns that request off, so those states show the message panel
            ' instead.
            If DisplayLicenseInfo Then

                If License.IsDemo(True) Then
                    DisplayLicenseInfo = False  'in der Demoversion macht diese Info keinen Sinn
                ElseIf License.IsStateSet(License.LicenseStateEnum.lsFreeBasic) Then
                    DisplayLicenseInfo = False  'in der FreeBasic-Version macht diese Info keinen Sinn
                End If
            End If

            If DisplayLicenseInfo Then
                pnLicensee.Visible = True
                pnMsg.Visible = False
                txtLicensee.Text = License.Customer
            Else
                pnLicensee.Visible = False
                pnMsg.Visible = True
            End If

            ' lblMsg is set even when its panel is hidden, so the licensee view leaves it filled
            ' but not visible.
            lblMsg.Text = msg
            Me.ShowDialog()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try

    End Sub

    ''' <summary>
    ''' This writes the remaining trial days into lblLicense. For 0 and 1 the word "heute" or
    ''' "morgen" is placed in the {0} of text 2101, giving "** Demo-Version, läuft heute ab **". Any
    ''' other count goes into text 2100, so 12 gives "läuft in 12 Tagen ab".
    ''' </summary>
    Private Sub DisplayTrialRemaining()
        Dim DaysRemaining As Integer = License.DaysRemaining
        Dim msg As String = ""

        Select Case DaysRemaining
            Case 0
                msg = GetResource(2102)
                msg = String.Format(GetResource(2101), msg)
            Case 1
                msg = GetResource(2103)
                msg = String.Format(GetResource(2101), msg)
            Case Else
                msg = String.Format(GetResource(2100), DaysRemaining)
        End Select

        lblLicense.Text = msg


    End Sub


    'Ruft die Webseite auf
    '
    Private Sub CallWebshop()
        ' Any error from starting the shop address is left to the click handlers, which log it and
        ' show it.
        Process.Start(ThisApp.WebShop)
    End Sub

    Private Sub InstallLicense()
        ' Both expected names are lowercased so they can be compared with the lowercased name of
        ' the chosen file, which makes the match ignore case.
        Dim LicFileName As String = License.LicenseFileName.ToLower
        Dim ResetTrialFileName As String = License.ResetTrialFileName.ToLower
        ' The filter keeps the names as written: on a case-sensitive file system the
        ' lowercased names would hide the files.
        OpenFile.Filter = String.Format(GetResource(2016), License.LicenseFileName, License.ResetTrialFileName)
        OpenFile.FileName = ""
        OpenFile.Multiselect = False
        OpenFile.Title = GetResource(2017)

        If OpenFile.ShowDialog(Me) = DialogResult.OK Then

            Dim FilePath As String = OpenFile.FileName
            Dim File As New PrideTor.File(FilePath)
            Dim newFileName As String = File.Name
            Dim fname As String = newFileName.ToLower

            ' eine neue Lizenz
            '
            If fname = LicFileName Then
                ' The folder path is joined directly to the file name, so it must already end with
                ' a path separator.
                Dim DestFolder As String = PrideTor.Folder.GetFolderCommonAppData()
                newFileName = DestFolder & newFileName

                ' The copy overwrites any existing file, and a non-Nothing result is taken as
                ' success. Only then is the message shown and the license verified again.
                If File.CopyTo(newFileName, True) IsNot Nothing Then
                    MsgBox(GetResource(2019), MsgBoxStyle.Information)
                    License.Verify(False, False, True)
                End If

                ' ein Reset
            ElseIf fname = ResetTrialFileName Then
                ' A reset takes the full path of the chosen file, not a copy, and verification
                ' runs right after so the label can reflect the new state.
                License.ResetTrial(OpenFile.FileName)
                License.Verify(False, False, True)
                ' The reset counts only once the activation server confirms it; until then an
                ' expired trial stays expired.
                If License.IsDemoExpired Then lblLicense.Text = GetResource(2014) Else DisplayTrialRemaining()

            Else
                ' Any other name is rejected with both expected names in their lowercased form.
                MsgBox(String.Format(GetResource(2018), LicFileName, ResetTrialFileName), MsgBoxStyle.Information)

            End If
        End If
    End Sub


    Private Sub cmdBuy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBuy.Click
        Try
            CallWebshop()
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try

    End Sub

    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        Try
            Dim os As New PrideTor.Support
            ' Every branch ends at Me.Close, which makes ShowDialog in Display return, so whatever
            ' _Mail holds then is what the public method returns.
            Select Case _FormMode

                Case (FormularModeEnum.FormModeDefault)
                    ' SyncConfig
                    Dim sConfig As String = Nothing
                    ' The sync configuration is attached only when feature status Ent5 is not -1.
                    ' If reading it fails, the error is logged and the request is still built,
                    ' with sConfig left as Nothing.
                    If (Not License.FeatureStatus(LicenseExt.FeaturesEnum.Ent5) = -1) Then
                        ' SyncConfig - Version aktuell gültig
                        Try
                            Dim sc As SyncConfig = ThisApp.Settings.SyncData.ServerData.ConfigUser
                            sConfig = sc.ToString
                        Catch ex As Exception
                            PrideTor.Log.WriteMsg(ex)
                        End Try
                    End If
                    _Mail = os.CreateSupportRequest(License.GetLicenseInfo, License.GetCustomerInfo, , sConfig)

                Case (FormularModeEnum.FormModeNormalTrial)
                    ' Nicht schön, aber man hat ja noch das Bild aus der alten VBA-Welt
                    MsgBox("Schließen!")

                Case (FormularModeEnum.FormModeUpdateTrial)
                    ' The quote request carries both the last licensed and the running major/minor
                    ' versions, plus the license ID and date, so the upgrade can be priced.
                    _Mail = os.CreateQuoteRequest(License.GetLicenseInfo, PrideTorLicense.License.GetCustomerInfo, License.AppLastLicensed.AppMajorMinorVersion, License.AppRunning.AppMajorMinorVersion, License.LicenseID, License.LicenseDate)

            End Select
            Me.Close()
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try

    End Sub


    Private Sub cmdInstall_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdInstall.Click
        Try
            InstallLicense()
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Clicking the image opens the web shop in the same way as the Buy button.
    ''' </summary>
    Private Sub img_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles img.Click
        Try
            CallWebshop()
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    ''' <summary>
    ''' This returns the form itself through the resource interface, so shared labelling code can
    ''' reach its controls.
    ''' </summary>
    Public ReadOnly Property Formular() As System.Windows.Forms.Form Implements PrideTor.IControlResource.Formular
        Get
            Return Me
        End Get
    End Property

    ' Bei der Übersetzung des Tags in eine Resource-ID wird die aktuelle Sprache berück-
    ' sichtigt - DE ist das Basis.
    '
    Public Function GetResource(ByVal Tag As Integer) As String Implements PrideTor.IControlResource.GetResource
        ' Looks up the text for a resource ID in the current language. The German texts sit at
        ' their base IDs and the English ones 10000 higher. With an offset of 10000, ID 3000
        ' resolves to 13000 and gives the English "Click the 'Buy' button…" text. An ID with no
        ' matching case returns an empty string.
        Dim rid As Integer = 0
        Dim text As String = ""

        ' The Integer is converted to Boolean here, so a tag of 0 skips the lookup and returns an
        ' empty string. Any non-zero tag is offset and looked up.
        If Tag Then
            rid = Tag + PrideTor.Language.Offset

            Select Case rid

                Case 2001
                    text = "Firmenlizenz"
                Case 2002
                    text = "Anzahl Lizenzen: {0}"
                Case 2003
                    text = "&Kaufen"
                Case 2004
                    text = "Klicken Sie hier, um die Website aufzurufen. Dort finden Sie Preise und weitere Infos."
                Case 2006
                    text = "&Installieren"
                Case 2007
                    text = "Klicken Sie hier, um eine vorhandene Lizenzdatei zu installieren."
                Case 2009
                    text = "&Hilfe"
                Case 2010
                    text = "Haben Sie noch Fragen? Klicken Sie hier, um eine Email zu erstellen."
                Case 2011
                    text = "&Schließen"
                Case 2012
                    text = " [eingeschränkt]"
                Case 2013
                    text = "Kostenlose Version für Privatanwender"
                Case 2014
                    text = "** Testzeit beendet **"
                Case 2015
                    text = "Diese Software ist lizenziert für:"
                Case 2016
                    ' This is an open-file dialog filter: the parts alternate between description
                    ' and pattern, and the real file names fill {0} and {1}, so only those exact
                    ' files are listed.
                    text = "Lizenzdatei|{0}|Neue Demo|{1}"
                Case 2017
                    text = "Lizenzdatei installieren"
                Case 2018
                    text = "Die Datei muss den Namen '{0}' oder '{1}' haben."
                Case 2019
                    text = "Die Lizenzdatei wurde installiert." & vbCrLf & _
                           "Die Änderung wird mit dem nächsten Start Outlooks wirksam."

                ' These four build the trial line in lblLicense: 2100 takes a day count, and 2101
                ' takes the word from 2102 or 2103.
                Case 2100
                    text = "** Demo-Version, läuft in {0} Tagen ab **"
                Case 2101
                    text = "** Demo-Version, läuft {0} ab **"
                Case 2102
                    text = "heute"
                Case 2103
                    text = "morgen"

                ' Abschnitt 3000(REG2000)
                '
                Case 3000
                    ' The 3000 texts are the dialog messages chosen by the public Display methods,
                    ' and the {0} in some of them is filled by String.Format there.
                    text = "Über die 'Kaufen'-Schaltfläche können Sie Lizenzen erwerben." & vbCrLf & vbCrLf
                    text &= "Über die 'Installieren'-Schaltfläche können Sie eine vorhandene Lizenzdatei installieren."
                Case 3001
                    text = "Es wurde ein kostenpflichtiges Update mit neuen Funktionen installiert." & vbCrLf & vbCrLf
                    text &= "Sie können das Update jetzt für {0} Tage testen."
                Case 3002
                    text = "Die Testzeit für das Update ist abgelaufen." & vbCrLf & vbCrLf
                    text &= "Bitte aktualisieren Sie die Lizenzdatei, "
                    text &= "oder deinstallieren Sie die aktuelle und installieren dann die alte Programmversion ({0}.*)."
                Case 3003
                    text = "Die Testzeit für das Update ist abgelaufen." & vbCrLf & vbCrLf
                    text &= "Bitte aktualisieren Sie die Lizenzdatei, "
                    text &= "wenn Sie die neuen Funktionen weiterhin nutzen möchten."
                Case 3004
                    text = "Die Testzeit ist abgelaufen." & vbCrLf & vbCrLf
                    text &= "Über die 'Kaufen'-Schaltfläche können Sie die Lizenz zur Freischaltung der Software erwerben."
                Case 3005
                    text = "Die Testzeit endet heute." & vbCrLf & vbCrLf
                    text &= "Über die 'Kaufen'-Schaltfläche können Sie die Lizenz zur Freischaltung der Software erwerben."
                Case 3006
                    text = "Die Testzeit endet morgen." & vbCrLf & vbCrLf
                    text &= "Über die 'Kaufen'-Schaltfläche können Sie die Lizenz zur Freischaltung der Software erwerben."
                Case 3007
                    text = "Die Testzeit endet in {0} Tagen." & vbCrLf & vbCrLf
                    text &= "Über die 'Kaufen'-Schaltfläche können Sie die Lizenz zur Freischaltung der Software erwerben."
                Case 3008
                    text = "Die Testzeit für das Update endet heute." & vbCrLf & vbCrLf
                    text &= "Über die 'Kaufen'-Schaltfläche können Sie die Lizenz zur Freischaltung der Software erwerben."
                Case 3009
                    text = "Die Testzeit für das Update endet morgen." & vbCrLf & vbCrLf
                    text &= "Über die 'Kaufen'-Schaltfläche können Sie die Lizenz zur Freischaltung der Software erwerben."
                Case 3010
                    text = "Die Testzeit für das Update endet in {0} Tagen." & vbCrLf & vbCrLf
                    text &= "Über die 'Kaufen'-Schaltfläche können Sie die Lizenz zur Freischaltung der Software erwerben."

                ' - ENGLISH -
                '
                Case 12001
                    text = "Site License"
                Case 12002
                    text = "Number of licenses: {0}"
                Case 12003
                    text = "&Buy"
                Case 12004
                    text = "Click to visit the website where you will find prices and more details."
                Case 12006
                    text = "&Install"
                Case 12007
                    text = "Click to install an existing license file."
                Case 12009
                    text = "&Help"
                Case 12010
                    text = "Do you have any question? Click to create an email."
                Case 12011
                    text = "&Close"

                Case 12012
                    text = " [limited]"
                Case 12013
                    text = "Free Version for Private Users"
                Case 12014
                    text = "** Trial Period Expired **"
                Case 12015
                    text = "This software is licensed for:"
                Case 12016
                    text = "License file|{0}|New trial|{1}"
                Case 12017
                    text = "Install license file"
                Case 12018
                    text = "The file must be named '{0}' or '{1}'"
                Case 12019
                    text = "The license file has been installed." & vbCrLf & _
                           "The change will take effect with the next startup of Outlook."

                Case 12100
                    text = "** Trial Version, expires in {0} days **"
                Case 12101
                    text = "** Trial Version, expires {0} **"
                Case 12102
                    text = "today"
                Case 12103
                    text = "tomorrow"

                ' Abschnitt 13000("REG2000")
                '
                Case 13000
                    ' The English messages mirror 3000 to 3010 with the same placeholders, so both
                    ' languages take the same arguments.
                    text = "Click the 'Buy' button to order licenses." & vbCrLf & vbCrLf
                    text &= "Click the 'Install' button to install an existing license file."
                Case 13001
                    text = "An update with costs has been installed." & vbCrLf & vbCrLf
                    text &= "You can test the update now for {0} days."
                Case 13002
                    text = "The trial period for the update has expired." & vbCrLf & vbCrLf
                    text &= "Please renew the license, "
                    text &= "or uninstall the current version and then reinstall the previous one ({0}.*)."
                Case 13003
                    text = "The trial period for the update has expired." & vbCrLf & vbCrLf
                    text &= "Please renew the license "
                    text &= "if you want to keep the new features."
                Case 13004
                    text = "The trial period has expired." & vbCrLf & vbCrLf
                    text &= "Click the 'Buy' button and get the license to unlock the software."
                Case 13005
                    text = "The trial period expires today." & vbCrLf & vbCrLf
                    text &= "Click the 'Buy' button and get the license to unlock the software."
                Case 13006
                    text = "The trial period expires tomorrow." & vbCrLf & vbCrLf
                    text &= "Click the 'Buy' button and get the license to unlock the software."
                Case 13007
                    text = "The trial period expires in {0} days." & vbCrLf & vbCrLf
                    text &= "Click the 'Buy' button and get the license to unlock the software."
                Case 13008
                    text = "The trial period for the update expires today." & vbCrLf & vbCrLf
                    text &= "Click the 'Buy' button and get the license to unlock the software."
                Case 13009
                    text = "The trial period for the update expires tomorrow." & vbCrLf & vbCrLf
                    text &= "Click the 'Buy' button and get the license to unlock the software."
                Case 13010
                    text = "The trial period for the update expires in {0} days." & vbCrLf & vbCrLf
                    text &= "Click the 'Buy' button and get the license to unlock the software."

            End Select

        End If
        Return text

    End Function


End Class

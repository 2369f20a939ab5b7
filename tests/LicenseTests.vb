Imports System.Windows.Forms
Imports CategoryManager
Imports WinApp = System.Windows.Forms.Application
Imports License = PrideTorLicense.License
Imports Ol = Microsoft.Office.Interop.Outlook

''' <summary>
''' Issue 5: About, licence form (trial, Install, Buy, Help), Support, Help, the version notice and
''' the trial rules, through Connect's ribbon callbacks and the forms' own buttons.
''' </summary>
Public Class LicenseTests

#Region "Jobs"

    <Fact>
    Public Sub AboutShowsProductVersionEulaAndLegalNoticeAndOkCloses()
        Using host As New AddinHost()
            Dim product As String = "", eula As String = "", legal As String = ""
            Dim about As PrideTorAboutForm = Nothing
            WithDialogs(Sub() Click(host, "About"),
                        Sub(f)
                            about = CType(f, PrideTorAboutForm)
                            product = about.lblProductName.Text : eula = about.txtEula.Text : legal = about.lblLegal.Text
                            about.cmdClose.PerformClick()
                        End Sub)
            Assert.Equal("Category Manager (1.0.0.0) " & PrideTor.App.GetBitness, product)
            Assert.StartsWith("Category Manager - End User License Agreement", eula)
            Assert.Contains("protected by copyright law", legal)
            Assert.False(about.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub LicenseManagementShowsTheTrialDaysAndTheVersion()
        Using host As New AddinHost(), first As New FirstStart(10)
            Dim label As String = "", version As String = "", product As String = ""
            WithDialogs(Sub() Click(host, "License"),
                        Sub(f)
                            Dim lf = CType(f, PrideTorLicenseForm)
                            label = lf.lblLicense.Text : version = lf.lblProductVersion.Text : product = lf.lblProductName.Text
                            lf.cmdClose.PerformClick()
                        End Sub)
            Assert.Equal("** Trial Version, expires in 19 days **", label)
            Assert.Equal("Version: 1.0.0.0 (" & PrideTor.App.GetBitness & ")", version)
            Assert.Equal("Category Manager 1.0 Enterprise", product)
        End Using
    End Sub

    <Fact>
    Public Sub InstallingALicenceFileCopiesItToCommonDataAndTheRefusedLicenceStaysTrial()
        Dim dest As String = CommonData & "License.ini"
        Using server As New StandInServer(), cleanup As New RemovedAtEnd(dest)
            Dim file As String = WriteFile("License.ini", "[License]" & vbCrLf & "LicenseID=TEST-LIC-1" & vbCrLf & "Customer=Test Customer" & vbCrLf & "Edition=Enterprise" & vbCrLf & "Version=1.0" & vbCrLf)
            Dim message As String = "", label As String = "", listed As Boolean
            Using host As New AddinHost()
                WithDialogs(Sub() Click(host, "License"),
                            Sub(f) CType(f, PrideTorLicenseForm).cmdInstall.PerformClick(),
                            Sub(f) listed = ChooseFile(f, file, "License file"),
                            Sub(f)
                                message = DialogText(f)
                                f.Close()
                            End Sub,
                            Sub(f)
                                label = CType(f, PrideTorLicenseForm).lblLicense.Text
                                f.Close()
                            End Sub)
            End Using
            Assert.True(listed)
            Assert.Contains("The license file has been installed.", message)
            Assert.StartsWith("** Trial Version", label)
            Assert.Equal(IO.File.ReadAllText(file), IO.File.ReadAllText(dest))

            ' Next start: the activation asks the stand-in server, which refuses the licence.
            Using host As New AddinHost()
                Assert.True(WaitFor(Function() License.GetLicenseInfo().Contains("refused"), 20), License.GetLicenseInfo())
                Assert.Contains("TEST-LIC-1", server.Requests)
                Assert.False(License.IsStateSet(License.LicenseStateEnum.lsLicensed))
                Assert.Equal(PrideTorLicense.AccessAllowedEnum.None, License.AccessAllowed)
                Dim licensee As Boolean = True
                WithDialogs(Sub() Click(host, "License"),
                            Sub(f)
                                label = CType(f, PrideTorLicenseForm).lblLicense.Text
                                licensee = CType(f, PrideTorLicenseForm).pnLicensee.Visible
                                f.Close()
                            End Sub)
                Assert.StartsWith("** Trial Version", label)
                Assert.False(licensee)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub InstallingAResetTrialFileCallsResetTrial()
        Dim dest As String = CommonData & "ResetTrial.ini"
        Using cleanup As New RemovedAtEnd(dest), host As New AddinHost(), first As New FirstStart(40)
            Dim file As String = WriteFile("ResetTrial.ini", "[License]" & vbCrLf & "LicenseID=TEST-RESET-1" & vbCrLf)
            Dim before As String = "", after As String = "", listed As Boolean
            WithDialogs(Sub() Click(host, "License"),
                        Sub(f)
                            before = CType(f, PrideTorLicenseForm).lblLicense.Text
                            CType(f, PrideTorLicenseForm).cmdInstall.PerformClick()
                        End Sub,
                        Sub(f) listed = ChooseFile(f, file, "New trial"),
                        Sub(f)
                            after = CType(f, PrideTorLicenseForm).lblLicense.Text
                            f.Close()
                        End Sub)
            Assert.True(listed)
            Assert.Equal("** Trial Period Expired **", before)
            ' The reset counts only once the server confirms it, so the trial stays expired.
            Assert.Equal("** Trial Period Expired **", after)
            Assert.True(IO.File.Exists(dest))
            Assert.Contains("trial reset TEST-RESET-1 not confirmed", License.GetLicenseInfo())
        End Using
    End Sub

    <Fact>
    Public Sub BuyOpensTheWebShopAndSaysWhenTheShellCannot()
        Using host As New AddinHost()
            Dim message As String = Nothing
            WithDialogs(Sub() Click(host, "License"),
                        Sub(f) CType(f, PrideTorLicenseForm).cmdBuy.PerformClick(),
                        Sub(f)
                            message = DialogText(f)
                            f.Close()
                        End Sub)
            Assert.Equal("Cannot find the specified file", message)
            Assert.Contains("Cannot find the specified file", IO.File.ReadAllText(PrideTor.Log.Fullname))
        End Using
    End Sub

    <Fact>
    Public Sub HelpInTheLicenceFormOpensASupportMailInAnInspector()
        Using host As New AddinHost()
            WithDialogs(Sub() Click(host, "License"),
                        Sub(f) CType(f, PrideTorLicenseForm).cmdHelp.PerformClick())
            CheckOpenedMail(host, Sub(mail)
                                      Assert.Equal("Category Manager Support Request", mail.Subject)
                                      Assert.Equal(ThisApp.SupportAddress, mail.To)
                                      Assert.Contains("Trial, ", mail.Body)
                                      Assert.False(mail.Sent)
                                  End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub AfterTheTrialTheFormShowsExpiredAndManageCategoriesRefuses()
        Using host As New AddinHost(), first As New FirstStart(30)
            Dim label As String = "", refusal As String = "", refusalLabel As String = ""
            WithDialogs(Sub() Click(host, "License"),
                        Sub(f)
                            label = CType(f, PrideTorLicenseForm).lblLicense.Text
                            f.Close()
                        End Sub)
            WithDialogs(Sub() Click(host, "ShowTools"),
                        Sub(f)
                            refusal = CType(f, PrideTorLicenseForm).lblMsg.Text
                            refusalLabel = CType(f, PrideTorLicenseForm).lblLicense.Text
                            f.Close()
                        End Sub)
            Assert.Equal("** Trial Period Expired **", label)
            Assert.StartsWith("The trial period has expired.", refusal)
            Assert.Equal("** Trial Period Expired **", refusalLabel)
            Assert.Null(ThisApp.Application.GetFmMain(False))
        End Using
    End Sub

    <Fact>
    Public Sub SupportOpensARequestWithVersionsStoresAndLicenceAndAttachesTheErrorLogWhenItExists()
        Using host As New AddinHost()
            If IO.File.Exists(PrideTor.Log.Fullname) Then IO.File.Delete(PrideTor.Log.Fullname)
            Click(host, "Support")
            CheckOpenedMail(host, Sub(mail)
                                      Assert.Equal("Category Manager Support Request", mail.Subject)
                                      Assert.Equal(ThisApp.SupportAddress, mail.To)
                                      Assert.Contains("Category Manager Version: 1.0.0.0 (Trial, ", mail.Body)
                                      Assert.Contains("Outlook Version: 16.0.0.0", mail.Body)
                                      Assert.Contains("Mailbox - Test", mail.Body)
                                      Assert.Contains("Licensee: -", mail.Body)
                                      Assert.Equal(0, mail.Attachments.Count)
                                      Assert.False(mail.Sent)
                                  End Sub)

            PrideTor.Log.WriteMsg(New InvalidOperationException("logged for the support test"))
            Click(host, "Support")
            CheckOpenedMail(host, Sub(mail)
                                      Assert.Equal(1, mail.Attachments.Count)
                                      Assert.Equal(PrideTor.Log.Fullname, mail.Attachments(1).PathName)
                                  End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub HelpOpensTheUserGuideFromCommonDataAndShowsTheShellsError()
        Dim pdf As String = CommonData & "Category-Manager Documentation (en).pdf"
        Dim placed As Boolean = Not IO.File.Exists(pdf)
        If placed Then IO.File.Copy(IO.Path.Combine(RepoRoot, "src", "Docs", "Category-Manager Documentation (en).pdf"), pdf)
        Try
            Using host As New AddinHost()
                Dim message As String = Nothing
                WithDialogs(Sub() Click(host, "Help"),
                            Sub(f)
                                message = DialogText(f)
                                f.Close()
                            End Sub)
                ' No PDF viewer here: the shell call fails and its message is shown.
                Assert.Equal("Access denied", message)
            End Using
        Finally
            If placed Then IO.File.Delete(pdf)
        End Try
    End Sub

    <Fact>
    Public Sub TheImportantNotesGroupShowsItsLabelWhenACheckFindsAnIssue()
        Using host As New AddinHost()
            Dim news As New RibbonButton("News1")
            Assert.DoesNotContain("NewsBoard", host.RibbonXml)
            Assert.Equal("", CType(host.AddIn, Connect).GetLabel(news))
            Try
                ' Only the version the check names fails; here it is the running one.
                PrideTorOutlook.SupportedVersionChecker.CheckWindowsVersion(Environment.OSVersion.Version.ToString, False, 1)
                Dim xml As String = CType(host.AddIn, Microsoft.Office.Core.IRibbonExtensibility).GetCustomUI("Microsoft.Outlook.Explorer")
                Assert.Contains("<group id='NewsBoard' label='Important notes'>", xml)
                Assert.StartsWith("Your version of Windows could have issues", CType(host.AddIn, Connect).GetLabel(news))
            Finally
                PrideTorOutlook.SupportedVersionChecker.WindowsVersionSupported = True
            End Try
        End Using
    End Sub

#End Region

#Region "Trial rules"

    <Fact>
    Public Sub TheTrialRunsThirtyDaysFromTheFirstStartAsTheFullEdition()
        Using first As New FirstStart(Nothing)
            Assert.Null(License.AppFirstInstalled)
            License.Init()
            Assert.Equal(Today, License.AppFirstInstalled.Value)
            Dim cases = {New With {.Back = 0, .Days = 29, .Expired = False},
                         New With {.Back = 29, .Days = 0, .Expired = False},
                         New With {.Back = 30, .Days = -1, .Expired = True},
                         New With {.Back = -1, .Days = -1, .Expired = True}}
            For Each c In cases
                first.Set(c.Back)
                License.Verify(False, False, False)
                Assert.Equal(c.Days, License.DaysRemaining)
                Assert.Equal(c.Expired, License.IsDemoExpiredOrLocked())
                Assert.Equal(Not c.Expired, License.IsEnterprise)
                Assert.Equal(If(c.Expired, 0, 1), License.FeatureStatus(PrideTorLicense.LicenseExt.FeaturesEnum.Ent5))
                Assert.Equal(If(c.Expired, "Trial expired", "Trial, " & c.Days & " days remaining"), License.GetLicenseInfo())
            Next
            ' Init keeps a first start it finds; a value that is not a date counts as long ago.
            License.Init()
            Assert.Equal(Today.AddDays(1), License.AppFirstInstalled.Value)
            PrideTor.Registry.CurrentUser.AppRoot.SetValue("FirstInstalled", "not a date")
            License.Verify(False, False, False)
            Assert.True(License.IsDemoExpired)
        End Using
    End Sub

    <Fact>
    Public Sub ARefusedTrialResetLeavesTheTrialExpiredAndIsRemoved()
        Dim dest As String = CommonData & "ResetTrial.ini"
        Using server As New StandInServer(), cleanup As New RemovedAtEnd(dest), first As New FirstStart(45)
            Assert.Throws(Of ArgumentException)(Sub() License.ResetTrial(WriteFile("ResetTrial.ini", "[License]" & vbCrLf)))
            Assert.False(IO.File.Exists(dest))

            License.ResetTrial(WriteFile("ResetTrial.ini", "[License]" & vbCrLf & "LicenseID=TEST-RESET-2" & vbCrLf))
            License.Verify(False, False, False)
            Assert.True(License.IsDemoExpired)
            Assert.Equal("TEST-RESET-2", License.LicenseID)

            Using host As New AddinHost()
                Assert.True(WaitFor(Function() Not IO.File.Exists(dest), 20))
                Assert.Contains("TEST-RESET-2", server.Requests)
                Assert.True(License.IsDemoExpiredOrLocked())
                Assert.Equal(Today.AddDays(-45), License.AppFirstInstalled.Value)
                Assert.Equal("Trial expired", License.GetLicenseInfo())
            End Using
        End Using
    End Sub

#End Region

#Region "Helpers"

    Private Shared ReadOnly Property CommonData As String
        Get
            Return PrideTor.Folder.GetFolderCommonAppData()
        End Get
    End Property

    ''' <summary>The checkout this file was built from (the folder above tests/).</summary>
    Private Shared Function RepoRoot(<Runtime.CompilerServices.CallerFilePath> Optional thisFile As String = "") As String
        Return Path.GetDirectoryName(Path.GetDirectoryName(thisFile))
    End Function

    ''' <summary>A file of this name in a folder of its own.</summary>
    Private Shared Function WriteFile(name As String, content As String) As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "cmlic-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim file As String = Path.Combine(dir, name)
        IO.File.WriteAllText(file, content)
        Return file
    End Function

    ''' <summary>Checks the mail of the one inspector the job opened, then closes its window without saving.</summary>
    Private Shared Sub CheckOpenedMail(host As AddinHost, check As System.Action(Of Ol.MailItem))
        Assert.Equal(1, host.Outlook.Inspectors.Count)
        Dim inspector = host.Outlook.Inspectors(1)
        Dim window As Form = WinApp.OpenForms.Cast(Of Form).Last(Function(f) f.Text = inspector.Caption)
        Try
            check(CType(inspector.CurrentItem, Ol.MailItem))
        Finally
            WithDialogs(Sub() window.Close(),
                        Sub(f) f.Controls.OfType(Of Button)().Single(Function(b) b.Text.Replace("&", "") = "No").PerformClick())
        End Try
        Assert.Equal(0, host.Outlook.Inspectors.Count)
    End Sub

    ''' <summary>
    ''' Goes to the file's folder in the file dialog, notes whether the dialog lists the file (its
    ''' filter lets it through), then picks it and presses Open. True when it was listed.
    ''' </summary>
    Private Shared Function ChooseFile(dialog As Form, file As String, fileType As String) As Boolean
        Dim combos = dialog.Controls.OfType(Of ComboBox)().ToList()
        Dim name = combos.Single(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
        Dim type = combos.Single(Function(c) c.DropDownStyle = ComboBoxStyle.DropDownList AndAlso c.Items.Contains(fileType))
        Dim open = dialog.Controls.OfType(Of Button)().Single(Function(b) b.Text = "Open")
        Dim view = dialog.Controls.OfType(Of ListView)().Single()
        type.SelectedItem = fileType
        name.Text = Path.GetDirectoryName(file)
        open.PerformClick()
        WaitFor(Function() view.Items.Count > 0, 3)
        Dim listed As Boolean = view.Items.Cast(Of ListViewItem)().Any(Function(i) i.Text = Path.GetFileName(file))
        name.Text = file
        open.PerformClick()
        Return listed
    End Function

    ''' <summary>Moves the recorded first start (the registry value the licence reads) and restores it at the end.</summary>
    Private Class FirstStart
        Implements IDisposable
        Private Const Name As String = "FirstInstalled"
        Private ReadOnly _Saved As Object = PrideTor.Registry.CurrentUser.AppRoot.GetValue(Name)

        ''' <summary>Days back from today; Nothing removes the value.</summary>
        Friend Sub New(daysBack As Integer?)
            If daysBack.HasValue Then
                [Set](daysBack.Value)
            ElseIf _Saved IsNot Nothing Then
                PrideTor.Registry.CurrentUser.AppRoot.DeleteValue(Name)
            End If
        End Sub

        Friend Sub [Set](daysBack As Integer)
            PrideTor.Registry.CurrentUser.AppRoot.SetValue(Name, Today.AddDays(-daysBack).ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture))
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If _Saved Is Nothing Then
                PrideTor.Registry.CurrentUser.AppRoot.DeleteValue(Name)
            Else
                PrideTor.Registry.CurrentUser.AppRoot.SetValue(Name, _Saved)
            End If
            License.Verify(False, False, False)
        End Sub
    End Class

    ''' <summary>A file the test puts into CommonData, removed at the end.</summary>
    Private Class RemovedAtEnd
        Implements IDisposable
        Private ReadOnly _File As String
        Friend Sub New(file As String)
            _File = file
            If IO.File.Exists(file) Then IO.File.Delete(file)
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            If IO.File.Exists(_File) Then IO.File.Delete(_File)
            License.Verify(False, False, False)
        End Sub
    End Class

    ''' <summary>
    ''' The stand-in activation server on a free port of 127.0.0.1, with CommonData settings.ini
    ''' pointing at it as the start command does; both are undone at the end.
    ''' </summary>
    Private Class StandInServer
        Implements IDisposable
        Private ReadOnly _Process As Process
        Private ReadOnly _Settings As String = CommonData & "settings.ini"
        Private ReadOnly _Saved As Byte()
        Private ReadOnly _Output As New Text.StringBuilder

        Friend Sub New()
            Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
            probe.Start()
            Dim port As Integer = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
            probe.Stop()
            Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(RepoRoot, "stubs", "ActivationServer", "bin", "Debug", "net48", "ActivationServer.exe") & """ " & port) With {
                .UseShellExecute = False, .RedirectStandardOutput = True}
            _Process = Process.Start(psi)
            AddHandler _Process.OutputDataReceived, Sub(s, e)
                                                        SyncLock _Output
                                                            _Output.AppendLine(e.Data)
                                                        End SyncLock
                                                    End Sub
            _Process.BeginOutputReadLine()
            Assert.True(WaitFor(Function() Requests.Contains("listening"), 20), "the stand-in activation server did not start")

            If IO.File.Exists(_Settings) Then _Saved = IO.File.ReadAllBytes(_Settings)
            Dim lines = If(_Saved Is Nothing, New List(Of String), IO.File.ReadAllLines(_Settings).Where(Function(l) Not l.StartsWith("ActivationServer=")).ToList())
            Dim i = lines.FindIndex(Function(l) l.Trim().ToLower() = "[default]")
            If i < 0 Then lines.Insert(0, "[Default]") : i = 0
            lines.Insert(i + 1, "ActivationServer=http://127.0.0.1:" & port & "/api/")
            Dim utf16 As Boolean = _Saved IsNot Nothing AndAlso _Saved.Length > 1 AndAlso _Saved(0) = &HFF AndAlso _Saved(1) = &HFE
            IO.File.WriteAllText(_Settings, String.Join(vbCrLf, lines) & vbCrLf, If(utf16, Text.Encoding.Unicode, Text.Encoding.UTF8))
        End Sub

        ''' <summary>What the server printed: a line per request with the data it was sent.</summary>
        Friend ReadOnly Property Requests As String
            Get
                SyncLock _Output
                    Return _Output.ToString()
                End SyncLock
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            If _Saved Is Nothing Then IO.File.Delete(_Settings) Else IO.File.WriteAllBytes(_Settings, _Saved)
            _Process.Kill()
            _Process.WaitForExit()
        End Sub
    End Class

#End Region

End Class

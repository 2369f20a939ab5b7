' Builds Outlook support and update-quote emails for the add-in, and gathers diagnostic text about
' Outlook, its stores, add-ins and connection mode. CreateQuoteRequest sets the shared Outlook
' application field, assembles a localized plain-text body through GetResource, and hands it to
' CreateEmail. CreateEmail returns a SupportMail, which only applies the body when the window is
' displayed. The store and mode helpers read the shared Redemption session and Outlook namespace
' fields. UserOnline also rewrites _olConnectMode and _ExchangePresent as a side effect. A small
' set of interfaces at the end defines contracts for resources, forms, serialization and Outlook
' items or windows.
Imports System
Imports System.Text
Imports VB = Microsoft.VisualBasic
Imports Microsoft.Office
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Outlook
Imports stdole
Imports Microsoft.Win32
Imports System.Windows.Forms

Partial Friend Class PrideTor

    Partial Friend Class Support

#Region "PrideTor.Support Declarations"

#Region "Properties"


#End Region


#End Region

''' <summary>Erstellt eine Support-Anfrage</summary>
        Friend Function CreateQuoteRequest(ByVal LicenseInfo As String, ByVal CustomerInfo As String, ByVal LastLicensedVersion As String, ByVal RunningVersion As String, ByVal LicenseId As String, ByVal LicenseDate As System.DateTime?) As SupportMail
            ' The body opens with two blank lines, so the quote text sits below an empty area at
            ' the top of the mail.
            Dim Body = ""
            Try

                ' CreateEmail reads _MsOutlookApp, so it must be set before that call. The Finally
                ' block clears it again, which means the field is only valid for the duration of
                ' this method.
                _MsOutlookApp = Outlook.MsOutlook

                Body &= vbCrLf & vbCrLf
                Body &= GetResource(7)
                Body &= vbCrLf & vbCrLf
                ' String.Format runs before the license ID, date and version strings are appended,
                ' so braces inside those values cannot break the format call. For example, with
                ' versions "3" and "4" the English text becomes "Update from version 3 to version
                ' 4".
                Body = String.Format(Body, LastLicensedVersion, RunningVersion)
                Body &= GetResource(4) & LicenseId 'LicenseID
                Body &= vbCrLf
                ' The license date is formatted as day.month.year hour:minute, for example
                ' 05.03.2021 14:30.
                Body &= GetResource(8) & PrideTor.Convert.DateTimeToString(LicenseDate, "dd.MM.yyyy HH:mm")
                Body &= vbCrLf
                Body &= ThisApp.DisplayName & " Version: " & App.GetVersion(True, False) & " (" & LicenseInfo & ")" & vbCrLf
                Body &= "Outlook Version: " & CStr(Outlook.Version) & vbCrLf
                    ' Embedded NUL characters are stripped, since any of the appended strings
                    ' could carry them and they would cut off or corrupt the mail body text.
                    Body = Body.Replace(Microsoft.VisualBasic.ChrW(0), "")
                Return CreateEmail(GetResource(6), Body)

             Finally
                _MsOutlookApp = Nothing
            End Try

        End Function

        ''' <summary>
        ''' The mail is created through the shared _MsOutlookApp, so callers must have set that
        ''' field first. A log file is attached only when it is requested and PrideTor.Log reports
        ''' that the file exists. The body is not written here; it travels inside the returned
        ''' SupportMail.
        ''' </summary>
        Private Function CreateEmail(ByVal Subject As String, ByVal Body As String, Optional ByVal AttachLogFile As Boolean = False) As SupportMail
            Dim afMail As MailItem = Nothing 'Microsoft.Office.Interop.Outlook.MailItem
            Dim MailSafe As Object = Nothing
            Dim MailRecipients As Object = Nothing
            Dim MailRecipientSafe As Object = Nothing
            Dim MailRecipientName As String = ""

                    afMail = CType(_MsOutlookApp.CreateItem(OlItemType.olMailItem), MailItem)

            If (AttachLogFile AndAlso PrideTor.Log.FileExists) Then
                afMail.Attachments.Add(PrideTor.Log.Fullname)
            End If

            ' The recipient is added and resolved through the object returned by
            ' PrideTor.Dimdo.CreateSafeObject rather than through afMail directly. Subject is set
            ' on the plain MailItem.
            MailSafe = PrideTor.Dimdo.CreateSafeObject(afMail)
            With MailSafe
                MailRecipients = .Recipients
                    With MailRecipients
                MailRecipientSafe = .Add(ThisApp.SupportAddress)
                    End With
                ' Resolve matches the support address against the address books, so the recipient
                ' is resolved before the mail is shown.
                MailRecipientSafe.Resolve()
            End With

            afMail.Subject = Subject
            Return New SupportMail(afMail, Body)

        End Function

        ''' <summary>
        ''' The tag is shifted by PrideTor.Language.Offset before the lookup. With the cases shown,
        ''' an offset of 0 selects the German texts and 10000 selects the English ones. For example,
        ''' tag 7 with offset 10000 looks up case 10007. A tag of 0, or any sum with no matching
        ''' case, returns an empty string.
        ''' </summary>
        Private Function GetResource(ByVal Tag As Integer) As String

            Dim LT As Integer = 0
            GetResource = ""

            If Tag <> 0 Then

                LT = Tag + PrideTor.Language.Offset

                Select Case LT 'Language
                    '--- German ------------------------------------------------------------------------------
                    Case 1
                        GetResource = "Problembeschreibung:"
                    Case 2 'Support request
                        GetResource = ThisApp.DisplayName & " Support Anfrage"
                    Case 4 'License ID: 
                        GetResource = "LizenzID: "
                    Case 6
                        GetResource = ThisApp.DisplayName & " Update Preisanfrage"
                    Case 7
                        ' The {0} and {1} placeholders are filled by the String.Format call in
                        ' CreateQuoteRequest.
                        GetResource = "Preisanfrage für: " & vbCrLf & "Update von Version {0} auf Version {1}"
                    Case 8
                        GetResource = "Ausgestellt am: "
                    '--- Default/English ------------------------------------------------------------------------------
                    Case 10001
                        GetResource = "Description to reproduce the problem:"
                    Case 10002 'Support request
                        GetResource = ThisApp.DisplayName & " Support Request"
                    Case 10004 'License ID: 
                        GetResource = "License ID: "
                    Case 10006
                        GetResource = ThisApp.DisplayName & " Update Quote Request"
                    Case 10007
                        GetResource = "Quote request for: " & vbCrLf & "Update from version {0} to version {1}"
                    Case 10008
                        GetResource = "Issued on: "

                End Select
            End If

        End Function

        ''' <summary>
        ''' The result lists the default store first. It then adds every other loaded store reached
        ''' through Outlook's top-level folders, leaving out PST stores that belong to HTTP, IMAP or
        ''' LDAP accounts. Whatever text has been gathered when an error occurs is still returned,
        ''' because the Finally block assigns it.
        ''' </summary>
        Private Function LoadedStores() As String

            Dim strStoreDesc As String = ""
            Try
                Dim rdStores As Redemption.RDOStores = _rdSession.Stores
                Dim rdDefaultStore As Redemption.RDOStore = rdStores.DefaultStore
                Dim strDefaultEntryID As String = rdDefaultStore.EntryID
                strStoreDesc = "Default store: " & rdDefaultStore.Name & " (" & GetStoreKindDescription(rdDefaultStore.StoreKind) & ")"
                rdDefaultStore = Nothing
                strStoreDesc &= vbCrLf

                If Not Outlook.MsSession Is Nothing Then

                    Dim oFolders As Microsoft.Office.Interop.Outlook.Folders

                    Dim oFolder As Microsoft.Office.Interop.Outlook.Folder

                    Dim blRDOstoreIsOnline As Boolean

                    oFolders = Outlook.MsSession.Folders

                    ' Outlook collections are 1-based, so the loop runs from 1 to Count.
                    For i As Integer = 1 To CInt(oFolders.Count)

                        oFolder = CType(oFolders(i), Microsoft.Office.Interop.Outlook.Folder)

                        With oFolder

                            ' Errors for a single folder are swallowed, so one unreadable store
                            ' does not stop the remaining stores from being listed.
                            Try

                                ' CompareEntryIDs is used instead of string equality because two
                                ' different entry ID strings can refer to the same store. The
                                ' default store is skipped here since it is already described on
                                ' the first line.
                                If (_rdSession.CompareEntryIDs(oFolder.StoreID, strDefaultEntryID) = False) Then

                                    If (IsStoreLoaded(oFolder.StoreID)) Then

                                        Dim rdStore As Redemption.RDOStore = _rdSession.GetStoreFromID(oFolder.StoreID)
                                        With rdStore

                                            If .StoreKind = Redemption.TxStoreKind.skPstAnsi OrElse .StoreKind = Redemption.TxStoreKind.skPstUnicode Then

                                                ' Store accounts are only queried when the Outlook
                                                ' version is above 9. On Outlook 9 every PST store
                                                ' counts as not online and is therefore listed.
                                                If Outlook.Version > 9 Then
                                                    Dim Account As Redemption.RDOAccount
                                                    Account = .StoreAccount
                                                    If Not Account Is Nothing Then

                                                        If Account.AccountType = Redemption.rdoAccountType.atHTTP OrElse Account.AccountType = Redemption.rdoAccountType.atIMAP _
                                                            OrElse Account.AccountType = Redemption.rdoAccountType.atLDAP Then
                                                            blRDOstoreIsOnline = True
                                                        Else
                                                            blRDOstoreIsOnline = False
                                                        End If

                                                    Else

                                                        blRDOstoreIsOnline = False

                                                    End If

                                                Else

                                                    blRDOstoreIsOnline = False

                                                End If

                                            Else

                                                blRDOstoreIsOnline = False

                                            End If

                                            ' Versuch, EAS und Exchange Accounts mit einzubeziehen
                                            If Not blRDOstoreIsOnline Then
                                                strStoreDesc &= .Name & " (" & GetStoreKindDescription(.StoreKind) & ")" & vbCrLf
                                            End If
                                        End With
                                    End If
                                End If
                            Catch
                            End Try
                        End With
                    Next
                End If

            Catch

            Finally
                LoadedStores = strStoreDesc
            End Try

        End Function

        ''' <summary>
        ''' Maps a Redemption store kind to readable text. Any kind not handled here falls back to
        ''' the same "unknown store type" text as skUnknownStore.
        ''' </summary>
        Private Function GetStoreKindDescription(ByVal StoreKind As Redemption.TxStoreKind) As String
            Select Case StoreKind
                Case Redemption.TxStoreKind.skDelegateExchangeMailbox
                    GetStoreKindDescription = "delegate Exchange mailbox"
                Case Redemption.TxStoreKind.skPrimaryExchangeMailbox
                    GetStoreKindDescription = "primary Exchange mailbox"
                Case Redemption.TxStoreKind.skPstAnsi
                    GetStoreKindDescription = "ANSI PST file"
                Case Redemption.TxStoreKind.skPstUnicode
                    GetStoreKindDescription = "Unicode PST file"
                Case Redemption.TxStoreKind.skPublicFolders
                    GetStoreKindDescription = "Exchange Public Folders store"
                Case Redemption.TxStoreKind.skUnknownStore
                    GetStoreKindDescription = "unknown store type"
                Case Redemption.TxStoreKind.skBCM
                    GetStoreKindDescription = "BCM"
                Case Redemption.TxStoreKind.skEAS
                    GetStoreKindDescription = "EAS"
                Case Redemption.TxStoreKind.skHotmail
                    GetStoreKindDescription = "Hotmail"
                Case Redemption.TxStoreKind.skIMAP
                    GetStoreKindDescription = "IMAP"
                Case Else
                    GetStoreKindDescription = "unknown store type"
            End Select
        End Function

        ''' <summary>
        ''' The fields are declared from least significant to most significant part: revision,
        ''' build, minor, major.
        ''' </summary>
        Private Structure EXCH_VER
            Public Revision As Short
            Public Build As Short
            Public Minor As Short
            Public Major As Short
        End Structure

        ''' <summary>
        ''' These values are assigned to _olConnectMode by UserOnline and shown through
        ''' OutlookModeAsString.
        ''' </summary>
        Private Enum OL2003ConnectionMode
            Offline = 0 'Outlook configured with no email accounts
            Online = 1 'Outlook online with no Exchange account
            CachedMode = 2 'Outlook configured in Cached Exchange Mode
            IllegalMode = 3
        End Enum

        ''' <summary>
        ''' Returns True as soon as a store in the Redemption session matches the given ID by
        ''' CompareEntryIDs. Any exception, including a failure to convert the ID to a string,
        ''' results in False.
        ''' </summary>
        Private Function IsStoreLoaded(ByVal strStoreID As Object) As Boolean

            Dim strStoresID As String = ""

            Try
                Dim rdStores As Redemption.RDOStores = _rdSession.Stores
                Dim intStore As Integer

                For intStore = 1 To rdStores.Count
                    With rdStores.Item(intStore)
                        strStoresID = .EntryID
                    End With

                    If _rdSession.CompareEntryIDs(strStoresID, CStr(strStoreID)) Then
                        Return True
                    End If
                Next
            Catch
            End Try

            Return False

        End Function

        ''' <summary>
        ''' Reads the "Path" value from the App Paths registry key for OUTLOOK.EXE under the local
        ''' machine hive, and returns an empty string if the read throws.
        ''' </summary>
        Private Function GetOutlookInstallationFolder() As String
            'http://support.microsoft.com/kb/276734/de
            Try
                GetOutlookInstallationFolder = PrideTor.Registry.GetValueString(PrideTor.Registry.LocaleMachine.Key, "Software\Microsoft\Windows\CurrentVersion\App Paths\OUTLOOK.EXE", "Path")
            Catch
                GetOutlookInstallationFolder = ""
            End Try
        End Function

        ''' <summary>
        ''' Reads the UI language ID from the shared _MsOutlookApp. If that field is Nothing or the
        ''' call fails, the exception is caught and an empty string is returned.
        ''' </summary>
        Private Function UILangID() As String
            Try
                UILangID = CStr(_MsOutlookApp.LanguageSettings.LanguageID(MsoAppLanguageID.msoLanguageIDUI))
            Catch
                UILangID = ""
            End Try
        End Function

        Private Function OutlookVersion() As String
            'http://support.microsoft.com/kb/285199/de
            Try
                OutlookVersion = _MsOutlookApp.Version
            Catch
                OutlookVersion = ""
            End Try
        End Function

        ''' <summary>
        ''' Returns the full version string of the operating system reported by the runtime, or an
        ''' empty string on failure.
        ''' </summary>
        Private Function WindowsVersion() As String
            'http://support.microsoft.com/kb/189629/de
            Try
                Dim osInfo As System.OperatingSystem = System.Environment.OSVersion
                WindowsVersion = osInfo.VersionString
            Catch
                WindowsVersion = ""
            End Try
        End Function

        ''' <summary>
        ''' Each connected COM add-in contributes a newline followed by its description, and one
        ''' trailing newline is added at the end. With no connected add-ins the result is a single
        ''' newline. An error discards any partial list and returns an empty string.
        ''' </summary>
        Private Function ConnectedAddins() As String
            Dim strAddins As String = ""
            Try
                Dim cmAddins As COMAddIns = _MsOutlookApp.COMAddIns
                For Each cmAddIn As COMAddIn In cmAddins
                    If cmAddIn.Connect = True Then strAddins = strAddins & vbNewLine & cmAddIn.Description
                Next
                strAddins &= vbNewLine
                ConnectedAddins = strAddins
            Catch
                ConnectedAddins = ""
            End Try

        End Function

        Private Function OutlookModeAsString() As String
            ' VB evaluates the operands of & from left to right, so UserOnline runs before
            ' _olConnectMode is read. The mode shown is therefore the one that call just computed.
            OutlookModeAsString = "User Online = " & CStr(UserOnline()) & " - _olConnectMode = " & _olConnectMode
        End Function

        ''' <summary>
        ''' Computes an offline flag for the detected Outlook version and updates _olConnectMode and
        ''' _ExchangePresent along the way. The value assigned to the function name holds that
        ''' offline flag, but what is returned is blInternal, its negation, which stays False if any
        ''' step throws.
        ''' </summary>
        Private Function UserOnline() As Boolean
            Dim strStoresID As String = ""
            UserOnline = False
            Dim blInternal As Boolean = False
            Try
                ' Both shared fields are reset first, so values left over from an earlier call do
                ' not affect this evaluation.
                _olConnectMode = OL2003ConnectionMode.Online
                _ExchangePresent = False
                Dim rdStores As Redemption.RDOStores = _rdSession.Stores
                Dim intStore As Integer
                Dim rdStore As Redemption.RDOStore
                'Bestimme Status


                For intStore = 1 To rdStores.Count
                    rdStore = rdStores.Item(intStore)
                    ' One primary or delegate Exchange mailbox, or a public folders store, is
                    ' enough to mark Exchange as present, so the loop stops at the first match.
                    If rdStore.StoreKind = Redemption.TxStoreKind.skDelegateExchangeMailbox OrElse rdStore.StoreKind = Redemption.TxStoreKind.skPrimaryExchangeMailbox OrElse _
                            rdStore.StoreKind = Redemption.TxStoreKind.skPublicFolders Then
                        _ExchangePresent = True
                        Exit For
                    End If
                Next

                If _ExchangePresent Then strStoresID = GetExchangeVersion()
                rdStore = _rdSession.Stores.DefaultStore

                If CInt(Outlook.Version) = 9 Then

                    If rdStore.StoreKind = Redemption.TxStoreKind.skPrimaryExchangeMailbox Then
                        ' On Outlook 9, the offline state of a primary Exchange mailbox is read
                        ' from the store property PR_STORE_OFFLINE.
                        UserOnline = CBool(rdStore(PR_STORE_OFFLINE))
                    ElseIf rdStore.StoreKind = Redemption.TxStoreKind.skPstAnsi OrElse rdStore.StoreKind = Redemption.TxStoreKind.skPstUnicode Then
                        UserOnline = False
                    End If
                    If UserOnline Then _olConnectMode = OL2003ConnectionMode.Offline

                ElseIf Outlook.Version = 10 Then
                    'http://msdn.microsoft.com/en-us/library/bb208302(EXCHG.10).aspx
                    UserOnline = _MsOutlookNs.Offline
                    If UserOnline AndAlso _ExchangePresent Then _olConnectMode = OL2003ConnectionMode.Offline

                ElseIf CInt(Outlook.Version) > 10 Then
                    UserOnline = _MsOutlookNs.Offline
                    'neue Auswertung notwendig,
                    If Not _ExchangePresent Then
                        _olConnectMode = OL2003ConnectionMode.Online

                    ElseIf _ExchangePresent AndAlso strStoresID = "0.0.0.0" Then
                        If UserOnline Then
                            _olConnectMode = OL2003ConnectionMode.Offline
                        Else
                            _olConnectMode = OL2003ConnectionMode.CachedMode
                        End If

                    ElseIf UserOnline Then
                        _olConnectMode = OL2003ConnectionMode.IllegalMode

                    End If
                Else

                    ' Versions below 9 are not evaluated; they are treated as offline in
                    ' IllegalMode.
                    _olConnectMode = OL2003ConnectionMode.IllegalMode
                    UserOnline = True                   'OL < 9

                End If

                blInternal = Not UserOnline

            Catch
            End Try

            Return blInternal

        End Function

        Private Function GetExchangeVersion() As String
            Dim strExchVer As String = ""
            'http://support.microsoft.com/kb/200729/EN-US/

            Try
                strExchVer = _rdSession.ExchangeMailboxServerVersion
                Exit Try
                'Exchange 2010 wird hier nicht erkannt

            Catch

            Finally
                If CStr(strExchVer) Is Nothing OrElse strExchVer.Length = 0 Then
                    GetExchangeVersion = "0.0.0.0"
                Else
                    GetExchangeVersion = strExchVer
                End If

            End Try

        End Function

        ''' <summary>
        ''' Pairs a created mail item with the body text it should show. The body is not applied
        ''' until Display is called.
        ''' </summary>
        Friend Class SupportMail
            Private _Mail As Microsoft.Office.Interop.Outlook.MailItem
            Private _Body As String
            Friend Sub New(ByVal Mail As Microsoft.Office.Interop.Outlook.MailItem, ByVal Body As String)
                _Mail = Mail
                _Body = Body
            End Sub

            Friend Sub Display()
                ' The window is shown first. The format is then switched to plain text before the
                ' body is assigned, so the text is inserted as plain text into the open item.
                _Mail.Display()
                _Mail.BodyFormat = Microsoft.Office.Interop.Outlook.OlBodyFormat.olFormatPlain
                _Mail.Body = _Body
            End Sub
            End Class


    End Class

    ''' <summary>
    ''' Contract for a class that provides localized strings by tag together with the form it
    ''' belongs to.
    ''' </summary>
    Friend Interface IControlResource
        Function GetResource(ByVal Tag As Integer) As String
        ReadOnly Property Formular() As System.Windows.Forms.Form
    End Interface

    ''' <summary>
    ''' Contract for a class that exposes its form and a set of grid controls.
    ''' </summary>
    Friend Interface IFormSize
        ReadOnly Property Formular() As System.Windows.Forms.Form
        ReadOnly Property FlexGrids() As System.Windows.Forms.Control()
    End Interface

    ''' <summary>
    ''' Contract for a class whose state can be read and written as a single string through Data.
    ''' </summary>
    Friend Interface ISerialize
        Property Data() As String
    End Interface

    Friend Interface IObjectResource
        Function GetResource(ByVal Tag As Integer) As String
    End Interface

    ''' <summary>
    ''' Contract for a wrapper that exposes its underlying Outlook item as an untyped object.
    ''' </summary>
    Friend Interface IOutlookItem
        ReadOnly Property MsItem() As Object
    End Interface

    ''' <summary>
    ''' Contract for a wrapper around an Outlook window that exposes its caption, message class,
    ''' whether it is an inspector, and the underlying window object.
    ''' </summary>
    Friend Interface IOutlookWindow
#Region "PrideTor.IOutlookWindow"
        ReadOnly Property Caption() As String
        ReadOnly Property MsgClass() As String
        ReadOnly Property IsInspector() As Boolean
        ReadOnly Property MsWindow() As Object
#End Region
    End Interface

End Class

' Holds the add-in's fixed identity values, its settings and application objects, and a table of
' localized UI strings. Init creates the settings and application objects, and Release saves the
' settings and tears both down. GetResource turns a numeric tag plus the current language offset
' into text. Menu.GetControls (command bars) and Menu.RibbonXml (ribbon) both take their button
' captions and tips from those tags. Init must run before Settings or Application are read,
' because both start as Nothing and RibbonXml reads Settings.
Imports Microsoft.Office.Core

Partial Friend Class ThisApp

#Region " MEMBERS "
    ''' <summary>
    ''' Shared ReadOnly values are fixed when the class is initialized and cannot be reassigned
    ''' afterwards; the nested Menu class copies DisplayName into its command bar name.
    ''' </summary>
    Friend Shared ReadOnly DisplayName As String = "Category Manager"
    Friend Shared ReadOnly DisplayNamePrideTor As String = "PrideTor Category Manager"
    Friend Shared ReadOnly ProjectId As String = "2006063"
    Friend Shared ReadOnly Homepage As String = "http://www.vendor.example/"
    Friend Shared ReadOnly WebShop As String = "http://www.vendor.example/products/category-manager"
    ''' <summary>
    ''' This is the only writable identity value, and it changes only through the SupportAddress
    ''' setter.
    ''' </summary>
    Private Shared _SupportAddress As String = "support@vendor.example"
    ''' <summary>
    ''' These fixed switches are Shared ReadOnly, so they cannot be toggled at runtime.
    ''' </summary>
    Friend Shared ReadOnly IsRedemptionStandAlone As Boolean = False
    Friend Shared ReadOnly UseInspector As Boolean = True
    Friend Shared ReadOnly CallTrace As Boolean = True
    Friend Shared ReadOnly AsyncStartupDelay As Integer = 0
    ''' <summary>
    ''' Both fields start as Nothing; Init creates them and Release clears them, so the matching
    ''' properties return Nothing outside that window.
    ''' </summary>
    Private Shared _Settings As Settings = Nothing
    Private Shared _Application As Application = Nothing
#End Region 'MEMBERS

#Region " CONSTRUCTORS "

#End Region 'CONSTRUCTORS

#Region " METHODS "

    Friend Shared Property SupportAddress() As String
        Get
            Return _SupportAddress
        End Get
        Set(ByVal Value As String)
            ' The Integer length is converted to Boolean, so any non-empty value replaces the
            ' address and an empty string keeps the previous one.
            If Value.Length Then _SupportAddress = Value
        End Set
    End Property

    '----------------------------------------------------------------------
    '  Init()
    '----------------------------------------------------------------------
    Friend Shared Sub Init()
        ' Every call builds new instances and overwrites both fields; releasing the previous
        ' Application is done only in Release.
        _Settings = New Settings(True)
        _Application = New Application
    End Sub

    '----------------------------------------------------------------------
    '  Release()
    '----------------------------------------------------------------------
    Friend Shared Sub Release()
        ' Settings are written before the application object is released, and each step has its
        ' own Try. A failure while saving settings is logged but does not prevent the application
        ' release.
        Try
            If Not _Settings Is Nothing Then
                _Settings.Write(True, False, False)
            End If
        Catch Ex As Exception
            PrideTor.Log.WriteMsg(Ex)
        Finally
            ' The field is cleared in Finally even when Write throws, so a second Release call
            ' finds Nothing and skips the save.
            _Settings = Nothing
        End Try

        Try
            If Not _Application Is Nothing Then
                _Application.Release()
            End If
        Catch Ex As Exception
            PrideTor.Log.WriteMsg(Ex)
        Finally
            ' The field is cleared whatever the outcome; after Release both properties return
            ' Nothing until Init runs again.
            _Application = Nothing
        End Try
    End Sub

    '----------------------------------------------------------------------
    '  AppError()
    '----------------------------------------------------------------------
    Friend Shared ReadOnly Property AppError(Optional ByVal throwEx As Boolean = False) As Boolean
        Get
            ' This stays empty unless the downgrade branch below runs, so the exception can only
            ' carry a version taken from that branch.
            Dim SourceVersion As String = ""
            Dim HasIssue As Boolean
            ' Any failure while querying versions is logged and swallowed with HasIssue still
            ' False, so a failed check reports no issue.
            Try
                Dim v As String = PrideTor.App.GetVersion(True, False)
                ' An issue is reported only when the running version string equals this exact
                ' literal and a downgrade is flagged; for any other version the downgrade flag is
                ' never read.
                If v = "5.0.2" Then
                    If PrideTorOutlook.Application.VersionDowngraded Then
                        SourceVersion = PrideTorOutlook.Application.PreviousVersion
                        HasIssue = True
                    End If
                End If
            Catch Ex As Exception
                PrideTor.Log.WriteMsg(Ex)
            End Try

            ' With the default throwEx of False callers get a plain Boolean; passing True turns a
            ' detected issue into AppVersionLockedException carrying the previous version.
            If (HasIssue AndAlso throwEx) Then
                Throw New Exceptions.AppVersionLockedException(SourceVersion)
            End If
            Return HasIssue
        End Get
    End Property

    '----------------------------------------------------------------------
    '  GetResource()
    '----------------------------------------------------------------------
    Friend Shared Function GetResource(ByVal Tag As Integer) As String
        Dim ID As Integer = 0
        Dim Value As String = ""
        ' A tag of 0 converts to False and skips the lookup, so it returns the empty string;
        ' Menu.GetControls passes 0 as the second tag of buttons that have no tip.
        If Tag Then
            ' The language offset shifts the tag into one block of the table. Tag 2000 with an
            ' offset of 0 lands on 2000 and returns the German text, while an offset of 10000
            ' lands on 12000 and returns "Categories". IDs with no matching Case return the empty
            ' string.
            ID = (Tag + PrideTor.Language.Offset)
            Select Case ID
                Case 2000 : Value = "Kategorien"
                Case 2001 : Value = "Die Daten der gemeinsamen Kategoriendatei (*.xml) sind ungültig."
                Case 2002 : Value = "Bitte speichern Sie zuerst alle Änderungen im Hauptdialog."
                Case 2003 : Value = "Liste durchsuchen"
                Case 2004 : Value = "Sehr geehrter Kunde, diese Demo-Version unterstützt den Import von bis zu 10 Kategorien." & vbCrLf & _
                                    "{0} Kategorien wurden nicht importiert."
                Case 2006 : Value = "Der Dateityp wird nicht unterstützt. Bitte wählen Sie eine xml-Datei."
                Case 2007 : Value = "Die Liste kann nicht angezeigt werden."

                Case 3000 : Value = "*Alle Kategorien"
                Case 3001 : Value = "*Zuletzt verwendet"

                ' Placeholders such as {0} are returned unfilled; the caller must format the
                ' template with its own arguments.
                Case 4001 : Value = "{0} Computer eingeloggt."
                Case 4002 : Value = "Die CategoryLists.xml '{0}' konnte nicht gefunden werden."
                Case 4003 : Value = "The UserId fehlt."
                Case 4004 : Value = "Die Standardkategorieniste konnte nicht gefunden werden."
                Case 4005 : Value = "Die Kategorieniste '{0}' konnte nicht gefunden werden."
                Case 4006 : Value = "Das Stammverzeichnis'{0}' konnte nicht gefunden werden."
                Case 4007 : Value = "Unbekanntes Kommando: '{0}'"
                Case 4008 : Value = " Stammverzeichnis wählen"
                Case 4009 : Value = "Legen Sie den Ordner fest, in dem alle Kategorielisten gespeichert werden sollen:"
                ' Multi-line templates are joined with vbCrLf, so the returned text already
                ' contains line breaks. This one expects three arguments, in line, reason, backup
                ' order.
                Case 4010 : Value = "Die Hauptkategorienliste kann nicht gelesen werden und ist möglicherweise beschädigt." & _
                                    vbCrLf & "  Zeile: {0}" & _
                                    vbCrLf & "  Grund: {1}" & _
                                    vbCrLf & "  Sicherungskopie: {2}" & vbCrLf
                Case 4011 : Value = "{0} Duplikate wurden aus der Hauptkategorienliste entfernt."
                Case 4012 : Value = "Die folgende Datei konnte nicht importiert werden: '{0}'"
                Case 4013 : Value = "Die Kategorienliste ist zur Zeit gesperrt. Bitte versuchen Sie es später noch einmal."
                Case 4014 : Value = "Die Hauptkategorienliste ist beschädigt und wird neu erstellt."
                Case 4015 : Value = "Möchten Sie die Kategorien löschen?"
                Case 4017 : Value = "Es wurden nicht alle Kategorien der Gruppe hinzugefügt." & _
                                    vbCrLf & "Private Kategorien können keiner öffentlichen Gruppe hinzugefügt werden."
                Case 4018 : Value = "(Keine Kategorie)"
                Case 4019 : Value = "Diesen Eintrag können Sie nicht umbenennen."
                Case 4020 : Value = "Möchten Sie die Änderungen speichern?"
                Case 4021 : Value = "Es wurden keine weiteren Einträge gefunden."
                Case 4022 : Value = "Es wurden {0} Ersetzungen vorgenommen."
                Case 4023 : Value = "Die Kategorien sind auch Outlookelementen zugewiesen." & _
                                    vbCrLf & "Möchten Sie die Kategorien auch aus den Outlookelementen löschen?"

                Case 4800 : Value = "Die Kategorie '{0}' wurde nicht gefunden."
                Case 4801 : Value = "Der Name darf nicht leer sein."
                Case 4802 : Value = "Das XML-Format ist ungültig." & vbCrLf & "Datei: {0}"
                Case 4803 : Value = "QuickCats kann nicht erstellt werden."
                Case 4804 : Value = "Die Masterlist wird aus den Outlookobjekten neu erstellt. Aktueller Store: {0}, {1}"
                Case 4805 : Value = "Das Format ist ungültig."

                ' The English block mirrors the German one at ID minus 10000, so a new string
                ' needs a Case in both blocks for both languages to find it.
                Case 12000 : Value = "Categories"
                Case 12001 : Value = "The data of the shared categories file (*.xml) is invalid."
                Case 12002 : Value = "Please, first save all changes in the main dialog."
                Case 12003 : Value = "Search List"
                Case 12004 : Value = "Dear customer, this trial version supports importing of up to 10 categories." & vbCrLf & _
                                     "{0} categories were not imported."
                Case 12006 : Value = "The file type is not supported. Please select an xml file."
                Case 12007 : Value = "The list cannot be displayed."

                Case 13000 : Value = "*All categories"
                Case 13001 : Value = "*Last used"

                Case 14001 : Value = "{0} Computer logged in."
                Case 14002 : Value = "The CategoryLists.xml '{0}' could not be found."
                Case 14003 : Value = "The user id is missing."
                Case 14004 : Value = "The default category list could not be found."
                Case 14005 : Value = "The category list '{0}' could not be found."
                Case 14006 : Value = "The root folder '{0}' could not be found."
                Case 14007 : Value = "Unknown command: '{0}'"
                Case 14008 : Value = " Select root folder"
                Case 14009 : Value = "Select the folder for all the category lists:"
                Case 14010 : Value = "The master category list cannot be read and maybe is corrupt." & _
                                     vbCrLf & "  Line: {0}" & _
                                     vbCrLf & "  Reason: {1}" & _
                                     vbCrLf & "  Backup: {2}" & vbCrLf
                Case 14011 : Value = "{0} dupes have been removed from the master category list."
                Case 14012 : Value = "The following file could not be imported: '{0}'"
                Case 14013 : Value = "The categories are temporarily locked. Please try again later."
                Case 14014 : Value = "The master category list is corrupt and will be recreated."
                Case 14015 : Value = "Do you want to delete the categories?"
                Case 14017 : Value = "Not all categories have been added to the group." & _
                                     vbCrLf & "Private categories cannot be added to a public group."
                Case 14018 : Value = "(No category)"
                Case 14019 : Value = "You cannot rename that entry."
                Case 14020 : Value = "Do you want to save the changes?"
                Case 14021 : Value = "No more entries were found."
                Case 14022 : Value = "{0} entries have been replaced."
                Case 14023 : Value = "The categories are also assigned to Outlook items." & _
                                     vbCrLf & "Do you also want to delete the categories from the Outlook items?"

                Case 14800 : Value = "Cannot find category '{0}'."
                Case 14801 : Value = "The name must not be empty."
                Case 14802 : Value = "The XML format is invalid." & vbCrLf & "File: {0}"
                Case 14803 : Value = "QuickCats cannot be created."
                Case 14804 : Value = "The masterlist is being created from scratch from the Outlook objects. Current Store: {0}, {1}"
                Case 14805 : Value = "The format is invalid."
            End Select
        End If
        Return Value
    End Function
#End Region 'METHODS

#Region " PROPERTIES "
    '----------------------------------------------------------------------
    '  Settings
    '----------------------------------------------------------------------
    Friend Shared ReadOnly Property Settings() As Settings
        Get
            ' This returns Nothing before Init and after Release.
            Return _Settings
        End Get
    End Property

    '----------------------------------------------------------------------
    '  Application
    '----------------------------------------------------------------------
    Friend Shared ReadOnly Property Application() As Application
        Get
            Return _Application
        End Get
    End Property

#End Region 'PROPERTIES

#Region " NESTED CLASSES "

    Friend Class StartupHandler
        ''' <summary>
        ''' Only the event is declared here; VB lets RaiseEvent fire it solely from inside
        ''' StartupHandler, and subscribers attach with AddHandler or WithEvents.
        ''' </summary>
        Friend Event CompleteStartup()
    End Class

    Friend Class Log
        ''' <summary>
        ''' This is the size limit for the error file, 102400 (100 × 1024); the trace file below
        ''' allows ten times as much.
        ''' </summary>
        Friend Shared ReadOnly MaxFileSize As Integer = 102400
        Friend Shared ReadOnly FileName As String = "error.txt"
        ''' <summary>
        ''' The path is evaluated once by the shared initializer the first time Log is touched, so
        ''' later changes to the folder are not picked up.
        ''' </summary>
        Friend Shared ReadOnly FilePath As String = PrideTor.Folder.GetFolderUserAppData
        Friend Shared ReadOnly DebugFile As Boolean = True
        Friend Shared ReadOnly DebugWindow As Boolean = False
    End Class

    Friend Class Trace
        Friend Shared ReadOnly MaxFileSize As Integer = 1024000
        Friend Shared ReadOnly FileName As String = "trace.txt"
        Friend Shared ReadOnly FilePath As String = PrideTor.Folder.GetFolderUserAppData
    End Class

    Partial Friend Class Menu
        ''' <summary>
        ''' The value is copied from the outer class's DisplayName when Menu is first used.
        ''' </summary>
        Friend Shared ReadOnly CommandbarName As String = ThisApp.DisplayName

        ''' <summary>
        ''' Each integer pair is a caption tag and a tip tag. They equal the label and screentip
        ''' tags RibbonXml uses for the control with the same id; a 0 second tag is one that
        ''' GetResource answers with an empty string.
        ''' </summary>
        Friend Shared Function GetControls(ByVal Parent As PrideTorMenu.Commandbar) As Collection
            Dim objControls As New Collection
            ' The inspector branch adds nothing, so inspector command bars get an empty collection
            ' while explorer bars get eight caption-only buttons in the order added.
            If Parent.IsInspector Then
            Else
                objControls.Add(New PrideTorMenu.Button(Parent, "ShowTools", False, 2002, 2003, MsoButtonStyle.msoButtonCaption))
                objControls.Add(New PrideTorMenu.Button(Parent, "CategoryGroups", False, 2007, 2008, MsoButtonStyle.msoButtonCaption))
                objControls.Add(New PrideTorMenu.Button(Parent, "QuickCats", False, 2004, 2005, MsoButtonStyle.msoButtonCaption))

                objControls.Add(New PrideTorMenu.Button(Parent, "Settings", True, 2006, 0, MsoButtonStyle.msoButtonCaption))
                objControls.Add(New PrideTorMenu.Button(Parent, "About", True, 2013, 0, MsoButtonStyle.msoButtonCaption))
                objControls.Add(New PrideTorMenu.Button(Parent, "License", False, 2017, 2018, MsoButtonStyle.msoButtonCaption))
                objControls.Add(New PrideTorMenu.Button(Parent, "Support", False, 2015, 2016, MsoButtonStyle.msoButtonCaption))
                objControls.Add(New PrideTorMenu.Button(Parent, "Help", False, 2014, 0, MsoButtonStyle.msoButtonCaption))
            End If

            Return objControls
        End Function

        Friend Shared Function RibbonXml(ByVal RibbonID As String) As String
            Dim Value As String = ""
            Dim bolShowInspector As Boolean = True

            Dim bolExplorer As Boolean
            ' Lower-casing makes the id match case-insensitive. Only the explorer ribbon id sets
            ' the flag to False; every other id, such as an inspector ribbon, leaves it True.
            Select Case RibbonID.ToLower
                Case "microsoft.outlook.explorer"
                    bolExplorer = False
                Case Else
                    bolExplorer = True
            End Select


            ' Init must have run first: with Settings still Nothing, reading a member through this
            ' With block throws.
            With ThisApp.Settings
                ' The explorer ribbon therefore follows ShowExplorerCommandbar, and every other
                ' ribbon id follows ShowInspectorCommandbar.
                If bolExplorer Then bolShowInspector = .ShowInspectorCommandbar Else bolShowInspector = .ShowExplorerCommandbar
            End With

            ' The customUI schema namespace is chosen by host major version: 14 and above get the
            ' newer namespace, lower versions get the older one.
            If PrideTor.Outlook.Version >= 14 Then
                Value = "<customUI xmlns='http://schemas.microsoft.com/office/2009/07/customui' onLoad='OnLoad'>"
            Else
                Value = "<customUI xmlns='http://schemas.microsoft.com/office/2006/01/customui' onLoad='OnLoad'>"
            End If
            ' These built-in commands are repurposed so their clicks reach the MsoButtonClick
            ' callback. The block is emitted whether or not the tab below is shown, so the
            ' interception stays active even when the custom tab is hidden.
            Value &= "<commands>"
            Value &= "<command idMso='Delete' onAction='MsoButtonClick' />"
            Value &= "<command idMso='MessagePrevious' onAction='MsoButtonClick' />"
            Value &= "<command idMso='MessageNext' onAction='MsoButtonClick' />"
            Value &= "<command idMso='ViewFirstItemInFolder' onAction='MsoButtonClick' />"
            Value &= "<command idMso='ViewLastItemInFolder' onAction='MsoButtonClick' />"
            Value &= "<command idMso='ViewPreviousUnreadItem' onAction='MsoButtonClick' />"
            Value &= "<command idMso='ViewPreviousItemInConversation' onAction='MsoButtonClick' />"
            Value &= "<command idMso='ViewPreviousItemFromSender' onAction='MsoButtonClick' />"
            Value &= "<command idMso='ViewPreviousHighImportanceItem' onAction='MsoButtonClick' />"
            Value &= "<command idMso='ViewPreviousFlaggedMessage' onAction='MsoButtonClick' />"
            Value &= "<command idMso='ViewNextUnreadItem' onAction='MsoButtonClick' />"
            Value &= "<command idMso='ViewNextItemInConversation' onAction='MsoButtonClick' />"
            Value &= "<command idMso='ViewNextItemFromSender' onAction='MsoButtonClick' />"
            Value &= "<command idMso='ViewNextHighImportanceItem' onAction='MsoButtonClick' />"
            Value &= "<command idMso='ViewNextFlaggedMessage' onAction='MsoButtonClick' />"

            Value &= "</commands>"
            ' When the setting is off, only the commands block is output and the document closes
            ' directly with the customUI end tag.
            If bolShowInspector Then
                Value &= "<ribbon startFromScratch='false'>"
                Value &= "<tabs>"

                ' The tab id is built from ProjectId. All labels come from GetResource, so the
                ' ribbon text follows the language offset in effect when this XML is built.
                Value &= ("<tab id='PrideTor_" & ThisApp.ProjectId & "' " & _
                                "label='" & GetResource(2000) & "'>")
                Value &= ("<group id='Categories' " & _
                                  "label='" & GetResource(2001) & "'>")
                ' These button ids are the same strings Menu.GetControls gives its command bar
                ' buttons, and all of them route clicks to MyButtonClick.
                Value &= "<button id='ShowTools'"
                Value &= (" label='" & GetResource(2002) & "'")
                Value &= " size='large'"
                Value &= " visible='true'"
                Value &= " enabled='true'"
                Value &= " onAction='MyButtonClick'"
                Value &= " imageMso='CategorizeMenu'"
                Value &= (" screentip='" & GetResource(2003) & "'")
                Value &= "/>"

                Value &= "<button id='CategoryGroups'"
                Value &= (" label='" & GetResource(2007) & "'")
                Value &= " size='normal'"
                Value &= " visible='true'"
                Value &= " enabled='true'"
                Value &= " onAction='MyButtonClick'"
                ' The getImage attribute makes the GetImage callback supply this icon at runtime,
                ' instead of a built-in imageMso icon.
                Value &= " getImage='GetImage'"
                Value &= (" screentip='" & GetResource(2008) & "'")
                Value &= "/>"

                Value &= "<button id='QuickCats'"
                Value &= (" label='" & GetResource(2004) & "'")
                Value &= " size='normal'"
                Value &= " visible='true'"
                Value &= " enabled='true'"
                Value &= " onAction='MyButtonClick'"
                Value &= " getImage='GetImage'"
                Value &= (" screentip='" & GetResource(2005) & "'")
                Value &= "/>"

                Value &= "<button id='Settings'"
                Value &= (" label='" & GetResource(2006) & "'")
                Value &= " size='normal'"
                Value &= " visible='true'"
                Value &= " enabled='true'"
                Value &= " onAction='MyButtonClick'"
                Value &= " imageMso='ControlToolboxOutlook'"
                Value &= "/>"
                Value &= "</group>"

                Value &= ("<group id='Tools' " & _
                                  "label='" & GetResource(2012) & "'>")

                ' The Tools group buttons omit the enabled attribute and so take the ribbon
                ' default.
                Value &= "<button id='About'"
                Value &= (" label='" & GetResource(2013) & "'")
                Value &= " size='normal'"
                Value &= " visible='true'"
                Value &= " onAction='MyButtonClick'"
                Value &= " imageMso='BrowseSelector'"
                Value &= "/>"

                Value &= "<button id='License'"
                Value &= (" label='" & GetResource(2017) & "'")
                Value &= " size='normal'"
                Value &= " visible='true'"
                Value &= " onAction='MyButtonClick'"
                Value &= " imageMso='BrowseSelector'"
                Value &= (" screentip='" & GetResource(2018) & "'")
                Value &= "/>"

                Value &= "<button id='Support'"
                Value &= (" label='" & GetResource(2015) & "'")
                Value &= " size='normal'"
                Value &= " visible='true'"
                Value &= " onAction='MyButtonClick'"
                Value &= " imageMso='BrowseSelector'"
                Value &= (" screentip='" & GetResource(2016) & "'")
                Value &= "/>"


                Value &= "<button id='Help'"
                Value &= (" label='" & GetResource(2014) & "'")
                Value &= " size='normal'"
                Value &= " visible='true'"
                Value &= " onAction='MyButtonClick'"
                Value &= " imageMso='BrowseSelector'"
                Value &= "/>"
                Value &= "</group>"
                ' The news group appears only when the version checker reports issues. Its single
                ' button takes its caption from the GetLabel callback and has no onAction.
                If PrideTorOutlook.SupportedVersionChecker.Issues Then
                    Value &= ("<group id='NewsBoard' " & _
                                      "label='" & GetResource(2020) & "'>")
                    Value &= "<button id='News1'"
                    Value &= " getLabel='GetLabel'"
                    Value &= " size='large'"
                    Value &= " visible='true'"
                    Value &= "/>"
                    Value &= "</group>"
                End If
                ' Tab, tabs and ribbon are closed inside the same branch that opened them, so the
                ' XML stays balanced whichever way the setting goes.
                Value &= "</tab></tabs>"
                Value &= "</ribbon>"
            End If
            Value &= "</customUI>"
            Return Value
        End Function

    End Class 'Menu

#End Region 'NESTED CLASSES

End Class 'ThisApp

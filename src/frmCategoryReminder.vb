' Shows a modal prompt asking the user to assign a category to an Outlook item and reports which
' button closed it. Display tags the controls with resource IDs and lets LabelControls label them.
' It then fills the {0}/{1} placeholders in the title and the message from the item's class, using
' GetFormText and GetLabelText, which both look their words up through GetResource. The Action
' setting decides the OK caption and whether the Later and Cancel buttons are shown at all.
' IsLoaded reports whether the form is open, between its Load and FormClosed events, and MyParent
' hands back the object passed to Display.
Imports CategoryManager.PrideTor.ControlsTT

Friend Class frmCategoryReminder
	Implements PrideTor.IControlResource

	Private _owner As System.Windows.Forms.IWin32Window = Nothing
	Private _parent As Object = Nothing
	Private _IsLoaded As Boolean

	''' <summary>
	''' ResourceId is the ID of the label's message template. GetResource holds two-placeholder
	''' templates at 3000–3003, which String.Format below fills with an article and an item noun.
	''' </summary>
	Friend Function Display(ByVal ResourceId As Integer, MsgSubject As String, ByVal MsgClass As Microsoft.Office.Interop.Outlook.OlObjectClass, ByVal Action As Settings.ForceCategory, Optional ByVal parent As Object = Nothing, Optional ByVal owner As System.Windows.Forms.IWin32Window = Nothing) As System.Windows.Forms.DialogResult
		Dim Result As System.Windows.Forms.DialogResult
		_owner = owner
		_parent = parent
		Me.Tag = New PrideTor.ControlsTT.ControlDescription(2000)
		' In Reminder mode the OK button is captioned Yes/Ja (2004), to pair with the No/Nein and
		' Later buttons; in any other mode it reads OK (2001).
		If Action = Settings.ForceCategory.Reminder Then
			Me.cmdOK.Tag = New ControlDescription(2004)
		Else
			Me.cmdOK.Tag = New ControlDescription(2001)
		End If
		Me.cmdLater.Tag = New ControlDescription(2003)
		Me.cmdCancel.Tag = New ControlDescription(2002)
		Me.lbl.Tag = New ControlDescription(ResourceId)

		PrideTor.ControlsTT.LabelControls(Me, New ToolTip)

		' The title and label texts are used as format templates here. For example, " {0}
		' kategorisieren" with an appointment becomes " Termin kategorisieren"; a class with no
		' case fills in empty strings.
		Me.Text = String.Format(Me.Text, GetFormText(MsgClass))
		Dim LabelText() As String = GetLabelText(MsgClass)
		Me.lbl.Text = String.Format(Me.lbl.Text, LabelText(0), LabelText(1))

		' In Strictly mode OK is the only button left: it moves to Cancel's place and both other
		' buttons are hidden, so the user cannot decline or postpone.
		If Action = Settings.ForceCategory.Strictly Then
			Me.cmdOK.Location = Me.cmdCancel.Location
			Me.cmdLater.Visible = False
			Me.cmdCancel.Visible = False
		End If

		Me.BringToFront()
		Result = Me.ShowDialog(owner)

		' In Strictly mode the caller always receives OK, whatever closed the dialog, including
		' the window's close box.
		If Action = Settings.ForceCategory.Strictly Then
			' Aktion abbrechen ist nicht möglich, ja wird aber auf Nein gematcht
			Result = System.Windows.Forms.DialogResult.OK
		End If

		Return Result
	End Function

	Friend ReadOnly Property IsLoaded() As Boolean
		Get
			Return _IsLoaded
		End Get
	End Property

	''' <summary>
	''' Returns the parent object last passed to Display, or Nothing if none was given.
	''' </summary>
	Friend ReadOnly Property MyParent() As Object
		Get
			Return _parent
		End Get
	End Property


	Private Sub Dialog_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
		_IsLoaded = False
	End Sub

	Private Sub Dialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
		_IsLoaded = True
	End Sub

	ReadOnly Property Formular() As System.Windows.Forms.Form Implements PrideTor.IControlResource.Formular
		Get
			Return Me
		End Get
	End Property

	''' <summary>
	''' Maps an Outlook item class to its localized noun for the title. The meeting classes share
	''' one noun, as do the post, report and sharing classes and the task classes; any other class
	''' yields an empty string.
	''' </summary>
	Private Function GetFormText(MsgClass As Microsoft.Office.Interop.Outlook.OlObjectClass) As String
		Select Case MsgClass
			Case Microsoft.Office.Interop.Outlook.OlObjectClass.olMail
				Return GetResource(3010) '"Email"
			Case Microsoft.Office.Interop.Outlook.OlObjectClass.olAppointment
				Return GetResource(3011) '"Termin"
			Case Microsoft.Office.Interop.Outlook.OlObjectClass.olContact
				Return GetResource(3012) '"Kontakt"
			Case Microsoft.Office.Interop.Outlook.OlObjectClass.olDistributionList
				Return GetResource(3013) '"Verteiler"
			Case Microsoft.Office.Interop.Outlook.OlObjectClass.olDocument
				Return GetResource(3014) '"Dokument"
			Case Microsoft.Office.Interop.Outlook.OlObjectClass.olJournal
				Return GetResource(3015) '"Journaleintrag"
			Case Microsoft.Office.Interop.Outlook.OlObjectClass.olMeetingResponseTentative, _
				 Microsoft.Office.Interop.Outlook.OlObjectClass.olMeetingCancellation, _
				 Microsoft.Office.Interop.Outlook.OlObjectClass.olMeetingRequest, _
				 Microsoft.Office.Interop.Outlook.OlObjectClass.olMeetingResponseNegative, _
				 Microsoft.Office.Interop.Outlook.OlObjectClass.olMeetingResponsePositive
				Return GetResource(3016) '"Besprechung"
			Case Microsoft.Office.Interop.Outlook.OlObjectClass.olPost, _
				 Microsoft.Office.Interop.Outlook.OlObjectClass.olReport, _
				 Microsoft.Office.Interop.Outlook.OlObjectClass.olSharing
				Return GetResource(3017) '"Nachricht"
			Case Microsoft.Office.Interop.Outlook.OlObjectClass.olTask, _
				 Microsoft.Office.Interop.Outlook.OlObjectClass.olTaskRequest, _
				 Microsoft.Office.Interop.Outlook.OlObjectClass.olTaskRequestAccept, _
				 Microsoft.Office.Interop.Outlook.OlObjectClass.olTaskRequestDecline, _
				 Microsoft.Office.Interop.Outlook.OlObjectClass.olTaskRequestUpdate
				Return GetResource(3018) '"Aufgabe" 
			Case Else
                Return ""
		End Select
	End Function

	Private Function GetLabelText(MsgClass As Microsoft.Office.Interop.Outlook.OlObjectClass) As String()
		' Result(0) receives the article and Result(1) the noun; Dim Result(1) creates two slots,
		' indices 0 and 1.
		Dim Result(1) As String
        ' Default article ID: the mail, meeting, post and task classes keep 3008, while the other
        ' known classes switch to 3009.
        Dim Tag As Integer = 3008 '"der" 
		Select Case MsgClass
			Case Microsoft.Office.Interop.Outlook.OlObjectClass.olMail
				Result(1) = GetResource(3010) '"Email"
			Case Microsoft.Office.Interop.Outlook.OlObjectClass.olAppointment
				Result(1) = GetResource(3011) '"Termin"
				Tag = 3009 '"dem"
			Case Microsoft.Office.Interop.Outlook.OlObjectClass.olContact
				Result(1) = GetResource(3012) '"Kontakt"
				Tag = 3009 '"dem"
			Case Microsoft.Office.Interop.Outlook.OlObjectClass.olDistributionList
				Result(1) = GetResource(3013) '"Verteiler"
				Tag = 3009 '"dem"
			Case Microsoft.Office.Interop.Outlook.OlObjectClass.olDocument
				Result(1) = GetResource(3014) '"Dokument"
				Tag = 3009 '"dem"
			Case Microsoft.Office.Interop.Outlook.OlObjectClass.olJournal
				Result(1) = GetResource(3015) '"Journaleintrag"
				Tag = 3009 '"dem"
			Case Microsoft.Office.Interop.Outlook.OlObjectClass.olMeetingResponseTentative, _
				 Microsoft.Office.Interop.Outlook.OlObjectClass.olMeetingCancellation, _
				 Microsoft.Office.Interop.Outlook.OlObjectClass.olMeetingRequest, _
				 Microsoft.Office.Interop.Outlook.OlObjectClass.olMeetingResponseNegative, _
				 Microsoft.Office.Interop.Outlook.OlObjectClass.olMeetingResponsePositive
				Result(1) = GetResource(3016) '"Besprechung"
			Case Microsoft.Office.Interop.Outlook.OlObjectClass.olPost, _
				 Microsoft.Office.Interop.Outlook.OlObjectClass.olReport, _
				 Microsoft.Office.Interop.Outlook.OlObjectClass.olSharing
				Result(1) = GetResource(3017) '"Nachricht"
			Case Microsoft.Office.Interop.Outlook.OlObjectClass.olTask, _
				 Microsoft.Office.Interop.Outlook.OlObjectClass.olTaskRequest, _
				 Microsoft.Office.Interop.Outlook.OlObjectClass.olTaskRequestAccept, _
				 Microsoft.Office.Interop.Outlook.OlObjectClass.olTaskRequestDecline, _
				 Microsoft.Office.Interop.Outlook.OlObjectClass.olTaskRequestUpdate
				Result(1) = GetResource(3018) '"Aufgabe" 
			Case Else
				' Unknown classes return with both slots empty and never look up an article, so
				' the label's placeholders simply vanish.
				Result(0) = ""
				Result(1) = ""
				Return Result
		End Select
		' The article is resolved after the Select, so each case only has to pick its ID. With the
		' appointment class in German this gives "dem" and "Termin", which turns template 3001
		' into "Möchten Sie dem Termin eine Kategorie zuordnen?".
		Result(0) = GetResource(Tag)
		Return Result
	End Function


	Public Function GetResource(Tag As Integer) As String Implements PrideTor.IControlResource.GetResource
		Dim Ident As Integer = 0
		Dim Result As String = ""

		If Not Tag = 0 Then
			' Language.Offset shifts the tag into a block: an offset of 0 selects the 2000/3000
			' cases and 10000 selects the 12000/13000 cases. Tag 0, or an ID with no match,
			' returns an empty string.
			Ident = Tag + PrideTor.Language.Offset
			Select Case Ident
				Case 2000
					Result = " {0} kategorisieren"
				Case 2001 'OK
					Result = "&OK"
				Case 2002 'Cancel
					Result = "&Nein"
				Case 2003
					Result = "&Später"
				Case 2004
					Result = "&Ja"
				Case 3000
					Result = "Möchten Sie {0} letzten {1} eine Kategorie zuordnen?"
				Case 3001
					Result = "Möchten Sie {0} {1} eine Kategorie zuordnen?"
				Case 3002
					Result = "Bitte weisen Sie {0} letzten {1} eine Kategorie zu!"
					Result &= vbCrLf & "Das Element wird jetzt für Sie geöffnet."
				Case 3003
					Result = "Bitte weisen Sie {0} {1} eine Kategorie zu!"
				Case 3008
					Result = "der"
				Case 3009
					Result = "dem"
				Case 3010
					Result = "Email"
				Case 3011
					Result = "Termin"
				Case 3012
					Result = "Kontakt"
				Case 3013
					Result = "Verteiler"
				Case 3014
					Result = "Dokument"
				Case 3015
					Result = "Journaleintrag"
				Case 3016
					Result = "Besprechung"
				Case 3017
					Result = "Nachricht"
				Case 3018
					Result = "Aufgabe"
					'-------- Englisch -----------------------
				Case 12000
					Result = " Categorize {0}"
				Case 12001
					Result = "&OK"
				Case 12002
					Result = "&No"
				Case 12003
					Result = "&Later"
				Case 12004
					Result = "&Yes"
				Case 13000
					Result = "Do you wish to assign a category to the last {0}{1}?"
				Case 13001
					Result = "Do you wish to assign a category to the {0}{1}?"
				Case 13002
					Result = "Please assign a category to the last {0}{1}!"
					Result &= vbCrLf & "The item will be opened now for you."
				Case 13003
					Result = "Please assign a category to the {0}{1}!"
				' English uses no article here, so 13008 and 13009 are empty and the English
				' templates write {0}{1} with no space between them. For example, "the {0}{1}"
				' with an appointment becomes "the appointment item".
				Case 13008
					Result = ""
				Case 13009
					Result = ""
				Case 13010
					Result = "email"
				Case 13011
					Result = "appointment item"
				Case 13012
					Result = "contact"
				Case 13013
					Result = "distribution list"
				Case 13014
					Result = "document"
				Case 13015
					Result = "journal item"
				Case 13016
					Result = "meeting item"
				Case 13017
					Result = "message"
				Case 13018
					Result = "task item"
			End Select
		End If

		Return Result
	End Function

End Class

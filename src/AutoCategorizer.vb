' Categorizes incoming mail by its sender's contact. Items added to the watched folder (the Inbox
' by default) are queued, and each arrival restarts a timer. When the timer elapses, ExecuteQueue
' turns each entry into an RDOMail, categorizes it through ExecuteQueueItem and then runs the
' configured Outlook rules. Startup arms the timer so that its first tick also queues inbox mail
' received within a set number of days. The _Busy and _Cancel flags keep runs from overlapping and
' stop work after Dispose.
Option Explicit On
Option Infer On
Imports OutlookApp = Microsoft.Office.Interop.Outlook
Friend Class AutoCategorizer
	Implements IDisposable

#Region " Member variables and properties "
	Private WithEvents Inbox As OutlookApp.Items = Nothing
	Private WithEvents Timer As New PrideTorTask.Timer
	''' <summary>
	''' Holds RDOMail objects from the startup scan or raw items from ItemAdd, so ExecuteQueue must
	''' accept both kinds.
	''' </summary>
	Private _Queue As New Collection
	Private _ExistingCategories As New PrideTor.DataListUnique(";")
	''' <summary>
	''' Marks that _ExistingCategories already holds the current item's categories, so SkipThisItem
	''' and ExecuteQueueItem read them only once per item.
	''' </summary>
	Private _ExistingCategoriesRead As Boolean = False
	Private _Busy As Boolean = False
	Private _Cancel As Boolean = False
	Private _Startup As Boolean
#End Region
#Region " Internal methods"
	''' <summary>
	''' If the timer is already running, nothing happens and _Startup stays unset, so the startup
	''' scan is skipped.
	''' </summary>
	Friend Sub Startup(Optional ByVal Delay As Int32 = 60000)
		If Me.Timer.IsRunning = False Then
			Me._Startup = True
			Me.Timer.Start(Delay, False, False)
		End If
	End Sub
#End Region
#Region " Private methods"
	Private Sub AddToQueueAtStartup()
		If ThisApp.Settings.AutoCatItemsReceivedWithin >= 1 Then
			Dim dtstr As String
			Dim item As Redemption.RDOMail
			Dim n As Int32
			Dim inboxFolder As Redemption.RDOFolder = PrideTor.Dimdo.Session.GetDefaultFolder(Redemption.rdoDefaultFolders.olFolderInbox)
			Dim e As Redemption.RDOItems = inboxFolder.Items
			If e.Count = 0 Then Exit Sub
			' The filter starts at midnight N days back, so mail from the whole of that day
			' qualifies, not only mail after the current time of day.
			dtstr = Now.AddDays(-ThisApp.Settings.AutoCatItemsReceivedWithin).ToString("yyyy-MM-dd")
			dtstr &= " 12:00:00 AM"
			dtstr = "[ReceivedTime] >= '" & dtstr & "'"
			item = CType(e.Find(dtstr), Redemption.RDOMail)
			Do Until item Is Nothing
				n += 1
				Me._Queue.Add(item)
				item = CType(e.FindNext, Redemption.RDOMail)
			Loop
		End If
	End Sub
	Private Sub ExecuteQueue()
		Dim o As Object = Nothing
		Dim mail As Redemption.RDOMail = Nothing
		Try
			' Guards against a second run while one is active; Timer_Elapsed reschedules instead
			' of entering.
			If Me._Busy = True Then Exit Sub
			Me._Busy = True
			Dim itemscount As Int32 = Me._Queue.Count
			If itemscount > 0 Then
				' Walking backwards lets Remove(n) leave unvisited indexes intact. Items appended
				' during the run sit above itemscount and wait for the next run. After _Cancel,
				' the remaining entries stay queued.
				For n As Int32 = itemscount To 1 Step -1
					If Me._Cancel = False Then
						o = Me._Queue.Item(n)
						Try
							If TypeOf o Is Redemption.RDOMail Then
								mail = DirectCast(o, Redemption.RDOMail)
							Else
								mail = PrideTor.Dimdo.GetRdoMessage(o)
							End If
						Catch i As Exception
							mail = Nothing
							PrideTor.Log.WriteMsg(i)
						End Try
						Try
							If (mail IsNot Nothing) Then Me.ExecuteQueueItem(mail)
						Catch i As Exception
							PrideTor.Log.WriteMsg(i)
						End Try
						' Removal happens even after a logged failure, so a bad entry is dropped
						' rather than retried.
						Me._Queue.Remove(n)
					End If
				Next
				' Runs once per batch whenever the queue was non-empty, even if the loop was
				' cancelled.
				Me.ExecuteRules()
			End If
		Finally
			Me._Busy = False
			Try
				mail = Nothing
				o = Nothing
				System.GC.Collect()
			Catch ex As Exception
			End Try
		End Try
	End Sub
	Private Sub ExecuteQueueItem(ByVal Item As Redemption.RDOMail)
		If Item Is Nothing Then Exit Sub
		Dim n As PrideTor.DataListUnique = Nothing
		Dim c As New PrideTor.DataListUnique(";")
		Dim contact As OutlookApp.ContactItem = Nothing
		Dim adr As String = ""
		Dim cat As String = ""
		Dim err As String = ""

		' Clears the cache so the previous item's categories are not reused.
		Me._ExistingCategoriesRead = False
		adr = GetSenderAddress(Item)
		If adr.Length = 0 Then Exit Sub
		If Me.SkipThisItem(Item) = False Then
			Dim s As Settings = ThisApp.Settings
			contact = Me.GetContact(adr)
			' For an unknown sender, categories come from the AutoCatForUnknownAddress setting; if
			' that is empty, the item is left alone.
			If contact Is Nothing Then
				c.Data = s.AutoCatForUnknownAddress.DataTrimmed
				If c.Count = 0 Then Exit Sub
			End If
			If Me._ExistingCategoriesRead = False Then Me.GetExistingCategories(Item)
			n = New PrideTor.DataListUnique(";")
			' Starts from the item's existing categories so new ones are merged in, not
			' substituted.
			n.Add(Me._ExistingCategories)
			Dim dontBold As Boolean
			If contact IsNot Nothing Then
				dontBold = True
				' For a known contact, its categories replace the defaults and are filtered
				' against the blacklist; defaults for unknown senders bypass the blacklist.
				c.Data = PrideTor.Outlook.GetCleanCategories(contact.Categories)
			End If
			Dim bl As PrideTor.DataListUnique = s.AutoCatBlacklist
			Dim addBold As Boolean
			Dim changed As Boolean
			For i As Int32 = 1 To c.Count
				cat = c.Item(i)
				addBold = False
				If dontBold = True Then
					If bl.Contains(cat) = False Then
						n.Add(cat)
						' changed turns true for any category that passes, even one the item
						' already has, so the item is saved again.
						If addBold = False Then changed = True
					End If
				Else
					n.Add(cat)
					If addBold = False Then changed = True
				End If
			Next
			' n2 stays False only when SkipImapSync is off and the store is IMAP; only then is the
			' subject reassigned to itself before saving.
			Dim n2 As Boolean = s.SkipImapSync
			If n2 = False Then
				If PrideTor.Dimdo.IsImapStore(Item.Store) = False Then
					n2 = True
				End If
			End If
			If changed = True Then
				If n2 = False Then Item.Subject = Item.Subject
				Item.Categories = n.DataTrimmed
				Item.Save()
			End If
		End If
	End Sub
	''' <summary>
	''' Runs default-store rules whose names appear in AutoCatRules, stopping once as many rules
	''' have run as names are listed.
	''' </summary>
	Private Sub ExecuteRules()
		Dim arr As PrideTor.DataListUnique = ThisApp.Settings.AutoCatRules
		Dim rulesFound As Int32 = arr.Count
		If rulesFound = 0 Then Exit Sub
		Dim rules As OutlookApp.Rules = PrideTor.Outlook.MsSession.DefaultStore.GetRules
		If rules.Count = 0 Then Exit Sub
		Dim rule As OutlookApp.Rule = Nothing
		Dim n As Int32
		For i As Int32 = 1 To rules.Count
			rule = rules.Item(i)
			' A disabled rule runs only where the settings allow it.
			If arr.Contains(rule.Name) = True AndAlso (rule.Enabled OrElse ThisApp.Settings.ExecuteDisabledRules) Then
				rule.Execute()
				n += 1
				If n = rulesFound Then Exit Sub
			End If
		Next
	End Sub
#End Region
#Region " EventHandlers"
	Private Sub Timer_Elapsed() Handles Timer.Elapsed
		Try
			If Me._Cancel = True Then Exit Sub
			If Me._Busy = True Then
				' While a run is active, the tick is postponed by the configured delay.
				Me.Timer.Start(Math.Max(1, ThisApp.Settings.DelayAutoCategorize), False, False)
			Else
				If Me._Startup = True Then
					Me._Startup = False
					Me.AddToQueueAtStartup()
				End If
				Me.ExecuteQueue()
			End If
		Catch ex As Exception
			PrideTor.Log.WriteMsg(ex)
		End Try
	End Sub
	Private Sub Inbox_ItemAdd(ByVal Item As Object) Handles Inbox.ItemAdd
		Try
			Me._Queue.Add(Item)
			' Each arrival pushes the run back, so a burst of mail is handled in one pass after
			' the last arrival.
			Me.Timer.Stopp()
			' A timer takes no interval below 1 ms, so a delay of 0 starts at the next tick.
			Me.Timer.Start(Math.Max(1, ThisApp.Settings.DelayAutoCategorize), False, False)
		Catch ex As Exception
			PrideTor.Log.WriteMsg(ex)
		End Try
	End Sub
#End Region
#Region " Other routines"
	''' <summary>
	''' With DoNotAutoCatIf on, the item is skipped as soon as any of its existing categories is
	''' found through the application's Categories lookup.
	''' </summary>
	Private Function SkipThisItem(ByVal Item As Redemption.RDOMail) As Boolean
		If ThisApp.Settings.DoNotAutoCatIf = True Then
			If Me._ExistingCategoriesRead = False Then Me.GetExistingCategories(Item)
			Dim cats As Categories = ThisApp.Application.Categories
			For i As Int32 = 1 To Me._ExistingCategories.Count
				If cats.Item(Me._ExistingCategories.Item(i), True) IsNot Nothing Then Return True
			Next
		End If
		Return False
	End Function
	Private Sub GetExistingCategories(ByVal Item As Redemption.RDOMail)
		Me._ExistingCategories.Data = PrideTor.Outlook.GetCleanCategories(Item.Categories)
		Me._ExistingCategoriesRead = True
	End Sub
	Private Function GetSenderAddress(ByVal Item As Redemption.RDOMail) As String
		If Item IsNot Nothing Then
			' Uses the resolved sender entry's address and falls back to SenderEmailAddress when
			' there is none.
			Dim adr As Redemption.RDOAddressEntry = Item.Sender
			If adr IsNot Nothing Then Return adr.Address
			Return Item.SenderEmailAddress
		Else
			Return ""
		End If
	End Function
	Private Function GetContact(ByVal Adr As String) As OutlookApp.ContactItem
		If Adr.Length = 0 Then Return Nothing
		' Doubling single quotes keeps the address from ending the quoted string in the Find
		' filters.
		Adr = Adr.Replace("'", "''")
		Dim fld As OutlookApp.Folder = Nothing
		Dim itms As OutlookApp.Items = Nothing
		Dim found As OutlookApp.ContactItem = Nothing
		Dim str As String = ""
		Dim n As Boolean
		With ThisApp.Settings
			fld = .AutoCatFirstContactFolder
			' Searches the first folder, then the second once; n marks the second pass, which ends
			' the loop whether or not a contact was found. A missing second folder ends it at
			' once.
			Do While fld IsNot Nothing
				itms = fld.Items
				str = "[Email1Address]='" & Adr & "'"
				found = CType(itms.Find(str), OutlookApp.ContactItem)
				If found Is Nothing Then
					str = "[Email2Address]='" & Adr & "'"
					found = CType(itms.Find(str), OutlookApp.ContactItem)
				End If
				If found Is Nothing Then
					str = "[Email3Address]='" & Adr & "'"
					found = CType(itms.Find(str), OutlookApp.ContactItem)
				End If
				If n = True Then Exit Do
				If found IsNot Nothing Then Exit Do
				fld = .AutoCatSecondContactFolder
				n = True
			Loop
		End With
		Return found
	End Function
#End Region
#Region " Constructors  &  Destructor"
	Friend Sub New()
		MyBase.New()
		Try
			' On failure, the error is logged and Inbox stays Nothing, so no ItemAdd events
			' arrive.
			Dim inboxFolder As OutlookApp.Folder = CType(PrideTor.Outlook.MsSession.GetDefaultFolder(OutlookApp.OlDefaultFolders.olFolderInbox), OutlookApp.Folder)
			Me.Inbox = inboxFolder.Items
		Catch ex As Exception
			PrideTor.Log.WriteMsg(ex)
		End Try
	End Sub
	Friend Sub New(ByVal Folder As OutlookApp.Folder)
		MyBase.New()
		Try
			Me.Inbox = Folder.Items
		Catch ex As Exception
			PrideTor.Log.WriteMsg(ex)
		End Try
	End Sub
#Region " IDisposable Support"
	Protected disposed As Boolean = False
	Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
		If Not disposed Then
			If disposing Then
				Try
					' Setting _Cancel first makes an active run stop before its next queued item.
					Me._Cancel = True
					Me.Timer.Dispose()
					Me.Inbox = Nothing
					Me.Timer = Nothing
				Catch ex As Exception
					PrideTor.Log.WriteMsg(ex)
				End Try
			End If
		End If
		Me.disposed = True
	End Sub
	Public Overloads Sub Dispose() Implements IDisposable.Dispose
		Me.Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub
#End Region
#End Region
End Class

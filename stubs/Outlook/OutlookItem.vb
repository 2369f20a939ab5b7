' Part of the Outlook stand-in (host program) for running the add-in without Outlook.
' Outlook items: the common base class OutlookItemBase and one class per item kind.

Imports System.Globalization
Imports System.Reflection

Namespace Microsoft.Office.Interop.Outlook

#Region "OutlookItemBase"

    ''' <summary>
    ''' What every Outlook item has: identity, folder, the common fields, MAPI properties by tag and
    ''' the item events (Close, Send, Reply, ReplyAll, Forward, PropertyChange).
    ''' </summary>
    Public MustInherit Class OutlookItemBase

        Public Event Close(ByRef Cancel As Boolean)
        Public Event Send(ByRef Cancel As Boolean)
        Public Event Reply(ByVal Response As Object, ByRef Cancel As Boolean)
        Public Event ReplyAll(ByVal Response As Object, ByRef Cancel As Boolean)
        Public Event Forward(ByVal Forward As Object, ByRef Cancel As Boolean)
        Public Event PropertyChange(ByVal Name As String)
        ''' <summary>Raised by Save; an open inspector takes the saved values as unchanged.</summary>
        Friend Event Written()

        Private _Parent As Folder
        Private _Subject As String = ""
        Private _Body As String = ""
        Private _Categories As String = ""
        Private _MessageClass As String

        Public Property EntryID As String = ""
        Public Property SenderName As String = ""
        Public Property SenderEmailAddress As String = ""
        Public Property CreationTime As Date = Now
        Public Property LastModificationTime As Date = Now
        Public Property ReceivedTime As Date = Now
        ''' <summary>An associated (hidden) message of its folder.</summary>
        Public Property Hidden As Boolean
        Public Property UnRead As Boolean
        ''' <summary>False after a change that Save has not stored yet.</summary>
        Public Property Saved As Boolean = True
        ''' <summary>Any other MAPI property by its 32-bit tag (binary ones as Byte()).</summary>
        Public ReadOnly Property Props As New Dictionary(Of Integer, Object)
        ''' <summary>Named properties, key "guid|name" or "guid|id".</summary>
        Public ReadOnly Property NamedProps As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Friend Loading As Boolean

        Protected Sub New()
            _MessageClass = DefaultMessageClass()
        End Sub

        Public MustOverride ReadOnly Property [Class] As OlObjectClass
        Protected MustOverride Function DefaultMessageClass() As String

        ''' <summary>
        ''' The folder of the item (Nothing for a new item not yet saved).
        ''' </summary>
        Public Property Parent As Object
            Get
                Return _Parent
            End Get
            Friend Set(value As Object)
                _Parent = CType(value, Folder)
            End Set
        End Property

        Public ReadOnly Property ParentFolder As Folder
            Get
                Return _Parent
            End Get
        End Property

        Public ReadOnly Property Store As Store
            Get
                If _Parent Is Nothing Then Return Nothing
                Return _Parent.Store
            End Get
        End Property

        Public Property MessageClass As String
            Get
                Return _MessageClass
            End Get
            Set(value As String)
                _MessageClass = value
                Changed("MessageClass")
            End Set
        End Property

        Public Property Subject As String
            Get
                Return _Subject
            End Get
            Set(value As String)
                _Subject = If(value, "")
                Changed("Subject")
            End Set
        End Property

        Public Property Body As String
            Get
                Return _Body
            End Get
            Set(value As String)
                _Body = If(value, "")
                Changed("Body")
            End Set
        End Property

        ''' <summary>
        ''' Category names separated by ", " as Outlook writes them.
        ''' </summary>
        Public Property Categories As String
            Get
                Return _Categories
            End Get
            Set(value As String)
                ' Outlook takes "," and ";" as separators and keeps the names joined by ", ".
                _Categories = String.Join(", ", If(value, "").Split({","c, ";"c}).Select(Function(n) n.Trim()).Where(Function(n) n.Length > 0))
                Changed("Categories")
            End Set
        End Property

        ''' <summary>
        ''' Marks the item unsaved and raises PropertyChange (not while the mailbox is loading).
        ''' </summary>
        Protected Sub Changed(name As String)
            If Loading Then Return
            Saved = False
            RaiseEvent PropertyChange(name)
        End Sub

        ''' <summary>
        ''' Stores the item: a new item goes to the default folder of its kind (mail to Drafts);
        ''' the folder's Items raise ItemChange (not for hidden items, as in Outlook).
        ''' </summary>
        Public Overridable Sub Save()
            LastModificationTime = Now
            Saved = True
            RaiseEvent Written()
            If _Parent Is Nothing Then
                Dim app As Application = Application.Running
                If app Is Nothing Then Throw New InvalidOperationException("The item has no folder.")
                Dim target As Folder = app.Session.DefaultStore.GetDefaultFolder(DefaultFolderFor(ItemType))
                target.AddItem(Me)
            ElseIf Not Hidden Then
                _Parent.Items.RaiseItemChange(Me)
            End If
        End Sub

        ''' <summary>
        ''' Opens the item in an inspector window.
        ''' </summary>
        Public Sub Display(Optional ByVal Modal As Object = False)
            Dim app As Application = Application.Running
            If app Is Nothing Then Throw New InvalidOperationException("Outlook is not running.")
            app.Inspectors.Open(Me, Modal IsNot Nothing AndAlso CBool(Modal))
        End Sub

        ''' <summary>
        ''' The item's inspector (created without showing it when none is open).
        ''' </summary>
        Public ReadOnly Property GetInspector As Inspector
            Get
                Dim app As Application = Application.Running
                If app IsNot Nothing Then
                    Dim open As Inspector = app.Inspectors.Find(Me)
                    If open IsNot Nothing Then Return open
                End If
                Return New Inspector(app, Me)
            End Get
        End Property

        Public Overridable ReadOnly Property ItemType As OlItemType
            Get
                Return OlItemType.olMailItem
            End Get
        End Property

        ''' <summary>
        ''' Type name Outlook shows in an inspector caption ("Message", "Contact", ...).
        ''' </summary>
        Friend Overridable ReadOnly Property KindName As String
            Get
                Return "Message"
            End Get
        End Property

#Region "Events raised by the windows"

        Friend Function RaiseClose() As Boolean
            Dim cancel As Boolean = False
            RaiseEvent Close(cancel)
            Return cancel
        End Function

        Friend Function RaiseSend() As Boolean
            Dim cancel As Boolean = False
            RaiseEvent Send(cancel)
            Return cancel
        End Function

        ''' <summary>
        ''' Builds the response mail of Reply, ReplyAll or Forward and raises that event; Nothing when
        ''' a handler cancelled.
        ''' </summary>
        Friend Function Respond(kind As String) As MailItem
            Dim response As New MailItem()
            Dim app As Application = Application.Running
            If app IsNot Nothing Then
                response.SenderName = app.Mailbox.CurrentUserName
                response.SenderEmailAddress = app.Mailbox.CurrentUserAddress
            End If
            Dim prefix As String = If(kind = "Forward", "FW: ", "RE: ")
            response.Subject = prefix & Subject
            response.Body = vbCrLf & vbCrLf & "-----Original Message-----" & vbCrLf & "From: " & SenderName & vbCrLf & "Subject: " & Subject & vbCrLf & vbCrLf & Body
            If kind <> "Forward" Then response.To = SenderEmailAddress
            If kind = "ReplyAll" AndAlso TypeOf Me Is MailItem Then
                Dim cc As String = CType(Me, MailItem).To
                If cc.Length > 0 Then response.CC = cc
            End If
            response.Saved = False
            Dim cancel As Boolean = False
            Select Case kind
                Case "Reply" : RaiseEvent Reply(response, cancel)
                Case "ReplyAll" : RaiseEvent ReplyAll(response, cancel)
                Case Else : RaiseEvent Forward(response, cancel)
            End Select
            If cancel Then Return Nothing
            Return response
        End Function

#End Region

#Region "Fields for the mailbox file"

        ''' <summary>
        ''' Names of the kind's own properties kept in the mailbox file.
        ''' </summary>
        Friend Overridable Function FieldNames() As String()
            Return New String() {}
        End Function

        Friend Function GetField(name As String) As String
            Dim p As PropertyInfo = Me.GetType().GetProperty(name)
            Dim v As Object = p.GetValue(Me, Nothing)
            If v Is Nothing Then Return Nothing
            If TypeOf v Is Date Then
                If CDate(v) = Date.MinValue Then Return Nothing
                Return Mailbox.FormatDate(CDate(v))
            End If
            If TypeOf v Is Boolean Then Return If(CBool(v), "true", "false")
            Return Convert.ToString(v, CultureInfo.InvariantCulture)
        End Function

        Friend Sub SetField(name As String, text As String)
            Dim p As PropertyInfo = Me.GetType().GetProperty(name)
            Dim t As Type = p.PropertyType
            Dim v As Object
            If t Is GetType(Date) Then
                v = Mailbox.ParseDate(text, Date.MinValue)
            ElseIf t Is GetType(Boolean) Then
                v = (text = "true")
            ElseIf t.IsEnum Then
                v = Mailbox.ParseEnum(t, text)
            ElseIf t Is GetType(String) Then
                v = text
            Else
                v = Convert.ChangeType(text, t, CultureInfo.InvariantCulture)
            End If
            p.SetValue(Me, v, Nothing)
            Changed(name)
        End Sub

#End Region

#Region "Factories"

        ''' <summary>
        ''' A new item of the class named in the mailbox file ("MailItem", "ContactItem", ...).
        ''' </summary>
        Public Shared Function CreateByTypeName(typeName As String) As OutlookItemBase
            Dim t As Type = GetType(OutlookItemBase).Assembly.GetType("Microsoft.Office.Interop.Outlook." & typeName, False, True)
            If t Is Nothing OrElse Not GetType(OutlookItemBase).IsAssignableFrom(t) OrElse t.IsAbstract Then
                Throw New ArgumentException("Unknown item type: " & typeName)
            End If
            Return CType(Activator.CreateInstance(t), OutlookItemBase)
        End Function

        ''' <summary>
        ''' A new item of the kind a message class stands for (IPM.Note, IPM.Contact, ...); the
        ''' message class is kept as given.
        ''' </summary>
        Public Shared Function CreateForMessageClass(messageClass As String) As OutlookItemBase
            Dim mc As String = If(messageClass, "IPM.Note")
            Dim m As String = mc.ToUpperInvariant()
            Dim it As OutlookItemBase
            If m.StartsWith("IPM.APPOINTMENT") Then
                it = New AppointmentItem()
            ElseIf m.StartsWith("IPM.CONTACT") Then
                it = New ContactItem()
            ElseIf m.StartsWith("IPM.DISTLIST") Then
                it = New DistListItem()
            ElseIf m.StartsWith("IPM.TASKREQUEST.ACCEPT") Then
                it = New TaskRequestAcceptItem()
            ElseIf m.StartsWith("IPM.TASKREQUEST.DECLINE") Then
                it = New TaskRequestDeclineItem()
            ElseIf m.StartsWith("IPM.TASKREQUEST.UPDATE") Then
                it = New TaskRequestUpdateItem()
            ElseIf m.StartsWith("IPM.TASKREQUEST") Then
                it = New TaskRequestItem()
            ElseIf m.StartsWith("IPM.TASK") Then
                it = New TaskItem()
            ElseIf m.StartsWith("IPM.ACTIVITY") Then
                it = New JournalItem()
            ElseIf m.StartsWith("IPM.STICKYNOTE") Then
                it = New NoteItem()
            ElseIf m.StartsWith("IPM.POST") Then
                it = New PostItem()
            ElseIf m.StartsWith("IPM.SCHEDULE.MEETING") Then
                it = New MeetingItem()
            ElseIf m.StartsWith("REPORT.") Then
                it = New ReportItem()
            ElseIf m.StartsWith("IPM.SHARING") Then
                it = New SharingItem()
            ElseIf m.StartsWith("IPM.DOCUMENT") Then
                it = New DocumentItem()
            ElseIf m.StartsWith("IPM.CONFIGURATION") OrElse m.StartsWith("IPM.MICROSOFT") Then
                it = New StorageItem()
            Else
                it = New MailItem()
            End If
            it.Loading = True
            it.MessageClass = mc
            it.Loading = False
            Return it
        End Function

        ''' <summary>
        ''' A new item for Application.CreateItem.
        ''' </summary>
        Friend Shared Function CreateOfType(type As OlItemType) As OutlookItemBase
            Select Case type
                Case OlItemType.olAppointmentItem : Return New AppointmentItem()
                Case OlItemType.olContactItem : Return New ContactItem()
                Case OlItemType.olTaskItem : Return New TaskItem()
                Case OlItemType.olJournalItem : Return New JournalItem()
                Case OlItemType.olNoteItem : Return New NoteItem()
                Case OlItemType.olPostItem : Return New PostItem()
                Case OlItemType.olDistributionListItem : Return New DistListItem()
                Case Else : Return New MailItem()
            End Select
        End Function

        Public Shared Function MessageClassOf(type As OlItemType) As String
            Select Case type
                Case OlItemType.olAppointmentItem : Return "IPM.Appointment"
                Case OlItemType.olContactItem : Return "IPM.Contact"
                Case OlItemType.olTaskItem : Return "IPM.Task"
                Case OlItemType.olJournalItem : Return "IPM.Activity"
                Case OlItemType.olNoteItem : Return "IPM.StickyNote"
                Case OlItemType.olPostItem : Return "IPM.Post"
                Case OlItemType.olDistributionListItem : Return "IPM.DistList"
                Case Else : Return "IPM.Note"
            End Select
        End Function

        Friend Shared Function DefaultFolderFor(type As OlItemType) As OlDefaultFolders
            Select Case type
                Case OlItemType.olAppointmentItem : Return OlDefaultFolders.olFolderCalendar
                Case OlItemType.olContactItem, OlItemType.olDistributionListItem : Return OlDefaultFolders.olFolderContacts
                Case OlItemType.olTaskItem : Return OlDefaultFolders.olFolderTasks
                Case OlItemType.olJournalItem : Return OlDefaultFolders.olFolderJournal
                Case OlItemType.olNoteItem : Return OlDefaultFolders.olFolderNotes
                Case OlItemType.olPostItem : Return OlDefaultFolders.olFolderInbox
                Case Else : Return OlDefaultFolders.olFolderDrafts
            End Select
        End Function

#End Region

        Public Overrides Function ToString() As String
            Return Subject
        End Function

    End Class

#End Region

#Region "Item kinds"

    Public Class MailItem
        Inherits OutlookItemBase

        Private ReadOnly _Attachments As New Attachments()

        Public Property [To] As String = ""
        Public Property CC As String = ""
        Public Property BodyFormat As OlBodyFormat = OlBodyFormat.olFormatHTML
        Public Property DeleteAfterSubmit As Boolean
        Public Property Sent As Boolean

        Public ReadOnly Property Attachments As Attachments
            Get
                Return _Attachments
            End Get
        End Property

        Public Overrides ReadOnly Property [Class] As OlObjectClass
            Get
                Return OlObjectClass.olMail
            End Get
        End Property

        Protected Overrides Function DefaultMessageClass() As String
            Return "IPM.Note"
        End Function

        Friend Overrides Function FieldNames() As String()
            Return New String() {"To", "CC", "Sent"}
        End Function
    End Class

    Public Class AppointmentItem
        Inherits OutlookItemBase

        Public Property Start As Date = Date.Today.AddHours(9)
        Public Property [End] As Date = Date.Today.AddHours(10)
        Public Property Location As String = ""
        Public Property RecurrenceState As OlRecurrenceState = OlRecurrenceState.olApptNotRecurring

        Public Overrides ReadOnly Property [Class] As OlObjectClass
            Get
                Return OlObjectClass.olAppointment
            End Get
        End Property

        Protected Overrides Function DefaultMessageClass() As String
            Return "IPM.Appointment"
        End Function

        Public Overrides ReadOnly Property ItemType As OlItemType
            Get
                Return OlItemType.olAppointmentItem
            End Get
        End Property

        Friend Overrides ReadOnly Property KindName As String
            Get
                Return "Appointment"
            End Get
        End Property

        Friend Overrides Function FieldNames() As String()
            Return New String() {"Start", "End", "Location", "RecurrenceState"}
        End Function
    End Class

    Public Class ContactItem
        Inherits OutlookItemBase

        Public Property FullName As String = ""
        Public Property CompanyName As String = ""
        Public Property Email1Address As String = ""
        Public Property Email2Address As String = ""
        Public Property Email3Address As String = ""

        Public Overrides ReadOnly Property [Class] As OlObjectClass
            Get
                Return OlObjectClass.olContact
            End Get
        End Property

        Protected Overrides Function DefaultMessageClass() As String
            Return "IPM.Contact"
        End Function

        Public Overrides ReadOnly Property ItemType As OlItemType
            Get
                Return OlItemType.olContactItem
            End Get
        End Property

        Friend Overrides ReadOnly Property KindName As String
            Get
                Return "Contact"
            End Get
        End Property

        Friend Overrides Function FieldNames() As String()
            Return New String() {"FullName", "CompanyName", "Email1Address", "Email2Address", "Email3Address"}
        End Function
    End Class

    Public Class DistListItem
        Inherits OutlookItemBase

        Public Property DLName As String = ""

        Public Overrides ReadOnly Property [Class] As OlObjectClass
            Get
                Return OlObjectClass.olDistributionList
            End Get
        End Property

        Protected Overrides Function DefaultMessageClass() As String
            Return "IPM.DistList"
        End Function

        Public Overrides ReadOnly Property ItemType As OlItemType
            Get
                Return OlItemType.olDistributionListItem
            End Get
        End Property

        Friend Overrides ReadOnly Property KindName As String
            Get
                Return "Contact Group"
            End Get
        End Property

        Friend Overrides Function FieldNames() As String()
            Return New String() {"DLName"}
        End Function
    End Class

    Public Class TaskItem
        Inherits OutlookItemBase

        Public Property DueDate As Date
        Public Property Complete As Boolean

        Public Overrides ReadOnly Property [Class] As OlObjectClass
            Get
                Return OlObjectClass.olTask
            End Get
        End Property

        Protected Overrides Function DefaultMessageClass() As String
            Return "IPM.Task"
        End Function

        Public Overrides ReadOnly Property ItemType As OlItemType
            Get
                Return OlItemType.olTaskItem
            End Get
        End Property

        Friend Overrides ReadOnly Property KindName As String
            Get
                Return "Task"
            End Get
        End Property

        Friend Overrides Function FieldNames() As String()
            Return New String() {"DueDate", "Complete"}
        End Function
    End Class

    Public Class JournalItem
        Inherits OutlookItemBase

        Public Property Start As Date

        Public Overrides ReadOnly Property [Class] As OlObjectClass
            Get
                Return OlObjectClass.olJournal
            End Get
        End Property

        Protected Overrides Function DefaultMessageClass() As String
            Return "IPM.Activity"
        End Function

        Public Overrides ReadOnly Property ItemType As OlItemType
            Get
                Return OlItemType.olJournalItem
            End Get
        End Property

        Friend Overrides ReadOnly Property KindName As String
            Get
                Return "Journal Entry"
            End Get
        End Property

        Friend Overrides Function FieldNames() As String()
            Return New String() {"Start"}
        End Function
    End Class

    Public Class NoteItem
        Inherits OutlookItemBase

        Public Overrides ReadOnly Property [Class] As OlObjectClass
            Get
                Return OlObjectClass.olNote
            End Get
        End Property

        Protected Overrides Function DefaultMessageClass() As String
            Return "IPM.StickyNote"
        End Function

        Public Overrides ReadOnly Property ItemType As OlItemType
            Get
                Return OlItemType.olNoteItem
            End Get
        End Property

        Friend Overrides ReadOnly Property KindName As String
            Get
                Return "Note"
            End Get
        End Property
    End Class

    Public Class PostItem
        Inherits OutlookItemBase

        Public Overrides ReadOnly Property [Class] As OlObjectClass
            Get
                Return OlObjectClass.olPost
            End Get
        End Property

        Protected Overrides Function DefaultMessageClass() As String
            Return "IPM.Post"
        End Function

        Public Overrides ReadOnly Property ItemType As OlItemType
            Get
                Return OlItemType.olPostItem
            End Get
        End Property

        Friend Overrides ReadOnly Property KindName As String
            Get
                Return "Post"
            End Get
        End Property
    End Class

    Public Class MeetingItem
        Inherits OutlookItemBase

        Public Property DeleteAfterSubmit As Boolean

        ''' <summary>
        ''' Request, cancellation or response, as the message class says.
        ''' </summary>
        Public Overrides ReadOnly Property [Class] As OlObjectClass
            Get
                Dim m As String = MessageClass.ToUpperInvariant()
                If m.StartsWith("IPM.SCHEDULE.MEETING.CANCELED") Then Return OlObjectClass.olMeetingCancellation
                If m.StartsWith("IPM.SCHEDULE.MEETING.RESP.POS") Then Return OlObjectClass.olMeetingResponsePositive
                If m.StartsWith("IPM.SCHEDULE.MEETING.RESP.NEG") Then Return OlObjectClass.olMeetingResponseNegative
                If m.StartsWith("IPM.SCHEDULE.MEETING.RESP.TENT") Then Return OlObjectClass.olMeetingResponseTentative
                Return OlObjectClass.olMeetingRequest
            End Get
        End Property

        Protected Overrides Function DefaultMessageClass() As String
            Return "IPM.Schedule.Meeting.Request"
        End Function

        Friend Overrides ReadOnly Property KindName As String
            Get
                Return "Meeting"
            End Get
        End Property
    End Class

    Public Class DocumentItem
        Inherits OutlookItemBase

        Public Overrides ReadOnly Property [Class] As OlObjectClass
            Get
                Return OlObjectClass.olDocument
            End Get
        End Property

        Protected Overrides Function DefaultMessageClass() As String
            Return "IPM.Document"
        End Function

        Friend Overrides ReadOnly Property KindName As String
            Get
                Return "Document"
            End Get
        End Property
    End Class

    Public Class ReportItem
        Inherits OutlookItemBase

        Public Overrides ReadOnly Property [Class] As OlObjectClass
            Get
                Return OlObjectClass.olReport
            End Get
        End Property

        Protected Overrides Function DefaultMessageClass() As String
            Return "REPORT.IPM.Note.NDR"
        End Function

        Friend Overrides ReadOnly Property KindName As String
            Get
                Return "Report"
            End Get
        End Property
    End Class

    Public Class SharingItem
        Inherits OutlookItemBase

        Public Property DeleteAfterSubmit As Boolean

        Public Overrides ReadOnly Property [Class] As OlObjectClass
            Get
                Return OlObjectClass.olSharing
            End Get
        End Property

        Protected Overrides Function DefaultMessageClass() As String
            Return "IPM.Sharing"
        End Function

        Friend Overrides ReadOnly Property KindName As String
            Get
                Return "Sharing"
            End Get
        End Property
    End Class

    Public Class TaskRequestItem
        Inherits OutlookItemBase

        Public Overrides ReadOnly Property [Class] As OlObjectClass
            Get
                Return OlObjectClass.olTaskRequest
            End Get
        End Property

        Protected Overrides Function DefaultMessageClass() As String
            Return "IPM.TaskRequest"
        End Function

        Friend Overrides ReadOnly Property KindName As String
            Get
                Return "Task Request"
            End Get
        End Property
    End Class

    Public Class TaskRequestAcceptItem
        Inherits OutlookItemBase

        Public Overrides ReadOnly Property [Class] As OlObjectClass
            Get
                Return OlObjectClass.olTaskRequestAccept
            End Get
        End Property

        Protected Overrides Function DefaultMessageClass() As String
            Return "IPM.TaskRequest.Accept"
        End Function

        Friend Overrides ReadOnly Property KindName As String
            Get
                Return "Task Accepted"
            End Get
        End Property
    End Class

    Public Class TaskRequestDeclineItem
        Inherits OutlookItemBase

        Public Overrides ReadOnly Property [Class] As OlObjectClass
            Get
                Return OlObjectClass.olTaskRequestDecline
            End Get
        End Property

        Protected Overrides Function DefaultMessageClass() As String
            Return "IPM.TaskRequest.Decline"
        End Function

        Friend Overrides ReadOnly Property KindName As String
            Get
                Return "Task Declined"
            End Get
        End Property
    End Class

    Public Class TaskRequestUpdateItem
        Inherits OutlookItemBase

        Public Overrides ReadOnly Property [Class] As OlObjectClass
            Get
                Return OlObjectClass.olTaskRequestUpdate
            End Get
        End Property

        Protected Overrides Function DefaultMessageClass() As String
            Return "IPM.TaskRequest.Update"
        End Function

        Friend Overrides ReadOnly Property KindName As String
            Get
                Return "Task Update"
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A hidden configuration message (such as the category list).
    ''' </summary>
    Public Class StorageItem
        Inherits OutlookItemBase

        Public Overrides ReadOnly Property [Class] As OlObjectClass
            Get
                Return OlObjectClass.olStorageItem
            End Get
        End Property

        Protected Overrides Function DefaultMessageClass() As String
            Return "IPM.Configuration"
        End Function
    End Class

#End Region

#Region "Attachments"

    Public Class Attachments
        Implements IEnumerable

        Private ReadOnly _List As New List(Of Attachment)

        Public ReadOnly Property Count As Integer
            Get
                Return _List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As Attachment
            Get
                Return _List(CInt(Index) - 1)
            End Get
        End Property

        ''' <summary>
        ''' Attaches a file (by value: its path and name are kept).
        ''' </summary>
        Public Function Add(Source As Object, Optional Type As Object = Nothing, Optional Position As Object = Nothing, Optional DisplayName As Object = Nothing) As Attachment
            Dim a As New Attachment()
            a.PathName = CStr(Source)
            a.FileName = IO.Path.GetFileName(a.PathName)
            a.DisplayName = If(DisplayName Is Nothing OrElse TypeOf DisplayName Is System.Reflection.Missing, a.FileName, CStr(DisplayName))
            _List.Add(a)
            Return a
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _List.GetEnumerator()
        End Function
    End Class

    Public Class Attachment
        Public Property FileName As String = ""
        Public Property PathName As String = ""
        Public Property DisplayName As String = ""
    End Class

#End Region

End Namespace

' Stand-in for the Redemption library, working on the Outlook stand-in's in-memory mailbox.
' "Safe" wrappers of Outlook items, created late-bound as "dimdo.sf" & the item type without
' "Item" (sfMail, sfContact, sfAppointment, ...): property access by tag and recipients.

Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop.Outlook

Namespace Redemption

    ''' <summary>Common part of the safe items: the wrapped Outlook item and its properties by tag.</summary>
    Public MustInherit Class SafeItem

        Private _Item As OutlookItemBase

        ''' <summary>The Outlook item this object works on.</summary>
        Public Property Item As Object
            Get
                Return _Item
            End Get
            Set(ByVal value As Object)
                _Item = CType(value, OutlookItemBase)
            End Set
        End Property

        Friend ReadOnly Property OutlookItem As OutlookItemBase
            Get
                If _Item Is Nothing Then Throw New COMException("Item is not set.", &H80004005)
                Return _Item
            End Get
        End Property

        ''' <summary>A property by tag; writing it changes the Outlook item itself.</summary>
        Public Property Fields(ByVal PropTag As Object) As Object
            Get
                Return PropertyMap.GetItemProp(OutlookItem, PropertyMap.ParseTag(PropTag))
            End Get
            Set(ByVal value As Object)
                PropertyMap.SetItemProp(OutlookItem, PropertyMap.ParseTag(PropTag), value)
            End Set
        End Property

        Public Function GetIDsFromNames(ByVal Guid As String, ByVal Name As Object) As Integer
            Return PropertyMap.GetIDFromName(Guid, Name)
        End Function

    End Class

    <ProgId("dimdo.sfMail")>
    Public Class SafeMailItem
        Inherits SafeItem

        ''' <summary>Recipients of the mail; added ones go onto the Outlook mail.</summary>
        Public ReadOnly Property Recipients As SafeRecipients
            Get
                Return New SafeRecipients(Me)
            End Get
        End Property
    End Class

    <ProgId("dimdo.sfAppointment")>
    Public Class SafeAppointmentItem
        Inherits SafeItem
    End Class

    <ProgId("dimdo.sfContact")>
    Public Class SafeContactItem
        Inherits SafeItem
    End Class

    <ProgId("dimdo.sfDistList")>
    Public Class SafeDistList
        Inherits SafeItem
    End Class

    <ProgId("dimdo.sfDocument")>
    Public Class SafeDocumentItem
        Inherits SafeItem
    End Class

    <ProgId("dimdo.sfJournal")>
    Public Class SafeJournalItem
        Inherits SafeItem
    End Class

    <ProgId("dimdo.sfMeeting")>
    Public Class SafeMeetingItem
        Inherits SafeItem
    End Class

    <ProgId("dimdo.sfNote")>
    Public Class SafeNoteItem
        Inherits SafeItem
    End Class

    <ProgId("dimdo.sfPost")>
    Public Class SafePostItem
        Inherits SafeItem
    End Class

    <ProgId("dimdo.sfReport")>
    Public Class SafeReportItem
        Inherits SafeItem
    End Class

    <ProgId("dimdo.sfSharing")>
    Public Class SafeSharingItem
        Inherits SafeItem
    End Class

    <ProgId("dimdo.sfTask")>
    Public Class SafeTaskItem
        Inherits SafeItem
    End Class

    <ProgId("dimdo.sfTaskRequest")>
    Public Class SafeTaskRequestItem
        Inherits SafeItem
    End Class

    <ProgId("dimdo.sfTaskRequestAccept")>
    Public Class SafeTaskRequestAcceptItem
        Inherits SafeItem
    End Class

    <ProgId("dimdo.sfTaskRequestDecline")>
    Public Class SafeTaskRequestDeclineItem
        Inherits SafeItem
    End Class

    <ProgId("dimdo.sfTaskRequestUpdate")>
    Public Class SafeTaskRequestUpdateItem
        Inherits SafeItem
    End Class

    Public Class SafeRecipients
        Private ReadOnly _Owner As SafeMailItem

        Friend Sub New(ByVal Owner As SafeMailItem)
            _Owner = Owner
        End Sub

        ''' <summary>Adds the address to the mail's recipients.</summary>
        Public Function Add(ByVal Name As String) As SafeRecipient
            Return New SafeRecipient(_Owner.OutlookItem, Name)
        End Function
    End Class

    Public Class SafeRecipient
        Private ReadOnly _Item As OutlookItemBase
        Private ReadOnly _Name As String

        Friend Sub New(ByVal Item As OutlookItemBase, ByVal Name As String)
            _Item = Item
            _Name = Name
            Dim mail As MailItem = CType(Item, MailItem)
            mail.To = If(mail.To.Length = 0, Name, mail.To & "; " & Name)
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return _Name
            End Get
        End Property

        ''' <summary>An SMTP address resolves to itself; True when the address is one.</summary>
        Public Function Resolve() As Boolean
            Return _Name.Contains("@")
        End Function
    End Class

End Namespace

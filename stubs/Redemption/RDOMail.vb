' Stand-in for the Redemption library, working on the Outlook stand-in's in-memory mailbox.
' A message of the mailbox (any item class, hidden ones too) and address entries.

Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop.Outlook

Namespace Redemption

    Public Interface IRDOMail
        Default Property Fields(ByVal PropTag As Object) As Object
        Sub SaveAs(ByVal Path As String, Optional ByVal Type As Object = Nothing)
    End Interface

    Public Class RDOMail
        Implements IRDOMail

        Private ReadOnly _Session As RDOSession
        Private ReadOnly _Item As OutlookItemBase
        ''' <summary>Folder of a message made by Items.Add; it is stored there on its first Save.</summary>
        Private _NewIn As Folder

        Friend Sub New(ByVal Session As RDOSession, ByVal Item As OutlookItemBase, Optional ByVal NewIn As Folder = Nothing)
            _Session = Session
            _Item = Item
            _NewIn = NewIn
        End Sub

        Friend ReadOnly Property MailboxItem As OutlookItemBase
            Get
                Return _Item
            End Get
        End Property

        Public Property Subject As String
            Get
                Return _Item.Subject
            End Get
            Set(ByVal value As String)
                _Item.Subject = value
            End Set
        End Property

        ''' <summary>Category names as Outlook shows them ("a, b").</summary>
        Public Property Categories As String
            Get
                Return _Item.Categories
            End Get
            Set(ByVal value As String)
                _Item.Categories = value
            End Set
        End Property

        Public ReadOnly Property SenderEmailAddress As String
            Get
                Return _Item.SenderEmailAddress
            End Get
        End Property

        Public ReadOnly Property Sender As RDOAddressEntry
            Get
                If String.IsNullOrEmpty(_Item.SenderEmailAddress) AndAlso String.IsNullOrEmpty(_Item.SenderName) Then Return Nothing
                Return New RDOAddressEntry(_Item.SenderName, _Item.SenderEmailAddress)
            End Get
        End Property

        ''' <summary>Local time of the last save.</summary>
        Public ReadOnly Property LastModificationTime As Date
            Get
                Dim d As Date = _Item.LastModificationTime
                If d.Kind = DateTimeKind.Utc Then Return d.ToLocalTime()
                Return d
            End Get
        End Property

        Public ReadOnly Property Store As RDOStore
            Get
                If _NewIn IsNot Nothing Then Return New RDOStore(_Session, _NewIn.Store)
                Return New RDOStore(_Session, _Item.Store)
            End Get
        End Property

        ''' <summary>A property by tag: well-known tags map onto the item, named ones onto NamedProps, the rest onto Props.</summary>
        Default Public Property Fields(ByVal PropTag As Object) As Object Implements IRDOMail.Fields
            Get
                Return PropertyMap.GetItemProp(_Item, PropertyMap.ParseTag(PropTag))
            End Get
            Set(ByVal value As Object)
                PropertyMap.SetItemProp(_Item, PropertyMap.ParseTag(PropTag), value)
            End Set
        End Property

        ''' <summary>Tag (type 0) of a named property; Name is a string name or a numeric id.</summary>
        Public Function GetIDsFromNames(ByVal Guid As String, ByVal Name As Object) As Integer
            Return PropertyMap.GetIDFromName(Guid, Name)
        End Function

        ''' <summary>Stores the message: a new one goes into its folder first, then it takes the modification time.</summary>
        Public Sub Save()
            If _NewIn IsNot Nothing Then
                Dim folder As Folder = _NewIn
                _NewIn = Nothing
                folder.AddItem(_Item)
            End If
            _Item.Save()
        End Sub

        ''' <summary>Copies this message's contents (subject, body, class, categories, sender, all properties) onto Target.</summary>
        Public Sub CopyTo(ByVal Target As Object)
            Dim t As RDOMail = TryCast(Target, RDOMail)
            If t Is Nothing Then Throw New ArgumentException("CopyTo needs a message.")
            Dim dest As OutlookItemBase = t._Item
            dest.Subject = _Item.Subject
            dest.Body = _Item.Body
            dest.MessageClass = _Item.MessageClass
            dest.Categories = _Item.Categories
            dest.SenderName = _Item.SenderName
            dest.SenderEmailAddress = _Item.SenderEmailAddress
            dest.Props.Clear()
            For Each kv As KeyValuePair(Of Integer, Object) In _Item.Props
                dest.Props(kv.Key) = CopyValue(kv.Value)
            Next
            dest.NamedProps.Clear()
            For Each kv As KeyValuePair(Of String, Object) In _Item.NamedProps
                dest.NamedProps(kv.Key) = CopyValue(kv.Value)
            Next
        End Sub

        Private Shared Function CopyValue(ByVal Value As Object) As Object
            If TypeOf Value Is Array Then Return CType(Value, Array).Clone()
            Return Value
        End Function

        ''' <summary>Writes the message to a file; olMSGUnicode gives an Outlook .msg file.</summary>
        Public Sub SaveAs(ByVal Path As String, Optional ByVal Type As Object = Nothing) Implements IRDOMail.SaveAs
            MsgFile.Write(_Item, Path)
        End Sub

    End Class

    ''' <summary>An address (a sender or the current user).</summary>
    Public Class RDOAddressEntry

        Private Const PR_EMS_AB_PROXY_ADDRESSES As Integer = &H800F101E

        Private ReadOnly _Name As String
        Private ReadOnly _Address As String

        Friend Sub New(ByVal Name As String, ByVal Address As String)
            _Name = If(Name, "")
            _Address = If(Address, "")
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return _Name
            End Get
        End Property

        Public ReadOnly Property Address As String
            Get
                Return _Address
            End Get
        End Property

        ''' <summary>"SMTP" for an internet address, "EX" for an Exchange one.</summary>
        Public ReadOnly Property Type As String
            Get
                If _Address.StartsWith("/o=", StringComparison.OrdinalIgnoreCase) Then Return "EX"
                Return "SMTP"
            End Get
        End Property

        Public ReadOnly Property SMTPAddress As String
            Get
                If _Address.Contains("@") Then Return _Address
                Return ""
            End Get
        End Property

        ''' <summary>A property by tag or DASL name; the proxy addresses list the SMTP address as primary.</summary>
        Default Public ReadOnly Property Fields(ByVal PropTag As Object) As Object
            Get
                Select Case PropertyMap.ParseTag(PropTag)
                    Case PR_EMS_AB_PROXY_ADDRESSES
                        If SMTPAddress.Length = 0 Then Return Nothing
                        Return New Object() {"SMTP:" & SMTPAddress}
                End Select
                Return Nothing
            End Get
        End Property

    End Class

End Namespace

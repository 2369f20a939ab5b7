' Stand-in for the Redemption library, working on the Outlook stand-in's in-memory mailbox.
' Maps MAPI property tags onto the mailbox objects: well-known tags onto their properties,
' named properties onto NamedProps ("guid|name"), every other tag onto Props.

Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop.Outlook

Namespace Redemption

    Friend NotInheritable Class PropertyMap

        Private Const PT_STRING8 As Integer = &H1E
        Private Const PT_UNICODE As Integer = &H1F
        Private Const PT_SYSTIME As Integer = &H40
        Private Const PT_BINARY As Integer = &H102
        Private Const PT_MV_FLAG As Integer = &H1000
        Private Const PT_MV_STRING8 As Integer = &H101E
        Private Const PT_MV_UNICODE As Integer = &H101F

        ' Property ids (high word of the tag)
        Private Const ID_MESSAGE_CLASS As Integer = &H1A
        Private Const ID_SUBJECT As Integer = &H37
        Private Const ID_SENDER_NAME As Integer = &HC1A
        Private Const ID_SENDER_EMAIL_ADDRESS As Integer = &HC1F
        Private Const ID_MESSAGE_DELIVERY_TIME As Integer = &HE06
        Private Const ID_ACCESS As Integer = &HFF4
        Private Const ID_ENTRYID As Integer = &HFFF
        Private Const ID_BODY As Integer = &H1000
        Private Const ID_ATTR_HIDDEN As Integer = &H10F4
        Private Const ID_DISPLAY_NAME As Integer = &H3001
        Private Const ID_CREATION_TIME As Integer = &H3007
        Private Const ID_LAST_MODIFICATION_TIME As Integer = &H3008
        Private Const ID_LONGTERM_ENTRYID_FROM_TABLE As Integer = &H6670

        ' PR_ACCESS bits: modify, read, delete, create hierarchy, create contents, create associated
        Private Const MAPI_ACCESS_MODIFY As Integer = &H1
        Private Const ACCESS_FOLDER_ALL As Integer = &H3F
        Private Const ACCESS_MESSAGE_ALL As Integer = &H7
        Private Const ACCESS_MESSAGE_READ As Integer = &H2

        Friend Const PS_PUBLIC_STRINGS As String = "{00020329-0000-0000-C000-000000000046}"
        Private Const KEY_KEYWORDS As String = PS_PUBLIC_STRINGS & "|Keywords"
        ''' <summary>The contact's "file under" name (PSETID_Address, id 32773).</summary>
        Private Const KEY_FILE_UNDER As String = "{00062004-0000-0000-C000-000000000046}|32773"

        ''' <summary>MAPI_E_NOT_FOUND, the value a table cell holds for a missing property.</summary>
        Friend Const PropDoesNotExist As Integer = &H8004010F

        ' Named properties get ids from &H8000 on, in the order they are first asked for.
        Private Shared ReadOnly _Names As New List(Of String)
        Private Shared ReadOnly _Lock As New Object

#Region "Tags and named properties"

        Friend Shared Function PropId(ByVal Tag As Integer) As Integer
            Return (Tag >> 16) And &HFFFF
        End Function

        Friend Shared Function PropType(ByVal Tag As Integer) As Integer
            Return Tag And &HFFFF
        End Function

        ''' <summary>A tag given as Integer, MAPITags value or DASL "…/proptag/0xXXXXXXXX".</summary>
        Friend Shared Function ParseTag(ByVal Tag As Object) As Integer
            If TypeOf Tag Is String Then
                Dim s As String = CStr(Tag)
                Dim pos As Integer = s.LastIndexOf("0x", StringComparison.OrdinalIgnoreCase)
                If pos < 0 Then Throw New ArgumentException("Unknown property: " & s)
                Return Integer.Parse(s.Substring(pos + 2), Globalization.NumberStyles.HexNumber)
            End If
            Return CInt(Tag)
        End Function

        ''' <summary>Key "guid|name" (or "guid|id" for a numeric name) as NamedProps uses it.</summary>
        Friend Shared Function NamedKey(ByVal Guid As String, ByVal Name As Object) As String
            Dim g As String = Guid.Trim().ToUpperInvariant()
            If Not g.StartsWith("{") Then g = "{" & g & "}"
            Return g & "|" & CStr(Name)
        End Function

        ''' <summary>Property tag (type 0) of a named property; the same name always gives the same id.</summary>
        Friend Shared Function GetIDFromName(ByVal Guid As String, ByVal Name As Object) As Integer
            Dim key As String = NamedKey(Guid, Name)
            SyncLock _Lock
                Dim idx As Integer = _Names.IndexOf(key)
                If idx < 0 Then
                    _Names.Add(key)
                    idx = _Names.Count - 1
                End If
                Return (&H8000 + idx) << 16
            End SyncLock
        End Function

        ''' <summary>The "guid|name" key of a named tag, Nothing for an ordinary tag.</summary>
        Private Shared Function NameOfTag(ByVal Tag As Integer) As String
            Dim id As Integer = PropId(Tag)
            If id < &H8000 Then Return Nothing
            SyncLock _Lock
                If id - &H8000 < _Names.Count Then Return _Names(id - &H8000)
            End SyncLock
            Return Nothing
        End Function

        ''' <summary>The same tag with the other string type (PT_STRING8 / PT_UNICODE), or the tag itself.</summary>
        Private Shared Function OtherStringTag(ByVal Tag As Integer) As Integer
            Select Case PropType(Tag)
                Case PT_STRING8 : Return (Tag And &HFFFF0000) Or PT_UNICODE
                Case PT_UNICODE : Return (Tag And &HFFFF0000) Or PT_STRING8
                Case PT_MV_STRING8 : Return (Tag And &HFFFF0000) Or PT_MV_UNICODE
                Case PT_MV_UNICODE : Return (Tag And &HFFFF0000) Or PT_MV_STRING8
            End Select
            Return Tag
        End Function

#End Region

#Region "Values"

        ''' <summary>Byte() of a binary value given as Byte() or Object() of bytes; Nothing otherwise.</summary>
        Friend Shared Function ToBytes(ByVal Value As Object) As Byte()
            If Value Is Nothing Then Return Nothing
            If TypeOf Value Is Byte() Then Return CType(Value, Byte())
            If TypeOf Value Is Array Then
                Dim a As Array = CType(Value, Array)
                Dim b(a.Length - 1) As Byte
                For i As Integer = 0 To a.Length - 1
                    b(i) = CByte(a.GetValue(i))
                Next
                Return b
            End If
            Return Nothing
        End Function

        ''' <summary>Binary values are handed out as Object() of bytes, as COM variants arrive.</summary>
        Private Shared Function ToObjectArray(ByVal Bytes As Byte()) As Object()
            Dim o(Bytes.Length - 1) As Object
            For i As Integer = 0 To Bytes.Length - 1
                o(i) = Bytes(i)
            Next
            Return o
        End Function

        ''' <summary>Binary form of an entry ID: the bytes of its hex text (the text's characters when it is not hex).</summary>
        Friend Shared Function EntryIdBytes(ByVal EntryID As String) As Byte()
            If String.IsNullOrEmpty(EntryID) Then Return New Byte() {}
            If EntryID.Length Mod 2 = 0 AndAlso EntryID.All(Function(c) Uri.IsHexDigit(c)) Then
                Dim b(EntryID.Length \ 2 - 1) As Byte
                For i As Integer = 0 To b.Length - 1
                    b(i) = Convert.ToByte(EntryID.Substring(i * 2, 2), 16)
                Next
                Return b
            End If
            Return System.Text.Encoding.UTF8.GetBytes(EntryID)
        End Function

        ''' <summary>Entry IDs compare as hex text, ignoring case; a hex form of a non-hex ID matches it too.</summary>
        Friend Shared Function SameEntryID(ByVal Id1 As String, ByVal Id2 As String) As Boolean
            If Id1 Is Nothing OrElse Id2 Is Nothing Then Return False
            If String.Equals(Id1, Id2, StringComparison.OrdinalIgnoreCase) Then Return True
            Return EntryIdBytes(Id1).SequenceEqual(EntryIdBytes(Id2))
        End Function

        Private Shared Function ToUtc(ByVal Value As Date) As Date
            If Value.Kind = DateTimeKind.Utc Then Return Value
            Return DateTime.SpecifyKind(Value, DateTimeKind.Local).ToUniversalTime()
        End Function

        ''' <summary>Outlook's "no date" (4501-01-01) and an unset date count as missing.</summary>
        Private Shared Function HasDate(ByVal Value As Date) As Boolean
            Return Value <> Date.MinValue AndAlso Value.Year < 4501
        End Function

        ''' <summary>A value as it is handed out: binary as Object(), times in UTC, missing as Nothing.</summary>
        Private Shared Function Outgoing(ByVal Tag As Integer, ByVal Value As Object) As Object
            If Value Is Nothing Then Return Nothing
            If PropType(Tag) = PT_BINARY Then
                Dim b As Byte() = ToBytes(Value)
                If b IsNot Nothing Then Return ToObjectArray(b)
            End If
            If TypeOf Value Is Date AndAlso PropType(Tag) = PT_SYSTIME Then Return ToUtc(CDate(Value))
            Return Value
        End Function

        ''' <summary>A value as it is stored: binary as Byte().</summary>
        Private Shared Function Incoming(ByVal Tag As Integer, ByVal Value As Object) As Object
            If PropType(Tag) = PT_BINARY AndAlso TypeOf Value Is Array Then Return ToBytes(Value)
            Return Value
        End Function

        Private Shared Function CategoriesArray(ByVal Categories As String) As String()
            If String.IsNullOrEmpty(Categories) Then Return Nothing
            Return Categories.Split(New Char() {","c, ";"c}).Select(Function(s) s.Trim()).Where(Function(s) s.Length > 0).ToArray()
        End Function

        Private Shared Function CategoriesText(ByVal Value As Object) As String
            If Value Is Nothing Then Return ""
            If TypeOf Value Is Array AndAlso Not TypeOf Value Is Byte() Then
                Dim names As New List(Of String)
                For Each o As Object In CType(Value, Array)
                    If o IsNot Nothing AndAlso CStr(o).Trim().Length > 0 Then names.Add(CStr(o).Trim())
                Next
                Return String.Join(", ", names)
            End If
            Return CStr(Value)
        End Function

        Private Shared Function FromDictionary(ByVal Props As Dictionary(Of Integer, Object), ByVal Tag As Integer) As Object
            If Props Is Nothing Then Return Nothing
            Dim v As Object = Nothing
            If Props.TryGetValue(Tag, v) Then Return v
            If Props.TryGetValue(OtherStringTag(Tag), v) Then Return v
            Return Nothing
        End Function

        Private Shared Sub ToDictionary(ByVal Props As Dictionary(Of Integer, Object), ByVal Tag As Integer, ByVal Value As Object)
            Dim other As Integer = OtherStringTag(Tag)
            If other <> Tag Then Props.Remove(other)
            If Value Is Nothing Then
                Props.Remove(Tag)
            Else
                Props(Tag) = Incoming(Tag, Value)
            End If
        End Sub

#End Region

#Region "Items"

        ''' <summary>Value of a property of an item, Nothing when the item does not have it.</summary>
        Friend Shared Function GetItemProp(ByVal Item As OutlookItemBase, ByVal Tag As Integer) As Object
            Dim named As String = NameOfTag(Tag)
            If named IsNot Nothing Then
                If String.Equals(named, KEY_KEYWORDS, StringComparison.OrdinalIgnoreCase) Then
                    Dim cats As String() = CategoriesArray(Item.Categories)
                    If cats Is Nothing Then Return Nothing
                    If (PropType(Tag) And PT_MV_FLAG) <> 0 OrElse PropType(Tag) = 0 Then Return cats
                    Return String.Join(", ", cats)
                End If
                Dim v As Object = Nothing
                If Item.NamedProps.TryGetValue(named, v) Then Return v
                If String.Equals(named, KEY_FILE_UNDER, StringComparison.OrdinalIgnoreCase) Then Return FileUnder(Item)
                Return Nothing
            End If

            Select Case PropId(Tag)
                Case ID_SUBJECT : Return Item.Subject
                Case ID_MESSAGE_CLASS : Return Item.MessageClass
                Case ID_BODY : Return Item.Body
                Case ID_SENDER_NAME : Return NothingIfEmpty(Item.SenderName)
                Case ID_SENDER_EMAIL_ADDRESS : Return NothingIfEmpty(Item.SenderEmailAddress)
                Case ID_ENTRYID, ID_LONGTERM_ENTRYID_FROM_TABLE
                    If String.IsNullOrEmpty(Item.EntryID) Then Return Nothing
                    Return ToObjectArray(EntryIdBytes(Item.EntryID))
                Case ID_CREATION_TIME
                    If HasDate(Item.CreationTime) Then Return ToUtc(Item.CreationTime)
                    Return Nothing
                Case ID_LAST_MODIFICATION_TIME
                    If HasDate(Item.LastModificationTime) Then Return ToUtc(Item.LastModificationTime)
                    Return Nothing
                Case ID_MESSAGE_DELIVERY_TIME
                    If HasDate(Item.ReceivedTime) Then Return ToUtc(Item.ReceivedTime)
                    Return Nothing
                Case ID_ATTR_HIDDEN
                    Return Item.Hidden
                Case ID_ACCESS
                    Dim v As Object = FromDictionary(Item.Props, Tag)
                    If v IsNot Nothing Then Return v
                    ' An item in a folder without modify right is read-only too.
                    Dim fld As Folder = TryCast(Item.Parent, Folder)
                    If fld IsNot Nothing AndAlso (CInt(GetFolderProp(fld, CInt(MAPITags.PR_ACCESS))) And MAPI_ACCESS_MODIFY) = 0 Then
                        Return ACCESS_MESSAGE_READ
                    End If
                    Return ACCESS_MESSAGE_ALL
            End Select
            Return Outgoing(Tag, FromDictionary(Item.Props, Tag))
        End Function

        Friend Shared Sub SetItemProp(ByVal Item As OutlookItemBase, ByVal Tag As Integer, ByVal Value As Object)
            Dim named As String = NameOfTag(Tag)
            If named IsNot Nothing Then
                If String.Equals(named, KEY_KEYWORDS, StringComparison.OrdinalIgnoreCase) Then
                    Item.Categories = CategoriesText(Value)
                ElseIf Value Is Nothing Then
                    Item.NamedProps.Remove(named)
                Else
                    Item.NamedProps(named) = Value
                End If
                Return
            End If

            Select Case PropId(Tag)
                Case ID_SUBJECT : Item.Subject = CStr(Value)
                Case ID_MESSAGE_CLASS : Item.MessageClass = CStr(Value)
                Case ID_BODY : Item.Body = CStr(Value)
                Case ID_SENDER_NAME : Item.SenderName = CStr(Value)
                Case ID_SENDER_EMAIL_ADDRESS : Item.SenderEmailAddress = CStr(Value)
                Case ID_ATTR_HIDDEN : Item.Hidden = CBool(Value)
                Case ID_CREATION_TIME : Item.CreationTime = CDate(Value)
                Case ID_MESSAGE_DELIVERY_TIME : Item.ReceivedTime = CDate(Value)
                Case ID_ENTRYID, ID_LONGTERM_ENTRYID_FROM_TABLE, ID_LAST_MODIFICATION_TIME
                    Throw New COMException("The property is read-only.", &H80030005)
                Case Else
                    ToDictionary(Item.Props, Tag, Value)
            End Select
        End Sub

        ''' <summary>Name a contact or distribution list is filed under: its full name, else its subject.</summary>
        Private Shared Function FileUnder(ByVal Item As OutlookItemBase) As Object
            Dim name As String = Nothing
            If TypeOf Item Is ContactItem Then name = CType(Item, ContactItem).FullName
            If TypeOf Item Is DistListItem Then name = CType(Item, DistListItem).DLName
            If String.IsNullOrEmpty(name) Then name = Item.Subject
            Return NothingIfEmpty(name)
        End Function

        Private Shared Function NothingIfEmpty(ByVal s As String) As Object
            If String.IsNullOrEmpty(s) Then Return Nothing
            Return s
        End Function

#End Region

#Region "Folders and stores"

        Friend Shared Function GetFolderProp(ByVal Folder As Folder, ByVal Tag As Integer) As Object
            Select Case PropId(Tag)
                Case ID_DISPLAY_NAME : Return Folder.Name
                Case ID_ENTRYID : Return ToObjectArray(EntryIdBytes(Folder.EntryID))
                Case ID_ACCESS
                    Dim v As Object = FromDictionary(Folder.Props, Tag)
                    If v Is Nothing Then Return ACCESS_FOLDER_ALL
                    Return v
                Case ID_ATTR_HIDDEN
                    Dim v As Object = FromDictionary(Folder.Props, Tag)
                    If v Is Nothing Then Return False
                    Return CBool(v)
            End Select
            Return Outgoing(Tag, FromDictionary(Folder.Props, Tag))
        End Function

        Friend Shared Function GetStoreProp(ByVal Store As Store, ByVal Tag As Integer) As Object
            Select Case PropId(Tag)
                Case ID_DISPLAY_NAME : Return Store.DisplayName
                Case ID_ENTRYID : Return ToObjectArray(EntryIdBytes(Store.StoreID))
            End Select
            Return Outgoing(Tag, FromDictionary(Store.Props, Tag))
        End Function

#End Region

    End Class

End Namespace

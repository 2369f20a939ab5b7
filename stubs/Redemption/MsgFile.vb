' Stand-in for the Redemption library, working on the Outlook stand-in's in-memory mailbox.
' Writes a message as an Outlook .msg file (Unicode MSG: a compound file with the message's
' properties), as RDOMail.SaveAs with olMSGUnicode does. Named and multi-valued properties
' are left out.

Imports System.IO
Imports Microsoft.Office.Interop.Outlook
Imports OpenMcdf

Namespace Redemption

    Friend NotInheritable Class MsgFile

        Private Const PT_I2 As Integer = &H2
        Private Const PT_LONG As Integer = &H3
        Private Const PT_DOUBLE As Integer = &H5
        Private Const PT_BOOLEAN As Integer = &HB
        Private Const PT_I8 As Integer = &H14
        Private Const PT_UNICODE As Integer = &H1F
        Private Const PT_SYSTIME As Integer = &H40
        Private Const PT_BINARY As Integer = &H102

        Private Const PR_STORE_SUPPORT_MASK As Integer = &H340D0003
        Private Const STORE_UNICODE_OK As Integer = &H40000
        Private Const PROPATTR_READABLE_WRITABLE As Integer = &H6

        Private Shared ReadOnly CLSID_MailMessage As New Guid("00020D0B-0000-0000-C000-000000000046")

        Friend Shared Sub Write(ByVal Item As OutlookItemBase, ByVal Path As String)
            Dim props As New SortedDictionary(Of Integer, Object)
            For Each kv As KeyValuePair(Of Integer, Object) In Item.Props
                Dim tag As Integer = TagFor(kv.Key, kv.Value)
                If tag <> 0 Then props(tag) = kv.Value
            Next
            props(&H1A001F) = Item.MessageClass
            props(&H37001F) = Item.Subject
            If Not String.IsNullOrEmpty(Item.Body) Then props(&H1000001F) = Item.Body
            If Not String.IsNullOrEmpty(Item.SenderName) Then props(&HC1A001F) = Item.SenderName
            If Not String.IsNullOrEmpty(Item.SenderEmailAddress) Then props(&HC1F001F) = Item.SenderEmailAddress
            props(&H30070040) = Item.CreationTime
            props(&H30080040) = Item.LastModificationTime
            props(PR_STORE_SUPPORT_MASK) = STORE_UNICODE_OK

            If File.Exists(Path) Then File.Delete(Path)
            Using root As RootStorage = RootStorage.Create(Path, OpenMcdf.Version.V3, StorageModeFlags.None)
                root.CLSID = CLSID_MailMessage
                Dim nameid As Storage = root.CreateStorage("__nameid_version1.0")
                For Each name As String In {"__substg1.0_00020102", "__substg1.0_00030102", "__substg1.0_00040102"}
                    nameid.CreateStream(name).Dispose()
                Next

                Using ms As New MemoryStream, w As New BinaryWriter(ms)
                    ' Header of a top-level message: reserved, next recipient/attachment id, counts, reserved.
                    w.Write(New Byte(31) {})
                    For Each kv As KeyValuePair(Of Integer, Object) In props
                        WriteEntry(root, w, kv.Key, kv.Value)
                    Next
                    w.Flush()
                    WriteStream(root, "__properties_version1.0", ms.ToArray())
                End Using
            End Using
        End Sub

        ''' <summary>The tag with the type of the value it holds; 0 for values an MSG entry cannot take.</summary>
        Private Shared Function TagFor(ByVal Tag As Integer, ByVal Value As Object) As Integer
            Dim type As Integer
            If TypeOf Value Is Short Then
                type = PT_I2
            ElseIf TypeOf Value Is Integer Then
                type = PT_LONG
            ElseIf TypeOf Value Is Long Then
                type = PT_I8
            ElseIf TypeOf Value Is Double Then
                type = PT_DOUBLE
            ElseIf TypeOf Value Is Boolean Then
                type = PT_BOOLEAN
            ElseIf TypeOf Value Is Date Then
                type = PT_SYSTIME
            ElseIf TypeOf Value Is String Then
                type = PT_UNICODE
            ElseIf TypeOf Value Is Byte() Then
                type = PT_BINARY
            Else
                Return 0
            End If
            If ((Tag >> 16) And &HFFFF) >= &H8000 Then Return 0
            Return (Tag And &HFFFF0000) Or type
        End Function

        ''' <summary>One 16-byte property entry; strings and binaries go to their own stream.</summary>
        Private Shared Sub WriteEntry(ByVal Root As Storage, ByVal w As BinaryWriter, ByVal Tag As Integer, ByVal Value As Object)
            w.Write(Tag)
            w.Write(PROPATTR_READABLE_WRITABLE)
            Select Case Tag And &HFFFF
                Case PT_I2 : w.Write(CInt(CShort(Value))) : w.Write(0)
                Case PT_LONG : w.Write(CInt(Value)) : w.Write(0)
                Case PT_BOOLEAN : w.Write(If(CBool(Value), 1, 0)) : w.Write(0)
                Case PT_I8 : w.Write(CLng(Value))
                Case PT_DOUBLE : w.Write(CDbl(Value))
                Case PT_SYSTIME
                    Dim d As Date = CDate(Value)
                    If d.Kind <> DateTimeKind.Utc Then d = DateTime.SpecifyKind(d, DateTimeKind.Local).ToUniversalTime()
                    w.Write(If(d.Year < 1601, 0L, d.ToFileTimeUtc()))
                Case Else
                    Dim data As Byte()
                    If (Tag And &HFFFF) = PT_UNICODE Then
                        data = System.Text.Encoding.Unicode.GetBytes(CStr(Value) & ChrW(0))
                    Else
                        data = CType(Value, Byte())
                    End If
                    WriteStream(Root, "__substg1.0_" & Tag.ToString("X8"), data)
                    w.Write(data.Length)
                    w.Write(0)
            End Select
        End Sub

        Private Shared Sub WriteStream(ByVal Parent As Storage, ByVal Name As String, ByVal Data As Byte())
            Using s As CfbStream = Parent.CreateStream(Name)
                s.Write(Data, 0, Data.Length)
            End Using
        End Sub

    End Class

End Namespace

' Stand-in for the Redemption library, working on the Outlook stand-in's in-memory mailbox.
' Helper object created late-bound as "dimdo.sfUtils".

Imports System.Runtime.InteropServices

Namespace Redemption

    <ProgId("dimdo.sfUtils")>
    Public Class MAPIUtils

        ''' <summary>Releases what the helper holds; it keeps nothing between calls.</summary>
        Public Sub Cleanup()
        End Sub

        ''' <summary>Binary value (Byte() or Object() of bytes) as an upper-case hex string, e.g. an entry ID.</summary>
        Public Function HrArrayToString(ByVal Value As Object) As String
            Dim bytes As Byte() = PropertyMap.ToBytes(Value)
            If bytes Is Nothing Then Return ""
            Dim sb As New System.Text.StringBuilder(bytes.Length * 2)
            For Each b As Byte In bytes
                sb.Append(b.ToString("X2"))
            Next
            Return sb.ToString()
        End Function

        ''' <summary>Table times are GMT; this gives the local time.</summary>
        Public Function HrGMTToLocal(ByVal Value As Date) As Date
            Return DateTime.SpecifyKind(Value, DateTimeKind.Utc).ToLocalTime()
        End Function

    End Class

End Namespace

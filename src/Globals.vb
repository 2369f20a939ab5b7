' Holds two keys read once from resources 3000 and 3001, and turns a colour index of -1 or less
' into "", and 0 into "1".
Partial Friend Class ThisApp
   Friend Class Globals

      Friend Shared ReadOnly Key_DefaultCatGroup As String = ThisApp.GetResource(3000)
      Friend Shared ReadOnly Key_LastUsedCatGroup As String = ThisApp.GetResource(3001)


      Friend Shared Function GetColorValue(ByVal Color As Integer) As String
         If Color > -1 Then
            Return CStr(Color + 1)
         Else
            Return ""
         End If
      End Function

   End Class

End Class

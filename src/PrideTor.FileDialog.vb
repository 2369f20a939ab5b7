' Shows an open-file dialog and returns the chosen file as a FileInfo, or Nothing when the dialog
' is not confirmed. The nested FormSize constructor only stores the form it is given.
Imports System.IO
Imports C1.Win.C1FlexGrid.Classic

Partial Class PrideTor

  Friend Class FileDialog

    Friend Shared Function OpenFile(ByVal Fd As System.Windows.Forms.OpenFileDialog, Optional ByVal InitFullName As String = "", Optional ByVal ReturnUncPath As Boolean = True) As FileInfo
      Dim tmp As FileInfo = Nothing
      Dim res As String = ""
      ' An empty InitFullName leaves the dialog's own directory and file name as they are.
      If InitFullName.Length > 0 Then
        tmp = New FileInfo(InitFullName)
        Fd.InitialDirectory = tmp.Directory.FullName
        Fd.FileName = tmp.Name
        tmp = Nothing
      End If
      If Fd.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
        res = Fd.FileName
        ' The directory part goes through GetUncPath, and the bare file name is appended to its
        ' result.
        If ReturnUncPath Then
          tmp = New FileInfo(res)
          res = UNCPath.GetUncPath(tmp.Directory.FullName)
          res &= tmp.Name
        End If
        tmp = New FileInfo(res)
      End If
      Return tmp
    End Function

  End Class

  Partial Friend Class FormSize

    Friend Sub New(ByVal Fm As System.Windows.Forms.Form)
      _Form = Fm
    End Sub
  End Class

End Class

' Shows a CategoryPickerDialog on a copy of the caller's selection and writes the result back into
' Selection only when the dialog returns OK, so cancelling leaves the selection untouched.
Option Explicit On

Imports System.Windows.Forms

Friend Class CategoryPicker

    Friend Function PickCategories(ByVal Categories As CategoryList, ByVal Selection As PrideTor.DataListUnique, Optional owner As IWin32Window = Nothing) As Boolean
        Dim dlg As CategoryPickerDialog
        Dim rc As DialogResult
        Dim clone As New PrideTor.DataListUnique(Selection.Delimiter)

        clone.Data = Selection.DataTrimmed
        dlg = New CategoryPickerDialog
        dlg._Categories = Categories
        dlg._Selection = clone
        rc = dlg.Display(owner)
        If rc = DialogResult.OK Then
            ' The result is read from the dialog's own _Selection field.
            clone = dlg._Selection
            Selection.Data = clone.DataTrimmed
        End If
        PickCategories = (rc = DialogResult.OK)
    End Function

End Class

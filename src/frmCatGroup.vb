' Shows a modal dialog that asks for the name of a new group and returns that name. Display tags
' the form's controls with resource IDs and passes the form to LabelControls. It enables OK only
' while the name box has text, and after ShowDialog it returns the typed name on OK or an empty
' string otherwise. GetResource maps those IDs to captions in a German and an English block.
Imports CategoryManager.PrideTor.Log
Imports CategoryManager.PrideTor.ControlsTT

Friend Class frmCatGroup
    Implements PrideTor.IControlResource

    Private _owner As System.Windows.Forms.IWin32Window = Nothing
    ''' <summary>
    ''' True only between the form's Load and FormClosed events, and exposed through IsLoaded.
    ''' </summary>
    Private _isLoaded As Boolean = False
    Private _ignoreEvent As Boolean = False


    Friend Function Display(Optional ByVal owner As System.Windows.Forms.IWin32Window = Nothing) As String
		Dim Result As String = ""
		_owner = owner

		'== bei Neuanlage 

		Me.Tag = New PrideTor.ControlsTT.ControlDescription(2002)
		Me.cmdOK.Tag = New ControlDescription(2001)
		Me.cmdCancel.Tag = New ControlDescription(2000)
		Me.lbl.Tag = New ControlDescription(2003)

		PrideTor.ControlsTT.LabelControls(Me, New ToolTip)

		EnableControls()

		' Blocks until the dialog closes; any result other than OK, such as Cancel, leaves Result
		' empty, so callers see "" when no group was named.
		Dim Antwort As System.Windows.Forms.DialogResult = ShowDialog(owner)

		If Antwort = System.Windows.Forms.DialogResult.OK Then
			Try
				Result = txtName.Text
			Catch ex As Exception
				PrideTor.Log.WriteMsg(ex)
				MsgBox(ex.Message, MsgBoxStyle.Information)
			End Try
		End If

		Return Result
	End Function

	Private Sub txtName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtName.TextChanged
		Try
			EnableControls()
		Catch ex As Exception
		End Try
	End Sub

	Friend ReadOnly Property IsLoaded() As Boolean
		Get
			Return _isLoaded
		End Get
	End Property

	Private Sub EnableControls()
		Try
			' OK stays disabled while the box is empty, so an OK result carries at least one
			' character; a name made only of spaces still counts as text.
			Me.cmdOK.Enabled = txtName.TextLength > 0
		Catch
		End Try
	End Sub

	Private Sub Dialog_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
		_isLoaded = False
	End Sub

	Private Sub Dialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
		_isLoaded = True
	End Sub

	ReadOnly Property Formular() As System.Windows.Forms.Form Implements PrideTor.IControlResource.Formular
		Get
			Return Me
		End Get
	End Property

	Public Function GetResource(Tag As Integer) As String Implements PrideTor.IControlResource.GetResource
		Dim Ident As Integer = 0
        Dim Result As String = ""


        If Not Tag = 0 Then
            ' Language.Offset selects the block: an offset of 0 hits 2000–2003 and 10000 hits
            ' 12000–12003, so Tag 2002 with offset 10000 becomes 12002 and yields " Add new
            ' group". Tag 0, or an ID with no case, returns an empty string.
            Ident = Tag + PrideTor.Language.Offset
            Select Case Ident
                Case 2000
                    Result = "Abbrechen"
                Case 2001 'OK
                    Result = "&OK"
                Case 2002
                    Result = " Neue Gruppe erstellen"
                Case 2003
                    Result = "&Name:"

                    '------------Englisch-------
                Case 12000
                    Result = "Cancel"
                Case 12001
                    Result = "&OK"
                Case 12002
                    Result = " Add new group"
                Case 12003
                    Result = "&Name:"
            End Select
        End If

		Return Result
	End Function

End Class

''' <summary>
''' Shows an About dialog with the product name, version, bitness, license text and a legal notice.
''' Display stores a numeric resource id in the Tag of the form and several controls, then hands the
''' form to LabelControls. GetResource turns those ids into German or English captions through the
''' IControlResource interface. Display then fills in the name line and license text and opens the
''' form modally. Clicking the image opens the web shop address through the shell.
''' </summary>
Friend Class PrideTorAboutForm
    Implements PrideTor.IControlResource

    Friend Sub Display()
        Try
            ' Id 2000 carries the display name as a format argument, which fills the {0} in the
            ' title text.
            Me.Tag = New PrideTor.ControlsTT.ControlDescription(2000, 0, New String() {ThisApp.DisplayName})
            cmdClose.Tag = New PrideTor.ControlsTT.ControlDescription(2002)
            lblEula.Tag = New PrideTor.ControlsTT.ControlDescription(2001)
            lblLegal.Tag = New PrideTor.ControlsTT.ControlDescription(2003)
            ' The Tags are set first so the ids are in place when the controls are labeled.
            PrideTor.ControlsTT.LabelControls(Me, Nothing)

            Dim txt As String = "{0} ({1}) {2}"
            ' This gives a line such as "Name (version) bitness".
            txt = String.Format(txt, ThisApp.DisplayName, PrideTor.App.GetVersion(True, True), PrideTor.App.GetBitness)
            lblProductName.Text = txt
            txtEula.Text = GetEula()
            ' Puts the caret at the start of the license text with nothing selected.
            txtEula.SelectionStart = 0
            txtEula.SelectionLength = 0

            ' The dialog is modal, so Display returns only once the form is closed.
            ShowDialog()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    Private Sub CallInternet()
        Try
            System.Diagnostics.Process.Start(ThisApp.WebShop)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

    Private Function GetEula() As String
        Try
            ' If the resource cannot be read, the error is logged and an empty string is returned,
            ' so the dialog still opens.
            Return My.Resources.eula_en
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try

        Return ""
    End Function

    Private Sub cmdClose_Click(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs) Handles cmdClose.Click
        Try
            Me.Close()
        Catch ex As Exception
        End Try
    End Sub

    '============================================================================
    ' IControlResource-Member
    '============================================================================
    ReadOnly Property Formular() As System.Windows.Forms.Form Implements PrideTor.IControlResource.Formular
        Get
            'Weitergeben des Formulars an die übergreifende Ressource
            Return Me
        End Get
    End Property

    Function GetResource(ByVal Tag As Integer) As String Implements PrideTor.IControlResource.GetResource
        Dim intWP As Integer = 0
        Dim ctlTT As String = ""
        If Not Tag = 0 Then
            ' The offset picks the language: with offset 0, tag 2001 gives the German heading,
            ' while an offset of 10000 would give 12001 and the English one. A tag of 0, or a sum
            ' that has no case below, returns an empty string.
            intWP = Tag + PrideTor.Language.Offset

            Select Case intWP
                Case 2000 : ctlTT = " Info zu {0}"
                Case 2001 : ctlTT = "Software-Lizenzbestimmungen"
                Case 2002 : ctlTT = "&OK"
                Case 2003 : ctlTT = "Achtung: Dieses Computerprogramm ist durch Urheberrechtsgesetze und internationale Verträge geschützt. Unerlaubte Vervielfältigung dieses Programms oder von Programmteilen wird zivil- und strafrechtlich bis zur gesetzlichen Höchstgrenze verfolgt."

                Case 12000 : ctlTT = " About {0}"
                Case 12001 : ctlTT = "Software License Terms"
                Case 12002 : ctlTT = "&OK"
                Case 12003 : ctlTT = "Warning: This computer program is protected by copyright law and international treaties. Unauthorized reproduction or distribution of this program, or any portion of it, may result in severe civil and criminal penalties, and will be prosecuted to the maximum extent possible under the law."
            End Select
        End If
        Return ctlTT
    End Function

    '============================================================================

    Private Sub img_Click(ByVal sender As Object, _
                          ByVal e As System.EventArgs) Handles img.Click
        Try
            ' CallInternet already reports its own errors in a message box.
            CallInternet()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub lblInternet_Click(ByVal sender As Object, _
                                  ByVal e As System.EventArgs)
        Try
            CallInternet()
        Catch ex As Exception
        End Try
    End Sub
End Class

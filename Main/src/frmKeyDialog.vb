''' <summary>
''' Asks a full version without a valid key in reg.dat for the registered name and key. Only a
''' pair that CheckRegistrationClass.ValidKey accepts is written and closes the dialog with OK.
''' </summary>
Public Class frmKeyDialog

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Dim Reg As New CheckRegistrationClass()
        Dim RegName As String = Trim(txtName.Text)
        Dim Key As String = Trim(txtKey.Text)

        ' A rejected pair keeps the dialog open, so the user can correct it or cancel.
        If RegName = "" OrElse Key = "" OrElse Not Reg.ValidKey(RegName, Key) Then
            MsgBox("Invalid name or key", MsgBoxStyle.Exclamation, "Registration")
            Exit Sub
        End If

        ' WriteKey returns "True" or "False" as a string. The key is valid either way, so a
        ' failed write only means it is asked for again at the next start.
        If Not CBool(Reg.WriteKey(RegName, Key)) Then
            MsgBox("Error saving the key", MsgBoxStyle.Exclamation, "Registration")
        End If

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class

''' <summary>
''' Asks for the service account. OK hands the typed account on through gl_sFormUsername and
''' gl_sFormPasswort and closes with DialogResult.OK; Cancel closes with DialogResult.Cancel.
''' </summary>
Public Class frm_username

    Private Sub cmd_ok_Click(sender As Object, e As EventArgs) Handles cmd_ok.Click
        gl_sFormUsername = txt_Username.Text
        gl_sFormPasswort = txt_Password.Text
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

End Class

Namespace My
    ' The application framework's events: Startup runs before the main form is made.
    Partial Friend Class MyApplication

        ' The trial and licence check first, then registration on the first run.
        Private Sub MyApplication_Startup(sender As Object, e As ApplicationServices.StartupEventArgs) Handles Me.Startup
            If IsTrialExpired() Then
                Dim name As String = InputBox("Nama untuk aktivasi:", "Masa Trial Habis")
                Dim email As String = InputBox("Email untuk aktivasi:", "Masa Trial Habis")
                If Not Task.Run(Function() ActivateOnline(name, email)).Result Then
                    MessageBox.Show("Masa trial telah berakhir. Silakan aktivasi untuk melanjutkan.", "Trial", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    e.Cancel = True
                    Return
                End If
            ElseIf Not Task.Run(Function() ValidateLicense()).Result Then
                MessageBox.Show("Lisensi tidak valid.", "Lisensi", MessageBoxButtons.OK, MessageBoxIcon.Error)
                e.Cancel = True
                Return
            End If

            UserModule.LoadCredentials()
            If String.IsNullOrEmpty(UserModule.UserID) Then
                Using frm As New frmRegister()
                    If frm.ShowDialog() = DialogResult.OK Then
                        ' frmRegister wrote UserID and APIToken to the credentials file
                        UserModule.LoadCredentials()
                        UserModule.Email = frm.RegisteredEmail
                        UserModule.SaveCredentials()
                    End If
                End Using
            End If
        End Sub
    End Class
End Namespace

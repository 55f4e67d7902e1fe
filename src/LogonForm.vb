Imports LorveRen.globals

Public Class LogonForm

    Private Sub OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK.Click
        ' Copies the entered credentials into the shared module fields, where CreatePacket reads
        ' them for the Login packet; Cancel closes without changing them.
        MyUID = UsernameTextBox.Text
        MyPwd = PasswordTextBox.Text
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub LogonForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The user ID is prefilled from the previous value, but the password always starts empty.
        UsernameTextBox.Text = MyUID
        PasswordTextBox.Text = ""
        Me.Show()
        PasswordTextBox.Focus()
    End Sub
End Class

Public Class LoginForm1

    Private Sub OK_Click(sender As Object, e As EventArgs) Handles OK.Click
        ' Form1 saves TextBox_Nome with the next record.
        Form1.TextBox_Nome.Text = UsernameTextBox.Text
        Me.Close()
    End Sub

    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub LoginForm1_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Form1 hid itself before showing this form.
        Form1.Visible = True
    End Sub
End Class

''' <summary>
''' Asks for a password. Clicking the button or pressing Enter stores the trimmed text in
''' SQL_DECRYPT_PASSWORD, sets the OK result and closes the dialog.
''' </summary>
Public Class DecryptKey

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        invio()
    End Sub

    Public Sub invio()
        Me.DialogResult = Windows.Forms.DialogResult.OK
        SQL_DECRYPT_PASSWORD = TextBox1.Text.Trim
        Me.Close()

    End Sub

    Private Sub TextBox1_KeyDown(sender As Object, e As KeyEventArgs) Handles TextBox1.KeyDown
        If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Return Then
            invio()
        End If
    End Sub
End Class

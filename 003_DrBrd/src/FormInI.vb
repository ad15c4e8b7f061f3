''' <summary>
''' Shows a splash image and fades the window in on a timer until it is allowed to close.
''' </summary>
Public Class FormInI
    Dim conta As Integer = 0
    Public okclose As Boolean = False

    Private Sub FormInI_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' A failed image load is swallowed, leaving the picture box empty while the fade still
            ' runs.
            PictureBox1.Image = BrdInternalReflection.LoadImage("imgs\dbbrd.png")
        Catch
        End Try
        Timer1.Enabled = True
    End Sub

    Private Sub PictureBox1_Click(sender As Object, e As EventArgs) Handles PictureBox1.Click

    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' 0.05 plus eight 0.1 steps gives 0.85 after 2.4 s; closing also needs okclose, set then or later.
        If conta >= 8 AndAlso okclose Then
            Timer1.Enabled = False
            Me.Close()
            Exit Sub
        End If
        ' The fade keeps stepping on every tick while the form waits for the public okclose flag
        ' to be set elsewhere.
        Me.Opacity = Me.Opacity + 0.1
        conta = conta + 1
    End Sub

End Class

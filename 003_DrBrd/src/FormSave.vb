Imports DrBrd.ModGlobals

Public Class FormSave

    Private Sub FormSave_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The wait image is loaded through the reflection helper when the form opens.
        Me.PictureBox1.Image = BrdInternalReflection.LoadImage("imgs\waitsc.png")
    End Sub
End Class

''' <summary>
''' Builds a new FormGeneric with the requested name and caption and returns it.
''' </summary>
Public Class ClsGUI
    Public Function FormOpen(fname As String, FromFile As String, FormText As String) As Form
        Dim Form As Form = New FormGeneric
        Form.Name = fname
        Form.Text = FormText
        Return Form
    End Function
End Class

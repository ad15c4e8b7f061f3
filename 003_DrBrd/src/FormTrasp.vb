''' <summary>
''' The half-transparent screen laid over everything while the program shuts down.
''' </summary>
Public Class FormTrasp

End Class

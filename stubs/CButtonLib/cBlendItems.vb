' Stand-in for the CButtonLib library, written from RTMButton's calls: the colours and positions
' of a CButton's fill.
Public Class cBlendItems
    Public Property iColor As Color()
    Public Property iPoint As Single()

    Public Sub New(ByVal colors As Color(), ByVal points As Single())
        iColor = colors
        iPoint = points
    End Sub
End Class

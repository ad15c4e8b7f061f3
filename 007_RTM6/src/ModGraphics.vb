''' <summary>
''' Holds one program-wide public integer counter, DrawObjectCount, which starts at zero.
''' </summary>
Public Module ModGraphics
    Public DrawObjectCount As Integer = 0
End Module

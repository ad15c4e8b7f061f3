''' <summary>
''' Holds state shared across the module: the reflection object, the debug flag and the last row
''' count.
''' </summary>
Public Module Globals_esempio05
    Public Name As String = "esempio05.dll"

    Public gInternalReflection As Object
    Public InDebug As Boolean = False
    Public RowsAffected As Integer

End Module

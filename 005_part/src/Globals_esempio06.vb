''' <summary>
''' Holds program-wide shared state as public fields any code can read or change.
''' </summary>
Public Module Globals_esempio06

    ''' <summary>
    ''' With no As clause, this field is typed Object.
    ''' </summary>
    Public gInternalReflection
    Public InDebug As Boolean = False
    Public RowsAffected As Integer
    Public Name As String = "esempio06.dll"


End Module

' Holds the interpreter's shared state: the parser it reads tokens from, and the string buffers
' that the methods in the other partial files append to. StrCode collects the generated code that
' ReAnalyze returns.
Partial Public Class ClsInterpreter



    Public Property Parsed As ClsParser
    Public StrLastError As String = ""
    Public _GenerateComment As Boolean = False
    Public Property GenerateComment As Boolean
        Get
            Return _GenerateComment
        End Get
        Set(value As Boolean)
            _GenerateComment = value
        End Set
    End Property

    Public StrGlobals As String = ""
    Public StrGlobalsLocal As String = ""
    Public StrCode As String = ""
    Public StrClasses As String = ""
    Public StrNew As String = ""
    Public StrMyNew As String = ""
    Public StrDefineForForcedGlobals As String = ""

    Public RootMenu As String = ""
    Public PrevMenu As String = ""
    Public InForm As Boolean = False

    Public cntimgsMenu As Integer = -1

    Public skipgen As Boolean = False


#Region "ArreySimulator"
    ''' <summary>
    ''' A value of -1 means no structure is open, and PreCompilation reports missing braces for any
    ''' value above zero. Each parallel array holds 5001 entries.
    ''' </summary>
    Dim ArrStructurePointer As Integer = -1
    Dim ArrStructuresTypes(5000) As EnumStructures
    Dim ArrStructuresCount(5000) As Integer
    Dim ArrStructuresDefin(5000) As String
    Dim ArrStructuresNames(5000) As String
    Dim ArrStructuresForeach(5000) As String
    Public offsetparser As Integer = 0
    Public insubfunction As Boolean = False
    Public lastpollingname As String = ""
    Public lastpollingnumb As Integer = 0

#End Region

End Class

Imports NUnit.Framework
Imports RTM6

<TestFixture>
Public Class InterpreterTests
    <Test>
    Public Sub ScriptWithGlobalsSubIfElseAndLoopBecomesClassAndGlobalsModule()
        Dim script As String = String.Join(vbCrLf, {
            "/* counter */",
            "globals {",
            "    Public Contatore As Integer = 0;",
            "}",
            "sub Conta(Limite As Integer) {",
            "    if (Limite > 10) {",
            "        Contatore = 10;",
            "    } else {",
            "        Contatore = Limite;",
            "    }",
            "    while (Contatore > 0) {",
            "        Contatore = Contatore - 1;",
            "    }",
            "}",
            "main {",
            "    Conta(5);",
            "}"})
        Dim parser As New ClsParser
        parser.IIParse(script)
        Dim interpreter As New ClsInterpreter
        interpreter.Parsed = parser
        interpreter.Analyze(0, False)

        Dim classe As String = GenerateClass("Prova", interpreter.StrGlobalsLocal & vbCrLf & interpreter.StrCode & vbCrLf)
        Dim globali As String = GenerateGlobals("Prova", interpreter.StrGlobals)

        StringAssert.StartsWith("Module Globals_Prova" & vbCrLf, globali)
        StringAssert.Contains(vbCrLf & "Public Contatore As Integer = 0" & vbCrLf, globali)
        StringAssert.DoesNotContain("Contatore As Integer", classe)
        StringAssert.StartsWith("Partial Public Class Prova" & vbCrLf, classe)
        StringAssert.Contains(vbCrLf & String.Join(vbCrLf, {
            "Public Shared Sub Conta(Limite As Integer, Optional ByVal __SubroutineID As Integer = 1, Optional ByVal __TicketID As Integer = 0)",
            "If ( Limite > 10 ) Then",
            "Contatore = 10",
            "Else",
            "Contatore = Limite",
            "End If",
            "While ( Contatore > 0 )",
            "Contatore = Contatore - 1",
            "End While",
            "End Sub",
            "Public Property EntryMain()",
            "Get",
            "End Get",
            "Set(value)",
            "Args = value",
            "gInternalReflection = InternalReflection",
            "InDebug = sInDebug",
            "Conta ( 5 )",
            "End Set",
            "End Property"}) & vbCrLf, classe)
    End Sub
End Class

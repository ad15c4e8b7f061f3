Imports NUnit.Framework
Imports RTM6

<TestFixture>
Public Class InterpreterTests
    ''' <summary>
    ''' The script as the test screen (Form1) restores it from its saved prova.rtm, with its lines
    ''' separated by LF as Mono's TextBox gives them; the generated code notes each script line.
    ''' </summary>
    <Test>
    Public Sub ScriptWithGlobalsSubIfElseAndLoopBecomesClassAndGlobalsModule()
        ' Each run gets a folder of its own under the temp directory, so a prova.rtm left by
        ' another run is never read.
        Dim cartella As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid.ToString("N"))
        ' The C:/rtm/rtm6/Testparser folders are nested under the temp folder. That folder becomes
        ' the current directory before Form1 is created, so Form1's lookup of that path is
        ' expected to land in this copy.
        IO.Directory.CreateDirectory(cartella & "/C:/rtm/rtm6/Testparser")
        IO.File.WriteAllText(cartella & "/C:/rtm/rtm6/Testparser/prova.rtm", String.Join(vbLf, {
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
            "}"}))
        ' The working directory is process-wide, so it is saved here and put back in the Finally
        ' block. Otherwise later tests would run inside the temp folder.
        Dim script As String, lavoro As String = Environment.CurrentDirectory
        Environment.CurrentDirectory = cartella
        Try
            Using f As New Form1
                f.Show()
                ' Find searches nested controls too. Indexing (0) throws if Form1 has no TextBox1,
                ' which fails the test at this point.
                script = f.Controls.Find("TextBox1", True)(0).Text
            End Using
        Finally
            Environment.CurrentDirectory = lavoro
        End Try
        Dim parser As New ClsParser(script, 1)
        parser.IIParse(script)
        Dim interpreter As New ClsInterpreter
        interpreter.Parsed = parser
        interpreter.GenerateComment = True
        interpreter.Analyze(0, False)

        Dim classe As String = GenerateClass("Prova", interpreter.StrGlobalsLocal & vbCrLf & interpreter.StrCode & vbCrLf)
        Dim globali As String = GenerateGlobals("Prova", interpreter.StrGlobals)

        StringAssert.StartsWith("Module Globals_Prova" & vbCrLf, globali)
        ' Only the three top-level blocks become instructions, and each records the row of its
        ' closing brace: globals closes at 4, the sub at 14 and main at 17.
        Assert.AreEqual({4, 14, 17}, parser.CollInstructions.Cast(Of ParserInstruction).Select(Function(p) p.RowNumber).ToArray())
        ' The declaration keeps the number of its script line, 3, and loses its trailing
        ' semicolon.
        StringAssert.Contains(vbCrLf & "' line 3" & vbCrLf & "Public Contatore As Integer = 0" & vbCrLf, globali)
        ' A variable declared in the globals block goes to the module only, never into the class.
        StringAssert.DoesNotContain("Contatore As Integer", classe)
        StringAssert.StartsWith("Partial Public Class Prova" & vbCrLf, classe)
        ' Every script line is preceded by a "' line N" comment. The sub gains two optional ID
        ' parameters, and main becomes the setter of EntryMain. Braces turn into End If, End While
        ' and End Sub, and tokens inside parentheses are separated by spaces.
        StringAssert.Contains(vbCrLf & String.Join(vbCrLf, {
            "' line 5",
            "Public Shared Sub Conta(Limite As Integer, Optional ByVal __SubroutineID As Integer = 1, Optional ByVal __TicketID As Integer = 0)",
            "' line 6", "If ( Limite > 10 ) Then",
            "' line 7", "Contatore = 10",
            "' line 8", "Else",
            "' line 9", "Contatore = Limite",
            "' line 10", "End If",
            "' line 11", "While ( Contatore > 0 )",
            "' line 12", "Contatore = Contatore - 1",
            "' line 13", "End While",
            "' line 14", "End Sub",
            "' line 15", "Public Property EntryMain()",
            "Get",
            "End Get",
            "Set(value)",
            "Args = value",
            "gInternalReflection = InternalReflection",
            "InDebug = sInDebug",
            "' line 16", "Conta ( 5 )",
            "' line 17", "End Set",
            "End Property"}) & vbCrLf, classe)
    End Sub

    ''' <summary>
    ''' A tab or a line end between two words of an instruction keeps them apart.
    ''' </summary>
    <Test>
    Public Sub InstructionsKeepWordsSeparatedByATabOrALineEnd()
        ' A tab sits between Dim and x, and LFs sit around x in the second instruction. Each LF
        ' becomes a space, which is why the second instruction starts with " x". Semicolons end
        ' each instruction and are dropped.
        Dim parser As New ClsParser("Dim" & vbTab & "x;" & vbLf & "x" & vbLf & "= 1;", 1)
        Assert.AreEqual({"Dim x", " x = 1"}, parser.CollInstructions.Cast(Of ParserInstruction).Select(Function(p) p.SourceLine).ToArray())
    End Sub
End Class

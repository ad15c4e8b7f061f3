Partial Public Class ClsInterpreter

    ''' <summary>
    ''' The block statements by keyword: their kind, the Visual Basic line that opens the block ({0}
    ''' stands for the script's words between the keyword and "{") and the line that closes it.
    ''' </summary>
    Private Shared ReadOnly Blocks As New Dictionary(Of String, (Tipo As EnumStructures, Apertura As String, Chiusura As String)) From {
        {"if", (EnumStructures.IfInstruction, "If {0} Then", "End If")},
        {"while", (EnumStructures.WhileInstruction, "While {0}", "End While")},
        {"for", (EnumStructures.ForInstruction, "For {0}", "Next")},
        {"foreach", (EnumStructures.ForeachInstruction, "For Each {0}", "Next")},
        {"switch", (EnumStructures.SwitchInstruction, "Select Case {0}", "End Select")},
        {"case", (EnumStructures.CaseInstruction, "Case {0}", "")},
        {"try", (EnumStructures.TryInstructions, "Try", "End Try")},
        {"sub", (EnumStructures.SubInstruction, "Public Shared Sub {0}", "End Sub")},
        {"function", (EnumStructures.FunctionInstruction, "Public Shared Function {0}", "End Function")},
        {"main", (EnumStructures.MainInstruction, "Public Property EntryMain()" & vbCrLf & "Get" & vbCrLf & "End Get" & vbCrLf & "Set(value)" & vbCrLf &
            "Args = value" & vbCrLf & "gInternalReflection = InternalReflection" & vbCrLf & "InDebug = sInDebug", "End Set" & vbCrLf & "End Property")},
        {"globals", (EnumStructures.GlobalsInstructions, "", "")}}

    ''' <summary>
    ''' Numbers the subs and functions in script order, from 1, as their __SubroutineID.
    ''' </summary>
    Dim SubroutineCount As Integer = 0

    ''' <summary>
    ''' Translates the words of Parsed. Mode 1 takes them as one expression (the value of a {...}
    ''' block in SQL) and puts them in StrCode as they are. Mode 0 takes them as statements: each
    ''' statement ends at a ";" outside braces and becomes one line, passed through; the keywords of
    ''' Blocks open a block at "{" and "}" closes it; the lines of a globals block go to StrGlobals
    ''' and all others to StrCode. Words after the last ";" are appended with no line break, so an
    ''' expression comes back as it is. InSub says that the words are already inside a sub, where
    ''' each statement may get a debug hook (AddDebug).
    ''' </summary>
    Public Sub Analyze(ByVal Mode As Integer, ByVal InSub As Boolean)
        If Mode = 1 Then
            StrCode = String.Join(" ", Parsed.CollWords.Cast(Of String))
            Exit Sub
        End If

        insubfunction = InSub
        Dim istruzione As String = ""
        ' Braces inside a statement, as in an array literal {1, 2}, are part of it.
        Dim graffe As Integer = 0
        Dim riga As Integer = 0

        While Not Parsed.IsLastWord
            Dim parola As String = Parsed.GetNextWord
            If istruzione = "" Then
                riga = Parsed.CollPosWords(Parsed.WordPointer) + 1 + offsetparser
                Dim prototipo As clsPrototype = CollPrototypes.FirstOrDefault(Function(p) UCase(p.Name) = UCase(parola))
                If Not IsNothing(prototipo) Then
                    fProtoType(prototipo, New Collection, parola)
                    Continue While
                End If
                If OpenStructure(LCase(parola), riga) Then Continue While
            End If

            If parola = "}" And graffe = 0 Then
                If istruzione <> "" Then Emit(istruzione, riga, True)
                istruzione = ""
                CloseStructure(riga)
            ElseIf parola = ";" And graffe = 0 Then
                Emit(istruzione, riga, True)
                istruzione = ""
            Else
                If parola = "{" Then graffe += 1
                If parola = "}" Then graffe -= 1
                istruzione = Trim(istruzione & " " & parola)
            End If
        End While

        StrCode &= istruzione
    End Sub

    ''' <summary>
    ''' Opens the block of a keyword of Blocks and returns True; any other word returns False. A sub
    ''' or function gets the __SubroutineID and __TicketID parameters after its own. Sub, function,
    ''' main and globals stand only outside any block (PreCompilation).
    ''' </summary>
    Private Function OpenStructure(ByVal parola As String, ByVal riga As Integer) As Boolean
        If Not Blocks.ContainsKey(parola) Then Return False
        Dim tipo As EnumStructures = Blocks(parola).Tipo
        Dim testa As String = ""

        If tipo = EnumStructures.SubInstruction Or tipo = EnumStructures.FunctionInstruction Then
            SubroutineCount += 1
            testa = Parsed.GetNextWord & "("
            ' The parameters end at the first ")".
            If Parsed.ViewNextWord = "(" Then
                Parsed.GetNextWord()
                Dim parametri As String = Parsed.GetNextUntilWord(")")
                If parametri <> "" Then testa &= parametri & ", "
            End If
            testa &= "Optional ByVal __SubroutineID As Integer = " & SubroutineCount & ", Optional ByVal __TicketID As Integer = 0)"
        End If

        Emit(String.Format(Blocks(parola).Apertura, Trim(testa & " " & Parsed.GetNextUntilWord("{"))), riga, False)
        ArrStructurePointer += 1
        ArrStructuresTypes(ArrStructurePointer) = tipo
        ArrStructuresDefin(ArrStructurePointer) = Blocks(parola).Chiusura

        Select Case tipo
            Case EnumStructures.SubInstruction, EnumStructures.FunctionInstruction, EnumStructures.MainInstruction, EnumStructures.GlobalsInstructions
                PreCompilation(ArrStructurePointer, parola)
                insubfunction = (tipo <> EnumStructures.GlobalsInstructions)
        End Select
        Return True
    End Function

    ''' <summary>
    ''' At a "}" an if goes on with else or else if, a try or catch with catch or finally; any other
    ''' block is closed with its closing line.
    ''' </summary>
    Private Sub CloseStructure(ByVal riga As Integer)
        If ArrStructurePointer < 0 Then
            StrLastError = "More } than {"
            Exit Sub
        End If
        Dim tipo As EnumStructures = ArrStructuresTypes(ArrStructurePointer)
        Dim seguito As String = LCase(Parsed.ViewNextWord)

        If tipo = EnumStructures.IfInstruction And seguito = "else" Then
            Parsed.GetNextWord()
            If LCase(Parsed.ViewNextWord) = "if" Then
                Parsed.GetNextWord()
                Emit("ElseIf " & Parsed.GetNextUntilWord("{") & " Then", riga, False)
            Else
                Emit("Else " & Parsed.GetNextUntilWord("{"), riga, False)
                ArrStructuresTypes(ArrStructurePointer) = EnumStructures.ElseInstruction
            End If
        ElseIf (tipo = EnumStructures.TryInstructions Or tipo = EnumStructures.CatchInstructions) And (seguito = "catch" Or seguito = "finally") Then
            Parsed.GetNextWord()
            Emit(StrConv(seguito, VbStrConv.ProperCase) & " " & Parsed.GetNextUntilWord("{"), riga, False)
            ArrStructuresTypes(ArrStructurePointer) = If(seguito = "catch", EnumStructures.CatchInstructions, EnumStructures.FinallyInstructions)
        Else
            ArrStructurePointer -= 1
            Select Case tipo
                Case EnumStructures.SubInstruction, EnumStructures.FunctionInstruction, EnumStructures.MainInstruction
                    insubfunction = False
            End Select
            Emit(ArrStructuresDefin(ArrStructurePointer + 1), riga, False)
        End If
    End Sub

    ''' <summary>
    ''' Appends a line, after a comment with its script line when GenerateComment is on and, for a
    ''' statement inside a sub, after its debug hook. An empty statement still ends the line.
    ''' </summary>
    Private Sub Emit(ByVal testo As String, ByVal riga As Integer, ByVal istruzione As Boolean)
        If testo = "" And Not istruzione Then Exit Sub
        Dim codice As String = If(GenerateComment, "' line " & riga & vbCrLf, "")
        If istruzione And insubfunction Then AddDebug(riga, codice)
        codice &= Trim(testo) & vbCrLf

        If ArrStructurePointer >= 0 AndAlso ArrStructuresTypes(0) = EnumStructures.GlobalsInstructions Then
            StrGlobals &= codice
        Else
            StrCode &= codice
        End If
    End Sub

End Class

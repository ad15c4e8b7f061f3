' Expands a prototype call like a macro. It reports the prototype, reads the parenthesised
' argument list from Parsed, puts the arguments in place of the parameter tokens in the prototype
' body, and appends the re-analyzed result to StrCode.
Partial Public Class ClsInterpreter
    Public Sub fProtoType(prototype As clsPrototype, Vars As Collection, parola As String)
        ConsWrite("Prototype: " + prototype.Name.PadRight(20), 0)
        ConsColor(ConsoleColor.Green)
        ConsWrite(" --> " & gSource_from(gSource_from.Count), 0)
        ConsColor(ConsoleColor.Gray)
        Dim parentpar As Integer = 0

        Dim argument As String = ""
        ' Arguments are split only on commas at depth 1, so "(a, f(b, c))" gives " a" and " f ( b
        ' , c )", and the outer parentheses are dropped.
        While True
            Dim word As String = Parsed.GetNextWord

            If word = "(" Then
                parentpar = parentpar + 1
                If parentpar = 1 Then
                    Continue While
                End If
            End If

            If word = ")" Then
                parentpar = parentpar - 1
                If parentpar = 0 Then
                    Vars.Add(argument)
                    GoTo exiwhi
                End If
            End If

            If word = "," And parentpar <= 1 Then
                Vars.Add(argument)
                argument = ""
            Else
                argument = argument + " " + word
                If Parsed.IsLastWord Then
                    Exit While
                End If
            End If
        End While

        If parentpar > 0 Then
            ConsWrite("Prototype Error: Phase 1 !!", 0)
        End If
exiwhi:
        ' Missing arguments are padded with empty strings so every parameter position has a value.
        If Vars.Count < prototype.CollVars.Count Then
            For l = 0 To prototype.CollVars.Count - Vars.Count
                Vars.Add("")
            Next
        End If

        prototype.CollValues = Vars

        Dim linecode As String = ""

        Dim index As Integer = 0

        Dim bodyParser As New ClsParser
        bodyParser.IIParse(prototype.StrCode)

        Do
            Dim word As String = bodyParser.GetNextWord

            index = 0

            ' A body token that equals a parameter name is replaced by the argument at the same
            ' 1-based position; other tokens pass through unchanged.
            For Each x As String In prototype.CollVars
                index = index + 1
                If x = word Then
                    word = prototype.CollValues(index)
                    Exit For
                End If
            Next

            linecode = linecode + " " + word + " "

            If bodyParser.IsLastWord Then
                Exit Do
            End If
        Loop

        If parentpar > 0 Then
            ConsWrite("Prototype Error: Phase 2!!", 0)
        End If

        ' A semicolon ends the expanded text before it is re-analyzed, and trailing line breaks
        ' are removed before it is appended.
        StrCode = StrCode + " " + RemoveLastCrLf(ReAnalyze(linecode + ";")) + " "
    End Sub
End Class

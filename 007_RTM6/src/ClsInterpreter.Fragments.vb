' Runs the interpreter again on pieces of code. ReAnalyze parses a fragment with a fresh parser
' and interpreter, turns comment generation off, and returns that interpreter's StrCode.
' GetConstOrVariable collects the tokens of one brace block from the caller's parser and passes
' them through ReAnalyze.
Partial Public Class ClsInterpreter
    Public Function ReAnalyze(fragment As String) As String
        Dim parser As New ClsParser
        parser.IIParse(fragment)

        Dim interpreter As New ClsInterpreter
        interpreter.Parsed = parser
        interpreter.GenerateComment = False
        interpreter.Analyze(0, False)

        Return interpreter.StrCode

    End Function


    Public Function GetConstOrVariable(iparsed As ClsParser) As String
        Dim par As String
        Dim words As String = ""
        Dim parentpar As Integer = 0

        While Not iparsed.IsLastWord
            par = iparsed.GetNextWord
            ' Only the outermost braces are dropped and nested ones are kept, so "{ a { b } }"
            ' collects " a { b }".
            If par = "{" Then
                parentpar = parentpar + 1
                If parentpar = 1 Then
                    Continue While
                End If
            End If

            If par = "}" Then
                parentpar = parentpar - 1
                If parentpar = 0 Then
                    Exit While
                End If
            End If

            words = words + " " + par

        End While

        words = Trim(ReAnalyze(words))
        Return words
    End Function
End Class

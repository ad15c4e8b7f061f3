Public Class ClsParser
    Public Property Source As String = ""
    Public Property SourceType As Integer = 0
    Private OriginalSource As String = ""
    ''' <summary>
    ''' Starts at 1 so text before the first line break belongs to row 1; AddInstruction stores its
    ''' value at the moment an instruction closes.
    ''' </summary>
    Public contaCRLF As Integer = 1
    Public CollInstructions As New Collection
    Public InstructionPointer As Integer = 0
    Public CollWords As New Collection
    Public WordPointer As Integer = 0
    ''' <summary>
    ''' Count of LFs seen so far by IIParse, reset to 0 there; AddWord copies it into CollPosWords.
    ''' </summary>
    Public contaCRII As Integer = 0
    ''' <summary>
    ''' Parallel to CollWords: item N holds the LF count before word N.
    ''' </summary>
    Public CollPosWords As New Collection
    Public StrLastError As String = ""
    Sub New()
    End Sub
    ''' <summary>
    ''' SrcType 0 treats Source as a file path and 1 as the code itself. On a read error, Nothing,
    ''' or another type, the message goes to StrLastError and IParse is not run, so CollInstructions
    ''' stays empty.
    ''' </summary>
    Sub New(ByVal Source As String, ByVal SrcType As Integer)
        Select Case SrcType
            Case 0
                Try
                    OriginalSource = System.IO.File.ReadAllText(Source)
                Catch ex As Exception
                    StrLastError = ex.Message.ToString
                    Exit Sub
                End Try

                IParse()
            Case 1
                If IsNothing(Source) Then
                    StrLastError = "Source is nothing"
                    Exit Sub
                End If

                OriginalSource = Source
                IParse()
            Case Else
                StrLastError = "Source Type must be 0 for file or 1 for direct code."
                Exit Sub
        End Select
    End Sub

    ''' <summary>
    ''' Walks OriginalSource one character at a time, building CharBuffer until a terminator at
    ''' brace depth 0. Example: "a=1; if (x) { b; }" gives "a=1" and " if (x) { b;  }"; the inner
    ''' ";" does not split because the depth is 1 there. Text after the last terminator is not
    ''' added.
    ''' </summary>
    Public Sub IParse()
        Dim InString As Boolean = False
        Dim InChar As Boolean = False
        Dim SlashStar As Boolean = False
        Dim InRemark As Boolean = False
        Dim BraceDepth As Integer = 0
        Dim CharBuffer As String = ""
        CollInstructions.Clear()
        Dim ShadowPointer As Integer = 0

        For ShadowPointer = 1 To Len(OriginalSource)
            Dim SrcChar As String = Mid(OriginalSource, ShadowPointer, 1)
            ' Characters below code 14, such as tab, CR and LF, stand as a space in the instruction
            ' text (after a held "/"), so the words on either side stay apart.
            If Asc(SrcChar) < 14 Then
                If SrcChar = vbLf Then contaCRLF += 1
                ' A "/" held in SlashStar is emitted before the space, since the line break shows
                ' it did not open a remark.
                If Not InRemark Then CharBuffer += If(SlashStar, "/ ", " ") : SlashStar = False
            Else
                ' Inside a remark, "*" arms SlashStar so that a following "/" closes the remark.
                If SrcChar = "*" And InRemark Then SlashStar = True
                If SrcChar = "/" And SlashStar And InRemark Then
                    SlashStar = False
                    InRemark = False
                Else

                    If Not InRemark Then


                        ' A held "/" followed by "*" opens a remark; neither character reaches
                        ' CharBuffer.
                        If SrcChar = "*" And SlashStar Then
                            InRemark = True
                            SlashStar = False
                        Else
                            ' The held "/" turned out to be plain text, so it is written before
                            ' the current character.
                            If SlashStar Then
                                CharBuffer += "/"
                                SlashStar = False
                            End If

                            Select Case SrcChar
                                Case vbCr
                                    contaCRLF += 1
                                Case "{"
                                    ' Braces inside string or char literals do not change the
                                    ' depth.
                                    If Not (InString Or InChar) Then BraceDepth += 1
                                Case "}"
                                    If Not (InString Or InChar) Then
                                        BraceDepth -= 1
                                        If BraceDepth = 0 Then
                                            ' The closing "}" is added here with a leading space,
                                            ' and Continue For stops it being appended a second
                                            ' time.
                                            AddInstruction(CharBuffer & " }")
                                            CharBuffer = ""
                                            Continue For
                                        ElseIf BraceDepth < 0 Then
                                            StrLastError = "More } than {"
                                            BraceDepth = 0
                                        End If
                                    End If
                                Case "/"
                                    ' "/" is held back until the next character shows whether it
                                    ' starts a remark.
                                    SlashStar = True
                                    Continue For
                                Case ";"
                                    If Not (InString Or InChar) Then
                                        If BraceDepth = 0 Then
                                            AddInstruction(CharBuffer)
                                            CharBuffer = ""
                                            Continue For
                                        End If
                                    End If
                                ' Each double quote toggles string mode unless a char literal is
                                ' open, and the reverse for a single quote, so each can appear
                                ' inside the other.
                                Case """"
                                    If Not InChar Then InString = Not InString
                                Case "'"
                                    If Not InString Then InChar = Not InChar
                            End Select

                            CharBuffer += SrcChar

                        End If
                    End If
                End If
            End If
        Next


    End Sub
    Public Sub AddInstruction(ByVal istruzione As String)
        CollInstructions.Add(New ParserInstruction(contaCRLF, istruzione))
    End Sub
    ''' <summary>
    ''' True when the pointer sits on the last instruction, and also when both pointer and count are
    ''' 0.
    ''' </summary>
    Public Function IsLastInstruction() As Boolean
        IsLastInstruction = If(InstructionPointer = CollInstructions.Count, True, False)
    End Function

    ''' <summary>
    ''' Moves forward one and returns that instruction's text; past the end the pointer is held at
    ''' Count and an empty string is returned.
    ''' </summary>
    Public Function GetNextInstruction() As String
        GetNextInstruction = ""
        InstructionPointer += 1
        If CollInstructions.Count < InstructionPointer Then
            StrLastError = "No more instructions to retrieve."
            InstructionPointer = CollInstructions.Count
        Else
            GetNextInstruction = DirectCast(CollInstructions.Item(InstructionPointer), ParserInstruction).SourceLine
        End If
    End Function
    ''' <summary>
    ''' Moves back one; below 1 the pointer is held at 0 so the next GetNextInstruction returns the
    ''' first item.
    ''' </summary>
    Public Function GetPreviuousInstruction() As String
        GetPreviuousInstruction = ""
        InstructionPointer -= 1
        If InstructionPointer < 1 Then
            StrLastError = "No more instructions to retrieve."
            InstructionPointer = 0
        Else
            GetPreviuousInstruction = DirectCast(CollInstructions.Item(InstructionPointer), ParserInstruction).SourceLine
        End If
    End Function
    Public Function GetFirstInstruction() As String
        GetFirstInstruction = ""
        If CollInstructions.Count > 0 Then
            InstructionPointer = 1
            GetFirstInstruction = DirectCast(CollInstructions.Item(InstructionPointer), ParserInstruction).SourceLine
        Else
            StrLastError = "No Instructions to retrieve."
        End If
    End Function
    ''' <summary>
    ''' Tokenizes StrCodice into CollWords. Operators and punctuation become single words, spaces
    ''' separate words, and a string or char literal stays one word with its quotes. Example: "a =
    ''' b+1;" gives a, =, b, +, 1, ;.
    ''' </summary>
    Public Sub IIParse(ByVal StrCodice As String)
        Dim InString As Boolean = False
        Dim InChar As Boolean = False
        Dim InBuild As Boolean = False
        Dim InRemark As Boolean = False
        Dim StrBuffer As String = ""

        CollWords.Clear()
        CollPosWords.Clear()
        contaCRII = 0

        Dim Xptr As Integer = 0
        For Xptr = 1 To Len(StrCodice)
            Dim StrChar = Mid(StrCodice, Xptr, 1)
            ' LF is counted before it becomes a space, so each word's position is the number of
            ' LFs seen before it.
            If StrChar = vbLf Then contaCRII += 1
            If Asc(StrChar) < 14 Then StrChar = " "

            If InRemark And StrChar <> "*" And StrChar <> "/" Then Continue For
            If (InRemark And (StrChar = "*" Or StrChar = "/")) Or Not InRemark Then
                Select Case StrChar
                    Case "+", "-", "*", "/", "\", "=", "(", "[", ")", "]", "{", "}", ";", ",", " ", """", "'"
                        If InRemark Then
                            If StrChar = "*" And Mid(StrCodice, Xptr + 1, 1) = "/" Then
                                InRemark = False
                                Xptr += 1
                            End If
                            Continue For
                        End If
                        If Not InString And Not InChar Then
                            If StrChar = "/" And Mid(StrCodice, Xptr + 1, 1) = "*" Then
                                InRemark = True
                                Continue For
                            End If
                        End If
                        Select Case StrChar
                            Case "+", "-", "*", "/", "\", "=", "(", "[", ")", "]", "{", "}", ";", ","
                                ' Outside literals, the pending word is flushed before the
                                ' operator is stored as its own word; inside literals the
                                ' character falls through to the buffer.
                                If Not InString And Not InChar Then
                                    If StrBuffer <> "" Then AddWord(StrBuffer)
                                    AddWord(StrChar)
                                    StrBuffer = ""
                                    InBuild = False
                                    Continue For
                                End If
                            Case " "
                                ' A space ends a word only outside literals; a space with no word
                                ' in progress is dropped, so runs of spaces give no empty words.
                                If InBuild And Not InString And Not InChar Then
                                    AddWord(StrBuffer)
                                    StrBuffer = ""
                                    InBuild = False
                                    Continue For
                                End If
                                If Not InBuild Then Continue For
                            Case """"
                                ' The closing quote is kept on the word, so the literal keeps both
                                ' quotes.
                                If InString Then
                                    InBuild = False
                                    InString = False
                                    AddWord(StrBuffer & StrChar)
                                    StrBuffer = ""
                                    Continue For
                                ElseIf Not InChar Then
                                    InString = True
                                    InBuild = True
                                End If
                            Case "'"
                                If InChar Then
                                    InBuild = False
                                    InChar = False
                                    AddWord(StrBuffer & StrChar)
                                    StrBuffer = ""
                                    Continue For
                                ElseIf Not InString Then
                                    InChar = True
                                    InBuild = True
                                End If
                        End Select
                    Case Else
                        InBuild = True
                End Select
            End If
            StrBuffer += StrChar

        Next
        ' The last word needs no separator after it to be stored.
        If StrBuffer <> "" Then

            AddWord(StrBuffer)
        End If
    End Sub

    Public Sub AddWord(ByVal parola As String)
        ' Matched case-insensitively and stored in upper case, so later comparisons of this word
        ' do not depend on how it was typed.
        If UCase(parola) = "QBEDATA" Then parola = UCase(parola)
        CollWords.Add(parola)
        CollPosWords.Add(contaCRII)
    End Sub

    Public Function IsLastWord() As Boolean
        ' True when the pointer is on the last word, or when there are no words and the pointer is
        ' 0.
        IsLastWord = If(WordPointer = CollWords.Count, True, False)
    End Function

    Public Function GetNextWord() As String
        GetNextWord = ""
        WordPointer += 1
        If CollWords.Count < WordPointer Then
            StrLastError = "No more words to retrieve."
            WordPointer = CollWords.Count
        Else
            GetNextWord = CollWords.Item(WordPointer)
        End If
    End Function
    ''' <summary>
    ''' Returns the word under the pointer without moving it; a pointer past the end is pulled back
    ''' to Count.
    ''' </summary>
    Public Function GetCurrentWord() As String
        GetCurrentWord = ""

        If CollWords.Count < WordPointer Then
            StrLastError = "No more words to retrieve."
            WordPointer = CollWords.Count
        Else
            GetCurrentWord = CollWords.Item(WordPointer)
        End If
    End Function
    ''' <summary>
    ''' Advances, joining words with CharSeparation, until a word equal to any pipe-separated entry,
    ''' ignoring case. The pointer is left on the stop word, which is not included. Example: words
    ''' a, b, THEN, c from 0 with "then|else" return "a b" with the pointer at 3.
    ''' </summary>
    Public Function GetNextUntilWord(ByVal PipeSeparated As String, Optional ByVal CharSeparation As String = " ") As String

        GetNextUntilWord = ""
        Dim ArParserWords As String() = Split(PipeSeparated, "|")

        Do
            WordPointer += 1
            If CollWords.Count < WordPointer Then
                StrLastError = "No more words to retrieve."
                WordPointer = CollWords.Count
                Exit Do
            End If
            For ShPtr As Integer = 0 To UBound(ArParserWords)
                If UCase(ArParserWords(ShPtr)) = UCase(CollWords.Item(WordPointer)) Then
                    Exit Do
                End If
            Next
            GetNextUntilWord += If(GetNextUntilWord = "", "", CharSeparation) & CollWords.Item(WordPointer)

        Loop

    End Function

    ''' <summary>
    ''' Like GetNextUntilWord, but ParsCount is the caller's starting brace depth. Stop words count
    ''' only below depth 2, and the pointer steps back so the next GetNextWord returns the stop
    ''' word. Example: depth 1, words x { y ; } ; with stop ";" returns "x { y ; }", because the
    ''' inner ";" is seen at depth 2.
    ''' </summary>
    Public Function GetNextUntilWordZ(ByVal PipeSeparated As String, ByVal ParsCount As Integer, Optional ByVal CharSeparation As String = " ") As String

        GetNextUntilWordZ = ""
        Dim ArParserWords As String() = Split(PipeSeparated, "|")

        Do
            WordPointer += 1
            If CollWords.Count < WordPointer Then
                StrLastError = "No more words to retrieve."
                WordPointer = CollWords.Count
                Exit Do
            End If
            If CollWords.Item(WordPointer) = "{" Then ParsCount += 1
            If CollWords.Item(WordPointer) = "}" Then
                ParsCount -= 1
                ' A "}" that drops below depth 1 ends the scan unconsumed, so the caller reads it
                ' next.
                If ParsCount < 1 Then
                    WordPointer -= 1
                    Exit Do
                End If

            End If
            If ParsCount < 2 Then
                For ShPtr As Integer = 0 To UBound(ArParserWords)
                    If UCase(ArParserWords(ShPtr)) = UCase(CollWords.Item(WordPointer)) Then
                        WordPointer -= 1
                        Exit Do
                    End If
                Next
            End If
            GetNextUntilWordZ += If(GetNextUntilWordZ = "", "", CharSeparation) & CollWords.Item(WordPointer)

        Loop

    End Function

    ''' <summary>
    ''' Peeks at the following word without moving the pointer.
    ''' </summary>
    Public Function ViewNextWord() As String
        ViewNextWord = ""
        If CollWords.Count < WordPointer + 1 Then
            StrLastError = "No more words to retrieve."
        Else
            ViewNextWord = CollWords.Item(WordPointer + 1)
        End If
    End Function

    ''' <summary>
    ''' Moves back one; below 1 the pointer is held at 0.
    ''' </summary>
    Public Function GetPreviuousWord() As String
        GetPreviuousWord = ""
        WordPointer -= 1
        If WordPointer < 1 Then
            StrLastError = "No more words to retrieve."
            WordPointer = 0
        Else
            GetPreviuousWord = CollWords.Item(WordPointer)
        End If
    End Function
    Public Function ViewPreviousWord() As String
        ViewPreviousWord = ""
        ' Needs the pointer at 2 or more, since it reads the item before the current one without
        ' moving.
        If WordPointer < 2 Then
            StrLastError = "No more words to retrieve."
        Else
            ViewPreviousWord = CollWords.Item(WordPointer - 1)
        End If
    End Function
    ''' <summary>
    ''' Resets the pointer to 1, so later GetNextWord calls continue from the second word.
    ''' </summary>
    Public Function GetFirstWord() As String
        GetFirstWord = ""
        If CollWords.Count > 0 Then
            WordPointer = 1
            GetFirstWord = CollWords.Item(WordPointer)
        Else
            StrLastError = "No Words to retrieve."
        End If
    End Function
End Class
''' <summary>
''' One instruction from IParse: its text and the LF count, starting at 1, at the character that
''' closed it.
''' </summary>
Public Class ParserInstruction
    Public Sub New(ByVal Rnumber As Integer, ByVal SLine As String)
        RowNumber = Rnumber
        SourceLine = SLine
    End Sub
    Public Property RowNumber As Integer
    Public Property SourceLine As String
End Class

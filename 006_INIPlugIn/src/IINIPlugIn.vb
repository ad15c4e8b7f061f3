''' <summary>
''' Loads an INI file into a fixed table and looks up values by section and key. ReadINI must run
''' first: it fills rows 1 to LEN_INI of array_INI with section, key and value, and marks row 0 so
''' getINI can tell a load happened. getINI scans the rows and returns NOTFOUND when nothing
''' matches.
''' </summary>
Public Class IINIPlugIn
    Public PlugInDescription As String = "INI Files PlugIn (Old-style)."
    Public NOTFOUND As String = ""
    Public LEN_INI As Integer = 500
    Public array_INI(LEN_INI, 2) As String
    Public LEN_INI_2 As Integer = 500
    Public array_INI_2(LEN_INI_2, 2) As String
    Public NoTaskBar As Boolean = False

    Public Function ReadINI(ByVal nome_file As String) As Boolean
        Dim load As Boolean = False
        ' Row 0 holds no entry; its first cell is the loaded marker that getINI checks.
        array_INI(0, 0) = "!"
        Dim strLine, section As String
        Dim cont, i As Integer
        Dim str() As String
        For cont = 1 To LEN_INI
            array_INI(cont, 0) = ""
            array_INI(cont, 1) = ""
            array_INI(cont, 2) = ""
        Next
        Try
            FileOpen(1, nome_file, OpenMode.Input)
            load = True
        Catch ex As Exception
            Exit Function
        End Try
        strLine = ""
        section = ""
        cont = 0
        Do Until EOF(1) = True
            Try
                strLine = LineInput(1)
            Catch ex As Exception
                Exit Do
            End Try
            If strLine.Trim = "" Then
            ElseIf Mid(strLine.Trim, 1, 1) = ";" Then
            ElseIf Mid(strLine.Trim, 1, 1) = "[" Then
                ' A header "[Main]" gives section "Main"; keys that come before any header get an
                ' empty section.
                section = Mid(strLine.Trim, 2, Len(strLine.Trim) - 2)
            Else
                ' The line "a = b=c" gives key "a", and rejoining the trimmed pieces gives value
                ' "b=c".
                str = Split(strLine, "=")
                cont = cont + 1
                ' Reading stops at the first entry past LEN_INI, and the rows already filled are
                ' kept.
                If cont > LEN_INI Then
                    MsgBox("ATTENZIONE: SUPERATA CAPACITA' .ini")
                    Exit Do
                End If
                array_INI(cont, 0) = Trim(section)
                array_INI(cont, 1) = Trim(str(0))
                For i = 1 To str.Length - 1
                    If array_INI(cont, 2) = "" Then
                        array_INI(cont, 2) = Trim(str(i))
                    Else
                        array_INI(cont, 2) &= "=" & Trim(str(i))
                    End If
                Next
            End If
        Loop
        FileClose(1)
        Return load
    End Function

    Public Function getINI(ByVal sezione As String, ByVal variabile As String) As String
        Dim ris As String = NOTFOUND
        If array_INI(0, 0) = "" Then
            MsgBox("Ini File not loaded. [ReadINI]")
        Else
            For count As Integer = 1 To LEN_INI
                ' Matching ignores case, and the first matching row wins, so a repeated key keeps
                ' its earliest value.
                If (UCase(sezione.Trim) = UCase(array_INI(count, 0)) And UCase(variabile.Trim) = UCase(array_INI(count, 1))) Then
                    ris = array_INI(count, 2)
                    Exit For
                End If
            Next
        End If
        Return ris
    End Function

End Class

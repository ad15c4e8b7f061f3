' Stand-in for SQL Server for this project's runtime: a TDS listener that hands the statements to SQLite.
' This file turns the T-SQL that the applications and their schemas use into SQLite's dialect.
' @Par names, [brackets], LIKE and the rest pass unchanged: SQLite takes them as they are.

Public Module TSql
    Private Const Ic As RegexOptions = RegexOptions.IgnoreCase

    ''' <summary>Translates outside string literals: + beside a string literal into ||, N'x' into 'x',
    ''' ISNULL into IFNULL, GETDATE() into the local time, an IDENTITY column into INTEGER PRIMARY KEY
    ''' AUTOINCREMENT, (max) and CLUSTERED away, and SELECT TOP n into LIMIT n.</summary>
    Public Function Translate(ByVal sql As String) As String
        ' Even indexes hold code, odd ones the string literals between them.
        Dim parts = Regex.Split(sql, "('(?:[^']|'')*')")
        For i = 0 To parts.Length - 1 Step 2
            Dim code = parts(i)
            If i + 1 < parts.Length Then
                code = Regex.Replace(code, "(?<![\w@])N$", "", Ic)
                code = Regex.Replace(code, "\+(\s*)$", "||$1")
            End If
            If i > 0 Then code = Regex.Replace(code, "^(\s*)\+", "$1||")
            code = Regex.Replace(code, "\bISNULL\s*\(", "IFNULL(", Ic)
            code = Regex.Replace(code, "\bGETDATE\s*\(\s*\)", "datetime('now','localtime')", Ic)
            code = Regex.Replace(code, "\s+(NON)?CLUSTERED\b", "", Ic)
            code = Regex.Replace(code, "\b(INT|INTEGER|BIGINT)\s+IDENTITY\s*(\(\s*\d+\s*,\s*\d+\s*\))?(\s+NOT\s+NULL)?(\s+PRIMARY\s+KEY)?", "INTEGER PRIMARY KEY AUTOINCREMENT$3", Ic)
            code = Regex.Replace(code, "\(\s*max\s*\)", "", Ic)
            parts(i) = code
        Next
        sql = String.Concat(parts)
        Dim top = Regex.Match(sql, "^(\s*SELECT\s+(DISTINCT\s+)?)TOP\s*\(?\s*(\d+)\s*\)?", Ic)
        If top.Success Then sql = top.Groups(1).Value & sql.Substring(top.Length).TrimEnd().TrimEnd(";"c) & " LIMIT " & top.Groups(3).Value
        Return sql
    End Function
End Module

' Runs a caller-supplied SQL statement against the shared DB connection with one bound parameter
' and returns a single value, substituting a type-based default when nothing comes back. Each call
' waits for ticket 2 before touching DB, and sets SQL state and parameter-adding flags on
' InternalReflection around its work. __ISqlOperator4 and __ISqlOperator5 read a scalar through
' ExecuteScalar and Get_Value, while __ISqlOperator6 goes through ExecuteQuery instead. Errors are
' shown in a message box and not raised, so callers only ever see a value or its default.
Option Strict Off
Option Explicit On

Partial Public Class documental

    Public Shared Function __ISqlOperator4(ByVal __SqlType As String, ByVal __SqlInstr As String, ByVal ParamsValues() As Object) As Object
        Dim SqlExecResult As Object = Nothing
        ' Blocks until it is this caller's turn on ticket 2. The completion call after the Try has
        ' to be reached, or later callers waiting on the same ticket would stay blocked.
        InternalReflection.RT_WaitForMyTurnTicketStacker(2)
        InternalReflection.AutoCloseNewSql("DB")
        Dim FuncRetValue As Integer = 0
        InternalReflection.SetSQLState(True)
        Try
            Dim wasOpened As Boolean = True
            If DB.State <> ConnectionState.Open Then
                DB.Open()
                wasOpened = False
            End If
            ' SqlComm is typed Object, so CommandText and Connection are set through late binding,
            ' which works only because Option Strict is Off.
            Dim SqlComm As Object
            wasOpened = True
            SqlComm = DB.CreateCommand
            SqlComm.CommandText = __SqlInstr
            SqlComm.Connection = DB
            ' This flag brackets AddParameter. If AddParameter throws, the False call below is
            ' skipped and the flag stays set.
            InternalReflection.Setinaddparameter(True)
            ' Only the first element is bound, as @Par1. An empty array throws here, and the Catch
            ' below shows it and turns that into the default result.
            InternalReflection.AddParameter(SqlComm, "@Par1", ParamsValues(0), "Microsoft")
            InternalReflection.Setinaddparameter(False)
            ' The raw scalar passes through Get_Value before it is stored, and FuncRetValue goes
            ' to ExecuteScalar together with the command.
            SqlExecResult = InternalReflection.Get_Value(InternalReflection.ExecuteScalar("DB", SqlComm, FuncRetValue))
            If (wasOpened = False) Then DB.Close()
        Catch ex As Exception
            ' The message box waits for the user to dismiss it, and ticket 2 is still held until
            ' then.
            MsgBox(ex.Message.ToString)
        End Try
        ' This always runs, because the Catch shows every exception and does not rethrow. Any
        ' failure in the Try ends up as the default value; ticket 2 is released on every path.
        InternalReflection.SetSQLState(False)
        InternalReflection.RT_TurnTicketStackerCompleted(2)
        ' VarType Null catches a DBNull value, and IsNothing catches a call that failed or
        ' produced nothing. For example, "decimal" is upper-cased to "DECIMAL" and yields an
        ' Integer 0.
        If VarType(SqlExecResult) = VariantType.Null OrElse IsNothing(SqlExecResult) Then
            Select Case UCase(__SqlType)
                Case "INTEGER", "DECIMAL"
                    SqlExecResult = 0
                Case "DATE", "DATETIME"
                    SqlExecResult = New Date(1800, 1, 1)
                Case "STRING"
                    SqlExecResult = ""
                ' IMAGE and any unlisted type both fall back to Nothing, so callers of those types
                ' must handle Nothing themselves.
                Case "IMAGE"
                    SqlExecResult = Nothing
                Case Else
                    SqlExecResult = Nothing
            End Select
        End If
        Return SqlExecResult
    End Function

    Public Shared Function __ISqlOperator5(ByVal __SqlType As String, ByVal __SqlInstr As String, ByVal ParamsValues() As Object) As Object
        Dim SqlExecResult As Object = Nothing
        InternalReflection.RT_WaitForMyTurnTicketStacker(2)
        InternalReflection.AutoCloseNewSql("DB")
        Dim FuncRetValue As Integer = 0
        InternalReflection.SetSQLState(True)
        Try
            Dim wasOpened As Boolean = True
            If DB.State <> ConnectionState.Open Then
                DB.Open()
                wasOpened = False
            End If
            Dim SqlComm As Object
            wasOpened = True
            SqlComm = DB.CreateCommand
            SqlComm.CommandText = __SqlInstr
            SqlComm.Connection = DB
            InternalReflection.Setinaddparameter(True)
            InternalReflection.AddParameter(SqlComm, "@Par1", ParamsValues(0), "Microsoft")
            InternalReflection.Setinaddparameter(False)
            SqlExecResult = InternalReflection.Get_Value(InternalReflection.ExecuteScalar("DB", SqlComm, FuncRetValue))
            If (wasOpened = False) Then DB.Close()
        Catch ex As Exception
            MsgBox(ex.Message.ToString)
        End Try
        InternalReflection.SetSQLState(False)
        InternalReflection.RT_TurnTicketStackerCompleted(2)
        If VarType(SqlExecResult) = VariantType.Null OrElse IsNothing(SqlExecResult) Then
            Select Case UCase(__SqlType)
                Case "INTEGER", "DECIMAL"
                    SqlExecResult = 0
                Case "DATE", "DATETIME"
                    SqlExecResult = New Date(1800, 1, 1)
                Case "STRING"
                    SqlExecResult = ""
                Case "IMAGE"
                    SqlExecResult = Nothing
                Case Else
                    SqlExecResult = Nothing
            End Select
        End If
        Return SqlExecResult
    End Function

    ''' <summary>
    ''' Differs from the other two only in how it executes. ExecuteQuery receives SqlExecResult as
    ''' an argument and its return goes to FuncRetValue, so this method returns whatever
    ''' SqlExecResult holds afterwards, with the same defaults.
    ''' </summary>
    Public Shared Function __ISqlOperator6(ByVal __SqlType As String, ByVal __SqlInstr As String, ByVal ParamsValues() As Object) As Object
        Dim SqlExecResult As Object = Nothing
        InternalReflection.RT_WaitForMyTurnTicketStacker(2)
        InternalReflection.AutoCloseNewSql("DB")
        Dim FuncRetValue As Integer = 0
        InternalReflection.SetSQLState(True)
        Try
            Dim wasOpened As Boolean = True
            If DB.State <> ConnectionState.Open Then
                DB.Open()
                wasOpened = False
            End If
            Dim SqlComm As Object
            wasOpened = True
            SqlComm = DB.CreateCommand
            SqlComm.CommandText = __SqlInstr
            SqlComm.Connection = DB
            InternalReflection.Setinaddparameter(True)
            InternalReflection.AddParameter(SqlComm, "@Par1", ParamsValues(0), "Microsoft")
            InternalReflection.Setinaddparameter(False)
            FuncRetValue = InternalReflection.ExecuteQuery("DB", SqlComm, SqlExecResult)
            If (wasOpened = False) Then DB.Close()
        Catch ex As Exception
            MsgBox(ex.Message.ToString)
        End Try
        InternalReflection.SetSQLState(False)
        InternalReflection.RT_TurnTicketStackerCompleted(2)
        If VarType(SqlExecResult) = VariantType.Null OrElse IsNothing(SqlExecResult) Then
            Select Case UCase(__SqlType)
                Case "INTEGER", "DECIMAL"
                    SqlExecResult = 0
                Case "DATE", "DATETIME"
                    SqlExecResult = New Date(1800, 1, 1)
                Case "STRING"
                    SqlExecResult = ""
                Case "IMAGE"
                    SqlExecResult = Nothing
                Case Else
                    SqlExecResult = Nothing
            End Select
        End If
        Return SqlExecResult
    End Function
End Class

' Runs one-parameter SQL commands against the shared DB connection and turns empty results into
' typed defaults. Each function waits on ticket stacker 2 and flags SQL activity through
' InternalReflection. It then opens DB if needed, binds ParamsValues(0) as @Par1 and runs the
' command, then clears the flag and the ticket before mapping a null result by the type name in
' __SqlType. __ISqlOperator7 goes through ExecuteQuery, while __ISqlOperator8 and __ISqlOperator9
' share one body that reads a single value through ExecuteScalar and Get_Value. Exceptions are
' shown in a message box rather than thrown, so callers get the default value instead.
Partial Public Class documental


#Region "Funciones de usuario"

    ''' <summary>
    ''' Only the first element of ParamsValues is used. An empty or Nothing array raises an error
    ''' inside the Try, which is shown in a message box, and the call then returns the default for
    ''' __SqlType.
    ''' </summary>
    Public Shared Function __ISqlOperator7(ByVal __SqlType As String, ByVal __SqlInstr As String, ByVal ParamsValues() As Object) As Object
        Dim r_Result As Object = Nothing
        ' The wait on ticket 2 is paired with RT_TurnTicketStackerCompleted(2) after the Try
        ' block, and the Catch absorbs every exception, so a call that gets past the wait reaches
        ' that completion.
        InternalReflection.RT_WaitForMyTurnTicketStacker(2)
        InternalReflection.AutoCloseNewSql("DB")
        Dim sql_result As Integer = 0
        InternalReflection.SetSQLState(True)
        Try
            Dim b_open As Boolean = True
            ' The connection is opened only when its state is not Open; a connection that is
            ' already open is reused as it is.
            If DB.State <> ConnectionState.Open Then
                DB.Open()
                b_open = False
            End If
            b_open = True
            Dim cmd_sql As Object = DB.CreateCommand
            cmd_sql.CommandText = __SqlInstr
            cmd_sql.Connection = DB
            ' The parameter is bound between Setinaddparameter(True) and Setinaddparameter(False),
            ' so that flag is set only while @Par1 is added.
            InternalReflection.Setinaddparameter(True)
            InternalReflection.AddParameter(cmd_sql, "@Par1", ParamsValues(0), "Microsoft")
            InternalReflection.Setinaddparameter(False)
            ' Unlike the other two functions, this one hands r_Result to ExecuteQuery, and the
            ' integer that ExecuteQuery returns is kept in sql_result.
            sql_result = InternalReflection.ExecuteQuery("DB", cmd_sql, r_Result)
            If Not b_open Then
                DB.Close()
            End If
        Catch exc As Exception
            MsgBox(exc.Message.ToString)
        End Try
        ' The reset comes after the Try block, so the SQL state is cleared whether the command
        ' succeeded or an exception was caught.
        InternalReflection.SetSQLState(False)
        InternalReflection.RT_TurnTicketStackerCompleted(2)
        ' VarType Null matches a database null, and IsNothing matches a missing value; either one
        ' triggers the type-based default.
        If VarType(r_Result) = VariantType.Null Or IsNothing(r_Result) Then
            ' UCase makes the match case-insensitive. For example, "decimal" with a null result
            ' yields 0, which is an Integer rather than a Decimal, and "datetime" yields 1 January
            ' 1800.
            Select Case UCase(__SqlType)
                Case "INTEGER", "DECIMAL"
                    r_Result = 0
                Case "DATE", "DATETIME"
                    r_Result = New Date(1800, 1, 1)
                Case "STRING"
                    r_Result = ""
                Case "IMAGE"
                    ' "IMAGE" and any unlisted type name both leave the result as Nothing.
                    r_Result = Nothing
                Case Else
                    r_Result = Nothing
            End Select
        End If
        Return r_Result
    End Function
    ''' <summary>
    ''' Follows the same steps and defaults as __ISqlOperator7, except that it reads one scalar
    ''' value instead of going through ExecuteQuery.
    ''' </summary>
    Public Shared Function __ISqlOperator8(ByVal __SqlType As String, ByVal __SqlInstr As String, ByVal ParamsValues() As Object) As Object
        Dim r_Result As Object = Nothing
        InternalReflection.RT_WaitForMyTurnTicketStacker(2)
        InternalReflection.AutoCloseNewSql("DB")
        Dim sql_result As Integer = 0
        InternalReflection.SetSQLState(True)
        Try
            Dim b_open As Boolean = True
            If DB.State <> ConnectionState.Open Then
                DB.Open()
                b_open = False
            End If
            b_open = True
            Dim cmd_sql As Object = DB.CreateCommand
            cmd_sql.CommandText = __SqlInstr
            cmd_sql.Connection = DB
            InternalReflection.Setinaddparameter(True)
            InternalReflection.AddParameter(cmd_sql, "@Par1", ParamsValues(0), "Microsoft")
            InternalReflection.Setinaddparameter(False)
            ' sql_result is passed to ExecuteScalar, and its return goes through Get_Value before
            ' the null check below.
            r_Result = InternalReflection.Get_Value(InternalReflection.ExecuteScalar("DB", cmd_sql, sql_result))
            If Not b_open Then
                DB.Close()
            End If
        Catch exc As Exception
            MsgBox(exc.Message.ToString)
        End Try
        InternalReflection.SetSQLState(False)
        InternalReflection.RT_TurnTicketStackerCompleted(2)
        If VarType(r_Result) = VariantType.Null Or IsNothing(r_Result) Then
            Select Case UCase(__SqlType)
                Case "INTEGER", "DECIMAL"
                    r_Result = 0
                Case "DATE", "DATETIME"
                    r_Result = New Date(1800, 1, 1)
                Case "STRING"
                    r_Result = ""
                Case "IMAGE"
                    r_Result = Nothing
                Case Else
                    r_Result = Nothing
            End Select
        End If
        Return r_Result
    End Function
    ''' <summary>
    ''' Its body matches __ISqlOperator8 line for line, including the ExecuteScalar read and the
    ''' defaults, so any change to one bears on the other.
    ''' </summary>
    Public Shared Function __ISqlOperator9(ByVal __SqlType As String, ByVal __SqlInstr As String, ByVal ParamsValues() As Object) As Object
        Dim r_Result As Object = Nothing
        InternalReflection.RT_WaitForMyTurnTicketStacker(2)
        InternalReflection.AutoCloseNewSql("DB")
        Dim sql_result As Integer = 0
        InternalReflection.SetSQLState(True)
        Try
            Dim b_open As Boolean = True
            If DB.State <> ConnectionState.Open Then
                DB.Open()
                b_open = False
            End If
            b_open = True
            Dim cmd_sql As Object = DB.CreateCommand
            cmd_sql.CommandText = __SqlInstr
            cmd_sql.Connection = DB
            InternalReflection.Setinaddparameter(True)
            InternalReflection.AddParameter(cmd_sql, "@Par1", ParamsValues(0), "Microsoft")
            InternalReflection.Setinaddparameter(False)
            ' Here too the null mapping below sees the output of Get_Value, not the raw scalar.
            r_Result = InternalReflection.Get_Value(InternalReflection.ExecuteScalar("DB", cmd_sql, sql_result))
            If Not b_open Then
                DB.Close()
            End If
        Catch exc As Exception
            MsgBox(exc.Message.ToString)
        End Try
        InternalReflection.SetSQLState(False)
        InternalReflection.RT_TurnTicketStackerCompleted(2)
        If VarType(r_Result) = VariantType.Null Or IsNothing(r_Result) Then
            Select Case UCase(__SqlType)
                Case "INTEGER", "DECIMAL"
                    r_Result = 0
                Case "DATE", "DATETIME"
                    r_Result = New Date(1800, 1, 1)
                Case "STRING"
                    r_Result = ""
                Case "IMAGE"
                    r_Result = Nothing
                Case Else
                    r_Result = Nothing
            End Select
        End If
        Return r_Result
    End Function

#End Region

End Class

' Gives the anagrafico class a set of shared query helpers that run SQL text on the DBDEMO
' connection, plus the application's main desktop form. Each helper waits for turn ticket 2, calls
' AutoCloseNewSql, raises the SQL state flag, builds a command on DBDEMO and runs it through
' InternalReflection. It then lowers the flag and completes the ticket. When the query yields
' Nothing or DBNull, the result is swapped for a default picked by the requested type name. The
' desktop form brings itself to the front on a timer tick, shows the menu when first displayed,
' and asks for confirmation before the application closes.
Partial Public Class anagrafico

    ''' <summary>
    ''' Runs the command through ExecuteQuery with __SqlTemp passed alongside it. Whatever __SqlTemp
    ''' holds afterwards is returned through the default substitution at the end, and the query's
    ''' return code stays in internalreturncode.
    ''' </summary>
    Public Shared Function __ISqlOperator2(ByVal __SqlType As String, ByVal __SqlInstr As String, ByVal ParamsValues() As Object) As Object

        Dim __SqlTemp As Object = Nothing

        ' The wait on ticket 2 is matched by RT_TurnTicketStackerCompleted(2) after the Try. The
        ' Catch swallows any exception, so that completion call is reached even when opening or
        ' querying fails.
        InternalReflection.RT_WaitForMyTurnTicketStacker(2)
        InternalReflection.AutoCloseNewSql("DBDEMO")

        Dim internalreturncode As Integer
        internalreturncode = 0

        Dim __SqlErr As Exception

        ' SetSQLState(True) brackets the query and is set back to False right after the Try,
        ' whatever the outcome.
        InternalReflection.SetSQLState(True)
        Dim __SqlStrNewComand As Object

        Try
            Dim __SqlExecuteWasOpen As Boolean
            __SqlExecuteWasOpen = True
            ' DBDEMO is opened only when it is not already open, so a connection that is already
            ' open is reused as is.
            If DBDEMO.State <> ConnectionState.Open Then
                DBDEMO.Open()
                __SqlExecuteWasOpen = False
            End If
            __SqlExecuteWasOpen = True
            __SqlStrNewComand = DBDEMO.CreateCommand()
            __SqlStrNewComand.CommandText = __SqlInstr
            __SqlStrNewComand.Connection = DBDEMO

            ' The Setinaddparameter True/False pair brackets parameter binding. No parameters are
            ' bound here, so the command carries only the SQL text.
            InternalReflection.Setinaddparameter(True)
            InternalReflection.Setinaddparameter(False)

            internalreturncode = InternalReflection.ExecuteQuery("DBDEMO", __SqlStrNewComand, __SqlTemp)

            If Not __SqlExecuteWasOpen Then
                DBDEMO.Close()
            End If
        Catch ex As Exception
            __SqlErr = ex
        End Try

        InternalReflection.SetSQLState(False)
        InternalReflection.RT_TurnTicketStackerCompleted(2)
        ' VarType catches DBNull and IsNothing catches Nothing. The type match ignores case
        ' because of UCase: "integer" becomes "INTEGER", which gives 0; "Date" gives the fixed
        ' DateTime built below. "IMAGE" and unknown names give Nothing.
        If VarType(__SqlTemp) = VariantType.Null OrElse IsNothing(__SqlTemp) Then
            Select Case UCase(__SqlType)
                Case "INTEGER", "DECIMAL"
                    __SqlTemp = 0
                Case "DATE", "DATETIME"
                    __SqlTemp = New DateTime(1800, 1, 1)
                Case "STRING"
                    __SqlTemp = ""
                Case "IMAGE"
                    __SqlTemp = Nothing
                Case Else
                    __SqlTemp = Nothing
            End Select
        End If
        Return __SqlTemp

    End Function

    Public Shared Function __ISqlOperator3(ByVal __SqlType As String, ByVal __SqlInstr As String, ByVal ParamsValues() As Object) As Object

        Dim __SqlTemp As Object = Nothing

        InternalReflection.RT_WaitForMyTurnTicketStacker(2)
        InternalReflection.AutoCloseNewSql("DBDEMO")

        Dim internalreturncode As Integer
        internalreturncode = 0

        Dim __SqlErr As Exception

        InternalReflection.SetSQLState(True)
        Dim __SqlStrNewComand As Object

        Try
            Dim __SqlExecuteWasOpen As Boolean
            __SqlExecuteWasOpen = True
            If DBDEMO.State <> ConnectionState.Open Then
                DBDEMO.Open()
                __SqlExecuteWasOpen = False
            End If
            __SqlExecuteWasOpen = True
            __SqlStrNewComand = DBDEMO.CreateCommand()
            __SqlStrNewComand.CommandText = __SqlInstr
            __SqlStrNewComand.Connection = DBDEMO

            InternalReflection.Setinaddparameter(True)

            ' The SQL text must refer to the parameter as @Par1, since that is the only name
            ' bound.
            InternalReflection.AddParameter(__SqlStrNewComand, "@Par1", ParamsValues(0), "Microsoft")

            InternalReflection.Setinaddparameter(False)

            ' internalreturncode goes to ExecuteScalar together with the command. The scalar
            ' itself comes back through Get_Value into __SqlTemp.
            __SqlTemp = InternalReflection.Get_Value(InternalReflection.ExecuteScalar("DBDEMO", __SqlStrNewComand, internalreturncode))

            If Not __SqlExecuteWasOpen Then
                DBDEMO.Close()
            End If
        Catch ex As Exception
            __SqlErr = ex
        End Try

        InternalReflection.SetSQLState(False)
        InternalReflection.RT_TurnTicketStackerCompleted(2)
        ' For example, a scalar that comes back as DBNull with type "STRING" returns an empty
        ' string, and with "DECIMAL" it returns the Integer 0, not a Decimal.
        If VarType(__SqlTemp) = VariantType.Null OrElse IsNothing(__SqlTemp) Then
            Select Case UCase(__SqlType)
                Case "INTEGER", "DECIMAL"
                    __SqlTemp = 0
                Case "DATE", "DATETIME"
                    __SqlTemp = New DateTime(1800, 1, 1)
                Case "STRING"
                    __SqlTemp = ""
                Case "IMAGE"
                    __SqlTemp = Nothing
                Case Else
                    __SqlTemp = Nothing
            End Select
        End If
        Return __SqlTemp

    End Function

    ''' <summary>
    ''' Has the same body as __ISqlOperator2: no parameters are bound, and the result comes from
    ''' ExecuteQuery.
    ''' </summary>
    Public Shared Function __ISqlOperator4(ByVal __SqlType As String, ByVal __SqlInstr As String, ByVal ParamsValues() As Object) As Object

        Dim __SqlTemp As Object = Nothing

        InternalReflection.RT_WaitForMyTurnTicketStacker(2)
        InternalReflection.AutoCloseNewSql("DBDEMO")

        Dim internalreturncode As Integer
        internalreturncode = 0

        Dim __SqlErr As Exception

        InternalReflection.SetSQLState(True)
        Dim __SqlStrNewComand As Object

        Try
            Dim __SqlExecuteWasOpen As Boolean
            __SqlExecuteWasOpen = True
            If DBDEMO.State <> ConnectionState.Open Then
                DBDEMO.Open()
                __SqlExecuteWasOpen = False
            End If
            __SqlExecuteWasOpen = True
            __SqlStrNewComand = DBDEMO.CreateCommand()
            __SqlStrNewComand.CommandText = __SqlInstr
            __SqlStrNewComand.Connection = DBDEMO

            InternalReflection.Setinaddparameter(True)
            InternalReflection.Setinaddparameter(False)

            internalreturncode = InternalReflection.ExecuteQuery("DBDEMO", __SqlStrNewComand, __SqlTemp)

            If Not __SqlExecuteWasOpen Then
                DBDEMO.Close()
            End If
        Catch ex As Exception
            __SqlErr = ex
        End Try

        InternalReflection.SetSQLState(False)
        InternalReflection.RT_TurnTicketStackerCompleted(2)
        If VarType(__SqlTemp) = VariantType.Null OrElse IsNothing(__SqlTemp) Then
            Select Case UCase(__SqlType)
                Case "INTEGER", "DECIMAL"
                    __SqlTemp = 0
                Case "DATE", "DATETIME"
                    __SqlTemp = New DateTime(1800, 1, 1)
                Case "STRING"
                    __SqlTemp = ""
                Case "IMAGE"
                    __SqlTemp = Nothing
                Case Else
                    __SqlTemp = Nothing
            End Select
        End If
        Return __SqlTemp

    End Function

    ''' <summary>
    ''' Has the same body as __ISqlOperator2 and __ISqlOperator4: the command runs through
    ''' ExecuteQuery with no parameters bound.
    ''' </summary>
    Public Shared Function __ISqlOperator5(ByVal __SqlType As String, ByVal __SqlInstr As String, ByVal ParamsValues() As Object) As Object

        Dim __SqlTemp As Object = Nothing

        InternalReflection.RT_WaitForMyTurnTicketStacker(2)
        InternalReflection.AutoCloseNewSql("DBDEMO")

        Dim internalreturncode As Integer
        internalreturncode = 0

        Dim __SqlErr As Exception

        InternalReflection.SetSQLState(True)
        Dim __SqlStrNewComand As Object

        Try
            Dim __SqlExecuteWasOpen As Boolean
            __SqlExecuteWasOpen = True
            If DBDEMO.State <> ConnectionState.Open Then
                DBDEMO.Open()
                __SqlExecuteWasOpen = False
            End If
            __SqlExecuteWasOpen = True
            __SqlStrNewComand = DBDEMO.CreateCommand()
            __SqlStrNewComand.CommandText = __SqlInstr
            __SqlStrNewComand.Connection = DBDEMO

            InternalReflection.Setinaddparameter(True)
            InternalReflection.Setinaddparameter(False)

            internalreturncode = InternalReflection.ExecuteQuery("DBDEMO", __SqlStrNewComand, __SqlTemp)

            If Not __SqlExecuteWasOpen Then
                DBDEMO.Close()
            End If
        Catch ex As Exception
            __SqlErr = ex
        End Try

        InternalReflection.SetSQLState(False)
        InternalReflection.RT_TurnTicketStackerCompleted(2)
        If VarType(__SqlTemp) = VariantType.Null OrElse IsNothing(__SqlTemp) Then
            Select Case UCase(__SqlType)
                Case "INTEGER", "DECIMAL"
                    __SqlTemp = 0
                Case "DATE", "DATETIME"
                    __SqlTemp = New DateTime(1800, 1, 1)
                Case "STRING"
                    __SqlTemp = ""
                Case "IMAGE"
                    __SqlTemp = Nothing
                Case Else
                    __SqlTemp = Nothing
            End Select
        End If
        Return __SqlTemp

    End Function


    ''' <summary>
    ''' Main window. Its FormClosing handler asks before closing; its threads are aborted only once
    ''' it has closed, so a declined close leaves them running.
    ''' </summary>
    Public Class _MyDesktop1
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' The constructor points this at the form itself.
        ''' </summary>
        Public MyParent As Object
        'Var To Store All Collections
        Public MyFillCollection As New Collection, MyFillNameCollection As New Collection
        ''' <summary>
        ''' Each entry is late-bound and gets Abort called on it once the form has closed.
        ''' </summary>
        Public MyThreadsToKill As New Collection

        ''' <summary>
        ''' The constructor sets a 1000 ms interval and the tick handler but leaves the timer
        ''' disabled. Each enabling produces one tick, because the handler turns the timer off.
        ''' </summary>
        Public __MyTimer As New System.Windows.Forms.Timer

        ''' <summary>
        ''' TopMost stays True after the tick. DoEvents lets pending messages, such as the repaint
        ''' after BringToFront, run at once.
        ''' </summary>
        Sub __MyInterval()
            Me.TopMost = True
            Me.__MyTimer.Enabled = False
            Me.BringToFront()
            Application.DoEvents()
        End Sub

        Sub New()
            MyBase.New()
            MyParent = Me
            Me.Name = "MyDesktop"
            Me.__MyTimer.Interval = 1000
            AddHandler __MyTimer.Tick, AddressOf __MyInterval
        End Sub

        Private Sub Auto_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
            'On Exit Close All Threads Which Were Not Closed
            Dim MyThreadObject As Object
            ' The empty Catch means one thread failing to abort does not stop the rest from being
            ' aborted.
            For Each MyThreadObject In MyThreadsToKill
                Try
                    MyThreadObject.Abort()
                Catch
                End Try
            Next
        End Sub

        Private Sub MyDesktop_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

            ' chiuditutto becomes True only after the user confirms. Any later FormClosing then
            ' passes straight through without asking again.
            If Globals_anagrafico.chiuditutto = True Then
                Exit Sub
            End If

            ' Declining sets e.Cancel, so the form stays open and its FormClosed handler does not
            ' run.
            If InternalReflection.Confirm("Confermi chiusura applicazione") = True Then
                Globals_anagrafico.chiuditutto = True
                InternalReflection.ApplicationTerminate()

            Else
                e.Cancel = True
            End If

        End Sub

        Private Sub MyDesktop_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
            ' Shown is raised once, when the form is first displayed, so the menu is shown once
            ' with arguments 1 and 0.
            Call ShowMenu(1, 0)
        End Sub

    End Class

End Class

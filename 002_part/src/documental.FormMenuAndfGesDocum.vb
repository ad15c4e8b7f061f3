' Implements three forms: a logon check, the main menu, and a grid of TabAnagrafica records. Event
' handlers are written as property setters that take an Object array, with element 0 as the key
' code and element 1 as the paging value. Each handler waits on RT_WaitForMyTurnTicketStacker and
' releases the same ticket id when it finishes. A successful logon copies the user row into
' TabUtenti, sets chiuditutto to False and closes FormLogon. In fGesDocum, the new and modify
' handlers go through CallAnagrafica and then select the affected row again by ID.
Partial Public Class documental
    Partial Public Class _FormLogon2
        Inherits Form

        ''' <summary>
        ''' Its iUtente and iPassword are bound as the query parameters, so they must be filled
        ''' before the return-key setter runs.
        ''' </summary>
        Public RecUtenti As Object

        ''' <summary>
        ''' Acts as the return-key handler of the password field. VALUE must be indexable with at
        ''' least two elements, and neither element is used after it is read.
        ''' </summary>
        Public Property IPASSWORD_RETURNKEY() As Object
            Get
            End Get
            Set(ByVal VALUE As Object)

                Dim __Paging As Object, __KeyAscii As Object


                __KeyAscii = DirectCast(VALUE, Object)(0)
                __Paging = DirectCast(VALUE, Object)(1)

                ' Ticket 1 guards the whole handler and ticket 2 only the database part. They are
                ' released in reverse order, ticket 2 after the query and ticket 1 at the end.
                InternalReflection.RT_WaitForMyTurnTicketStacker(1)
                InternalReflection.RT_WaitForMyTurnTicketStacker(2)



                InternalReflection.AutoCloseNewSql("DB")

                Dim __TOT_RECORD As Integer
                __TOT_RECORD = 0

                ' Turned back off after the Try block, and the Catch swallows exceptions, so the
                ' reset is reached even when the query fails.
                InternalReflection.SetSQLState(True)

                Dim _SQL_DB_BOF_EOF_STATUS__FILLTAB_TabUtenti As Boolean
                Dim _SQL_COMMAND_OBJECT_FOR_SQL_DB__FILLTAB_TabUtenti As Object


                Try
                    _SQL_DB_BOF_EOF_STATUS__FILLTAB_TabUtenti = True
                    ' Opens the connection only when it is not already open, so a connection
                    ' shared with other code is reused as is.
                    If DB.State <> ConnectionState.Open Then
                        DB.Open()
                        _SQL_DB_BOF_EOF_STATUS__FILLTAB_TabUtenti = False
                    End If
                    _SQL_DB_BOF_EOF_STATUS__FILLTAB_TabUtenti = True
                    _SQL_COMMAND_OBJECT_FOR_SQL_DB__FILLTAB_TabUtenti = DB.CreateCommand()

                    ' User and password are bound as @Par1 and @Par2 instead of being joined into
                    ' the SQL text.
                    _SQL_COMMAND_OBJECT_FOR_SQL_DB__FILLTAB_TabUtenti.CommandText = "Select * From TabUtenti where " & "iUtente= @Par1" & " " & " and iPassword= @Par2 " & ""

                    _SQL_COMMAND_OBJECT_FOR_SQL_DB__FILLTAB_TabUtenti.Connection = DB
                    ' Brackets the AddParameter calls, which take "Microsoft" as their last
                    ' argument.
                    InternalReflection.Setinaddparameter(True)
                    InternalReflection.AddParameter(_SQL_COMMAND_OBJECT_FOR_SQL_DB__FILLTAB_TabUtenti, "@Par1", RecUtenti.iUtente, "Microsoft")
                    InternalReflection.AddParameter(_SQL_COMMAND_OBJECT_FOR_SQL_DB__FILLTAB_TabUtenti, "@Par2", RecUtenti.iPassword, "Microsoft")
                    InternalReflection.Setinaddparameter(False)

                    Dim MyAdapter__FILLTAB_TabUtenti As New DataSet()

                    RowsAffected = InternalReflection.ExecuteQuery("DB", _SQL_COMMAND_OBJECT_FOR_SQL_DB__FILLTAB_TabUtenti, MyAdapter__FILLTAB_TabUtenti)
                    RowsAffected = 0

                    __TOT_RECORD = 0

                    ' Only row 0 is copied into TabUtenti. If two rows match, __TOT_RECORD becomes
                    ' 2 and the first row is still the one loaded.
                    If MyAdapter__FILLTAB_TabUtenti.Tables(0).Rows.Count > 0 Then

                        RowsAffected = MyAdapter__FILLTAB_TabUtenti.Tables(0).Rows.Count
                        __TOT_RECORD = MyAdapter__FILLTAB_TabUtenti.Tables(0).Rows.Count

                        InternalReflection.Let_Value_TableRow(TabUtenti, MyAdapter__FILLTAB_TabUtenti.Tables(0), 0)

                    End If

                    If _SQL_DB_BOF_EOF_STATUS__FILLTAB_TabUtenti = False Then
                        DB.Close()

                    End If
                Catch e As Exception
                    ' After the message, execution carries on. __TOT_RECORD is still 0 if the
                    ' failure came before the row count, so the user then also sees "Verifica
                    ' Utente".
                    MsgBox (e.Message.ToString)
                End Try

                InternalReflection.SetSQLState(False)

                InternalReflection.RT_TurnTicketStackerCompleted(2)

                ' With no matching row the logon form stays open for another attempt.
                If __TOT_RECORD = 0 Then
                    MsgBox("Verifica Utente")
                Else
                    InternalReflection.SetDesktopText("Utente: " & TabUtenti.iUtente)
                    ' Leaves chiuditutto False, so a later close of FormMenu goes through the
                    ' confirmation in FormMenu_FormClosing.
                    chiuditutto = False

                    InternalReflection.GetObjectContainer("FormLogon").Close()
                End If

                InternalReflection.RT_TurnTicketStackerCompleted(1)


            End Set
        End Property

    End Class

    Public Class _FormMenu3
        Inherits Form

        Public MyParent As Object
        Public MyFillCollection As New Collection
        Public MyFillNameCollection As New Collection
        Public MyThreadsToKill As New Collection
        ''' <summary>
        ''' Fires every 1000 ms once enabled. Its tick handler disables it, so each enabling raises
        ''' the form a single time.
        ''' </summary>
        Public __MyTimer As New System.Windows.Forms.Timer
        Public UtenteProposto As Object
        Public RecUtenti As Object

        ''' <summary>
        ''' Makes the form topmost, brings it to the front and pumps pending messages so the change
        ''' shows at once.
        ''' </summary>
        Public Sub __MyInterval()
            TopMost = True
            __MyTimer.Enabled = False
            Me.BringToFront()
            Application.DoEvents()
        End Sub

        Public Sub New()
            MyParent = Me
            ' The form name is the key that InternalReflection lookups such as GetObjectContainer
            ' use to find it.
            Me.Name = "FormMenu"
            __MyTimer.Interval = 1000
            AddHandler __MyTimer.Tick, AddressOf __MyInterval
        End Sub

        ' Define seazioni pannello proprietario
        'Definisce azione voce menu SECONDO LIVELLO __MenuEntry1
        'Proprio del padre
        Public Property Menu___MENUENTRY1() As Object
            Get
            End Get
            Set(ByVal VALUE As Object)

                'Secondo livello
                Dim ScegliIDMenu As Object = VALUE(1).Node.Tag

                ' The tag comes from VALUE(1).Node.Tag. Only "__MnuItmAuto2" acts, by calling
                ' GesTabAnagrafica(4, 0); the other tags match but do nothing.
                Select Case ScegliIDMenu
                    Case Is = "__MenuEntry1"          'Menu 1

                    Case Is = "__MnuItmAuto2"         'Items 1
                        GesTabAnagrafica(4, 0)

                    Case Is = "__MnuItmAuto3"         'Items 2


                End Select
            End Set
        End Property

        ' On FormClosed, so that a closing refused in FormMenu_FormClosing leaves the threads running.
        Private Sub Auto_FormClosing(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed
            For Each ThreadToKill As Object In MyThreadsToKill
                Try
                    ' Each abort sits in its own Try, so one thread that throws does not stop the
                    ' rest from being aborted.
                    ThreadToKill.Abort()
                Catch ex As Exception
                End Try
            Next
        End Sub

        Private Sub FormMenu_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing
            ' When chiuditutto is already True the form closes without asking.
            If chiuditutto Then
            Else
                If InternalReflection.Confirm("Confermi chiusura applicazione") Then
                    ' Set before ApplicationTerminate, so any further FormClosing raised while
                    ' terminating takes the first branch without a second prompt.
                    chiuditutto = True
                    InternalReflection.ApplicationTerminate()
                Else
                    ' Cancelling keeps the form open, and FormClosed is not raised, so the threads
                    ' keep running.
                    e.Cancel = True
                End If
            End If
        End Sub
    End Class

    Partial Public Class _fGesDocum4
        Inherits Form

        Public MyParent As Object
        Public MyFillCollection As New Collection
        Public MyFillNameCollection As New Collection
        Public MyThreadsToKill As New Collection
        Public __MyTimer As New System.Windows.Forms.Timer

        Public Sub __MyInterval()
            TopMost = True
            __MyTimer.Enabled = False
            Me.BringToFront()
            Application.DoEvents()
        End Sub

        Public Sub New()
            MyParent = Me
            Me.Name = "fGesDocum"
            __MyTimer.Interval = 1000
            AddHandler __MyTimer.Tick, AddressOf __MyInterval
        End Sub

        Private Sub Auto_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing
            ' On this form threads are aborted at FormClosing.
            For Each ThreadToKill As Object In MyThreadsToKill
                Try
                    ThreadToKill.Abort()
                Catch ex As Exception
                End Try
            Next
        End Sub

        Private Sub fGesDocum_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            ' Fills the grid as soon as the form loads.
            RefreshGriglia()
        End Sub
        Public Property BNUOVO_CLICK() As Object
            Get
            End Get
            Set(ByVal VALUE As Object)

                Dim __Paging As Object, __KeyAscii As Object

                ' Same two-element VALUE layout as the other handlers. BMODIFICA_CLICK passes a
                ' three-element array of Nothing.
                __KeyAscii = DirectCast(VALUE, Object)(0)
                __Paging = DirectCast(VALUE, Object)(1)

                InternalReflection.RT_WaitForMyTurnTicketStacker(1)

                Dim __TempVar As Integer
                __TempVar = 0
                ''''Inserzione 
                If InternalReflection.MyGetSet(__TempVar, CallAnagrafica(0, 6, 0)) <> 0 Then


                    ' The grid is reloaded before the selection so the inserted row is present
                    ' when it is looked up by ID.
                    Call RefreshGriglia()

                    ''''Seleziona riga Appena inserita
                    InternalReflection.GetObjectContainer("fGesDocum.griglia").Set_Selected_Index("WHERE", New Object() {"ID", __TempVar})
                End If
                InternalReflection.RT_TurnTicketStackerCompleted(1)
            End Set
        End Property

        Public Sub RefreshGriglia(Optional ByVal __SubroutineID As Integer = 5, Optional ByVal __TicketID As Integer = 0)

            ' Reloads the grid with ID, RagioneSociale, Cognome and Nome from TabAnagrafica,
            ' sorted by those three names, through __ISqlOperator1 with "DATASET" and an empty
            ' parameter array.
            InternalReflection.GetObjectContainer("fGesDocum.griglia").RefreshDataSource(__ISqlOperator1("DATASET", "select ID, RagioneSociale, Cognome, Nome from TabAnagrafica order by RagioneSociale, Cognome, Nome", New Object() {}))
        End Sub


        Public Property BMODIFICA_CLICK() As Object
            Get
            End Get
            Set(ByVal VALUE As Object)

                Dim __Paging As Object, __KeyAscii As Object

                __KeyAscii = DirectCast(VALUE, Object)(0)
                __Paging = DirectCast(VALUE, Object)(1)

                InternalReflection.RT_WaitForMyTurnTicketStacker(1)

                ' Get_SelectedIndex returns -1 when no row is selected, and in that case the click
                ' does nothing.
                If InternalReflection.GetObjectContainer("fGesDocum.griglia").Get_SelectedIndex() = -1 Then
                Else
                    ' Reuses the double-click handler by assigning its setter, so modify and
                    ' double-click follow the same edit path.
                    Me.GRIGLIA_CELLDOUBLECLICK = New Object() {Nothing, Nothing, Nothing}
                End If

                InternalReflection.RT_TurnTicketStackerCompleted(1)


            End Set
        End Property


        Public Property GRIGLIA_CELLDOUBLECLICK() As Object
            Get
            End Get
            Set(ByVal VALUE As Object)

                Dim __Paging As Object, __KeyAscii As Object

                __KeyAscii = DirectCast(VALUE, Object)(0)
                __Paging = DirectCast(VALUE, Object)(1)

                InternalReflection.RT_WaitForMyTurnTicketStacker(1)
                Dim __TempVar As Integer
                ' The ID column of the selected row picks the record passed to CallAnagrafica.
                __TempVar = InternalReflection.GetObjectContainer("fGesDocum.griglia").Get_SelectedItem("ID")

                Call CallAnagrafica(__TempVar, 6, 0)

                ' Selects the edited record again by its ID.
                InternalReflection.GetObjectContainer("fGesDocum.griglia").Set_Selected_Index("WHERE", New Object() {"ID", __TempVar})

                InternalReflection.RT_TurnTicketStackerCompleted(1)

            End Set
        End Property
    End Class
End Class

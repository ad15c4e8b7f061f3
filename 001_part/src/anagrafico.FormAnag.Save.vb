' Saves the record held in cTabAnagrafica to the TabAnagrafica table through the DBDEMO
' connection, acting as a click handler that runs when an argument array is assigned to the
' property. If the FormAnag.Codice control is enabled, it inserts a new row with all eight fields;
' otherwise it updates the row whose Codice matches and leaves Valido unchanged. Both branches
' follow the same sequence: wait on ticket stacker 2, call AutoCloseNewSql, set the SQL state, add
' parameters between Setinaddparameter calls, execute, reset the state and complete stacker 2.
' After a successful save, the grid is refreshed, the saved code is reselected and the clear
' handler runs. The whole handler sits inside a stacker 1 wait and completion, which still pair up
' when the form is invalid or the save fails.
Partial Public Class anagrafico
Partial Public Class _FormAnag3
    Inherits Form

    ''' <summary>
    ''' The setter is the click handler: Value must be an array whose index 0 is the sender and
    ''' index 1 the event args, while the getter returns Nothing.
    ''' </summary>
    Public Property BSALVA_CLICK()
        Get
            Dim e As Object = Nothing
            Return e
        End Get
        Set(ByVal Value)
            Dim sender, e As Object
            ' Only the Catch blocks set fallito, and the check after the branch uses it to skip
            ' the post-save steps.
            Dim fallito As Boolean = False

            sender = Value(0)
            e = Value(1)

            ' The stacker 1 completion at the end follows the Fine_SALVA label, so both the
            ' invalid-form path and the failure jump still reach it.
            InternalReflection.RT_WaitForMyTurnTicketStacker(1)

            ' An invalid form leaves the empty Then branch, skipping the save entirely.
            If Not (InternalReflection.IsFormValid("FormAnag")) Then
            Else

                ' An enabled code field selects the insert branch, and a disabled one selects the
                ' update keyed on Codice.
                If (InternalReflection.GetObjectContainer("FormAnag.Codice").Enabled) Then


                    InternalReflection.RT_WaitForMyTurnTicketStacker(2)

                    InternalReflection.AutoCloseNewSql("DBDEMO")

                    Dim retval As Integer = 0

                    Call InternalReflection.SetSQLState(True)

                    Try
                        Dim wasAlreadyOpen As Boolean = True
                        If (DBDEMO.State <> ConnectionState.Open) Then
                            DBDEMO.Open()
                            wasAlreadyOpen = False
                        End If
                        wasAlreadyOpen = True

                        Dim cmd = DBDEMO.CreateCommand

                        ' The positional parameters @Par1 to @Par8 follow the column list order,
                        ' and only this statement writes Valido.
                        cmd.CommandText = "insert into TabAnagrafica( Codice, Cognome, Nome, DataNasc, Indirizzo, Telefono, Appunti, Valido) values( @Par1 , @Par2 , @Par3 , @Par4 , @Par5 , @Par6 , @Par7 , @Par8 )"
                        cmd.Connection = DBDEMO

                        ' Setinaddparameter(True) and Setinaddparameter(False) bracket the
                        ' AddParameter calls in both branches.
                        Call InternalReflection.Setinaddparameter(True)

                        InternalReflection.AddParameter(cmd, "@Par1", cTabAnagrafica.Codice, "Microsoft")
                        InternalReflection.AddParameter(cmd, "@Par2", cTabAnagrafica.Cognome, "Microsoft")
                        InternalReflection.AddParameter(cmd, "@Par3", cTabAnagrafica.Nome, "Microsoft")
                        InternalReflection.AddParameter(cmd, "@Par4", cTabAnagrafica.DataNasc, "Microsoft")
                        InternalReflection.AddParameter(cmd, "@Par5", cTabAnagrafica.Indirizzo, "Microsoft")
                        InternalReflection.AddParameter(cmd, "@Par6", cTabAnagrafica.Telefono, "Microsoft")
                        InternalReflection.AddParameter(cmd, "@Par7", cTabAnagrafica.Appunti, "Microsoft")
                        InternalReflection.AddParameter(cmd, "@Par8", cTabAnagrafica.Valido, "Microsoft")

                        Call InternalReflection.Setinaddparameter(False)

                        retval = InternalReflection.ExecuteNonQuery("DBDEMO", cmd)

                        If Not wasAlreadyOpen Then DBDEMO.Close()

                    Catch ex As Exception
                        ' The error is shown and the list refresh, reselection and clearing
                        ' below are skipped, so the user's input stays on the form.
                        MsgBox(ex.Message.ToString)
                        fallito = True
                    End Try

                    ' This follows the Try block, so it runs whether or not an exception occurred,
                    ' and stacker 2 is completed on both outcomes.
                    Call InternalReflection.SetSQLState(False)

                    InternalReflection.RT_TurnTicketStackerCompleted(2)
                Else

                    InternalReflection.RT_WaitForMyTurnTicketStacker(2)

                    InternalReflection.AutoCloseNewSql("DBDEMO")

                    Dim retval As Integer = 0

                    Call InternalReflection.SetSQLState(True)

                    Try
                        Dim wasAlreadyOpen As Boolean = True
                        If (DBDEMO.State <> ConnectionState.Open) Then
                            DBDEMO.Open()
                            wasAlreadyOpen = False
                        End If
                        wasAlreadyOpen = True

                        Dim cmd = DBDEMO.CreateCommand

                        ' Codice is both the key and the last parameter, @Par7, which is added
                        ' last to match its position in the text.
                        cmd.CommandText = "update TabAnagrafica set Cognome= @Par1 , Nome= @Par2 , DataNasc= @Par3 , Indirizzo= @Par4 , Telefono= @Par5 , Appunti= @Par6  where Codice= @Par7 "
                        cmd.Connection = DBDEMO

                        Call InternalReflection.Setinaddparameter(True)

                        InternalReflection.AddParameter(cmd, "@Par1", cTabAnagrafica.Cognome, "Microsoft")
                        InternalReflection.AddParameter(cmd, "@Par2", cTabAnagrafica.Nome, "Microsoft")
                        InternalReflection.AddParameter(cmd, "@Par3", cTabAnagrafica.DataNasc, "Microsoft")
                        InternalReflection.AddParameter(cmd, "@Par4", cTabAnagrafica.Indirizzo, "Microsoft")
                        InternalReflection.AddParameter(cmd, "@Par5", cTabAnagrafica.Telefono, "Microsoft")
                        InternalReflection.AddParameter(cmd, "@Par6", cTabAnagrafica.Appunti, "Microsoft")
                        InternalReflection.AddParameter(cmd, "@Par7", cTabAnagrafica.Codice, "Microsoft")

                        Call InternalReflection.Setinaddparameter(False)

                        retval = InternalReflection.ExecuteNonQuery("DBDEMO", cmd)

                        If Not wasAlreadyOpen Then DBDEMO.Close()

                    Catch ex As Exception
                        MsgBox(ex.Message.ToString)
                        fallito = True
                    End Try

                    Call InternalReflection.SetSQLState(False)

                    InternalReflection.RT_TurnTicketStackerCompleted(2)
                End If
                ' The jump lands on the label just before End If and reaches only the stacker 1
                ' completion.
                If fallito Then GoTo Fine_SALVA

                Call AggiornaGriglia(3, 0)

                ' This selects the grid row whose Codice equals the saved one, reading the value
                ' still held in cTabAnagrafica.
                InternalReflection.GetObjectContainer("FormAnag.griglia").Set_Selected_Index("WHERE", New Object() {"Codice", cTabAnagrafica.Codice})

                ' The clear handler runs through its property with a three-element array of
                ' Nothing, after the reselection has read cTabAnagrafica.Codice.
                BPULISCI_CLICK = New Object() {Nothing, Nothing, Nothing}
Fine_SALVA:
            End If

            ' Every path through the setter reaches this completion.
            InternalReflection.RT_TurnTicketStackerCompleted(1)


        End Set
    End Property


End Class
End Class

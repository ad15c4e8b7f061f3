' Saves a movement record from the movement form by assigning to a property: when the form is
' valid, a record whose Progressivo is zero gets a new number from a counter and is inserted, and
' any other record is updated by its Progressivo. After a successful write the grid is refreshed,
' the saved row is reselected and the form is cleared by assigning to BPULISCI_CLICK. The whole
' save sits between ticket calls numbered 1, and the database write sits between ticket calls
' numbered 2, each wait matched by a completion with the same number.
Partial Public Class anagrafico

    Partial Public Class _FormMovimenti5
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Assigning to this property runs the save; the getter does nothing. The setter reads
        ''' Value(0) and Value(1), so Value needs at least two elements.
        ''' </summary>
        Public Property BSALVA_CLICK()
            Get
            End Get
            Set(ByVal Value As Object)
                Dim sender As Object = Value(0)
                Dim e = Value(1)
                Dim salvataggio_fallito As Boolean = False

                ' The matching completion for ticket 1 is the last statement of the setter, so it
                ' runs on every path: invalid form, failed save or success.
                InternalReflection.RT_WaitForMyTurnTicketStacker(1)


                ' An invalid form leaves the branch empty, so nothing is written and control goes
                ' straight to the completion of ticket 1.
                If Not InternalReflection.IsFormValid("FormMovimenti") Then
                Else

                    ' A Progressivo of zero marks a movement that has never been stored, so it is
                    ' inserted; any other value is treated as the key of an existing row to
                    ' update.
                    If cTabMovimenti.Progressivo = 0 Then
                        ' A result of -1 from the counter ends the application, so no insert is
                        ' tried without a number.
                        If InternalReflection.MyGetSet(cTabMovimenti.Progressivo, InternalReflection.GetNextNumber("contatorediprova")) = -1 Then
                            Console.WriteLine("Problemi con il contatore.")
                            InternalReflection.ApplicationTerminate()
                        End If

                        InternalReflection.RT_WaitForMyTurnTicketStacker(2)

                        InternalReflection.AutoCloseNewSql("DBDEMO")
                        Dim nRecords As Integer = 0
                        ' This is switched back off after the Try block, and because the Catch
                        ' swallows the exception, the switch-off and the ticket 2 completion run
                        ' on success and on failure alike.
                        InternalReflection.SetSQLState(True)
                        Try
                            Dim IsOpen As Boolean = True
                            If DBDEMO.State <> ConnectionState.Open Then DBDEMO.Open() : IsOpen = False
                            IsOpen = True
                            Dim DbComm As Object = DBDEMO.CreateCommand()
                            ' The seven placeholders follow the column order, and the AddParameter
                            ' calls below add the values in that same order.
                            DbComm.CommandText = "insert into TabMovimenti( Progressivo, Codice, DataMov, NumRiga, CodiceMov, Qta, Appunti) values( @Par1 , @Par2 , @Par3 , @Par4 , @Par5 , @Par6 , @Par7 )"
                            DbComm.Connection = DBDEMO
                            InternalReflection.Setinaddparameter(True)
                            InternalReflection.AddParameter(DbComm, "@Par1", cTabMovimenti.Progressivo, "Microsoft")
                            InternalReflection.AddParameter(DbComm, "@Par2", cTabMovimenti.Codice, "Microsoft")
                            InternalReflection.AddParameter(DbComm, "@Par3", cTabMovimenti.DataMov, "Microsoft")
                            InternalReflection.AddParameter(DbComm, "@Par4", cTabMovimenti.NumRiga, "Microsoft")
                            InternalReflection.AddParameter(DbComm, "@Par5", cTabMovimenti.CodiceMov, "Microsoft")
                            InternalReflection.AddParameter(DbComm, "@Par6", cTabMovimenti.Qta, "Microsoft")
                            InternalReflection.AddParameter(DbComm, "@Par7", cTabMovimenti.Appunti, "Microsoft")


                            InternalReflection.Setinaddparameter(False)
                            nRecords = InternalReflection.ExecuteNonQuery("DBDEMO", DbComm)

                            If IsOpen = False Then DBDEMO.Close()


                        Catch ex As Exception
                            ' The error is shown, the movement is marked as not stored again and
                            ' the grid refresh and form clearing are skipped, so the input stays.
                            MsgBox(ex.Message.ToString, MsgBoxStyle.OkOnly, Nothing)
                            cTabMovimenti.Progressivo = 0
                            salvataggio_fallito = True
                        End Try

                        InternalReflection.SetSQLState(False)
                        InternalReflection.RT_TurnTicketStackerCompleted(2)


                    Else

                        InternalReflection.RT_WaitForMyTurnTicketStacker(2)

                        InternalReflection.AutoCloseNewSql("DBDEMO")
                        Dim nRecords As Integer = 0
                        InternalReflection.SetSQLState(True)
                        Try
                            Dim IsOpen As Boolean = True
                            If DBDEMO.State <> ConnectionState.Open Then DBDEMO.Open() : IsOpen = False
                            IsOpen = True
                            Dim DbComm As Object = DBDEMO.CreateCommand()
                            ' Progressivo is the last placeholder because it is used only in the
                            ' WHERE clause, so its parameter has to be added last.
                            DbComm.CommandText = "update TabMovimenti set Codice= @Par1 , DataMov= @Par2 , NumRiga= @Par3 , CodiceMov= @Par4 , Qta= @Par5 , Appunti= @Par6  where Progressivo= @Par7 "
                            DbComm.Connection = DBDEMO
                            InternalReflection.Setinaddparameter(True)
                            InternalReflection.AddParameter(DbComm, "@Par1", cTabMovimenti.Codice, "Microsoft")
                            InternalReflection.AddParameter(DbComm, "@Par2", cTabMovimenti.DataMov, "Microsoft")
                            InternalReflection.AddParameter(DbComm, "@Par3", cTabMovimenti.NumRiga, "Microsoft")
                            InternalReflection.AddParameter(DbComm, "@Par4", cTabMovimenti.CodiceMov, "Microsoft")
                            InternalReflection.AddParameter(DbComm, "@Par5", cTabMovimenti.Qta, "Microsoft")
                            InternalReflection.AddParameter(DbComm, "@Par6", cTabMovimenti.Appunti, "Microsoft")
                            InternalReflection.AddParameter(DbComm, "@Par7", cTabMovimenti.Progressivo, "Microsoft")

                            InternalReflection.Setinaddparameter(False)
                            nRecords = InternalReflection.ExecuteNonQuery("DBDEMO", DbComm)

                            If IsOpen = False Then DBDEMO.Close()


                        Catch ex As Exception
                            ' Unlike the insert path, Progressivo is kept here, so a later save of
                            ' the same record still tries an update.
                            MsgBox(ex.Message.ToString, MsgBoxStyle.OkOnly, Nothing)
                            salvataggio_fallito = True
                        End Try

                        InternalReflection.SetSQLState(False)
                        InternalReflection.RT_TurnTicketStackerCompleted(2)

                    End If
                    ' On failure, the grid refresh, the reselection and the clearing are skipped,
                    ' and the jump lands just before the ticket 1 completion.
                    If salvataggio_fallito Then GoTo Fine_SALVA
                    ' salvo
                    AggiornaGriglia(7, 0)
                    ' The row is found by the Progressivo just saved; for an insert this is the
                    ' number taken from the counter above.
                    InternalReflection.GetObjectContainer("FormMovimenti.griglia").Set_Selected_Index("WHERE", New Object() {"Progressivo", cTabMovimenti.Progressivo})

                    ' Assigning an array runs the clear in the same way this property runs the
                    ' save; it is done last, after the grid has been refreshed and the row
                    ' reselected.
                    BPULISCI_CLICK = New Object() {Nothing, Nothing, Nothing}
Fine_SALVA:
                End If

                ' Releases ticket 1 whatever the outcome of validation or the database write.
                InternalReflection.RT_TurnTicketStackerCompleted(1)
            End Set

        End Property


    End Class
End Class

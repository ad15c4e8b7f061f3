' Saves the record held in lTabAnagrafica to the TabAnagrafica table when the form's save action
' fires, inserting a new row when quale is 0 and otherwise updating the row whose ID equals quale.
' The work runs inside two nested tickets from InternalReflection: ticket 1 spans the whole save
' and ticket 2 only the database command, and ticket 2 is released before ticket 1. Both branches
' build a parameterised command that binds @Par1 to @Par19 to the same 19 fields in the same
' order. They run it through InternalReflection.ExecuteNonQuery and, on success, close the form.
' The insert branch also stores the highest ID in CallAnagrafica.
Imports System.Data.SqlClient

Partial Public Class documental

#Region "Classe TabAnagrafica"

    Partial Public Class _fTabAnagrafica5
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Setting this property acts as the save button's click handler: value(0) carries the sender
        ''' and value(1) the event args, so the caller must pass an indexable pair.
        ''' </summary>
        Public Property BSALVA_CLICK() As Object
            Get

            End Get
            Set(ByVal value)

                Dim sender As Object
                Dim e As Object

                ' value is indexed late-bound, and this happens before ticket 1 is taken. A value
                ' that cannot be indexed therefore fails here without holding any ticket.
                sender = value(0)
                e = value(1)


                '*** Comandi Automatici Export Tabella TabAnagrafica
                InternalReflection.RT_WaitForMyTurnTicketStacker(1)
                ' quale chooses the operation. 0 inserts a new row, and any other value is used as
                ' the ID of the row to update; for example, quale = 17 updates the row whose ID is
                ' 17.
                If quale = 0 Then
                    InternalReflection.RT_WaitForMyTurnTicketStacker(2)
                    ' The same name "DB" is later passed to ExecuteNonQuery. This call comes after
                    ' ticket 2 is taken and before the SQL state is set.
                    InternalReflection.AutoCloseNewSql("DB")
                    Dim ris As Integer = 0
                    InternalReflection.SetSQLState(True)
                    Try
                        Dim AperturaImplicita As Boolean = True
                        ' The connection is opened only when it is not already open, so a
                        ' connection that earlier code left open is reused as is.
                        If DB.State <> ConnectionState.Open Then
                            DB.Open()
                            AperturaImplicita = False
                        End If
                        Dim MyCommand As Object
                        AperturaImplicita = True
                        ' MyCommand is typed Object, so CommandText, Connection and the parameter
                        ' calls are resolved at run time. The command is created from DB, and
                        ' Connection is set to DB again below.
                        MyCommand = DB.CreateCommand
                        ' Column order and parameter numbers line up one to one: PersFisica takes
                        ' @Par1, down to Annotazioni with @Par19. The AddParameter calls below
                        ' must keep this order.
                        MyCommand.CommandText = _
                         "insert into TabAnagrafica( " & _
                         "PersFisica, " & _
                         "PartIVA, " & _
                         "CodFisc, " & _
                         "RagioneSociale, " & _
                         "Cognome, " & _
                         "Nome, " & _
                         "Sex, " & _
                         "DataNasc, " & _
                         "Indirizzo, " & _
                         "Cap, " & _
                         "Paese, " & _
                         "Citta, " & _
                         "Tel1, " & _
                         "Tel2, " & _
                         "TelCell, " & _
                         "Fax, " & _
                         "EMail, " & _
                         "EMailPEC, " & _
                         "Annotazioni" & _
                         ") values( " & _
                         "@Par1 , " & _
                         "@Par2 , " & _
                         "@Par3 , " & _
                         "@Par4 , " & _
                         "@Par5 , " & _
                         "@Par6 , " & _
                         "@Par7 , " & _
                         "@Par8 , " & _
                         "@Par9 , " & _
                         "@Par10 , " & _
                         "@Par11 , " & _
                         "@Par12 , " & _
                         "@Par13 , " & _
                         "@Par14 , " & _
                         "@Par15 , " & _
                         "@Par16 , " & _
                         "@Par17 , " & _
                         "@Par18 , " & _
                         "@Par19 )"
                        MyCommand.Connection = DB
                        ' Setinaddparameter(True) and Setinaddparameter(False) bracket the
                        ' AddParameter calls, and the update branch does the same.
                        InternalReflection.Setinaddparameter(True)
                        ' Every field is passed with the same fourth argument, "Microsoft".
                        ' Reordering either the column list or these calls would bind values to
                        ' the wrong columns.
                        InternalReflection.AddParameter(MyCommand, "@Par1", lTabAnagrafica.PersFisica, "Microsoft")
                        InternalReflection.AddParameter(MyCommand, "@Par2", lTabAnagrafica.PartIVA, "Microsoft")
                        InternalReflection.AddParameter(MyCommand, "@Par3", lTabAnagrafica.CodFisc, "Microsoft")
                        InternalReflection.AddParameter(MyCommand, "@Par4", lTabAnagrafica.RagioneSociale, "Microsoft")
                        InternalReflection.AddParameter(MyCommand, "@Par5", lTabAnagrafica.Cognome, "Microsoft")
                        InternalReflection.AddParameter(MyCommand, "@Par6", lTabAnagrafica.Nome, "Microsoft")
                        InternalReflection.AddParameter(MyCommand, "@Par7", lTabAnagrafica.Sex, "Microsoft")
                        InternalReflection.AddParameter(MyCommand, "@Par8", lTabAnagrafica.DataNasc, "Microsoft")
                        InternalReflection.AddParameter(MyCommand, "@Par9", lTabAnagrafica.Indirizzo, "Microsoft")
                        InternalReflection.AddParameter(MyCommand, "@Par10", lTabAnagrafica.Cap, "Microsoft")
                        InternalReflection.AddParameter(MyCommand, "@Par11", lTabAnagrafica.Paese, "Microsoft")
                        InternalReflection.AddParameter(MyCommand, "@Par12", lTabAnagrafica.Citta, "Microsoft")
                        InternalReflection.AddParameter(MyCommand, "@Par13", lTabAnagrafica.Tel1, "Microsoft")
                        InternalReflection.AddParameter(MyCommand, "@Par14", lTabAnagrafica.Tel2, "Microsoft")
                        InternalReflection.AddParameter(MyCommand, "@Par15", lTabAnagrafica.TelCell, "Microsoft")
                        InternalReflection.AddParameter(MyCommand, "@Par16", lTabAnagrafica.Fax, "Microsoft")
                        InternalReflection.AddParameter(MyCommand, "@Par17", lTabAnagrafica.EMail, "Microsoft")
                        InternalReflection.AddParameter(MyCommand, "@Par18", lTabAnagrafica.EMailPEC, "Microsoft")
                        InternalReflection.AddParameter(MyCommand, "@Par19", lTabAnagrafica.Annotazioni, "Microsoft")
                        InternalReflection.Setinaddparameter(False)
                        ' The row count from ExecuteNonQuery goes into ris. Only the catch sets
                        ' -2, which the check after the Try uses to tell failure from success.
                        ris = InternalReflection.ExecuteNonQuery("DB", MyCommand)
                        If AperturaImplicita = False Then
                            DB.Close()
                        End If
                    Catch ex As Exception
                        ' The error is shown to the user. Execution continues to reset the SQL
                        ' state and release tickets 2 and 1; the form stays open with its input.
                        ' -2 marks the failure: ExecuteNonQuery itself gives -1 when no rows are
                        ' counted.
                        MsgBox(ex.Message.ToString)
                        ris = -2
                    End Try
                    ' SetSQLState(False) and the release of ticket 2 sit after the Try, so they
                    ' run both when the command succeeded and when a caught exception set ris to
                    ' -2.
                    InternalReflection.SetSQLState(False)
                    InternalReflection.RT_TurnTicketStackerCompleted(2)
                    ' In a single-line If, every statement after Then that is joined by a colon
                    ' belongs to the condition. Ticket 1 is released and the setter exits only on
                    ' failure.
                    If ris = -2 Then InternalReflection.RT_TurnTicketStackerCompleted(1) : Exit Property
                    ' This runs after ticket 2 is released, once the insert succeeded. It takes
                    ' the highest ID as the new record's number. For example, with rows 1 to 41
                    ' present, a successful insert of 42 returns 42.
                    CallAnagrafica = __ISqlOperator2("", "select max( ID) from TabAnagrafica", New Object() {})
                Else
                    ' This follows the same sequence as the insert branch: take ticket 2, call
                    ' AutoCloseNewSql, set the SQL state, then run the command in a Try.
                    InternalReflection.RT_WaitForMyTurnTicketStacker(2)
                    InternalReflection.AutoCloseNewSql("DB")
                    Dim ris As Integer = 0
                    InternalReflection.SetSQLState(True)
                    Try
                        Dim AperturaImplicita As Boolean = True
                        If DB.State <> ConnectionState.Open Then
                            DB.Open()
                            AperturaImplicita = False
                        End If
                        Dim MyCommand As Object
                        AperturaImplicita = True
                        MyCommand = DB.CreateCommand
                        ' It uses the same 19 columns and parameter order as the insert, plus
                        ' @Par20 for the row key. If no row has an ID equal to quale, the
                        ' statement changes nothing and raises no error, so ris is not -2 and the
                        ' form still closes.
                        MyCommand.CommandText = _
                         "update TabAnagrafica set " & _
                         "PersFisica= @Par1 , " & _
                         "PartIVA= @Par2 , " & _
                         "CodFisc= @Par3 , " & _
                         "RagioneSociale= @Par4 , " & _
                         "Cognome= @Par5 , " & _
                         "Nome= @Par6 , " & _
                         "Sex= @Par7 , " & _
                         "DataNasc= @Par8 , " & _
                         "Indirizzo= @Par9 , " & _
                         "Cap= @Par10 , " & _
                         "Paese= @Par11 , " & _
                         "Citta= @Par12 , " & _
                         "Tel1= @Par13 , " & _
                         "Tel2= @Par14 , " & _
                         "TelCell= @Par15 , " & _
                         "Fax= @Par16 , " & _
                         "EMail= @Par17 , " & _
                         "EMailPEC= @Par18 , " & _
                         "Annotazioni= @Par19  " & _
                         " where ID= @Par20 "
                        MyCommand.Connection = DB
                        InternalReflection.Setinaddparameter(True)
                        InternalReflection.AddParameter(MyCommand, "@Par1", lTabAnagrafica.PersFisica, "Microsoft")
                        InternalReflection.AddParameter(MyCommand, "@Par2", lTabAnagrafica.PartIVA, "Microsoft")
                        InternalReflection.AddParameter(MyCommand, "@Par3", lTabAnagrafica.CodFisc, "Microsoft")
                        InternalReflection.AddParameter(MyCommand, "@Par4", lTabAnagrafica.RagioneSociale, "Microsoft")
                        InternalReflection.AddParameter(MyCommand, "@Par5", lTabAnagrafica.Cognome, "Microsoft")
                        InternalReflection.AddParameter(MyCommand, "@Par6", lTabAnagrafica.Nome, "Microsoft")
                        InternalReflection.AddParameter(MyCommand, "@Par7", lTabAnagrafica.Sex, "Microsoft")
                        InternalReflection.AddParameter(MyCommand, "@Par8", lTabAnagrafica.DataNasc, "Microsoft")
                        InternalReflection.AddParameter(MyCommand, "@Par9", lTabAnagrafica.Indirizzo, "Microsoft")
                        InternalReflection.AddParameter(MyCommand, "@Par10", lTabAnagrafica.Cap, "Microsoft")
                        InternalReflection.AddParameter(MyCommand, "@Par11", lTabAnagrafica.Paese, "Microsoft")
                        InternalReflection.AddParameter(MyCommand, "@Par12", lTabAnagrafica.Citta, "Microsoft")
                        InternalReflection.AddParameter(MyCommand, "@Par13", lTabAnagrafica.Tel1, "Microsoft")
                        InternalReflection.AddParameter(MyCommand, "@Par14", lTabAnagrafica.Tel2, "Microsoft")
                        InternalReflection.AddParameter(MyCommand, "@Par15", lTabAnagrafica.TelCell, "Microsoft")
                        InternalReflection.AddParameter(MyCommand, "@Par16", lTabAnagrafica.Fax, "Microsoft")
                        InternalReflection.AddParameter(MyCommand, "@Par17", lTabAnagrafica.EMail, "Microsoft")
                        InternalReflection.AddParameter(MyCommand, "@Par18", lTabAnagrafica.EMailPEC, "Microsoft")
                        InternalReflection.AddParameter(MyCommand, "@Par19", lTabAnagrafica.Annotazioni, "Microsoft")
                        ' quale also serves as the row key: with quale = 17, the WHERE clause
                        ' matches ID = 17.
                        InternalReflection.AddParameter(MyCommand, "@Par20", quale, "Microsoft")
                        InternalReflection.Setinaddparameter(False)
                        ris = InternalReflection.ExecuteNonQuery("DB", MyCommand)
                        If AperturaImplicita = False Then
                            DB.Close()
                        End If
                    Catch ex As Exception
                        ' As in the insert branch, the error is shown and the form stays open.
                        MsgBox(ex.Message.ToString)
                        ris = -2
                    End Try
                    InternalReflection.SetSQLState(False)
                    InternalReflection.RT_TurnTicketStackerCompleted(2)
                    ' The early exit matches the insert branch. This branch does not assign
                    ' CallAnagrafica.
                    If ris = -2 Then InternalReflection.RT_TurnTicketStackerCompleted(1) : Exit Property
                End If
                ' The form is closed in both branches once the command succeeded; after a failed
                ' command the setter has already left, keeping the input for a retry.
                InternalReflection.GetObjectContainer("fTabAnagrafica").Close()
                ' Ticket 1 is released last, after the form is closed, and this release matches
                ' the wait taken before the branch.
                InternalReflection.RT_TurnTicketStackerCompleted(1)

            End Set
        End Property

    End Class

#End Region

End Class

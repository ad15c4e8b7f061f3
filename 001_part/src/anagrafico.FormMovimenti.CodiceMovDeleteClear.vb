' Event handlers for a movements form are exposed as write-only properties: assigning an array
' whose element 0 is the sender and element 1 the event args runs the handler. The code field's
' leave and F8 handlers fill the movement code and description in cTabMovimenti, either from a
' TabTipoMovimenti lookup or from a Scelta pick. The delete handler removes the current
' TabMovimenti row, refreshes the grid and then clears the form through the clear handler. Each
' handler holds turn 1 of the ticket stacker for its whole body, and database work also holds turn
' 2 between SetSQLState(True) and SetSQLState(False).
Imports System.Data.SqlClient
Imports System.Windows.Forms.FormWindowState
Imports System.Data.OleDb

Partial Public Class anagrafico

    Partial Public Class _FormMovimenti5
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' This event handler is exposed as a write-only property. Assigning an array runs the
        ''' setter, with the sender in element 0 and the event args in element 1.
        ''' </summary>
        Public Property CODICEMOV_LEAVE As Object
            Get
            End Get
            Set(value As Object)
                Dim sender As Object, e As Object
                ' Elements 0 and 1 are read, so the assigned array needs at least two elements or
                ' the setter throws before any turn is taken.
                sender = value(0)
                e = value(1)

                ' Turn 1 is held until the matching RT_TurnTicketStackerCompleted(1) at the end of
                ' the setter.
                InternalReflection.RT_WaitForMyTurnTicketStacker(1)

                ' If no row matches, this new record stays as created and its values still
                ' overwrite cTabMovimenti below.
                Dim rTabTipoMovimenti As New Globals_anagrafico.___2gTabTipoMovimenti

                InternalReflection.RT_WaitForMyTurnTicketStacker(2)
                InternalReflection.AutoCloseNewSql("DBDEMO")
                Dim nRecords As Integer
                nRecords = 0
                InternalReflection.SetSQLState(True)
                Try
                    Dim cn As Boolean, loCmdOpenDB As Object
                    cn = True
                    ' The connection is opened here only when it is not already open.
                    If DBDEMO.State <> ConnectionState.Open Then DBDEMO.Open() : cn = False
                    cn = True
                    loCmdOpenDB = DBDEMO.CreateCommand()
                    loCmdOpenDB.CommandText = "Select * From TabTipoMovimenti where CodiceMov= @Par1 "
                    loCmdOpenDB.Connection = DBDEMO
                    InternalReflection.Setinaddparameter(True)
                    ' The code from cTabMovimenti is bound as @Par1 rather than placed in the
                    ' query text.
                    InternalReflection.AddParameter(loCmdOpenDB, "@Par1", cTabMovimenti.CodiceMov, "Microsoft")
                    InternalReflection.Setinaddparameter(False)

                    Dim dData As New DataSet

                    Globals_anagrafico.RowsAffected = InternalReflection.ExecuteQuery("DBDEMO", loCmdOpenDB, dData)
                    Globals_anagrafico.RowsAffected = 0
                    nRecords = 0

                    ' Only the first row is copied; with three matching rows, rows 1 and 2 are
                    ' ignored.
                    If dData.Tables(0).Rows.Count > 0 Then
                        Globals_anagrafico.RowsAffected = dData.Tables(0).Rows.Count
                        nRecords = dData.Tables(0).Rows.Count
                        InternalReflection.Let_Value_TableRow(rTabTipoMovimenti, dData.Tables(0), 0)
                    End If
                    If cn = False Then DBDEMO.Close()
                Catch ex As Exception
                    ' The error is only shown, so execution still reaches the state reset and the
                    ' release of turn 2.
                    MsgBox(ex.Message.ToString)

                End Try
                ' Releases happen in reverse order of acquisition: SQL state, then turn 2, then
                ' turn 1 at the end.
                InternalReflection.SetSQLState(False)
                InternalReflection.RT_TurnTicketStackerCompleted(2)

                ' Code and description are copied after the database turn is released, so the form
                ' always takes the lookup result, even after an error.
                cTabMovimenti.CodiceMov = rTabTipoMovimenti.CodiceMov
                cTabMovimenti.DesMovimento = rTabTipoMovimenti.DesMovimento
                InternalReflection.RT_TurnTicketStackerCompleted(1)
            End Set
        End Property

        Public Property CODICEMOV_KEYDOWN As Object
            Get
            End Get
            Set(value As Object)
                Dim sender As Object, e As Object
                sender = value(0)
                e = value(1)

                InternalReflection.RT_WaitForMyTurnTicketStacker(1)
                ' Only F8 acts; any other key just takes and releases turn 1.
                If e.KeyCode = System.Windows.Forms.Keys.F8 Then
                    Dim rTabTipoMovimenti As New Globals_anagrafico.___2gTabTipoMovimenti
                    ' Scelta receives the current code as a starting value, and its result is
                    ' loaded into a new record before being copied to cTabMovimenti.
                    InternalReflection.Let_Value_Record(rTabTipoMovimenti, _
                                      Scelta("TipoMovimenti", "Tipi Movimenti", cTabMovimenti.CodiceMov, 0, 0, 8, 0))
                    cTabMovimenti.CodiceMov = rTabTipoMovimenti.CodiceMov
                    cTabMovimenti.DesMovimento = rTabTipoMovimenti.DesMovimento
                End If
                InternalReflection.RT_TurnTicketStackerCompleted(1)
            End Set
        End Property

        Public Property BCANCELLA_CLICK As Object
            Get
            End Get
            Set(value As Object)
                Dim sender As Object, e As Object
                sender = value(0)
                e = value(1)

                InternalReflection.RT_WaitForMyTurnTicketStacker(1)

                ' A Progressivo of zero or less skips the database step and only clears the form.
                If cTabMovimenti.Progressivo > 0 Then
                    If InternalReflection.Confirm("Confermi eliminazione") Then
                        InternalReflection.RT_WaitForMyTurnTicketStacker(2)
                        InternalReflection.AutoCloseNewSql("DBDEMO")
                        Dim nRecords As Integer
                        nRecords = 0
                        InternalReflection.SetSQLState(True)
                        Try
                            Dim cn As Boolean, loCmdOpenDB As Object
                            cn = True
                            If DBDEMO.State <> ConnectionState.Open Then DBDEMO.Open() : cn = False
                            cn = True
                            loCmdOpenDB = DBDEMO.CreateCommand()
                            ' Deletes by Progressivo, so only the row of the current movement is
                            ' targeted.
                            loCmdOpenDB.CommandText = "delete from TabMovimenti where Progressivo= @Par1 "
                            loCmdOpenDB.Connection = DBDEMO
                            InternalReflection.Setinaddparameter(True)
                            InternalReflection.AddParameter(loCmdOpenDB, "@Par1", cTabMovimenti.Progressivo, "Microsoft")
                            InternalReflection.Setinaddparameter(False)
                            nRecords = InternalReflection.ExecuteNonQuery("DBDEMO", loCmdOpenDB)
                            If cn = False Then DBDEMO.Close()

                        Catch ex As Exception
                            MsgBox(ex.Message.ToString)
                        End Try
                        InternalReflection.SetSQLState(False)
                        InternalReflection.RT_TurnTicketStackerCompleted(2)
                        ' The grid is refreshed after turn 2 is released and before the form is
                        ' cleared.
                        AggiornaGriglia(7, 0)
                        ' Assigning a three-element array runs the BPULISCI_CLICK setter inline;
                        ' it reads elements 0 and 1, which are Nothing.
                        BPULISCI_CLICK = New Object() {Nothing, Nothing, Nothing}
                    End If
                Else
                    BPULISCI_CLICK = New Object() {Nothing, Nothing, Nothing}
                End If

                InternalReflection.RT_TurnTicketStackerCompleted(1)
            End Set
        End Property

        Public Property BPULISCI_CLICK As Object
            Get
            End Get
            Set(value As Object)
                Dim sender As Object, e As Object
                sender = value(0)
                e = value(1)

                InternalReflection.RT_WaitForMyTurnTicketStacker(1)
                ' Resets the current movement record, so later leave or delete handlers work on an
                ' empty entry.
                cTabMovimenti.Initialize()
                ' Focus moves to the DataMov field so the next entry starts there.
                InternalReflection.GetObjectContainer("FormMovimenti.DataMov").FocusField()
                InternalReflection.RT_TurnTicketStackerCompleted(1)
            End Set
        End Property


    End Class

End Class

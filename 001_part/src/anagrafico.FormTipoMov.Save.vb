' Saves one movement-type record from the form into the TabTipoMovimenti table when the save
' trigger is set. The BSALVA_CLICK setter takes the sender and event arguments packed in an array
' and waits for its turn on ticket 1. If the form passes validation, it inserts or updates the row
' from the fields of cTabTipoMovimenti, running the SQL step inside ticket 2 between SetSQLState
' calls. After a successful write it reloads the grid, reselects the saved row and clears the form
' through the BPULISCI_CLICK setter. Ticket 1 is released at the end whether or not validation
' passed.
Option Strict Off
Option Explicit On

Imports System.Drawing.Printing
Imports VB = Microsoft.VisualBasic

Partial Public Class anagrafico
#Region "Windows Form Designer generated code "
	Partial Public Class _FormTipoMov4
		Inherits System.Windows.Forms.Form
        ''' <summary>
        ''' Holds the record whose CodiceMov, DesMovimento and TipoMov supply the SQL parameters and
        ''' the key used to reselect the grid row; it is late-bound, so these members are resolved
        ''' at run time.
        ''' </summary>
        Public cTabTipoMovimenti As Object
        ''' <summary>
        ''' Works as a call trigger: the getter always returns Nothing, and assigning an array of
        ''' sender and event arguments runs the save.
        ''' </summary>
        Public Property BSALVA_CLICK As Object

            Get
                Return Nothing
            End Get

            Set(ByVal Value As Object)
                Dim sender, e As Object
                Dim _OP_Result_Of_SQLOP_High As Integer
                Dim _MyConnectionWasOpen As Boolean
                Dim _MySqlCommand As Object
                Dim _Salvataggio_Fallito As Boolean = False

                ' Value must be an array with at least two elements: element 0 is the sender and
                ' element 1 the event arguments.
                sender = Value(0)
                e = Value(1)
                Call InternalReflection.RT_WaitForMyTurnTicketStacker(1)
                ' An invalid form skips the save entirely, but ticket 1 is still released at the
                ' end.
                If Not InternalReflection.IsFormValid("FormTipoMov") Then
                Else
                    ' An editable code field leads to inserting a new row; when the field is
                    ' disabled, the row with the current code is updated instead.
                    If InternalReflection.GetObjectContainer("FormTipoMov.CodiceMov").Enabled Then
                        ' Ticket 2 nests inside ticket 1 and is completed after the SQL block in
                        ' each branch.
                        Call InternalReflection.RT_WaitForMyTurnTicketStacker(2)
                        Call InternalReflection.AutoCloseNewSql("DBDEMO")

                        _OP_Result_Of_SQLOP_High = 0

                        Call InternalReflection.SetSQLState(True)

                        Try


                            _MyConnectionWasOpen = True
                            ' The connection is opened only when it is not already open.
                            If DBDEMO.State <> ConnectionState.Open Then
                                Call DBDEMO.Open()
                                _MyConnectionWasOpen = False
                            End If


                            _MyConnectionWasOpen = True

                            _MySqlCommand = DBDEMO.CreateCommand

                            ' Parameters @Par1 to @Par3 are bound in the same order as the column
                            ' list.
                            _MySqlCommand.CommandText = "insert into TabTipoMovimenti( CodiceMov, DesMovimento, TipoMov) values( @Par1 , @Par2 , @Par3 )"
                            _MySqlCommand.Connection = DBDEMO

                            ' Setinaddparameter(True) and Setinaddparameter(False) bracket the
                            ' parameter additions.
                            Call InternalReflection.Setinaddparameter(True)

                            Call InternalReflection.AddParameter(_MySqlCommand, "@Par1", cTabTipoMovimenti.CodiceMov, "Microsoft")

                            Call InternalReflection.AddParameter(_MySqlCommand, "@Par2", cTabTipoMovimenti.DesMovimento, "Microsoft")

                            Call InternalReflection.AddParameter(_MySqlCommand, "@Par3", cTabTipoMovimenti.TipoMov, "Microsoft")

                            Call InternalReflection.Setinaddparameter(False)
                            ' ExecuteNonQuery returns the affected row count, which is kept in
                            ' _OP_Result_Of_SQLOP_High.
                            _OP_Result_Of_SQLOP_High = InternalReflection.ExecuteNonQuery("DBDEMO", _MySqlCommand)
                            If Not _MyConnectionWasOpen Then Call DBDEMO.Close()

                        Catch ex As Exception

                            ' The message is shown, and the grid refresh and the clearing below
                            ' are skipped, so the user's input stays on the form.
                            MsgBox(ex.Message.ToString)
                            _Salvataggio_Fallito = True

                        End Try

                        ' SetSQLState(False) and the ticket 2 release come after the Try block, so
                        ' they also run when the write throws.
                        Call InternalReflection.SetSQLState(False)
                        Call InternalReflection.RT_TurnTicketStackerCompleted(2)
                    Else
                        Call InternalReflection.RT_WaitForMyTurnTicketStacker(2)
                        Call InternalReflection.AutoCloseNewSql("DBDEMO")

                        _OP_Result_Of_SQLOP_High = 0

                        Call InternalReflection.SetSQLState(True)

                        Try


                            _MyConnectionWasOpen = True
                            If DBDEMO.State <> ConnectionState.Open Then
                                Call DBDEMO.Open()
                                _MyConnectionWasOpen = False
                            End If


                            _MyConnectionWasOpen = True

                            _MySqlCommand = DBDEMO.CreateCommand

                            ' @Par1 and @Par4 carry the same value, so the code itself never
                            ' changes. With CodiceMov "A1", the statement sets CodiceMov to "A1"
                            ' where CodiceMov is "A1", updating only DesMovimento and TipoMov.
                            _MySqlCommand.CommandText = "update TabTipoMovimenti set CodiceMov= @Par1 , DesMovimento= @Par2 , TipoMov= @Par3 " & " where " & "CodiceMov= @Par4 "
                            _MySqlCommand.Connection = DBDEMO

                            Call InternalReflection.Setinaddparameter(True)

                            Call InternalReflection.AddParameter(_MySqlCommand, "@Par1", cTabTipoMovimenti.CodiceMov, "Microsoft")

                            Call InternalReflection.AddParameter(_MySqlCommand, "@Par2", cTabTipoMovimenti.DesMovimento, "Microsoft")

                            Call InternalReflection.AddParameter(_MySqlCommand, "@Par3", cTabTipoMovimenti.TipoMov, "Microsoft")

                            Call InternalReflection.AddParameter(_MySqlCommand, "@Par4", cTabTipoMovimenti.CodiceMov, "Microsoft")

                            Call InternalReflection.Setinaddparameter(False)
                            _OP_Result_Of_SQLOP_High = InternalReflection.ExecuteNonQuery("DBDEMO", _MySqlCommand)
                            If Not _MyConnectionWasOpen Then Call DBDEMO.Close()

                        Catch ex As Exception

                            MsgBox(ex.Message.ToString)
                            _Salvataggio_Fallito = True

                        End Try

                        Call InternalReflection.SetSQLState(False)
                        Call InternalReflection.RT_TurnTicketStackerCompleted(2)
                    End If
                    ' Only a successful write in either branch reaches the refresh steps below.
                    If _Salvataggio_Fallito Then GoTo Fine_SALVA
                    AggiornaGriglia(5, 0)
                    ' Reselects the grid row whose CodiceMov matches the saved record, so the
                    ' reloaded grid points at what was just written.
                    InternalReflection.GetObjectContainer("FormTipoMov.griglia").Set_Selected_Index("WHERE", New Object(){"CodiceMov", cTabTipoMovimenti.CodiceMov})
                    ' Clearing comes after the reselection, which reads CodiceMov from the record
                    ' before the form is reset.
                    BPULISCI_CLICK = New Object() {Nothing, Nothing, Nothing}
Fine_SALVA:
                End If
                ' Releases ticket 1 on the valid and invalid form paths alike, including after a
                ' failed write.
                Call InternalReflection.RT_TurnTicketStackerCompleted(1)
            End Set

        End Property

#End Region 
	End Class
End Class

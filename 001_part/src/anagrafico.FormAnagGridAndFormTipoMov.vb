' Two data-entry forms built on the `InternalReflection` runtime: one for personal records in
' `TabAnagrafica`, one for movement types in `TabTipoMovimenti`. Event handlers are written as
' property setters that receive `{sender, e}` in an object array and return `Nothing` from the
' getter. Each handler runs between `RT_WaitForMyTurnTicketStacker(1)` and
' `RT_TurnTicketStackerCompleted(1)`, and SQL work is nested inside ticket 2 together with
' `SetSQLState(True/False)`. Whether the code field is enabled marks whether the on-screen record
' is new or was loaded from the table, and the clear handler resets that state.
Partial Public Class anagrafico
    Partial Public Class _FormAnag3
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Loads the grid's selected record into `cTabAnagrafica` when a grid row is
        ''' double-clicked.
        ''' </summary>
        Public Property GRIGLIA_CELLDOUBLECLICK As Object
            Get
                Return Nothing
            End Get
            Set(ByVal value As Object)
                Dim nRecords As Integer
                Dim e, sender
                Dim ds As System.Data.DataSet
                Dim bConnOpen As Boolean
                Dim cmd
                sender = value(0)
                e = value(1)
                InternalReflection.RT_WaitForMyTurnTicketStacker(1)
                ' Index -1 means no row is selected, so nothing is loaded and only ticket 1 is
                ' released.
                If InternalReflection.GetObjectContainer("FormAnag.griglia").Get_SelectedIndex() = -1 Then
                Else
                    InternalReflection.RT_WaitForMyTurnTicketStacker(2)
                    InternalReflection.AutoCloseNewSql("DBDEMO")
                    nRecords = 0
                    InternalReflection.SetSQLState(True)
                    Try
                        bConnOpen = True
                        ' The connection is opened here only when it is not already open.
                        If DBDEMO.State <> System.Data.ConnectionState.Open Then
                            DBDEMO.Open()
                            bConnOpen = False
                        End If
                        bConnOpen = True
                        cmd = DBDEMO.CreateCommand()
                        cmd.CommandText = "Select * From TabAnagrafica where Codice= @Par1 "
                        cmd.Connection = DBDEMO
                        InternalReflection.Setinaddparameter(True)
                        ' The key comes from the `Codice` column of the selected grid row and is
                        ' passed as a parameter rather than concatenated into the SQL text.
                        InternalReflection.AddParameter(cmd, "@Par1", InternalReflection.GetObjectContainer("FormAnag.griglia").Get_SelectedItem("Codice"), "Microsoft")
                        InternalReflection.Setinaddparameter(False)
                        ds = New System.Data.DataSet()
                        Globals_anagrafico.RowsAffected = InternalReflection.ExecuteQuery("DBDEMO", cmd, ds)
                        Globals_anagrafico.RowsAffected = 0
                        nRecords = 0
                        ' Only row 0 is copied into `cTabAnagrafica`. When no row matches, the
                        ' record object keeps its previous values.
                        If ds.Tables(0).Rows.Count > 0 Then
                            Globals_anagrafico.RowsAffected = ds.Tables(0).Rows.Count
                            nRecords = ds.Tables(0).Rows.Count
                            InternalReflection.Let_Value_TableRow(cTabAnagrafica, ds.Tables(0), 0)
                        End If
                        If Not bConnOpen Then
                            DBDEMO.Close()
                        End If
                    Catch ex As System.Exception
                        ' Any database error is shown to the user. Execution then continues, so
                        ' the SQL state and ticket 2 are still released after a failure.
                        MsgBox(ex.Message.ToString())
                    End Try
                    InternalReflection.SetSQLState(False)
                    InternalReflection.RT_TurnTicketStackerCompleted(2)
                    ' Locking `Codice` after a load keeps the key of the loaded record from being
                    ' edited, and focus moves to `Cognome` for editing.
                    InternalReflection.GetObjectContainer("FormAnag.Codice").Enabled = False
                    InternalReflection.GetObjectContainer("FormAnag.Cognome").FocusField()
                End If
                InternalReflection.RT_TurnTicketStackerCompleted(1)
            End Set
        End Property

        ''' <summary>
        ''' Rebinds the grid to `Codice`, `Cognome`, `Nome` and `Telefono` from `TabAnagrafica`,
        ''' sorted by surname and then first name. The query takes no parameters, hence the empty
        ''' array.
        ''' </summary>
        Public Sub AggiornaGriglia(Optional ByVal __SubroutineID As Integer = 3, Optional ByVal __TicketID As Integer = 0)
            InternalReflection.GetObjectContainer("FormAnag.griglia").RefreshDataSource(__ISqlOperator2("DATASET", "Select Codice, Cognome, Nome, Telefono from TabAnagrafica order by Cognome, Nome", New Object() {}))
        End Sub
    End Class

    Partial Public Class _FormTipoMov4
        Inherits System.Windows.Forms.Form
        ''' <summary>
        ''' Set to the form itself in the constructor.
        ''' </summary>
        Public MyParent As Object
        Public MyFillCollection As Collection = New Collection
        Public MyFillNameCollection As Collection = New Collection
        ''' <summary>
        ''' Each entry is aborted when the form closes.
        ''' </summary>
        Public MyThreadsToKill As New Collection
        Public __MyTimer As New System.Windows.Forms.Timer()

        ''' <summary>
        ''' Brings the form to the front. Because it also disables the timer, each time the timer is
        ''' enabled this runs only once, after 1000 ms.
        ''' </summary>
        Public Sub __MyInterval()
            Me.TopMost = True
            __MyTimer.Enabled = False
            Me.BringToFront()
            System.Windows.Forms.Application.DoEvents()
        End Sub
        Public Sub New()
            MyBase.New()
            'Inizializzazioni
            MyParent = Me
            ' The name matches the `FormTipoMov.` prefix used in the `GetObjectContainer` keys
            ' below.
            Me.Name = "FormTipoMov"
            __MyTimer.Interval = 1000
            AddHandler __MyTimer.Tick, AddressOf __MyInterval
        End Sub
        Private Sub Auto_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
            Dim myObject
            ' Abort errors are swallowed so that one failing thread cannot stop the others from
            ' being aborted.
            For Each myObject In MyThreadsToKill
                Try
                    myObject.Abort()
                Catch
                End Try
            Next myObject
        End Sub
        ''' <summary>
        ''' Refreshes the grid as soon as the form loads, passing 5 as the first argument.
        ''' </summary>
        Private Sub FormTipoMov_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
            AggiornaGriglia(5)
        End Sub

        ''' <summary>
        ''' When focus leaves the code field, looks up `TabTipoMovimenti` for the code just typed. A
        ''' result above zero is treated as a duplicate.
        ''' </summary>
        Public Property CODICEMOV_LEAVE As Object
            Get
                Return Nothing
            End Get
            Set(ByVal value As Object)
                Dim e, sender
                sender = value(0)
                e = value(1)
                InternalReflection.RT_WaitForMyTurnTicketStacker(1)
                If __ISqlOperator3("", "select * from TabTipoMovimenti where CodiceMov= @Par1 ", New Object() {cTabTipoMovimenti.CodiceMov}) > 0 Then
                    MsgBox("Codice duplicato!")
                    ' Blanking the code and refocusing the field forces the user to enter a
                    ' different code before moving on.
                    cTabTipoMovimenti.CodiceMov = ""
                    InternalReflection.GetObjectContainer("FormTipoMov.CodiceMov").FocusField()
                End If
                InternalReflection.RT_TurnTicketStackerCompleted(1)
            End Set
        End Property

        Public Property BCANCELLA_CLICK As Object
            Get
                Return Nothing
            End Get
            Set(ByVal value As Object)
                Dim e, sender
                Dim nRecords As Integer
                Dim bConnOpen As Boolean
                Dim cmd
                sender = value(0)
                e = value(1)
                InternalReflection.RT_WaitForMyTurnTicketStacker(1)
                ' A disabled code field means the current record was loaded from the table. Only
                ' then is a delete offered; otherwise the form is simply cleared.
                If Not InternalReflection.GetObjectContainer("FormTipoMov.CodiceMov").Enabled Then
                    ' If the user declines, nothing is deleted or cleared and only ticket 1 is
                    ' released.
                    If InternalReflection.Confirm("Confermi eliminazione") Then
                        InternalReflection.RT_WaitForMyTurnTicketStacker(2)
                        InternalReflection.AutoCloseNewSql("DBDEMO")
                        nRecords = 0
                        InternalReflection.SetSQLState(True)
                        Try
                            bConnOpen = True
                            If DBDEMO.State <> System.Data.ConnectionState.Open Then
                                DBDEMO.Open()
                                bConnOpen = False
                            End If
                            bConnOpen = True
                            cmd = DBDEMO.CreateCommand()
                            ' The delete is keyed solely on `CodiceMov`, using the value held in
                            ' `cTabTipoMovimenti`.
                            cmd.CommandText = "delete from TabTipoMovimenti where CodiceMov= @Par1 "
                            cmd.Connection = DBDEMO
                            InternalReflection.Setinaddparameter(True)
                            InternalReflection.AddParameter(cmd, "@Par1", cTabTipoMovimenti.CodiceMov, "Microsoft")
                            InternalReflection.Setinaddparameter(False)
                            ' `nRecords` receives the count returned by `ExecuteNonQuery`, but
                            ' nothing below reads it.
                            nRecords = InternalReflection.ExecuteNonQuery("DBDEMO", cmd)
                            If Not bConnOpen Then
                                DBDEMO.Close()
                            End If
                        Catch ex As System.Exception
                            MsgBox(ex.Message.ToString())
                        End Try
                        InternalReflection.SetSQLState(False)
                        InternalReflection.RT_TurnTicketStackerCompleted(2)
                        ' The grid refresh and the clear run after the Try block, so they happen
                        ' even when the delete raised an error.
                        AggiornaGriglia(5)
                        ' Assigning the array runs the clear handler's setter directly, with
                        ' `Nothing` standing in for sender and event args.
                        Me.BPULISCI_CLICK = New Object() {Nothing, Nothing, Nothing}
                    End If
                Else
                    Me.BPULISCI_CLICK = New Object() {Nothing, Nothing, Nothing}
                End If
                InternalReflection.RT_TurnTicketStackerCompleted(1)
            End Set
        End Property

        ''' <summary>
        ''' Resets the form to an empty new record with an editable code field.
        ''' </summary>
        Public Property BPULISCI_CLICK As Object
            Get
                Return Nothing
            End Get
            Set(ByVal value As Object)
                Dim e, sender
                sender = value(0)
                e = value(1)
                InternalReflection.RT_WaitForMyTurnTicketStacker(1)
                ' `Initialize` resets the fields of `cTabTipoMovimenti`. Re-enabling `CodiceMov`
                ' returns the form to new-record state, which also makes the next delete click
                ' just clear the form.
                cTabTipoMovimenti.Initialize()
                InternalReflection.GetObjectContainer("FormTipoMov.CodiceMov").Enabled = True
                InternalReflection.GetObjectContainer("FormTipoMov.CodiceMov").FocusField()
                InternalReflection.RT_TurnTicketStackerCompleted(1)
            End Set
        End Property
    End Class
End Class

' Looks up a code against TabAnagrafica and writes the result into cTabMovimenti, through the
' FormMovimenti form. Event handlers take the form of property setters that receive the sender and
' event args packed in one array. Each handler runs between a wait and a completion call for
' ticket 1. Database work is nested inside ticket 2 and bracketed by SetSQLState calls. A one-shot
' timer can bring the form to the front, and threads registered in MyThreadsToKill are aborted
' when the form closes.
Partial Public Class anagrafico
Partial Public Class _FormMovimenti5
    Inherits System.Windows.Forms.Form

    Public MyParent
    Public MyFillCollection As New Microsoft.VisualBasic.Collection
    Public MyFillNameCollection As New Microsoft.VisualBasic.Collection
    Public MyThreadsToKill As New Microsoft.VisualBasic.Collection
    Public __MyTimer As New System.Windows.Forms.Timer

    ''' <summary>
    ''' Runs on each timer tick. It disables the timer first, so the form is pushed to the front
    ''' once per enabling. DoEvents then pumps pending messages so the change shows immediately.
    ''' </summary>
    Public Sub __MyInterval()
        Me.TopMost = True
        __MyTimer.Enabled = False
        Me.BringToFront()
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Sub New()
        MyParent = Me
        Me.Name = "FormMovimenti"
        ' The tick handler is attached only once, here, so enabling the timer again reuses it with
        ' the same 1000 ms interval.
        __MyTimer.Interval = 1000
        AddHandler __MyTimer.Tick, AddressOf __MyInterval
    End Sub
    ''' <summary>
    ''' Every thread in MyThreadsToKill is aborted once the form has closed. Errors from threads that
    ''' cannot be aborted are ignored, so the rest are still aborted.
    ''' </summary>
    Private Sub Auto_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' myThread is untyped, so Abort is resolved late-bound. An item without an Abort method
        ' raises an error that the empty Catch also absorbs.
        Dim myThread
        For Each myThread In MyThreadsToKill
            Try
                myThread.Abort()
            Catch
            End Try
        Next
    End Sub

    Private Sub FormMovimenti_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AggiornaGriglia(7, 0)
    End Sub
    ''' <summary>
    ''' This setter serves as the leave handler of the code field. Element 0 of value is the sender.
    ''' </summary>
    Public Property CODICE_LEAVE()
        Get

        End Get
        Set(ByVal value)
            Dim sender As Object
            Dim e As Object
            Dim Risultato As Integer

            ' value must be indexable with at least two elements. A shorter value fails here,
            ' before any ticket is taken.
            sender = value(0)
            e = value(1)
            ' Ticket calls nest: wait 1, wait 2, complete 2, complete 1. Each wait must be matched
            ' by a completion with the same number.
            InternalReflection.RT_WaitForMyTurnTicketStacker(1)
            Dim cTabAnagrafica As Globals_anagrafico.___1gTabAnagrafica
            cTabAnagrafica = New Globals_anagrafico.___1gTabAnagrafica
            InternalReflection.RT_WaitForMyTurnTicketStacker(2)

            InternalReflection.AutoCloseNewSql("DBDEMO")

            Risultato = 0

            Dim wasOpen As Boolean
            ' The Catch absorbs every exception from opening or querying, so the
            ' SetSQLState(False) call below is still reached after a failure.
            InternalReflection.SetSQLState(True)

            Try
                wasOpen = True
                If DBDEMO.State <> ConnectionState.Open Then
                    DBDEMO.Open()
                    wasOpen = False
                End If

                wasOpen = True
                Dim Com As Object
                Com = DBDEMO.CreateCommand
                Com.CommandText = "Select * From TabAnagrafica where Codice= @Par1 "
                Com.Connection = DBDEMO
                InternalReflection.Setinaddparameter(True)
                ' The key is the code currently held in cTabMovimenti. It is passed as parameter
                ' @Par1 rather than concatenated into the SQL text.
                InternalReflection.AddParameter(Com, "@Par1", cTabMovimenti.Codice, "Microsoft")
                InternalReflection.Setinaddparameter(False)
                Dim DbMyTab As New DataSet
                RowsAffected = InternalReflection.ExecuteQuery("DBDEMO", Com, DbMyTab)

                RowsAffected = 0
                Risultato = 0
                ' Only row 0 is copied into cTabAnagrafica. Risultato and RowsAffected end up as
                ' the row count, or 0 when nothing matches. For example, two matching rows give 2,
                ' but only the first is used.
                If DbMyTab.Tables(0).Rows.Count > 0 Then
                    RowsAffected = DbMyTab.Tables(0).Rows.Count
                    Risultato = DbMyTab.Tables(0).Rows.Count
                    InternalReflection.Let_Value_TableRow(cTabAnagrafica, DbMyTab.Tables(0), 0)
                End If          'If DbMyTab.Tables(0).Rows.Count > 0 Then
                If Not wasOpen Then
                    DBDEMO.Close()
                End If
            Catch Err As Exception
                MsgBox(Err.Message.ToString)
            End Try
            InternalReflection.SetSQLState(False)

            InternalReflection.RT_TurnTicketStackerCompleted(2)
            ' When no row matched, these values come from the freshly constructed cTabAnagrafica.
            ' The typed code and the description are overwritten with that record's initial
            ' contents. The description joins Cognome, a space, then Nome.
            cTabMovimenti.Codice = cTabAnagrafica.Codice
            cTabMovimenti.DesAnagrafico = cTabAnagrafica.Cognome + " " + cTabAnagrafica.Nome

            InternalReflection.RT_TurnTicketStackerCompleted(1)
        End Set
    End Property

    Public Property CODICE_KEYDOWN()
        Get

        End Get
        Set(ByVal value)
            Dim sender As Object
            Dim evt As Object

            sender = value(0)
            evt = value(1)
            InternalReflection.RT_WaitForMyTurnTicketStacker(1)

            ' Only F8 does anything. Any other key just takes and releases ticket 1. Scelta is
            ' seeded with the current description, and its result is copied into a local record
            ' before the code and joined name are written back.
            If evt.KeyCode = Keys.F8 Then
                Dim cTabAnagrafica As New Globals_anagrafico.___1gTabAnagrafica

                InternalReflection.Let_Value_Record(cTabAnagrafica, Scelta("Anagrafico", "Anagrafiche", cTabMovimenti.DesAnagrafico, 0, 0, 8, 0))
                cTabMovimenti.Codice = cTabAnagrafica.Codice
                cTabMovimenti.DesAnagrafico = cTabAnagrafica.Cognome + " " + cTabAnagrafica.Nome
            End If               'If evt.KeyCode = Keys.f8 Then

            InternalReflection.RT_TurnTicketStackerCompleted(1)
        End Set
    End Property
End Class
End Class

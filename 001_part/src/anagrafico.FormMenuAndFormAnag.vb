' Two nested form classes of anagrafico. A menu form passes the tag of a clicked tree node to the
' Gestione_ routines, and a registry form checks for duplicate codes, deletes records by code and
' clears the entry form. On this form, setter-only properties act as event handlers and receive an
' array holding the sender and the event args. Each such handler brackets its work between
' RT_WaitForMyTurnTicketStacker and RT_TurnTicketStackerCompleted with the same ticket number.
' Both forms abort their registered threads when closed. A shared chiuditutto flag makes the
' menu's close confirmation appear only once.
Imports System.Data.SqlClient

Partial Public Class anagrafico


    Public Class _FormMenu2
        Inherits System.Windows.Forms.Form
#Region "Auto Generated"
        Public MyParent As Object
        Public MyFillCollection As New Collection
        Public MyFillNameCollection As New Collection
        Public MyThreadsToKill As New Collection
        Public __MyTimer As New System.Windows.Forms.Timer
        ''' <summary>
        ''' Turns the timer off on its first tick, so each enabling of the timer raises the form to
        ''' the top once; DoEvents then lets the pending repaint run.
        ''' </summary>
        Public Sub __MyInterval()
            Me.TopMost = True
            Me.__MyTimer.Enabled = False
            Me.BringToFront()
            Application.DoEvents()
        End Sub
        Public Sub New()
            MyParent = Me
            Me.Name = "FormMenu"
            ' With a 1000 ms interval, the raise happens one second after the timer is enabled.
            Me.__MyTimer.Interval = 1000
            AddHandler __MyTimer.Tick, AddressOf __MyInterval
        End Sub
#End Region
#Region "_BUTTON"

#Region "_SET_PARAMETER"
        ''' <summary>
        ''' Acts as a handler, not as a value: the getter always returns Nothing, and the setter
        ''' reads Value(1).Node.Tag, so Value must be an array whose second element has a Node.
        ''' "__MenuEntry1" and any unmatched tag do nothing.
        ''' </summary>
        Public Property Menu___MENUENTRY1()
            Get
                Return Nothing
            End Get
            Set(ByVal Value)
                Select Case Value(1).Node.Tag
                    Case "__MenuEntry1"



                    Case "__MnuItmAuto2"


                        Gestione_TabAnag(2, 0)


                    Case "__MnuItmAuto3"

                        Gestione_TabTipoMovimenti(4, 0)


                    Case "__MnuItmAuto4"
                        Gestione_TabMovimenti(6, 0)

                End Select
            End Set
        End Property
#End Region
#End Region
#Region "_LOAD"
#End Region
#Region "_DO"
#Region "_FORM"
        Private Sub Auto_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
            ' Each entry is aborted late-bound, and its exception is swallowed so that one failing
            ' thread does not stop the rest from being aborted.
            For Each t In MyThreadsToKill
                Try
                    t.Abort()
                Catch
                End Try
            Next
        End Sub

        Private Sub FormMenu_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
            ' Once closing has been confirmed, later FormClosing events pass through without
            ' asking again.
            If chiuditutto = True Then
                Exit Sub
            End If
            If InternalReflection.Confirm("Confermi chiusura applicazione") Then
                chiuditutto = True
                InternalReflection.ApplicationTerminate()
            Else
                ' When the user declines, cancelling the close keeps the menu and the application
                ' open.
                e.Cancel = True
            End If


        End Sub
#End Region
#End Region
    End Class


    Partial Public Class _FormAnag3
        Inherits System.Windows.Forms.Form
#Region "Auto Generated"
        Public MyParent As Object
        Public MyFillCollection As New Collection
        Public MyFillNameCollection As New Collection
        Public MyThreadsToKill As New Collection
        Public __MyTimer As New System.Windows.Forms.Timer
        Public cTabAnagrafica As Object
        Public Sub __MyInterval()
            Me.TopMost = True
            Me.__MyTimer.Enabled = False
            Me.BringToFront()
            Application.DoEvents()
        End Sub
        Public Sub New()
            MyParent = Me
            Me.Name = "FormAnag"
            Me.__MyTimer.Interval = 1000
            AddHandler __MyTimer.Tick, AddressOf __MyInterval
        End Sub
#End Region
#Region "_BUTTON"

#Region "_SET_PARAMETER"
        ''' <summary>
        ''' Runs when the code field is left. If a TabAnagrafica row already has this Codice, for
        ''' example an existing "A1", the count is above 0, so a message is shown, Codice is reset
        ''' to "" and focus returns to the field.
        ''' </summary>
        Public Property CODICE_LEAVE()
            Get
                Return Nothing
            End Get
            Set(ByVal Value)
                Dim sender As Object
                Dim e As Object
                sender = Value(0)
                e = Value(1)
                InternalReflection.RT_WaitForMyTurnTicketStacker(1)
                If __ISqlOperator1("", "select * from TabAnagrafica where Codice= @Par1 ", New Object() {cTabAnagrafica.Codice}) > 0 Then
                    MsgBox("Codice duplicato!")
                    cTabAnagrafica.Codice = ""
                    InternalReflection.GetObjectContainer("FormAnag.Codice").FocusField()
                End If
                ' Reached on both the duplicate and the unique path, so ticket 1 is always
                ' released.
                InternalReflection.RT_TurnTicketStackerCompleted(1)
            End Set
        End Property
        Public Property BCANCELLA_CLICK()
            Get
                Return Nothing
            End Get
            Set(ByVal Value)
                Dim sender As Object
                Dim e As Object
                sender = Value(0)
                e = Value(1)
                Dim SQL_RESULT As Integer
                Dim Connessione_Aperta As Boolean
                Dim varComando As Object
                InternalReflection.RT_WaitForMyTurnTicketStacker(1)
                ' Deletion happens only while the Codice field is disabled. With the field
                ' enabled, the handler skips straight to clearing the form.
                If Not InternalReflection.GetObjectContainer("FormAnag.Codice").Enabled Then

                    If InternalReflection.Confirm("Confermi eliminazione") Then
                        ' Ticket 2 is taken inside ticket 1 and released right after the SQL work,
                        ' before the grid refresh.
                        InternalReflection.RT_WaitForMyTurnTicketStacker(2)

                        InternalReflection.AutoCloseNewSql("DBDEMO")
                        SQL_RESULT = 0
                        InternalReflection.SetSQLState(True)

                        Try
                            Connessione_Aperta = True
                            If DBDEMO.State <> ConnectionState.Open Then
                                DBDEMO.Open()
                                Connessione_Aperta = False
                            End If
                            Connessione_Aperta = True
                            varComando = DBDEMO.CreateCommand
                            varComando.CommandText = "delete from TabAnagrafica where Codice= @Par1 "

                            varComando.Connection = DBDEMO
                            InternalReflection.Setinaddparameter(True)
                            ' The code is bound as @Par1 instead of being concatenated into the
                            ' delete text.
                            InternalReflection.AddParameter(varComando, "@Par1", cTabAnagrafica.Codice, "Microsoft")
                            InternalReflection.Setinaddparameter(False)
                            SQL_RESULT = InternalReflection.ExecuteNonQuery("DBDEMO", varComando)
                            If Not Connessione_Aperta Then DBDEMO.Close()


                        Catch ex As Exception
                            ' An error is only shown. Execution still reaches SetSQLState(False)
                            ' and the release of ticket 2, so that state is restored after a
                            ' failure.
                            MsgBox(ex.Message.ToString)
                        End Try
                        InternalReflection.SetSQLState(False)
                        InternalReflection.RT_TurnTicketStackerCompleted(2)
                        ' Refreshes the grid with the same arguments that are used on load, so the
                        ' deleted row disappears.
                        AggiornaGriglia(3, 0)
                    Else
                        ' Declining the confirmation skips the form clearing but still releases
                        ' ticket 1 at Fine_ELIMINA.
                        GoTo Fine_ELIMINA
                    End If
                End If

                ' Assigning this property runs the BPULISCI_CLICK setter with Nothing for sender
                ' and args, which clears the form after a deletion.
                BPULISCI_CLICK = New Object() {Nothing, Nothing, Nothing}
Fine_ELIMINA:
                InternalReflection.RT_TurnTicketStackerCompleted(1)
            End Set
        End Property
        Public Property BPULISCI_CLICK()
            Get
                Return Nothing
            End Get
            Set(ByVal Value)
                Dim sender As Object
                Dim e As Object
                sender = Value(0)
                e = Value(1)
                InternalReflection.RT_WaitForMyTurnTicketStacker(1)
                ' Resets the record and re-enables Codice, so the next entry is treated as new,
                ' and the delete handler stays inactive until the field is disabled again.
                cTabAnagrafica.Initialize()
                InternalReflection.GetObjectContainer("FormAnag.Codice").Enabled = True
                InternalReflection.GetObjectContainer("FormAnag.Codice").FocusField()
                InternalReflection.RT_TurnTicketStackerCompleted(1)
            End Set
        End Property
#End Region
#End Region
#Region "_LOAD"
        Private Sub FormAnag_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

            AggiornaGriglia(3, 0)

        End Sub
#End Region
#Region "_DO"
#Region "_FORM"
        ''' <summary>
        ''' Mirrors the menu form's cleanup: every registered thread is aborted, and failures are
        ''' ignored.
        ''' </summary>
        Private Sub Auto_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
            For Each t In MyThreadsToKill
                Try
                    t.Abort()
                Catch
                End Try
            Next
        End Sub


#End Region
#End Region

    End Class

End Class

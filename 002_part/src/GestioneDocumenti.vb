' Two form classes nested in documental. In _fGesDocum4, property setters act as button-click
' handlers: each takes a sender/event pair, waits its turn on a numbered ticket stacker, and works
' on the row selected in the fGesDocum.griglia grid. One setter opens document handling for the
' row. The other confirms a deletion, writes a marker file, deletes the record from TabAnagrafica
' and refreshes the grid. _fTabAnagrafica5 brings itself to the front through a one-shot timer and
' aborts its registered threads when it closes.
Imports System.Threading
Imports System.Data.OleDb
Imports System.IO

Partial Public Class documental

Partial Public Class _fGesDocum4
    Inherits Form

    Property BDOCUMENTI_CLICK As Object
        Get
        End Get
        Set(ByVal value As Object)
            ' The setter receives a two-element array in place of normal event arguments: index 0
            ' is the sender and index 1 the event args.
            Dim sender As Object = value(0)
            Dim e As Object = value(1)
            ' Ticket 1 is taken before the selection check and released on both paths, so handlers
            ' sharing this ticket run one at a time.
            InternalReflection.RT_WaitForMyTurnTicketStacker(1)
            If InternalReflection.GetObjectContainer("fGesDocum.griglia").Get_SelectedIndex <> -1 Then

                ' This runs only when the grid has a selected row (index not -1), and that row's
                ' ID is passed on.
                GesDocumenti(InternalReflection.GetObjectContainer("fGesDocum.griglia").Get_SelectedItem("ID"), 7, 0)

            End If

            InternalReflection.RT_TurnTicketStackerCompleted(1)
        End Set

    End Property

    Property BCANCELLA_CLICK As Object
        Get
        End Get
        Set(ByVal value As Object)
            Dim sender As Object = value(0)
            Dim e As Object = value(1)
            InternalReflection.RT_WaitForMyTurnTicketStacker(1)

            If InternalReflection.GetObjectContainer("fGesDocum.griglia").Get_SelectedIndex <> -1 Then

                ' The prompt shows the selected row's RagioneSociale, Cognome and Nome on separate
                ' lines; if the user declines, nothing else happens.
                If InternalReflection.Confirm("Confermi eliminazione di: " & vbCrLf & vbCrLf & _
                            InternalReflection.GetObjectContainer("fGesDocum.griglia").Get_SelectedItem("RagioneSociale") & vbCrLf _
                            & InternalReflection.GetObjectContainer("fGesDocum.griglia").Get_SelectedItem("Cognome") & vbCrLf & _
                            InternalReflection.GetObjectContainer("fGesDocum.griglia").Get_SelectedItem("Nome")) Then

                    Dim FileName As String = RecINI.FileIn + "\" + GetFileName(3, 0)

                    ' The file holds the row ID followed by DELETEALL on the next line, and it is
                    ' written before the database row is deleted.
                    System.IO.File.WriteAllText(FileName, InternalReflection.GetObjectContainer("fGesDocum.griglia").Get_SelectedItem("ID") & vbCrLf & "DELETEALL")

                    ' Ticket 2 is nested inside ticket 1 and released before the grid refresh.
                    InternalReflection.RT_WaitForMyTurnTicketStacker(2)
                    InternalReflection.AutoCloseNewSql("DB")
                    Dim ris As Integer = 0
                    InternalReflection.SetSQLState(True)
                    Try
                        Dim Connessione As Boolean = True
                        If DB.State <> ConnectionState.Open Then
                            DB.Open()
                            Connessione = False
                        End If
                        Connessione = True

                        Dim Mycom As Object = DB.CreateCommand()
                        Mycom.CommandText = "delete from TabAnagrafica where ID= @Par1 "
                        Mycom.Connection = DB
                        InternalReflection.Setinaddparameter(True)
                        ' The ID is bound through the @Par1 parameter rather than concatenated
                        ' into the SQL text.
                        InternalReflection.AddParameter(Mycom, "@Par1", InternalReflection.GetObjectContainer("fGesDocum.griglia").Get_SelectedItem("ID"), "Microsoft")
                        InternalReflection.Setinaddparameter(False)
                        ris = InternalReflection.ExecuteNonQuery("DB", Mycom)

                        If Connessione = False Then
                            DB.Close()
                        End If
                    Catch ex As System.Exception
                        MsgBox(ex.Message.ToString)
                    End Try

                    InternalReflection.SetSQLState(False)
                    InternalReflection.RT_TurnTicketStackerCompleted(2)

                    Me.RefreshGriglia(5, 0)

                End If

            End If

            InternalReflection.RT_TurnTicketStackerCompleted(1)
        End Set

    End Property
End Class

Partial Public Class _fTabAnagrafica5
    Inherits Form

    Public MyParent As Object

    Public CallAnagrafica, quale, lTabAnagrafica As Object

    Public __MyTimer As New System.Windows.Forms.Timer
    ''' <summary>
    ''' The timer disables itself on its first tick, so the form is raised to topmost only once, one
    ''' second after the timer starts.
    ''' </summary>
    Public Sub __MyInterval()
        TopMost = True : __MyTimer.Enabled = False
        Me.BringToFront()
        Application.DoEvents()
    End Sub
    Public Sub New()
        MyParent = Me : Name = "fTabAnagrafica"
        __MyTimer.Interval = 1000
        AddHandler __MyTimer.Tick, AddressOf __MyInterval
    End Sub

    Public MyFillCollection, MyFillNameCollection, MyThreadsToKill As New Collection

    ''' <summary>
    ''' Each collected thread is aborted, and its exceptions are ignored so that one failure does
    ''' not stop the rest or the close.
    ''' </summary>
    Private Sub Auto_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Dim myThread
        For Each myThread In MyThreadsToKill
            Try
                myThread.Abort()
            Catch : End Try
        Next
    End Sub


End Class

End Class

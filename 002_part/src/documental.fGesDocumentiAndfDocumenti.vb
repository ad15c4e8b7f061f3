' Forms and a record class for a document feature. All three forms share the same setup: a
' one-second timer that brings the form to the front once, a collection of threads aborted on
' closing, and write-only properties that act as event handlers. Each handler receives a
' sender/event pair as an array and runs between RT_WaitForMyTurnTicketStacker(1) and
' RT_TurnTicketStackerCompleted(1). _fDocumenti7 lists TabDocumenti rows for IDAnagrafico, then
' fetches documents by exchanging request and ".done" files in RecINI.FileOut and copying them
' into a local Temp folder. ___18lTabDocumenti holds one document record whose setters refresh the
' forms in MyForms, and _fGesSingleDoc8 fills that record's title from its original path.
Imports System.IO
Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports System.Threading

Partial Public Class documental

    Partial Public Class _fTabAnagrafica5
        Inherits System.Windows.Forms.Form

    End Class

    ''' <summary>
    ''' Its four buttons hand IDAnagrafico to Richiama, RichiamaMulti, Archivia or
    ''' GestioneSalvaMulti, each with its own numeric code and 0.
    ''' </summary>
    Public Class _fGesDocumenti6
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Set to the form itself by the constructor.
        ''' </summary>
        Public MyParent As Object
        Public MyFillCollection As New Collection
        Public MyFillNameCollection As New Collection
        Public MyThreadsToKill As New Collection

        Public __MyTimer As New System.Windows.Forms.Timer
        Public IDAnagrafico As Object
        ''' <summary>
        ''' Clears Enabled on its first tick, so each enabling of the timer raises the form once,
        ''' one second later, and leaves it TopMost.
        ''' </summary>
        Public Sub __MyInterval()

            Me.TopMost = True
            __MyTimer.Enabled = False
            Me.BringToFront()
            Application.DoEvents()

        End Sub
        Sub New()

            MyParent = Me
            Me.Name = "fGesDocumenti"
            Me.__MyTimer.Interval = 1000
            AddHandler Me.__MyTimer.Tick, AddressOf __MyInterval

        End Sub
        ''' <summary>
        ''' Items are late-bound, so Abort is resolved at run time. A thread that throws is skipped,
        ''' so the rest are still aborted and closing goes on.
        ''' </summary>
        Private Sub Auto_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

            For Each MyThread As Object In MyThreadsToKill
                Try
                    MyThread.Abort
                Catch
                    ' Continue
                End Try
            Next

        End Sub
        ''' <summary>
        ''' The getter always returns Nothing. Assigning an array whose items 0 and 1 are sender and
        ''' event args runs the click.
        ''' </summary>
        Public Property BRICHIAMA_CLICK As Object
            Get
                Return Nothing
            End Get
            Set(_Value As Object)

                Dim Sender As Object = _Value(0)
                Dim e As Object = _Value(1)
                InternalReflection.RT_WaitForMyTurnTicketStacker(1)
                Call Richiama(Me.IDAnagrafico, 8, 0)
                InternalReflection.RT_TurnTicketStackerCompleted(1)
            End Set

        End Property
        Public Property BRICHIAMA2_CLICK As Object
            Get
                Return Nothing
            End Get
            Set(_Value As Object)

                Dim Sender As Object = _Value(0)
                Dim e As Object = _Value(1)
                InternalReflection.RT_WaitForMyTurnTicketStacker(1)
                Call RichiamaMulti(Me.IDAnagrafico, 11, 0)
                InternalReflection.RT_TurnTicketStackerCompleted(1)
            End Set

        End Property
        Public Property BARCHIVIA_CLICK As Object
            Get
                Return Nothing
            End Get
            Set(_Value As Object)

                Dim Sender As Object = _Value(0)
                Dim e As Object = _Value(1)
                InternalReflection.RT_WaitForMyTurnTicketStacker(1)
                Call Archivia(Me.IDAnagrafico, 9, 0)
                InternalReflection.RT_TurnTicketStackerCompleted(1)
            End Set

        End Property
        Public Property BARCHIVIA2_CLICK As Object
            Get
                Return Nothing
            End Get
            Set(_Value As Object)

                Dim Sender As Object = _Value(0)
                Dim e As Object = _Value(1)
                InternalReflection.RT_WaitForMyTurnTicketStacker(1)
                Call GestioneSalvaMulti(Me.IDAnagrafico, 15, 0)
                InternalReflection.RT_TurnTicketStackerCompleted(1)
            End Set

        End Property
    End Class
    Public Class _fDocumenti7
        Inherits System.Windows.Forms.Form

        Public MyParent As Object
        Public MyFillCollection As New Collection
        Public MyFillNameCollection As New Collection
        Public MyThreadsToKill As New Collection

        Public __MyTimer As New System.Windows.Forms.Timer
        Public IDAnagrafico As Object
        Public Sub __MyInterval()

            Me.TopMost = True
            __MyTimer.Enabled = False
            Me.BringToFront()
            Application.DoEvents()

        End Sub
        Sub New()

            MyParent = Me
            Me.Name = "fDocumenti"
            Me.__MyTimer.Interval = 1000
            AddHandler Me.__MyTimer.Tick, AddressOf __MyInterval

        End Sub
        Private Sub Auto_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

            For Each MyThread As Object In MyThreadsToKill
                Try
                    MyThread.Abort
                Catch
                    ' Continue
                End Try
            Next

        End Sub
        Private Sub fDocumenti_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load

            ' @Par1 is bound to IDAnagrafico, and the rows, ordered by Titolo, become the data
            ' source of "fDocumenti.lv".
            InternalReflection.GetObjectContainer("fDocumenti.lv").RefreshDataSource(__ISqlOperator3("DATASET", "select * from TabDocumenti where IDAnagrafico= @Par1  order by Titolo", New Object() {Me.IDAnagrafico}))
        End Sub
        Public Property BRICHIAMA_CLICK As Object
            Get
                Return Nothing
            End Get
            Set(_Value As Object)

                Dim Sender As Object = _Value(0)
                Dim e As Object = _Value(1)
                InternalReflection.RT_WaitForMyTurnTicketStacker(1)
                InternalReflection.WaitForm(True, "Operazione in corso...")

                ' Empties the relative folder Temp first, so after this click it holds only what
                ' this click fetches, unless a delete fails. If Temp is missing, GetFiles throws
                ' and the message is shown before the fetch goes on.
                Try
                    Try
                        Dim i As Integer = -1
                        Dim files As String() = System.IO.Directory.GetFiles("Temp", "*.*")
                        For Each file As String In files
                            i += 1

                            System.IO.File.Delete(file)
                        Next
                    Catch ex As Exception
                        MsgBox(ex.Message.ToString())
                    End Try
                Catch
                    ' Continue
                End Try
                Try
                    Dim i As Integer = -1
                    ' Each key of "fDocumenti.lvrc" becomes one request: a file named by
                    ' GetFileName(3, 0) in RecINI.FileOut, whose whole text is the key.
                    For Each elem As String In InternalReflection.GetObjectContainer("fDocumenti.lvrc").GetKeys
                        i += 1
                        Dim f As String = GetFileName(3, 0)
                        System.IO.File.WriteAllText(RecINI.FileOut & "\" & f, elem)
                        Dim j As Integer = 0
                        ' Polls once a second for the reply "<request>.done". The status shows j -
                        ' MaxRetry, so with MaxRetry 30 it counts -30, -29 … -1, and then the user
                        ' is asked whether to keep waiting.
                        While Not System.IO.File.Exists(RecINI.FileOut & "\" & f & ".done")
                            Thread.Sleep(1000)
                            InternalReflection.WaitForm(True, "Operazione in corso...(TimeOut: " & j - RecINI.MaxRetry & ")")
                            j += 1
                            If j = RecINI.MaxRetry Then
                                InternalReflection.WaitForm(False, Nothing)
                                If InternalReflection.Confirm("Superato tempo massimo di attesa predefinito: vuoi continuare ad attendere comunque?") Then
                                    ' Resetting j gives another full MaxRetry seconds before
                                    ' asking again.
                                    j = 0
                                    InternalReflection.WaitForm(True, "Operazione in corso...")
                                Else
                                    Try
                                        System.IO.File.Delete(RecINI.FileOut & "\" & f)
                                    Catch
                                        'Continue
                                    End Try
                                    ' Cancelling removes the request file and skips the copy, the
                                    ' folder opening and the form closing. Documents copied for
                                    ' earlier keys stay in Temp.
                                    GoTo ExitProc
                                End If
                            End If
                        End While
                        If Not Directory.Exists("Temp") Then
                            Directory.CreateDirectory("Temp")
                        End If
                        ' The second line of the ".done" file names the document inside FileOut. A
                        ' reply with fewer than two lines throws, and the outer catch then skips
                        ' the remaining keys.
                        Dim DoneFile As String() = File.ReadAllLines(RecINI.FileOut & "\" & f & ".done")


                        ' Overwrites any same-named copy in Temp, then deletes both the source and
                        ' the reply, so FileOut keeps neither.
                        File.Copy(RecINI.FileOut & "\" & DoneFile(1), "Temp\" & DoneFile(1), True)
                        File.Delete(RecINI.FileOut & "\" & DoneFile(1))
                        File.Delete(RecINI.FileOut & "\" & f & ".done")

                    Next
                Catch ex As Exception
                    MsgBox(ex.Message.ToString)
                End Try
                ' This runs after errors as well, so the folder opens even when some or all copies
                ' failed.
                ' Mono 6.8's Process.Start opens no folder or document (mono/mono#17204): on Linux
                ' xdg-open opens them. Temp is made first, as no document may have created it.
                Directory.CreateDirectory("Temp")
                ' On Unix the folder goes to xdg-open. Elsewhere Process.Start on a folder path
                ' lets the shell open it.
                Dim ProcessObj As Process = If(Environment.OSVersion.Platform = PlatformID.Unix, Process.Start("xdg-open", "Temp"), Process.Start("Temp"))
                ' The form is closed through its container name, and only after all keys are
                ' handled or an error ends the loop.
                InternalReflection.GetObjectContainer("fDocumenti").Close
                InternalReflection.WaitForm(False, Nothing)
' Both the normal path and the cancel path arrive here, so either releases ticket 1.
ExitProc:

                InternalReflection.RT_TurnTicketStackerCompleted(1)
            End Set

        End Property
    End Class

    ''' <summary>
    ''' One TabDocumenti record. __Fields names its five properties separated by "|", and the
    ''' _Default_ fields supply the values Initialize restores.
    ''' </summary>
    Public Class ___18lTabDocumenti
        ''' <summary>
        ''' Forms to refresh after any property change.
        ''' </summary>
        Public MyForms As New Collection
        Public _Default_Titolo As String = ""
        Public _Default_PercorsoOriginale As String = ""
        Public _Default_Annotazioni As String = ""
        Public _Default_IDCategoria As Integer = 0
        Public _Default_Categoria As String = ""

        Private _Titolo As String
        Private _PercorsoOriginale As String
        Private _Annotazioni As String
        Private _IDCategoria As Integer
        Private _Categoria As String
        ''' <summary>
        ''' Like every property here, the setter stores the value and then asks gInternalReflection
        ''' to refresh MyForms, so bound forms follow each change at once.
        ''' </summary>
        Public Property Titolo As String
            Get
                Return (_Titolo)
            End Get
            Set(ByVal value As String)
                _Titolo = value
                gInternalReflection.RefreshFromClass(MyForms)
            End Set
        End Property

        Public Property PercorsoOriginale As String
            Get
                Return (_PercorsoOriginale)
            End Get
            Set(ByVal value As String)
                _PercorsoOriginale = value
                gInternalReflection.RefreshFromClass(MyForms)
            End Set
        End Property

        Public Property Annotazioni As String
            Get
                Return (_Annotazioni)
            End Get
            Set(ByVal value As String)
                _Annotazioni = value
                gInternalReflection.RefreshFromClass(MyForms)
            End Set
        End Property

        Public Property IDCategoria As Integer
            Get
                Return (_IDCategoria)
            End Get
            Set(ByVal value As Integer)
                _IDCategoria = value
                gInternalReflection.RefreshFromClass(MyForms)
            End Set
        End Property

        Public Property Categoria As String
            Get
                Return (_Categoria)
            End Get
            Set(ByVal value As String)
                _Categoria = value
                gInternalReflection.RefreshFromClass(MyForms)
            End Set
        End Property

        Public __Fields As String = "Titolo|PercorsoOriginale|Annotazioni|IDCategoria|Categoria"
        ''' <summary>
        ''' Writes the backing fields directly, so the five resets cause one refresh at the end
        ''' instead of five. That refresh is skipped while gInternalReflection is Nothing.
        ''' </summary>
        Public Sub Initialize()

            Me._Titolo = _Default_Titolo
            Me._PercorsoOriginale = _Default_PercorsoOriginale
            Me._Annotazioni = _Default_Annotazioni
            Me._IDCategoria = _Default_IDCategoria
            Me._Categoria = _Default_Categoria
            If Not IsNothing(gInternalReflection) Then
                gInternalReflection.RefreshFromClass(MyForms)
            End If

        End Sub
        Sub New()

            Initialize()
        End Sub
        Public Sub InitClever()

        End Sub
        ''' <summary>
        ''' The record name, without the prefix that the class name carries.
        ''' </summary>
        Public Function RecordName() As String
            Return "lTabDocumenti"
        End Function
    End Class

    Partial Public Class _fGesSingleDoc8
        Inherits System.Windows.Forms.Form

        Public MyParent As Object
        Public MyFillCollection As New Collection
        Public MyFillNameCollection As New Collection
        Public MyThreadsToKill As New Collection

        Public __MyTimer As New System.Windows.Forms.Timer
        Public IDAnagrafico As Object
        ''' <summary>
        ''' Late-bound record, used here through Titolo and PercorsoOriginale.
        ''' </summary>
        Public lTabDocumenti As Object
        Public Sub __MyInterval()

            Me.TopMost = True
            __MyTimer.Enabled = False
            Me.BringToFront()
            Application.DoEvents()

        End Sub
        Sub New()

            MyParent = Me
            Me.Name = "fGesSingleDoc"
            Me.__MyTimer.Interval = 1000
            AddHandler Me.__MyTimer.Tick, AddressOf __MyInterval

        End Sub
        Private Sub Auto_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

            For Each MyThread As Object In MyThreadsToKill
                Try
                    MyThread.Abort
                Catch
                    ' Continue
                End Try
            Next

        End Sub
        Public Property PERCORSOORIGINALE_LEAVE As Object
            Get
                Return Nothing
            End Get
            Set(_Value As Object)

                Dim Sender As Object = _Value(0)
                Dim e As Object = _Value(1)
                InternalReflection.RT_WaitForMyTurnTicketStacker(1)
                ' The title is cleared first, so an empty path leaves it empty. For example,
                ' "C:\docs\report.pdf" yields "report.pdf". FileInfo does not need the file to
                ' exist.
                lTabDocumenti.Titolo = ""
                If lTabDocumenti.PercorsoOriginale <> "" Then
                    ' FileInfo rejects paths with invalid characters by throwing: the error is
                    ' shown and the title stays empty.
                    Try
                        Dim AppoFileInfo As New FileInfo(lTabDocumenti.PercorsoOriginale)
                        lTabDocumenti.Titolo = AppoFileInfo.Name
                    Catch ex As Exception
                        MsgBox(ex.Message.ToString)
                    End Try
                End If
                InternalReflection.RT_TurnTicketStackerCompleted(1)
            End Set

        End Property
    End Class

End Class

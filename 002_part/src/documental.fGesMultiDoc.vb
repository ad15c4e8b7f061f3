' Shows the documents linked to one IDAnagrafico in a grid and lets the user open, copy or delete
' them by trading small request files with another process through the RecINI.FileOut folder. On
' load, AggiornaGriglia fills RecDocumenti from TabDocumenti and the grid is rebound to it. The
' click handlers count the rows whose SiNo box is ticked to choose between acting on the selected
' row and acting on every ticked row. Opening and copying go through RichiamaFile, which writes
' the document ID, waits for a ".done" reply naming the delivered file, then copies that file to
' Temp or to a chosen folder. Deletion only writes an ID plus "DELETE" request and does not wait
' for a reply. Each handler body is wrapped in a wait on ticket stacker 1 and a matching
' completion call.
Partial Public Class documental
    Partial Public Class ___20RecDocumenti

        ''' <summary>
        ''' Resets every field to its default value, then asks gInternalReflection, when it is set,
        ''' to refresh the forms bound to the class.
        ''' </summary>
        Public Sub Initialize()
            _SiNo = _Default_SiNo
            _ID = _Default_ID
            _Titolo = _Default_Titolo
            _DataUltimaMod = _Default_DataUltimaMod
            _Annotazioni = _Default_Annotazioni

            If Not IsNothing(gInternalReflection) Then
                gInternalReflection.RefreshFromClass(MyForms)
            End If
        End Sub

        Public Sub InitClever()

        End Sub

        Public Function RecordName() As String
            RecordName = "RecDocumenti"
        End Function
    End Class

    Public Class _fGesMultiDoc9
        Inherits System.Windows.Forms.Form
        Public MyParent As Object
        Public MyFillCollection As New Collection
        Public MyFillNameCollection As New Collection
        Public MyThreadsToKill As New Collection
        Public __MyTimer As New System.Windows.Forms.Timer
        ''' <summary>
        ''' The tick disables the timer, so each enabling raises the form to the top once, about a
        ''' second later.
        ''' </summary>
        Public Sub __MyInterval()
            TopMost = True
            __MyTimer.Enabled = False
            Me.BringToFront()
            Application.DoEvents()
        End Sub
        Public Sub New()
            MyParent = Me
            Me.Name = "fGesMultiDoc"
            __MyTimer.Interval = 1000
            AddHandler __MyTimer.Tick, AddressOf __MyInterval
        End Sub

        ''' <summary>
        ''' Every object in MyThreadsToKill is aborted; an exception from one is swallowed so the
        ''' remaining entries are still aborted.
        ''' </summary>
        Private Sub Auto_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

            '** Ripulisco il Thread
            Dim xT As Object
            For Each xT In MyThreadsToKill
                Try
                    xT.Abort()
                Catch ex As Exception

                End Try
            Next

        End Sub
        Public RecDocumenti As Object


        Public Sub AggiornaGriglia(Optional ByVal __SubroutineID As Integer = 12, Optional ByVal __TicketID As Integer = 0)
            RecDocumenti.clear()
            InternalReflection.Let_Value_Record(RecDocumenti, __ISqlOperator7("DATASET", "select 0 as SiNo, ID, Titolo, DataUltimaMod, Annotazioni from TabDocumenti where IDAnagrafico= @Par1  Order by DataUltimaMod Desc", New Object() {IDAnagrafico}))
        End Sub


        Public IDAnagrafico As Object
        ''' <summary>
        ''' The records must be loaded before RefreshDataSource, because the grid is bound to
        ''' RecDocumenti.
        ''' </summary>
        Private Sub fGesMultiDoc_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
            AggiornaGriglia()
            InternalReflection.GetObjectContainer("fGesMultiDoc.griglia").RefreshDataSource(RecDocumenti)

        End Sub

        ''' <summary>
        ''' The setter acts as the click handler: Value carries {sender, e}. The Get returns
        ''' nothing.
        ''' </summary>
        Public Property BRICHIAMA_CLICK()
            Get
            End Get
            Set(ByVal Value)
                Dim e As Object
                Dim sender As Object
                sender = Value(0)
                e = Value(1)

                InternalReflection.RT_WaitForMyTurnTicketStacker(1)
                Dim num_sel As Integer = 0
                Dim i As Integer
                For i = 0 To RecDocumenti.Count - 1
                    If RecDocumenti(i).SiNo Then
                        num_sel = num_sel + 1
                    End If
                Next
                ' With no grid selection nothing happens, even if some rows are ticked.
                If InternalReflection.GetObjectContainer("fGesMultiDoc.griglia").Get_SelectedIndex = -1 Then

                ElseIf num_sel = 0 Then

                    ' With no ticked rows, the setter behaves like a double-click and opens the
                    ' selected row in Temp.
                    GRIGLIA_CELLDOUBLECLICK = {Nothing, Nothing, Nothing}

                Else

                    ' The target folder is asked for once, into RecInp.CopiaIn, and then each
                    ' ticked document is fetched in turn. For example, three ticked rows mean
                    ' three separate request and reply exchanges.
                    Dim RecInp As New ___22RecInp
                    ScegliCartellaCopia(RecInp, 14, 0)
                    For i = 0 To RecDocumenti.Count - 1
                        If RecDocumenti(i).SiNo Then
                            RichiamaFile(RecDocumenti(i).ID, RecInp.CopiaIn, 13, 0)
                        End If
                    Next
                End If
                InternalReflection.RT_TurnTicketStackerCompleted(1)
            End Set
        End Property

        Public Property BELIMINA_CLICK()
            Get
            End Get
            Set(ByVal Value)
                Dim e As Object
                Dim sender As Object
                sender = Value(0)
                e = Value(1)

                InternalReflection.RT_WaitForMyTurnTicketStacker(1)
                Dim num_sel As Integer = 0
                Dim i As Integer
                For i = 0 To RecDocumenti.Count - 1
                    If RecDocumenti(i).SiNo Then
                        num_sel = num_sel + 1
                    End If
                Next

                ' Unlike the open handler, ticked rows are acted on here even when no row is
                ' selected. Nothing happens only when there is neither a tick nor a selection.
                If num_sel = 0 And InternalReflection.GetObjectContainer("fGesMultiDoc.griglia").Get_SelectedIndex = -1 Then

                ElseIf num_sel = 0 Then

                    If InternalReflection.Confirm("Confermi eliminazione di: " & InternalReflection.GetObjectContainer("fGesMultiDoc.griglia").Get_SelectedItem("Titolo")) Then
                        ' The request names only the selected ID and the word DELETE, and no reply
                        ' is awaited.
                        System.IO.File.WriteAllText(RecINI.FileOut & "\" & GetFileName(3, 0), InternalReflection.GetObjectContainer("fGesMultiDoc.griglia").Get_SelectedItem("ID") & vbCrLf & "DELETE")
                    End If

                Else

                    If InternalReflection.Confirm("Confermi Multi eliminazione?") Then

                        For i = 0 To RecDocumenti.Count - 1
                            If RecDocumenti(i).SiNo Then
                                ' Each ticked row gets its own request file, named by a fresh
                                ' GetFileName call.
                                System.IO.File.WriteAllText(RecINI.FileOut & "\" & GetFileName(3, 0), RecDocumenti(i).ID & vbCrLf & "DELETE")
                            End If
                        Next

                    End If

                End If

                InternalReflection.RT_TurnTicketStackerCompleted(1)
            End Set
        End Property

        ''' <summary>
        ''' A double-click opens the selected document into Temp, because CopiaIn is empty.
        ''' </summary>
        Public Property GRIGLIA_CELLDOUBLECLICK()
            Get
            End Get
            Set(ByVal Value)
                Dim e As Object
                Dim sender As Object
                sender = Value(0)
                e = Value(1)
                InternalReflection.RT_WaitForMyTurnTicketStacker(1)
                RichiamaFile(InternalReflection.GetObjectContainer("fGesMultiDoc.griglia").Get_SelectedItem("ID"), "", 13, 0)
                InternalReflection.RT_TurnTicketStackerCompleted(1)
            End Set
        End Property

        ''' <summary>
        ''' The request file name is fixed once at the start, and the same name plus ".done" is the
        ''' reply the loop waits for.
        ''' </summary>
        Public Sub RichiamaFile(ByVal IDDocumento As Integer, ByVal CopiaIn As String, Optional ByVal __SubroutineID As Integer = 13, Optional ByVal __TicketID As Integer = 0)
            Dim NomeFile As String = GetFileName(3, 0)
            InternalReflection.WaitForm(True, "Operazione in corso...")
            Try

                ' Opening (CopiaIn empty) first empties Temp so that only the new document lands
                ' there. A failed clear is shown in a message but does not stop the request.
                If CopiaIn = "" Then

                    Try
                        Dim r As Integer
                        r = -1
                        For Each file As String In IO.Directory.GetFiles("Temp", "*.*")
                            r += 1
                            IO.File.Delete(file)
                        Next
                    Catch ex As Exception
                        MsgBox(ex.Message.ToString)
                    End Try

                End If

            Catch EX_BIG As Exception

            End Try
            ' The request file holds just the document ID.
            IO.File.WriteAllText(RecINI.FileOut & "\" & NomeFile, IDDocumento)

            Dim startTime As Integer = 0
            ' Polls once per second. The shown countdown is startTime minus MaxRetry. For example,
            ' with MaxRetry 30 it reads -30, -29 and so on. When startTime reaches MaxRetry, Yes
            ' restarts the count, while No deletes the request and returns with the wait form
            ' hidden.
            Do Until System.IO.File.Exists(RecINI.FileOut & "\" & NomeFile & ".done")
                System.Threading.Thread.Sleep(1000)
                InternalReflection.WaitForm(True, "Operazione in corso...(TimeOut: " & startTime - RecINI.MaxRetry & ")")
                startTime = startTime + 1
                If startTime = RecINI.MaxRetry Then
                    InternalReflection.WaitForm(False, Nothing)
                    If InternalReflection.Confirm("Superato tempo massimo di attesa predefinito: vuoi continuare ad attendere comunque?") Then
                        startTime = 0
                        InternalReflection.WaitForm(True, "Operazione in corso...")
                    Else
                        Try
                            IO.File.Delete(RecINI.FileOut & "\" & NomeFile)
                        Catch ex As Exception

                        End Try
                        Exit Sub
                    End If
                End If
            Loop

            ' Temp is created only here, after the reply arrives. The earlier clear therefore
            ' reports an error when Temp does not exist yet.
            If Not IO.Directory.Exists("Temp") Then
                IO.Directory.CreateDirectory("Temp")
            End If
            ' The second line of the reply, Righe(1), is the name of the delivered file inside
            ' FileOut. The first line is not read.
            Dim Righe() As String = System.IO.File.ReadAllLines(RecINI.FileOut & "\" & NomeFile & ".done")
            ' A name that is not a bare file name aborts the exchange: the reply is deleted,
            ' nothing is copied or opened, and the delivered file is left in place.
            If Not IsNomeFileSemplice(Righe(1)) Then
                IO.File.Delete(RecINI.FileOut & "\" & NomeFile & ".done")
                InternalReflection.WaitForm(False, Nothing)
                Exit Sub
            End If
            ' A failed copy (the target open elsewhere, its folder missing or not writable) is
            ' shown, and the reply is still cleared and the wait form hidden.
            Try
                ' The copy overwrites any file of the same name in the target folder.
                If CopiaIn = "" Then
                    IO.File.Copy(RecINI.FileOut & "\" & Righe(1), "Temp\" & Righe(1), True)
                Else

                    IO.File.Copy(RecINI.FileOut & "\" & Righe(1), CopiaIn & "\" & Righe(1), True)

                End If
            Catch ex As Exception
                MsgBox(ex.Message.ToString)
            End Try
            ' Both the delivered document and the reply are removed from FileOut, copied or not, so
            ' the exchange folder does not accumulate files.
            IO.File.Delete(RecINI.FileOut & "\" & Righe(1))
            IO.File.Delete(RecINI.FileOut & "\" & NomeFile & ".done")
            ' Only opening launches the document; copying to a folder stops after the copy.
            If CopiaIn = "" Then
                ' The document opens in the application associated with its extension (on Linux
                ' through xdg-open: Mono 6.8's Process.Start opens no document, mono/mono#17204).
                Dim Avvio As System.Diagnostics.Process = If(Environment.OSVersion.Platform = PlatformID.Unix, Process.Start("xdg-open", """Temp/" & Righe(1) & """"), Process.Start("Temp\" & Righe(1)))
            End If
            InternalReflection.WaitForm(False, Nothing)
        End Sub

        ''' <summary>
        ''' Accepts only a bare file name: not blank, not "." or "..", with no invalid file-name
        ''' characters, and unchanged by GetFileName. For example, "a.pdf" passes, while "..\a.pdf"
        ''' fails because the path separator is an invalid file-name character.
        ''' </summary>
        Private Shared Function IsNomeFileSemplice(ByVal Nome As String) As Boolean
            If String.IsNullOrEmpty(Nome) OrElse Nome.Trim() = "" Then Return False
            If Nome = "." OrElse Nome = ".." Then Return False
            If Nome.IndexOfAny(IO.Path.GetInvalidFileNameChars()) >= 0 Then Return False
            Return String.Equals(IO.Path.GetFileName(Nome), Nome, StringComparison.Ordinal)
        End Function

    End Class

    Partial Public Class _fCopia10
        Inherits System.Windows.Forms.Form
        Public MyParent As Object
        Public MyFillCollection As New Collection
        Public MyFillNameCollection As New Collection
        Public MyThreadsToKill As New Collection
        Public __MyTimer As New System.Windows.Forms.Timer
        Public Sub __MyInterval()
            TopMost = True
            __MyTimer.Enabled = False
            Me.BringToFront()
            Application.DoEvents()
        End Sub
        ''' <summary>
        ''' Same timer and close setup as the grid form; only the Name differs.
        ''' </summary>
        Public Sub New()
            MyParent = Me
            Me.Name = "fCopia"
            __MyTimer.Interval = 1000
            AddHandler __MyTimer.Tick, AddressOf __MyInterval
        End Sub

        Private Sub Auto_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

            '** Ripulisco il Thread
            Dim xT As Object
            For Each xT In MyThreadsToKill
                Try
                    xT.Abort()
                Catch ex As Exception

                End Try
            Next

        End Sub
        ''' <summary>
        ''' Typed as Object, so members such as CopiaIn are resolved at run time.
        ''' </summary>
        Public RecInp As Object

    End Class
End Class

' Builds a list of files, ArrDocumenti, shown in the form's Documenti container. The add handler
' picks one file, asks before adding a path already listed, appends it with its file name as
' title, refreshes the list and selects the new row. The remove handler asks before deleting the
' selected row. Each handler waits for turn ticket 1, and every exit path, including the GoTo
' jumps, reaches the completion call. Closing the form aborts any threads registered in
' MyThreadsToKill.
Partial Public Class documental
    Partial Public Class _fSalvaMultiDoc11
        Inherits System.Windows.Forms.Form

#Region " Codice generato dalla finestra di progettazione Windows Form "

        Public MyParent
        Public MyFillCollection As New Collection
        Public MyFillNameCollection As New Collection
        Public MyThreadsToKill As New Collection

        Public __MyTimer As New Timer

        ''' <summary>
        ''' The handler turns its own timer off, so each enabling of __MyTimer brings the form to
        ''' the top once, one second later.
        ''' </summary>
        Public Sub __MyInterval()
            TopMost = True
            __MyTimer.Enabled = False
            BringToFront()
            Application.DoEvents()
        End Sub

        Public Sub New()
            MyBase.New()

            MyParent = Me
            Me.Name = "fSalvaMultiDoc"
            'Aspetta un secondo
            __MyTimer.Interval = 1000        'Tick ogni secondo
            AddHandler __MyTimer.Tick, AddressOf __MyInterval
        End Sub

#End Region

        Private Sub Auto_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
            ' Abort failures are swallowed so that one failing thread does not stop the rest from
            ' being aborted or the form from closing.
            For Each dThread In MyThreadsToKill
                Try
                    dThread.Abort()
                Catch
                End Try
            Next
        End Sub

        Public Property BAGGIUNGI_CLICK()
            Get
            End Get
            Set(ByVal Value)

                Dim sender, e


                sender = Value(0)
                e = Value(1)

                InternalReflection.RT_WaitForMyTurnTicketStacker(1)
                Dim NomeFile$ = GetSingleFile(17, 0)
                If Trim(NomeFile$) <> "" Then
                    For I As Integer = 0 To ArrDocumenti.Count - 1
                        ' The match ignores case and surrounding spaces, so "C:\Doc\A.pdf " equals
                        ' "c:\doc\a.pdf".
                        If UCase(ArrDocumenti(I).PercorsoOriginale).trim = UCase(NomeFile$).Trim Then
                            ' Answering yes leaves the loop and adds the file anyway; answering no
                            ' jumps past the add and only releases the ticket.
                            If InternalReflection.Confirm("Attenzione il file: " & NomeFile$ & " e' gia' presente il lista: continuo?") Then
                                Exit For
                            End If
                            GoTo SalvaUscita
                        End If
                    Next I
                    Dim Info As New IO.FileInfo(NomeFile$)
                    ArrDocumenti.AddNew()
                    ' The title is the bare file name, so "C:\Doc\a.pdf" gives "a.pdf".
                    ArrDocumenti(ArrDocumenti.Count - 1).Titolo = Info.Name
                    ArrDocumenti(ArrDocumenti.Count - 1).PercorsoOriginale = NomeFile$
                    InternalReflection.GetObjectContainer("fSalvaMultiDoc.Documenti").RefreshDataSource(ArrDocumenti)

                    InternalReflection.GetObjectContainer("fSalvaMultiDoc.Documenti").Set_Selected_Index("TO", New Object() {ArrDocumenti.Count - 1})
                End If

SalvaUscita:
                InternalReflection.RT_TurnTicketStackerCompleted(1)
            End Set
        End Property

        Public Property BTOGLI_CLICK()
            Get
            End Get
            Set(ByVal Value)

                Dim sender, e


                sender = Value(0)
                e = Value(1)

                InternalReflection.RT_WaitForMyTurnTicketStacker(1)
                ' A value of -1 means no row is selected; the jump still releases the ticket.
                If InternalReflection.GetObjectContainer("fSalvaMultiDoc.Documenti").Get_SelectedIndex() = -1 Then GoTo TogliUscita
                If InternalReflection.Confirm("Tolgo dall'elenco: " & InternalReflection.GetObjectContainer("fSalvaMultiDoc.Documenti").Get_SelectedItem("Titolo")) Then
                    Try
                        ' A failed removal is ignored, and the list is refreshed from ArrDocumenti
                        ' anyway.
                        ArrDocumenti.RemoveAt(InternalReflection.GetObjectContainer("fSalvaMultiDoc.Documenti").Get_SelectedIndex)
                    Catch Errore As Exception
                    End Try
                    InternalReflection.GetObjectContainer("fSalvaMultiDoc.Documenti").RefreshDataSource(ArrDocumenti)
                End If

TogliUscita:
                InternalReflection.RT_TurnTicketStackerCompleted(1)
            End Set
        End Property
    End Class
End Class

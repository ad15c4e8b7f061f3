' Provides assorted runtime services for the application: process shutdown, window and tab
' control, XML conversion through ClsXML, mail sending through SmtpClient with an optional editing
' dialog, small statistics helpers, date helpers and idle auto-close of database connections. The
' auto-close members share colldbautoclose, keyed by the upper-cased database name.
' DataBaseAutoClose adds an entry and starts its watcher thread, AutoCloseNewSql marks the entry
' as recently used, and EndCmdAutoClosedb aborts every watcher and closes the connections;
' ApplicationTerminate runs that cleanup before ending the process. SetDebugPos sends a position
' to a debugger over IPC, then blocks until a loopback TCP peer connects.
Imports SharedInterface
Imports System.ComponentModel
Imports System.IO
Imports System.Xml.XPath
Imports System.Net
Imports System.Net.Sockets
Imports System.Net.Mail
Imports System.Text
Imports System.Threading
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Ipc


Partial Public Class ClsReflection

    ''' <summary>
    ''' Sets the termination flag and runs connection and ticket-thread cleanup before
    ''' Environment.Exit(0), because Exit ends the process and nothing after it runs.
    ''' </summary>
    Public Sub ApplicationTerminate()
        MyFormStub = Nothing


        Application.DoEvents()
        IsApplicationTerminated = True
        EndCmdAutoClosedb()
        StopThreadTicket()

        Environment.Exit(0)
    End Sub

    ''' <summary>
    ''' Accepts 0 (normal), 1 (maximized) and 2 (minimized); any other value leaves the desktop
    ''' window state unchanged.
    ''' </summary>
    Public Sub SetDesktopState(ByVal valore As Integer)
        Select Case valore
            Case 0
                gFrmDesktop.WindowState = FormWindowState.Normal
            Case 1
                gFrmDesktop.WindowState = FormWindowState.Maximized
            Case 2
                gFrmDesktop.WindowState = FormWindowState.Minimized
        End Select
    End Sub
    Public Function SerializeToXML(ByVal Name As String, ByVal obj As Object) As String
        Dim ClsXML1 As New ClsXML

        Return ClsXML1.ToXml(0, Name, obj)

    End Function
    ''' <summary>
    ''' For an IBindingList, FromXml's result is the return value; for any other object the parsed
    ''' result is passed with obj to Let_Value_Record and Nothing is returned, so callers must read
    ''' obj instead.
    ''' </summary>
    Public Function DeSerializeFromXml(ByVal name As String, ByVal obj As Object) As Object
        Dim ClsXML1 As New ClsXML
        Dim theCollection As Object
        If TypeOf (obj) Is IBindingList Then

            theCollection = ClsXML1.FromXml(name, 0, Nothing, obj, "", -1)

        Else

            Let_Value_Record(ClsXML1.FromXml(name, 0, Nothing, obj, "", -1), obj)
            theCollection = Nothing

        End If

        Return theCollection

    End Function


    Public Sub SetDebugPos(ByVal quale As Integer)
        DebugPos = quale
        Try
            Dim channelsett As New Hashtable()
            channelsett("portName") = "ToDBG"
            channelsett("exclusiveAddressUse") = False

            Dim chnl As New IpcChannel(channelsett, Nothing, Nothing)
            ChannelServices.RegisterChannel(chnl, False)

            Dim remoteObj As IRTM6IPCC
            remoteObj = CType(Activator.GetObject(GetType(IRTM6IPCC), "ipc://IPCFromDBG/RemoteDBG"), IRTM6IPCC)
            remoteObj.DoCmd("", quale, 0, Nothing)

            ' The channel is registered and unregistered within the same call, so each call starts
            ' without a channel left over from an earlier one.
            ChannelServices.UnregisterChannel(chnl)
        Catch ex As Exception

            MsgBox(ex.Message.ToString)

        End Try
        CiclaInDbg = False
        Dim server As New TcpListener(IPAddress.Parse("127.0.0.1"), 50889)

        ' Start Listeneting at the specified port        
        server.Start()

        ' Accept the connection.          
        Dim client As TcpClient = server.AcceptTcpClient()
        Dim stream As NetworkStream = client.GetStream()

        ' VB array bounds are inclusive, so this buffer holds 1025 bytes.
        Dim bytes(1024) As Byte
        Dim i As Int32 = stream.Read(bytes, 0, bytes.Length)
        Dim accepted As String = Encoding.ASCII.GetString(bytes, 0, i)
        stream.Close()
        client.Close()
        server.Stop()

    End Sub


    ''' <summary>
    ''' Returns "" on success, "[ABORT]" when the dialog is closed without sending, or the exception
    ''' text when building or sending fails; send errors are not thrown to the caller.
    ''' </summary>
    Public Function SendMail(ByVal MailFrom As String,
                         ByVal MailTo As Object(),
                         ByVal MailCC As Object(),
                         ByVal MailBCC As Object(),
                         ByVal MailAttach As Object(),
                         ByVal MailObject As String,
                         ByVal MailBody As String,
                         Optional ByVal UseSSL As Boolean = False,
                         Optional ByVal HostSmtp As String = "",
                         Optional ByVal UserSMTP As String = "",
                         Optional ByVal PswdSMTP As String = "",
                         Optional ByVal ShowIF As Boolean = False) As String

        Dim Message As String = ""
        If ShowIF Then
            Dim f As New FSendMail
            f.MailFROM = MailFrom
            f.MailTo = MailTo
            f.MailCC = MailCC
            f.MailBCC = MailBCC
            ' If() turns a Nothing attachment array into an empty one, so the dialog starts with
            ' no attachments.
            For Each f2 In If(MailAttach, New Object() {})
                f.MailAttach.Add(f2)
            Next
            f.MailObject = MailObject
            f.MailBody = MailBody

            f.UseSSL = UseSSL
            f.HostSmtp = HostSmtp
            f.UserSMTP = UserSMTP
            f.PswdSMTP = PswdSMTP
            f.ShowDialog()
            If f.sendm = False Then
                Message = "[ABORT]"
                Return Message
            End If

            ' The dialog's edited values replace every parameter; attachments come from the list
            ' box items.
            MailFrom = f.MailFROM
            MailTo = f.MailTo
            MailCC = f.MailCC
            MailBCC = f.MailBCC
            ' When the list box is empty, MailAttach stays Nothing and the attachment step below
            ' is skipped.
            MailAttach = Nothing
            Dim i As Integer = -1
            For Each Item In f.ListBox1.Items
                i += 1
                ReDim Preserve MailAttach(i)
                MailAttach(i) = Item

            Next
            MailObject = f.MailObject
            MailBody = f.MailBody

        End If
        Dim smtpClient As New System.Net.Mail.SmtpClient()
        Dim message1 As New System.Net.Mail.MailMessage()

        Try
            message1.IsBodyHtml = False

            For Each n_mailto As Object In MailTo
                ' In a late-bound comparison, a Nothing entry equals "", so blank and Nothing
                ' entries are both skipped.
                If n_mailto = "" Then Continue For
                message1.To.Add(n_mailto)
            Next

            If Not IsNothing(MailCC) Then
                For Each n_mailto As Object In MailCC
                    If n_mailto = "" Then Continue For
                    message1.CC.Add(n_mailto)
                Next
            End If

            If Not IsNothing(MailBCC) Then
                For Each n_mailto As Object In MailBCC
                    If n_mailto = "" Then Continue For
                    message1.Bcc.Add(n_mailto)
                Next
            End If

            If Not IsNothing(MailAttach) Then
                For Each n_allegati As Object In MailAttach
                    If n_allegati = "" Then Continue For
                    ' Each entry is a file path; the Attachment opens that file, which is why
                    ' attachments are disposed after sending.
                    message1.Attachments.Add(New System.Net.Mail.Attachment(CStr(n_allegati)))
                Next
            End If

            message1.From = New MailAddress(MailFrom)
            ' An empty host or user keeps SmtpClient's default host and credentials.
            If HostSmtp <> "" Then
                smtpClient.Host = HostSmtp
            End If

            If UserSMTP <> "" Then
                smtpClient.Credentials = New System.Net.NetworkCredential(UserSMTP, PswdSMTP)
            End If
            smtpClient.EnableSsl = UseSSL

            message1.Subject = MailObject
            message1.BodyEncoding = System.Text.Encoding.UTF8
            message1.Body = MailBody

            smtpClient.Send(message1)
            ' Disposing the attachments releases their file streams on both the success and the
            ' failure path.
            For Each ff As Net.Mail.Attachment In message1.Attachments
                ff.Dispose()
            Next
        Catch ex As System.Exception
            For Each ff As Net.Mail.Attachment In message1.Attachments
                ff.Dispose()
            Next
            System.GC.Collect()
            Message = ex.Message
        Finally
            For Each ff As Net.Mail.Attachment In message1.Attachments
                ff.Dispose()
            Next
            System.GC.Collect()
        End Try
        Return Message
    End Function

    ''' <summary>
    ''' Accumulates least-squares sums from LBound to UBound of X; Y must cover the same indexes.
    ''' Example X={1,2,3}, Y={2,4,6}: n=3, sx=6, sy=12, sxx=14, sxy=28, syy=56, so slope=12/6=2,
    ''' intercept=(168-168)/6=0, correlation=12/sqrt(6*24)=1. Any ritorna other than 1 to 3 returns
    ''' 0. If all X values are equal, the denominator is zero and CDec throws on the non-finite
    ''' result.
    ''' </summary>
    Function REGLIN(ByRef X As Object, ByRef Y As Object, ByVal ritorna As Integer) As Decimal
        ' The running sums are Single, so large or many values lose precision before the Double
        ' formulas.
        Dim sbar, ssubxy, mbar2 As Double, sx, sy, sxy, sxx, syy As Single
        Dim n As Single, I, _from, _to As Long
        'X-VALUES ARRAY; Y-VALUES ARRAY; 1A INDICE = 1 ->  REGRESSIONE LINEARE  RITORNA mbar2
        '                                              ->  INTERCETTA           RITORNA sbar 
        '                                              ->  COEFFIC.DI CORRELAZ. RITORNA ssubxy
        _from = LBound(X)
        _to = UBound(X)
        n = _to - _from + 1

        For I = _from To _to

            sx = sx + X(I)
            sy = sy + Y(I)
            sxx = sxx + (X(I) * X(I))
            sxy = sxy + (X(I) * Y(I))
            syy = syy + (Y(I) * Y(I))

        Next I


        mbar2 = ((n * sxy) - (sx * sy)) / ((n * sxx) - (sx * sx))
        sbar = ((sxx * sy) - (sx * sxy)) / ((n * sxx) - (sx * sx))

        ssubxy = ((n * sxy) - (sx * sy)) / Math.Sqrt(((n * sxx) - (sx * sx)) * ((n * syy) - (sy * sy)))

        Select Case ritorna
            Case 1
                Return CDec(mbar2)
            Case 2
                Return CDec(sbar)
            Case 3
                Return CDec(ssubxy)
        End Select
    End Function
    ''' <summary>
    ''' Sample Pearson correlation: (Σxy − n·x̄·ȳ) / ((n−1)·sx·sy). With X={1,2,3} and Y={2,4,6}:
    ''' sx=1, sy=2, Cuv=2·1·2=4, and 28−3·2·4=4, giving 1. num2 must have at least as many elements
    ''' as num1.
    ''' </summary>
    Function GetCorrelation(ByVal num1 As Object, ByVal num2 As Object) As Decimal
        Dim Cuv As Double = (num1.Length - 1) * (GetStandardDeviation(num1) * GetStandardDeviation(num2))
        Dim SumXY As Double = 0
        For i As Object = 0 To (num1.Length - 1)
            SumXY += num1(i) * num2(i)
        Next
        Dim Result As Double = SumXY - (num1.Length * GetAvg(num1) * GetAvg(num2))
        Return CDec(Result / Cuv)
    End Function
    ''' <summary>
    ''' Sample standard deviation using n−1, from Σx and Σx². For {1,2,3}: (3·14−36)/(3·2)=1, giving
    ''' 1. With one element this becomes 0/0 and CDec throws.
    ''' </summary>
    Function GetStandardDeviation(ByVal num As Object) As Decimal
        Dim Sx As Double = 0
        Dim Sx2 As Double = 0
        Dim i As Integer = 0
        For i = 0 To (num.Length - 1)
            Sx += num(i)
            Sx2 += Math.Pow(num(i), 2)
        Next
        Dim DSx As Double = (num.Length * Sx2) - Math.Pow(Sx, 2)
        Dim N As Double = CDbl(num.Length)
        Return CDec(Math.Sqrt(DSx / (N * (N - 1))))
    End Function
    ''' <summary>
    ''' An empty array gives 0/0, and CDec throws.
    ''' </summary>
    Function GetAvg(ByVal num As Object) As Decimal
        Dim Sum As Double = 0
        Dim i As Integer = 0
        For i = 0 To (num.Length - 1)
            Sum += num(i)
        Next
        Dim Avg As Double = Sum / Convert.ToDouble(num.Length)
        Return CDec(Avg)
    End Function

    ''' <summary>
    ''' Only the form's direct child controls are searched, and only the first TabControl gets the
    ''' index. Returns False if the form is not open or has no such control.
    ''' </summary>
    Public Function SetScreen(ByVal formname As String, ByVal quale As Integer) As Boolean

        Dim ff As Form = Application.OpenForms.Item(formname)
        If IsNothing(ff) Then
            Return False
        End If

        For Each ctrl In ff.Controls
            If TypeOf (ctrl) Is TabControl Then
                DirectCast(ctrl, TabControl).SelectedIndex = quale
                Return True
            End If
        Next
        Return False

    End Function

    Public Function AddDays(ByVal Ndays As Integer, ByVal miadata As Date) As Date
        AddDays = DateAdd(DateInterval.Day, Ndays, miadata)

    End Function

    ''' <summary>
    ''' Weekday with Sunday first yields 1 to 7, which matches the FirstDayOfWeek values Sunday=1 to
    ''' Saturday=7. Only "ITALY", in any case, is recognized; any other State returns "".
    ''' </summary>
    Public Function GetWeekDay(ByVal miadata As Date, ByVal State As String) As String
        Dim StrState As String = ""
        Dim mydataWD = DateAndTime.Weekday(miadata, FirstDayOfWeek.Sunday)
        Select Case UCase(State)
            Case "ITALY"
                Select Case mydataWD
                    Case FirstDayOfWeek.Sunday
                        StrState = "Domenica"
                    Case FirstDayOfWeek.Monday
                        StrState = "Lunedi'"
                    Case FirstDayOfWeek.Tuesday
                        StrState = "Martedi'"
                    Case FirstDayOfWeek.Wednesday
                        StrState = "Mercoledi'"
                    Case FirstDayOfWeek.Thursday
                        StrState = "Giovedi'"
                    Case FirstDayOfWeek.Friday
                        StrState = "Venerdi'"
                    Case FirstDayOfWeek.Saturday
                        StrState = "Sabato"
                End Select

        End Select

        Return StrState
    End Function

    ''' <summary>
    ''' Every watcher thread checks this flag before closing, so True suspends closing for all
    ''' databases without stopping the threads.
    ''' </summary>
    Public Sub fAutoCloseDisabled(ByVal sino As Boolean)
        AutoCloseDisabled = sino
    End Sub
    ''' <summary>
    ''' objs holds the name, the connection and the idle period in milliseconds. Each round sets the
    ''' entry's timeout to 0, then sleeps one period. It closes the open connection only if no
    ''' AutoCloseNewSql call restored the timeout meanwhile, no SQL is running, and closing is not
    ''' disabled. The loop never exits; only Abort ends it.
    ''' </summary>
    Public Sub ThreadDatabaseAutoClose(ByVal objs As Object)
        Dim num As Integer = 0
        Do While True
            Dim th As thautoclose = Nothing
            Do While True
                Try
                    ' The watcher starts before DataBaseAutoClose adds the entry, so the lookup is
                    ' retried every second until the entry exists.
                    th = CType(colldbautoclose.Item(UCase(objs(0))), thautoclose)
                    Exit Do
                Catch ex As Exception
                    num += 1
                    ' num is never reset, so only the fourth failed lookup in the thread's life is
                    ' logged.
                    If num = 4 Then
                        ConsWrite(ex.Message.ToString, 0)
                    End If
                    Threading.Thread.Sleep(1000)
                End Try

            Loop

            ' Example with a period of 60000: this sets 0 and the thread sleeps 60 s. A query in
            ' that window restores 60000, so no close happens; the connection closes after one
            ' full idle period. With a period of 0 the loop never sleeps, so the reset has no
            ' effect.
            th.timeout = 0

            Threading.Thread.Sleep(objs(2))

            If th.timeout = 0 And SQLConnectionRunning = False Then
                Try

                    ' State and close are late-bound; any error here is ignored and the loop
                    ' continues.
                    If objs(1).State = ConnectionState.Open And Not AutoCloseDisabled Then
                        ConsWrite("[Auto-Close]: " & objs(0), 0)
                        objs(1).close()

                    End If
                Catch ex As Exception

                End Try


            End If

        Loop
    End Sub

    ''' <summary>
    ''' The entry's dbname field holds the connection object, which EndCmdAutoClosedb later closes.
    ''' The key is the upper-cased name, so registering a name that differs only in case makes
    ''' Collection.Add throw.
    ''' </summary>
    Public Sub DataBaseAutoClose(ByVal dbname As String, ByVal objDatabase As Object, ByVal timeout As Integer)
        Dim newdb As New thautoclose

        newdb.dbname = objDatabase
        newdb.timeout = timeout
        newdb.savetime = timeout
        Dim objs(2) As Object

        objs(0) = dbname
        objs(1) = objDatabase
        objs(2) = timeout
        Application.DoEvents()
        newdb.ThreadObject = New Thread(AddressOf ThreadDatabaseAutoClose)
        newdb.ThreadObject.Start(objs)

        colldbautoclose.Add(newdb, UCase(dbname))

    End Sub
    ''' <summary>
    ''' Call this on each use of the named connection to restart its idle period; names that were
    ''' never registered are ignored.
    ''' </summary>
    Public Sub AutoCloseNewSql(ByVal dbname As String)
        Dim tt As thautoclose
        If colldbautoclose.Contains(UCase(dbname)) Then
            tt = CType(colldbautoclose.Item(UCase(dbname)), thautoclose)
            tt.timeout = tt.savetime
        End If

    End Sub

    ''' <summary>
    ''' Aborts each watcher first, so none can close a connection concurrently, then closes any
    ''' connection not already closed. An error on one entry is logged and the loop moves on;
    ''' entries stay in the collection.
    ''' </summary>
    Public Sub EndCmdAutoClosedb()
        If colldbautoclose.Count = 0 Then
            Exit Sub
        End If
        ConsColor(ConsoleColor.Red)
        ConsWrite("Auto-Close Database Connections.", 1)
        For Each th As thautoclose In colldbautoclose
            Try
                th.ThreadObject.Abort()
                If th.dbname.State <> ConnectionState.Closed Then
                    ConsWrite(".", 0)
                    th.dbname.close()

                End If
            Catch ex As Exception
                ConsWrite(ex.Message.ToString, 0)
            End Try

        Next
        ConsResetColor()
    End Sub

    ''' <summary>
    ''' The comparison is case-insensitive and uses Form.Name, not the window caption.
    ''' </summary>
    Public Function WindowExists(ByVal Wname As String) As Boolean
        WindowExists = False
        For Each form1 As Form In Application.OpenForms
            If (UCase(Wname)) = (UCase(form1.Name)) Then
                WindowExists = True
                Exit Function
            End If
        Next

    End Function

    ''' <summary>
    ''' Holds the single wait window; it is recreated when missing or disposed, for example after
    ''' the user closes it.
    ''' </summary>
    Private WaitFormStub As FormGeneric

    ''' <summary>
    ''' Shows a small window on top with the message, or closes it.
    ''' </summary>
    Public Sub WaitForm(ByVal show As Boolean, ByVal message As String)
        If show Then
            If IsNothing(WaitFormStub) OrElse WaitFormStub.IsDisposed Then
                WaitFormStub = New FormGeneric With {.Name = "WaitForm", .TopMost = True, .ControlBox = False, .StartPosition = FormStartPosition.CenterScreen, .Height = 80}
                WaitFormStub.Controls.Add(New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter})
                WaitFormStub.Show()
            End If
            ' The label added at creation is the form's only control, so index 0 addresses it.
            ' DoEvents repaints it so the text appears even while the caller keeps the UI thread
            ' busy.
            WaitFormStub.Controls(0).Text = message
            Application.DoEvents()
        ElseIf Not IsNothing(WaitFormStub) Then
            WaitFormStub.Close()
            WaitFormStub = Nothing
        End If
    End Sub

End Class

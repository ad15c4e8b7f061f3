Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Threading
Imports System.Threading.Tasks
Imports NUnit.Framework
Imports RTM6

''' <summary>
''' The runtime's own services, through ClsReflection and its screens: the database configuration
''' screen, mail, files, images, turn tickets and shared values, the debugger hook.
''' </summary>
<TestFixture>
Public Class RuntimeServicesTests
    ''' <summary>
    ''' The runtime's shared reflection object, taken after StartRuntime in SetUp.
    ''' </summary>
    Private r As ClsReflection
    Private cartella As String
    ''' <summary>
    ''' Every timer WhenShown starts goes into this list. TearDown can then stop any timer still
    ''' polling when a test ends before its form appeared.
    ''' </summary>
    Private attese As New List(Of Windows.Forms.Timer)
    ''' <summary>
    ''' The listener of the last SmtpServer call. It is kept here so TearDown frees port 25 even
    ''' when no client ever connected.
    ''' </summary>
    Private smtp As TcpListener

    <SetUp>
    Public Sub Start()
        TestDb.StartRuntime()
        r = ModGlobals.InternalReflection
        ' A uniquely named temp folder per test, so files from one test never meet another's.
        cartella = Path.Combine(Path.GetTempPath(), "rtmsvc_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(cartella)
    End Sub

    <TearDown>
    Public Sub StopWaiting()
        attese.ForEach(Sub(t) t.Stop())
        ' The null-conditional call covers tests that never started a server.
        smtp?.Stop()
    End Sub

    ''' <summary>
    ''' Runs the action on the first modal form that fits, at the tick after the one that first
    ''' sees it, when its modal loop runs.
    ''' </summary>
    Private Sub WhenShown(ByVal adatto As Func(Of Form, Boolean), ByVal azione As Action(Of Form))
        ' A Windows Forms timer ticks on the UI thread, so it keeps running while a modal dialog's
        ' message loop is pumping.
        Dim t As New Windows.Forms.Timer With {.Interval = 100}
        Dim visto As Form = Nothing
        AddHandler t.Tick, Sub()
                               Dim f As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(x) x.Modal AndAlso adatto(x))
                               ' This is a two-tick handshake. For example, tick 1 finds nothing,
                               ' tick 2 finds dialog D and stores it, and tick 3 finds D again and
                               ' acts. If the fitting form changes or disappears, the count starts
                               ' over.
                               If f Is Nothing OrElse f IsNot visto Then
                                   visto = f
                                   Exit Sub
                               End If
                               ' The timer is stopped before the action. Otherwise an action that
                               ' runs its own modal work could be re-entered by a later tick.
                               t.Stop()
                               azione(f)
                           End Sub
        attese.Add(t)
        t.Start()
    End Sub

    Private Shared Function Find(Of T As Control)(ByVal padre As Control, ByVal nome As String) As T
        ' The search includes nested controls. It throws if no control has the name, and the cast
        ' throws if the control is of another type.
        Return CType(padre.Controls.Find(nome, True)(0), T)
    End Function

    ''' <summary>
    ''' Writes a configuration of one database under a folder of its own, then opens the screen as
    ''' the runtime starts it with no application: Form1's second button, the key typed into
    ''' DecryptKey; the action runs on the first modal form that fits.
    ''' </summary>
    Private Sub OpenDatabaseScreen(ByVal chiave As String, ByVal adatto As Func(Of Form, Boolean), ByVal azione As Action(Of Form))
        ' PATH_DBS is global, so it is redirected to the temp folder only for this call and
        ' restored in Finally.
        Dim dbs As String = ModGlobals.PATH_DBS
        ModGlobals.PATH_DBS = cartella
        Try
            Directory.CreateDirectory(cartella & "\Config")
            ' The test key is set before the configuration file is written, and cleared in Finally
            ' so no later test inherits it.
            ModGlobals.SQL_DECRYPT_PASSWORD = TestDb.Key
            ' The file holds one record whose fields are separated by |, with a trailing |. The
            ' save test expects rows to read back in this same shape.
            ModGlobals.WriteEncryptedFile(cartella & "\Config\DatabaseConnections", "MSSQL|DBDEMO|Data Source=127.0.0.1,1;Initial Catalog=DBDEMO|Microsoft|")
            ' The two waiters run independently. This one types the key into DecryptKey, and the
            ' second handles whatever form the caller's test picks.
            WhenShown(Function(f) TypeOf f Is DecryptKey,
                      Sub(k)
                          Find(Of TextBox)(k, "TextBox1").Text = chiave
                          Find(Of Button)(k, "Button1").PerformClick()
                      End Sub)
            WhenShown(adatto, azione)
            ' The modal forms run inside PerformClick. So the Using block and the Finally run only
            ' after every dialog opened by Button2 has closed.
            Using f1 As New Form1
                f1.Show()
                Find(Of Button)(f1, "Button2").PerformClick()
            End Using
        Finally
            ModGlobals.PATH_DBS = dbs
            ModGlobals.SQL_DECRYPT_PASSWORD = ""
        End Try
    End Sub

    <Test>
    Public Sub DatabaseScreenTakesTheKeyFromDecryptKeyAndSavesTheEditedList()
        Dim elencato As Object = Nothing, salvati As String() = Nothing
        ' The test also requires the first row's second cell to be filled, so the action waits
        ' until the grid has loaded the saved list.
        OpenDatabaseScreen(TestDb.Key,
                           Function(f) TypeOf f Is DatabaseConnection AndAlso Find(Of DataGridView)(f, "DataGridView1").Rows(0).Cells(1).Value IsNot Nothing,
                           Sub(schermo)
                               Dim griglia As DataGridView = Find(Of DataGridView)(schermo, "DataGridView1")
                               elencato = griglia.Rows(0).Cells(1).Value
                               ' The name of the loaded row is renamed, and a four-cell row is
                               ' added.
                               griglia.Rows(0).Cells(1).Value = "DB"
                               griglia.Rows.Add("ODBC", "ALTRO", "DSN=altro", "MySQL")
                               ' The first toolbar item saves the list. It is read back inside the
                               ' same action, while the screen is still open.
                               Find(Of ToolStrip)(schermo, "ToolStrip1").Items(0).PerformClick()
                               salvati = r.ReadDatabases(TestDb.Key).Cast(Of String).ToArray()
                           End Sub)
        Assert.AreEqual("DBDEMO", elencato)
        ' The renamed row keeps its other fields, and the added row is stored with the same
        ' trailing | as the written one.
        Assert.AreEqual({"MSSQL|DB|Data Source=127.0.0.1,1;Initial Catalog=DBDEMO|Microsoft|", "ODBC|ALTRO|DSN=altro|MySQL|"}, salvati)
    End Sub

    <Test>
    Public Sub DatabaseScreenWithAWrongKeySaysIncorrectPassword()
        Dim messaggio As String = Nothing
        ' The DecryptKey waiter still types this wrong key in, and the expected reaction is a
        ' message box.
        OpenDatabaseScreen("sbagliata",
                           Function(f) f.GetType().Name = "MessageBoxForm",
                           Sub(box)
                               ' The message box form is matched by its type name and its text is
                               ' read from a non-public field, because neither is reachable
                               ' through a public member.
                               messaggio = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)
                               box.Close()
                           End Sub)
        Assert.AreEqual("Incorrect Password", messaggio)
    End Sub

    ''' <summary>
    ''' An SMTP server on 127.0.0.1:25 that takes one message; the task gives what the client sent.
    ''' </summary>
    Private Function SmtpServer() As Task(Of String)
        ' A fixed port 25 is used, so Start throws if another process already holds it.
        Dim l As New TcpListener(IPAddress.Loopback, 25)
        smtp = l
        l.Start()
        ' One client is served on a pool thread. Replies are 220 on connect, 354 after DATA, 250
        ' after the lone "." that ends the data, 221 on QUIT, and 250 for anything else. Every
        ' received line, headers and body included, goes into the result.
        Return Task.Run(Function()
                            Using c As TcpClient = l.AcceptTcpClient(), s As NetworkStream = c.GetStream()
                                Dim rd As New StreamReader(s), wr As New StreamWriter(s) With {.AutoFlush = True, .NewLine = vbCrLf}
                                Dim ricevuto As New Text.StringBuilder, inData As Boolean = False
                                wr.WriteLine("220 test")
                                Do
                                    Dim riga As String = rd.ReadLine()
                                    If riga Is Nothing Then Exit Do
                                    ricevuto.AppendLine(riga)
                                    If inData Then
                                        ' Inside DATA only the "." line gets a reply, since the
                                        ' other lines are message content.
                                        If riga = "." Then inData = False : wr.WriteLine("250 queued")
                                    ElseIf riga = "DATA" Then
                                        inData = True : wr.WriteLine("354 go on")
                                    ElseIf riga = "QUIT" Then
                                        wr.WriteLine("221 bye") : Exit Do
                                    Else
                                        wr.WriteLine("250 ok")
                                    End If
                                Loop
                                ' Listening stops as soon as the conversation ends, so the next
                                ' test can bind port 25 again.
                                l.Stop()
                                Return ricevuto.ToString()
                            End Using
                        End Function)
    End Function

    <Test>
    Public Sub SendMailWithoutTheDialogGoesToTheSmtpHost()
        Dim server As Task(Of String) = SmtpServer()
        ' An empty string returned by SendMail means the message went out.
        Assert.AreEqual("", r.SendMail("rtm@example.org", {"anna@example.org"}, Nothing, Nothing, {}, "Prova", "Testo della prova", False, "127.0.0.1"))
        ' The five-second limit makes a client that never connects fail the test instead of
        ' hanging it.
        Assert.IsTrue(server.Wait(5000))
        StringAssert.Contains("RCPT TO:<anna@example.org>", server.Result)
        StringAssert.Contains("Subject: Prova", server.Result)
    End Sub

    <Test>
    Public Sub SendMailThroughTheDialogSendsWhatItConfirms()
        Dim allegato As String = Path.Combine(cartella, "allegato.txt"), tolto As String = Path.Combine(cartella, "tolto.txt")
        File.WriteAllText(allegato, "contenuto")
        File.WriteAllText(tolto, "contenuto")
        Dim server As Task(Of String) = SmtpServer()
        Dim mostrati As String() = Nothing
        WhenShown(Function(f) TypeOf f Is FSendMail,
                  Sub(m)
                      ' This captures what the dialog shows before any edit: the recipients joined
                      ' by ";" and the first attachment.
                      mostrati = {Find(Of TextBox)(m, "tbA").Text, Find(Of ListBox)(m, "ListBox1").Items(0)}
                      Find(Of TextBox)(m, "tbA").Text = "carla@example.org"
                      ' The second attachment is removed with the remove button.
                      Try
                          Find(Of ListBox)(m, "ListBox1").SelectedIndex = 1
                          Find(Of Button)(m, "Button3").PerformClick()
                      Catch
                      End Try
                      ' Button1 confirms, and only then does SendMail go on to contact the server.
                      Find(Of Button)(m, "Button1").PerformClick()
                  End Sub)
        ' The last argument makes SendMail open the dialog first. CC and BCC are passed as empty
        ' arrays.
        Assert.AreEqual("", r.SendMail("rtm@example.org", {"anna@example.org", "bruno@example.org"}, {}, {}, {allegato, tolto}, "Prova", "Testo", False, "127.0.0.1", "", "", True))
        Assert.AreEqual({"anna@example.org;bruno@example.org", allegato}, mostrati)
        Assert.IsTrue(server.Wait(5000))
        StringAssert.Contains("RCPT TO:<carla@example.org>", server.Result)
        ' The confirmed recipient field replaces the two given addresses, so neither original one
        ' reaches the server.
        StringAssert.DoesNotContain("anna@example.org", server.Result)
        StringAssert.Contains("allegato.txt", server.Result)
        StringAssert.DoesNotContain("tolto.txt", server.Result)
    End Sub

    <Test>
    Public Sub SendMailDialogWithNoAttachmentsOpensAndCloses()
        WhenShown(Function(f) TypeOf f Is FSendMail, Sub(m) m.Close())
        ' Closing the dialog without confirming gives "[ABORT]". Nothing for the attachments is
        ' accepted and opens the dialog with an empty list.
        Assert.AreEqual("[ABORT]", r.SendMail("rtm@example.org", {"anna@example.org"}, Nothing, Nothing, Nothing, "Prova", "Testo", ShowIF:=True))
    End Sub

    <Test>
    Public Sub FileServicesLogCountCompareLockAndImport()
        Dim log As String = Path.Combine(cartella, "prova.log")
        r.WriteLog(log, "primo")
        r.WriteLog(log, "secondo")
        Dim righe As String() = File.ReadAllLines(log)
        ' Two writes give three lines. The second ends with "Log created." and the third with the
        ' last entry, each after a "]: " prefix.
        Assert.AreEqual(3, righe.Length)
        StringAssert.EndsWith("]: Log created.", righe(1))
        StringAssert.EndsWith("]: secondo", righe(2))
        r.DeleteLog(log)
        Assert.IsFalse(File.Exists(log))

        ' The counters folder is global, so it is redirected to the temp folder and restored in
        ' Finally.
        Dim contatori As String = ModGlobals.FolderCounters
        r.CounterPath(cartella)
        Try
            ' InitCounter with no value gives 0, and the next number is 1. InitCounter with 41
            ' resets the counter to 41, so the next number is 42.
            Assert.AreEqual({0, 1, 41, 42}, {r.InitCounter("fatture"), r.GetNextNumber("fatture"), r.InitCounter("fatture", 41), r.GetNextNumber("fatture")})
            Assert.AreEqual({5, 6}, {r.InitCounter("ordini", 5), r.GetNextNumber("ordini")})
            ' A counter in a subfolder that does not exist gives -1. The call runs on another
            ' thread with a five-second wait, so a hang fails the test instead of blocking it.
            Dim senzaCartella As Task(Of Integer) = Task.Run(Function() r.InitCounter("manca\ordini", 5))
            Assert.IsTrue(senzaCartella.Wait(5000))
            Assert.AreEqual(-1, senzaCartella.Result)
        Finally
            ModGlobals.FolderCounters = contatori
        End Try

        Dim csv As String = Path.Combine(cartella, "righe.csv")
        ' The second line quotes a field that contains the ";" separator. It is expected back as
        ' "B;2", without the quotes.
        File.WriteAllLines(csv, {"A1;Anna", """B;2"";Bruno"})
        File.Copy(csv, csv & ".copia")
        Assert.IsTrue(r.FileCompare(csv, csv & ".copia"))
        ' Another reader holding the file with FileShare.Read does not stop the comparison.
        Using letto As New FileStream(csv, FileMode.Open, FileAccess.Read, FileShare.Read)
            Assert.IsTrue(r.FileCompare(csv, csv & ".copia"))
        End Using
        ' The appended line makes the two files differ.
        File.AppendAllText(csv & ".copia", "C3;Carla")
        Assert.IsFalse(r.FileCompare(csv, csv & ".copia"))
        ' An open handle with FileShare.None makes the file count as in use. Once that handle is
        ' disposed, it no longer does.
        Using aperto As New FileStream(csv, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
            Assert.IsTrue(r.FileInUse(csv))
        End Using
        Assert.IsFalse(r.FileInUse(csv))

        Dim lista As New BindingList(Of RuntimeTestRecord)
        r.AddRowsToRecordBinding(lista, csv)
        Assert.AreEqual({"A1", "Anna", "B;2", "Bruno"}, lista.SelectMany(Function(x) {x.Codice, x.Nome}))
        ' New records list four fields, so the later file also fills Importo and Data.
        AddHandler lista.AddingNew, Sub(s, e) e.NewObject = New RuntimeTestRecord With {.__Fields = "Codice|Nome|Importo|Data"}
        File.WriteAllLines(csv, {"Codice;Nome;Importo;Data", "C3;Carla;;", "", "D4;""Dario"";12;25/12/2023"})
        ' The count is 2 because the header and the empty line add no record. The assertion below
        ' shows the list is refilled, with the earlier A1 and B;2 records gone.
        Assert.AreEqual(2, r.ReflectFileIntoRecordBinding(csv, lista, True))
        ' An empty Importo reads as 0 and an empty Data as 1800-01-01, and "25/12/2023" is read
        ' day first.
        Assert.AreEqual({"Carla 0 18000101", "Dario 12 20231225"}, lista.Select(Function(x) x.Nome & " " & x.Importo & " " & x.Data.ToString("yyyyMMdd")))
    End Sub

    <Test>
    Public Sub ArrayOpsMinAndMaxOfAListAndADataSet()
        Dim piu = {New RuntimeTestRecord With {.Importo = 5}, New RuntimeTestRecord With {.Importo = 3}}
        Dim meno = {New RuntimeTestRecord With {.Importo = -5}, New RuntimeTestRecord With {.Importo = -3}}
        Dim ds As New DataSet, t As DataTable = ds.Tables.Add()
        t.Columns.Add("Piu", GetType(Integer)) : t.Columns.Add("Meno", GetType(Integer))
        t.Rows.Add(5, -5) : t.Rows.Add(3, -3)
        ' MINOF of 5 and 3 gives 3, and MAXOF of -5 and -3 gives -3. The same results come from
        ' the DataSet columns named Piu and Meno.
        Assert.AreEqual({3, -3, 3, -3}, {r.Array_OPS(piu, "Importo", "MINOF"), r.Array_OPS(meno, "Importo", "MAXOF"), r.Array_OPS(ds, "Piu", "MINOF"), r.Array_OPS(ds, "Meno", "MAXOF")})
    End Sub

    <Test>
    Public Sub ImageServicesAndDrawingOnAnImageField()
        ' Two 20x20 images are made: plain white, and white with a red square covering pixels 5 to
        ' 14.
        For Each macchia As Boolean In {False, True}
            Using b As New Bitmap(20, 20), g As Graphics = Graphics.FromImage(b)
                g.Clear(Color.White)
                If macchia Then g.FillRectangle(Brushes.Red, 5, 5, 10, 10)
                b.Save(Path.Combine(cartella, If(macchia, "macchia.png", "bianco.png")))
            End Using
        Next
        ' The applications' paths use backslashes.
        Dim bianco As String = cartella & "\bianco.png", rosso As String = cartella & "\macchia.png"
        Dim img As Bitmap = r.LoadImage(rosso)
        Assert.AreEqual(Color.Red.ToArgb, img.GetPixel(7, 7).ToArgb)
        ' A 20x20 image fitted into 10x40 keeps its square shape, so it becomes 10x10.
        Assert.AreEqual(New Size(10, 10), r.ResizeImage(rosso, New Size(10, 40)).Size)
        ' Pure red turns gray at 85, which is (255+0+0)/3.
        Assert.AreEqual(Color.FromArgb(85, 85, 85).ToArgb, CType(r.ImageToGrayScale(img), Bitmap).GetPixel(7, 7).ToArgb)
        Dim diff As Bitmap = r.DiffImage(bianco, rosso)
        ' Pixels that match in both images come out black, and differing ones do not.
        Assert.AreEqual(Color.Black.ToArgb, diff.GetPixel(0, 0).ToArgb)
        Assert.AreNotEqual(Color.Black.ToArgb, diff.GetPixel(7, 7).ToArgb)
        ' Identical images score 100, so the value grows with similarity.
        Assert.AreEqual(100D, r.ImagePercentDiff(bianco, bianco))
        Assert.Less(r.ImagePercentDiff(bianco, rosso), 50D)
        ' With False the score is about 75: 300 of the 400 pixels are unchanged, since the red
        ' square covers 100 of them.
        Assert.That(r.ImagePercentDiff(bianco, rosso, False), [Is].EqualTo(75D).Within(2D))

        Using f As New RuntimeTestForm("Disegno")
            f.Build("FIELD FOGLIO TYPE PICTUREBOX & WIDTH 40 & HEIGHT 40 ;" & vbLf & "SCREEN ""Disegno"" {" & vbLf & "[FOGLIO]" & vbLf & "}" & vbLf)
            f.Show()
            ' The field is addressed as form name, dot, field name.
            Assert.IsTrue(r.DrawRectangle("Disegno.FOGLIO", 0, 0, 9, 9, 1))
            ' The 20x20 image is drawn into 20..39 at scale 1, so its red square lands on 25..34
            ' and pixel 27,27 should read red.
            Assert.IsTrue(r.DrawImage("Disegno.FOGLIO", rosso, 20, 20, 39, 39, 0))
            Assert.IsTrue(r.DrawRefresh("Disegno.FOGLIO"))
            Dim foglio As PictureBox = ModGlobals.FindControl(f, "FOGLIO")
            ' The drawing may reach the PictureBox later, so the test pumps events until the red
            ' pixel shows or five seconds pass.
            Assert.IsTrue(f.WaitFor(Function() foglio.Image IsNot Nothing AndAlso CType(foglio.Image, Bitmap).GetPixel(27, 27).ToArgb = Color.Red.ToArgb))
            Assert.AreEqual(Color.Black.ToArgb, CType(foglio.Image, Bitmap).GetPixel(5, 5).ToArgb)
        End Using
    End Sub

    ''' <summary>
    ''' Two threads wrap their work in turn tickets, served by the ticket thread that the runtime's
    ''' start begins, as the applications wrap each SQL call; then
    ''' shared values, the stack of returns and the rules.
    ''' </summary>
    Public Class TicketsJob
        Inherits MarshalByRefObject

        ''' <summary>
        ''' Inheriting MarshalByRefObject lets a caller in another application domain run Run
        ''' through a proxy. The strings come back as the result.
        ''' </summary>
        Public Function Run() As String()
            TestDb.StartRuntime()
            Dim r As ClsReflection = ModGlobals.InternalReflection
            ' Ticket handling is switched on before either thread asks for a turn.
            r.RT_TicketSetState(True)
            Dim passi As New List(Of String)
            Dim lavoro = Sub(nome As String)
                             ' Each thread waits for its turn on ticket number 2, holds it for 200
                             ' ms, and then releases it. The "+" and "-" marks show whether the
                             ' two ever overlapped.
                             r.RT_WaitForMyTurnTicketStacker(2)
                             SyncLock passi : passi.Add(nome & "+") : End SyncLock
                             Thread.Sleep(200)
                             SyncLock passi : passi.Add(nome & "-") : End SyncLock
                             r.RT_TurnTicketStackerCompleted(2)
                         End Sub
            Dim a As New Thread(Sub() lavoro("a")), b As New Thread(Sub() lavoro("b"))
            a.Start() : b.Start() : a.Join() : b.Join()
            ' The ticket thread is stopped once both workers are done, before the unrelated checks
            ' that follow.
            ModStacker.StopThreadTicket()

            r.GestShared("Totale", 5, "SET")
            ' Shared names ignore case, so this SET overwrites "Totale" and GET "totale" then
            ' gives 7.
            r.GestShared("TOTALE", 7, "SET")
            Dim ritorno As ClsReflection.ClsReturns = r.GetNewClassReturns()
            ritorno.ID = 3 : ritorno.Value = "tre"
            r.PushStack(ritorno)
            Dim regola As clsRule = r.InsGetRule("Controllo")
            regola.Errors.Add("manca il codice")
            ' After REMOVE returns True, EXISTS gives False. GetFromStack(3) gives "tre" and then
            ' Nothing, so reading an entry takes it off the stack. The rule is found again under a
            ' different case.
            Return {String.Join(" ", passi), CStr(r.GestShared("totale", Nothing, "GET")), CStr(r.GestShared("totale", Nothing, "REMOVE")),
                    CStr(r.GestShared("totale", Nothing, "EXISTS")), CStr(r.GetFromStack(3)), CStr(IsNothing(r.GetFromStack(3))), r.InsGetRule("CONTROLLO").StringErrors}
        End Function
    End Class

    <Test>
    Public Sub TurnTicketsTakeTurnsAndSharedValuesStackAndRulesKeepTheirValues()
        Dim esito As String() = TestDb.InFreshRuntime(Of TicketsJob)().Run()
        ' Either thread may go first, but each must finish before the other starts.
        Assert.That(esito(0), Does.Match("^a\+ a- b\+ b-$|^b\+ b- a\+ a-$"))
        Assert.AreEqual({"7", "True", "False", "tre", "True", "manca il codice"}, esito.Skip(1))
    End Sub

    <Test>
    Public Sub SetDebugPosNotifiesTheDebuggerAndGoesOn()
        ' The debugger runs as a separate mono process from the runtime's folder. Reading its
        ' first line blocks until it reports that it is serving.
        Dim dbg As Process = Process.Start(New ProcessStartInfo("mono", "RTMDebugger.exe") With {.UseShellExecute = False, .WorkingDirectory = ModGlobals.PATH_EXE, .RedirectStandardOutput = True})
        Try
            StringAssert.Contains("serving", dbg.StandardOutput.ReadLine())
            ' A background thread cannot keep the test process alive if SetDebugPos never returns,
            ' and Join limits the wait to ten seconds.
            Dim t As New Thread(Sub() r.SetDebugPos(42)) With {.IsBackground = True}
            t.Start()
            Assert.IsTrue(t.Join(10000))
            Assert.AreEqual(42, ModGlobals.DebugPos)
            StringAssert.Contains("position=42", dbg.StandardOutput.ReadLine())
        Finally
            ' The debugger is killed whatever the outcome, so no process outlives the test.
            dbg.Kill()
        End Try
    End Sub
End Class

Imports System.IO
Imports System.Reflection
Imports System.Text
Imports NUnit.Framework
Imports RTM6

''' <summary>
''' The client's jobs (002 documental), each in a fresh runtime: documental starts as RTM6 starts it,
''' logs on, and its forms are driven through their fields, keys, buttons and grids from the
''' message loop; the jobs that need the server run serverside.dll beside it as the README does.
''' </summary>
<TestFixture>
Public Class DocumentalTests

    <SetUp>
    Public Sub EmptyExchangeFolders()
        Archive.Clear()
    End Sub

    <Test>
    Public Sub LogOnLoadsTheUserOfTabUtenti()
        Dim utente As Integer = Archive.User()
        Assert.AreEqual({"Utente: admin", CStr(utente), "True"}, TestDb.InFreshRuntime(Of DocumentalJob)("DB").LogOn())
    End Sub

    ''' <summary>
    ''' Escape ends the program (Environment.Exit), so the client runs in its own process, started
    ''' as RTM6's Sub Main starts it, with Escape pressed on the logon's user field.
    ''' </summary>
    <Test>
    Public Sub EscOnTheLogonEndsTheProgram()
        TestDb.WriteConfiguration("DB")
        Dim script As String = Path.Combine(Path.GetTempPath(), "esc_" & Guid.NewGuid.ToString("N") & ".cs")
        File.WriteAllText(script,
            "using System.Windows.Forms;" & vbLf &
            "RTM6.ModGlobals.InitRuntime();" & vbLf &
            "var t = new Timer { Interval = 200 };" & vbLf &
            "t.Tick += (s, e) => { var f = Application.OpenForms[""FormLogon""]; if (f == null || !f.Visible) return; t.Stop();" & vbLf &
            "  var tb = RTM6.ModGlobals.FindControl(f, ""Container_IUTENTE"").Controls.OfType<TextBox>().First();" & vbLf &
            "  System.Console.WriteLine(""Esc"");" & vbLf &
            "  typeof(Control).GetMethod(""WndProc"", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(tb, new object[] { Message.Create(tb.Handle, 0x100, (System.IntPtr)Keys.Escape, System.IntPtr.Zero) }); };" & vbLf &
            "t.Start();" & vbLf &
            "var k = new Timer { Interval = 30000 }; k.Tick += (s, e) => System.Environment.Exit(3); k.Start();" & vbLf &
            "RTM6.ModGlobals.InternalReflection.LoadAssemblyRTM(""documental.dll"", ""documental"");" & vbLf &
            "System.Environment.Exit(4);" & vbLf)
        Dim psi As New ProcessStartInfo("csharp", "-r:RTM6.exe -r:System.Windows.Forms """ & script & """") With {
            .UseShellExecute = False, .WorkingDirectory = Archive.Bin, .RedirectStandardInput = True, .RedirectStandardOutput = True}
        Dim uscita As New StringBuilder
        Using p As Process = Process.Start(psi)
            AddHandler p.OutputDataReceived, Sub(s, e)
                                                 SyncLock uscita
                                                     uscita.AppendLine(e.Data)
                                                 End SyncLock
                                             End Sub
            p.StandardInput.Close()
            p.BeginOutputReadLine()
            If Not p.WaitForExit(60000) Then p.Kill()
            p.WaitForExit()
            StringAssert.Contains("Esc", uscita.ToString())
            Assert.AreEqual(0, p.ExitCode)
        End Using
    End Sub

    <Test>
    Public Sub MenuOpensTheRegisterOfTabAnagrafica()
        Archive.User()
        Archive.Customer("Menu srl")
        Dim righe As Integer = CInt(Archive.Sql("select count( *) from TabAnagrafica"))
        Assert.AreEqual({"Principale", "Anagrafico", "Utenti", CStr(righe)}, TestDb.InFreshRuntime(Of DocumentalJob)("DB").Menu())
    End Sub

    ''' <summary>
    ''' New, modify, then delete, which asks the server to delete the customer's documents.
    ''' </summary>
    <Test>
    Public Sub RegisterInsertsUpdatesAndDeletesACustomer()
        Archive.User()
        Dim nome As String = "Registro " & Guid.NewGuid.ToString("N")
        Dim esito As String() = TestDb.InFreshRuntime(Of DocumentalJob)("DB").Register(nome)
        Assert.AreEqual("N|Verona", esito(0))
        Assert.AreEqual("N|Padova", esito(1))
        Assert.AreEqual("0", esito(2))
        Assert.AreEqual(esito(3) & vbCrLf & "DELETEALL", esito(4))
    End Sub

    ''' <summary>
    ''' A first save from a file that is not there shows the error and keeps the form open; the
    ''' second, from the file, stores it, its notes on one line of the job.
    ''' </summary>
    ''' <summary>
    ''' An insert the database refuses is shown, and the register's form stays open with its input.
    ''' </summary>
    <Test>
    Public Sub RefusedInsertKeepsTheRegisterFormOpen()
        Archive.User()
        Archive.Sql("create trigger if not exists RifiutaCliente before insert on TabAnagrafica when new.RagioneSociale = 'Rifiutata srl' begin select raise(abort, 'rifiutata'); end")
        Assert.AreEqual({"1", "True", "Rifiutata srl"}, TestDb.InFreshRuntime(Of DocumentalJob)("DB").RefusedInsert("Rifiutata srl"))
    End Sub

    <Test>
    Public Sub StoreOneDocumentInANewCategory()
        Dim utente As Integer = Archive.User()
        Dim cliente As Integer = Archive.Customer("Singolo srl")
        Dim categoria As String = "Cat " & Guid.NewGuid.ToString("N")
        Dim documento As String = Archive.NewFile("fattura.txt", "fattura 1")
        Dim esito As String() = TestDb.InFreshRuntime(Of DocumentalJob)("DB").StoreOne(cliente, documento, categoria, "prima riga" & vbLf & "seconda riga")
        Dim idcat As Object = Archive.Sql("select ID from TabCategorie where Categoria= @Par1 ", categoria)
        Assert.IsNotNull(idcat)
        Assert.AreEqual(1, esito.Length)
        Assert.AreEqual({"0", "fattura.txt", documento, CStr(utente), Format(Now, "dd/MM/yyyy"), "prima riga seconda riga", CStr(cliente), CStr(idcat)}, esito(0).Split({vbCrLf, vbLf}, StringSplitOptions.None))
        Assert.AreEqual("fattura 1", File.ReadAllText(Path.Combine(Archive.FileIn, "fattura.txt")))
    End Sub

    <Test>
    Public Sub StoreManyDocumentsInAnExistingCategory()
        Archive.User()
        Dim cliente As Integer = Archive.Customer("Multiplo srl")
        Dim categoria As String = "Cat " & Guid.NewGuid.ToString("N")
        Archive.Sql("insert into TabCategorie( Categoria) values( @Par1 )", categoria)
        Dim idcat As Integer = CInt(Archive.Sql("select ID from TabCategorie where Categoria= @Par1 ", categoria))
        Dim a As String = Archive.NewFile("a.txt", "A"), b As String = Archive.NewFile("b.txt", "B")
        Dim esito As String() = TestDb.InFreshRuntime(Of DocumentalJob)("DB").StoreMany(cliente, {a, b}, categoria)
        Assert.AreEqual({"a.txt|" & cliente & "|" & idcat, "b.txt|" & cliente & "|" & idcat}, esito)
        Assert.AreEqual({"A", "B"}, {File.ReadAllText(Path.Combine(Archive.FileIn, "a.txt")), File.ReadAllText(Path.Combine(Archive.FileIn, "b.txt"))})
    End Sub

    ''' <summary>
    ''' With turn tickets on, each SQL operator gives its turn back after a statement that finds no
    ''' value or fails, and shows the failure: whether a turn is held after each, and the boxes
    ''' shown so far.
    ''' </summary>
    <Test>
    Public Sub SqlOperatorsGiveTheirTurnBackAndShowTheirErrors()
        Archive.User()
        Assert.AreEqual({"False 0", "False 1", "False 2", "False 3"}, TestDb.InFreshRuntime(Of DocumentalJob)("DB").Operators())
    End Sub

    ''' <summary>
    ''' The records TabAnagrafica and TabBlocchi: a record's fields copied to another by its field
    ''' list, and a form linked to it.
    ''' </summary>
    <Test>
    Public Sub RecordsCopyTheirFieldsAndLinkForms()
        Assert.AreEqual({"Rossi srl", "B1", "1"}, TestDb.InFreshRuntime(Of DocumentalJob)().Records())
    End Sub

    ''' <summary>
    ''' Closing the menu, then refusing the confirmation: the menu stays, and so do its threads.
    ''' </summary>
    <Test>
    Public Sub RefusedClosingOfTheMenuKeepsItsThreads()
        Archive.User()
        Assert.AreEqual({"True", "True"}, TestDb.InFreshRuntime(Of DocumentalJob)("DB").RefuseClosing())
    End Sub

    ''' <summary>
    ''' A LOAD job answered by the server within MAXRETRY seconds; the document lands in Temp, which
    ''' is then opened (here by a stand-in for the desktop's xdg-open that notes what it opens).
    ''' </summary>
    <Test>
    Public Sub RetrieveADocumentThroughTheServer()
        Archive.User()
        Dim cliente As Integer = Archive.Customer("Richiamo srl")
        Dim documento As Integer = Archive.Document(cliente, 1, "contratto.txt", "contratto 1")
        Dim percorsi As String = Environment.GetEnvironmentVariable("PATH")
        Dim aperti As String = Archive.FakeOpener()
        Try
            Using New ServerProcess()
                Assert.AreEqual({"contratto.txt"}, TestDb.InFreshRuntime(Of DocumentalJob)("DB").Retrieve(cliente, documento))
            End Using
        Finally
            Environment.SetEnvironmentVariable("PATH", percorsi)
        End Try
        Assert.AreEqual("contratto 1", File.ReadAllText(Path.Combine(Archive.Bin, "Temp", "contratto.txt")))
        Assert.AreEqual("Temp", File.ReadAllText(aperti).Trim())
        Assert.IsEmpty(Directory.GetFiles(Archive.FileOut))
    End Sub

    ''' <summary>
    ''' Both documents ticked: copied into a folder picked in fCopiaIn, then deleted by DELETE jobs.
    ''' </summary>
    <Test>
    Public Sub RetrieveThenDeleteManyDocuments()
        Archive.User()
        Dim cliente As Integer = Archive.Customer("Multi richiamo srl")
        Dim uno As Integer = Archive.Document(cliente, 2, "uno.txt", "uno")
        Dim due As Integer = Archive.Document(cliente, 2, "due.txt", "due")
        Dim cartella As String = Path.GetDirectoryName(Archive.NewFile("x.txt", ""))
        Using New ServerProcess()
            Assert.AreEqual(2, TestDb.InFreshRuntime(Of DocumentalJob)("DB").RetrieveAndDeleteMany(cliente, cartella))
            Assert.IsTrue(Archive.WaitFor(Function() CInt(Archive.Sql("select count( *) from TabDocumenti where IDAnagrafico= @Par1 ", cliente)) = 0))
        End Using
        Assert.AreEqual({"uno", "due"}, {File.ReadAllText(Path.Combine(cartella, "uno.txt")), File.ReadAllText(Path.Combine(cartella, "due.txt"))})
        Assert.IsFalse(File.Exists(Path.Combine(Archive.FileStorage, CStr(cliente), "2", CStr(uno))))
        Assert.IsFalse(File.Exists(Path.Combine(Archive.FileStorage, CStr(cliente), "2", CStr(due))))
    End Sub

    ''' <summary>
    ''' A document retrieved into a folder that is not there: the error is shown, and the delete
    ''' still runs.
    ''' </summary>
    <Test>
    Public Sub RetrieveIntoAMissingFolderShowsTheError()
        Archive.User()
        Dim cliente As Integer = Archive.Customer("Cartella mancante srl")
        Archive.Document(cliente, 3, "tre.txt", "tre")
        Using New ServerProcess()
            Assert.AreEqual(1, TestDb.InFreshRuntime(Of DocumentalJob)("DB").RetrieveAndDeleteMany(cliente, Path.Combine(Path.GetTempPath(), "manca_" & Guid.NewGuid.ToString("N"))))
            Assert.IsTrue(Archive.WaitFor(Function() CInt(Archive.Sql("select count( *) from TabDocumenti where IDAnagrafico= @Par1 ", cliente)) = 0))
        End Using
    End Sub
End Class

''' <summary>
''' One client job in a fresh runtime. Run starts documental as RTM6 does, logs on as admin once the
''' logon shows and hands the menu form to the job; each step acts once its form shows, and the last
''' one quits, closing every form so that EntryMain returns.
''' </summary>
Public Class DocumentalJob
    Inherits MarshalByRefObject
    Private Shared errore As Exception
    Private Shared uscita As Boolean
    Private Shared mostrati As Integer

    Public Function LogOn() As String()
        Dim esito As String() = Nothing
        Run(Sub(m)
                esito = {ModGlobals.gFrmDesktop.Text, CStr(Globale("TabUtenti").ID), CStr(m.Visible)}
                Quit()
            End Sub)
        Return esito
    End Function

    ''' <summary>
    ''' The menu's nodes, then the rows of the register that a double-click on Anagrafico opens.
    ''' </summary>
    Public Function Menu() As String()
        Dim esito As New List(Of String)
        Run(Sub(m)
                Dim nodo As TreeNode = Inner(Of TreeView)(m, "OMENU").Nodes(0)
                esito.AddRange({nodo.Text, nodo.Nodes(0).Text, nodo.Nodes(1).Text})
                OnForm("fGesDocum", Sub(g)
                                        esito.Add(CStr(Grid(g, "GRIGLIA").RowsCount))
                                        Quit()
                                    End Sub)
                Anagrafico(m)
            End Sub)
        Return esito.ToArray()
    End Function

    Public Function Operators() As String()
        Dim esito As New List(Of String)
        Run(Sub(m)
                Dim r As ClsReflection = ModGlobals.InternalReflection
                Dim doc As Type = AppDomain.CurrentDomain.GetAssemblies().Single(Function(a) a.GetName().Name = "documental").GetType("documental")
                r.RT_TicketSetState(True)
                For Each passo As String() In {"8|select ID", "1|select nessuna", "4|select nessuna", "10|select nessuna"}.Select(Function(p) p.Split("|"c))
                    If passo(0) <> "8" Then Answer(DialogResult.OK)
                    doc.GetMethod("__ISqlOperator" & passo(0)).Invoke(Nothing, {"INTEGER", passo(1) & " from TabUtenti where ID= @Par1 ", New Object() {-1}})
                    esito.Add(r.RT_IsLockActive() & " " & mostrati)
                    If r.RT_IsLockActive() Then r.RT_TurnTicketStackerCompleted(2)
                Next
                Quit()
            End Sub)
        Return esito.ToArray()
    End Function

    ''' <summary>
    ''' RagioneSociale and CodiceBlocco copied by Let_Value_Record into new records, and the
    ''' forms linked to TabBlocchi.
    ''' </summary>
    Public Function Records() As String()
        TestDb.StartRuntime()
        Dim r As ClsReflection = ModGlobals.InternalReflection
        Dim moduli As Type = Assembly.LoadFrom(Path.Combine(Archive.Bin, "documental.dll")).GetType("Globals_documental")
        moduli.GetField("gInternalReflection").SetValue(Nothing, r)
        Dim anagrafica As Object = moduli.GetField("TabAnagrafica").GetValue(Nothing), blocchi As Object = moduli.GetField("TabBlocchi").GetValue(Nothing)
        anagrafica.RagioneSociale = "Rossi srl"
        blocchi.CodiceBlocco = "B1"
        Dim copia As Object = Activator.CreateInstance(anagrafica.GetType()), copiab As Object = Activator.CreateInstance(blocchi.GetType())
        r.Let_Value_Record(copia, anagrafica)
        r.Let_Value_Record(copiab, blocchi)
        r.AddFormToClass(blocchi, New Form)
        Return {copia.RagioneSociale, copiab.CodiceBlocco, CStr(blocchi.MyForms.Count)}
    End Function

    ''' <summary>
    ''' The menu's Visible and whether a thread of its MyThreadsToKill is alive, after a closing
    ''' answered No.
    ''' </summary>
    Public Function RefuseClosing() As String()
        Dim esito As String() = Nothing
        Run(Sub(m)
                Dim filo As New Threading.Thread(Sub() Threading.Thread.Sleep(Threading.Timeout.Infinite)) With {.IsBackground = True}
                filo.Start()
                m.GetType().GetField("MyThreadsToKill").GetValue(m).Add(filo)
                Answer(DialogResult.No)
                m.Close()
                esito = {CStr(m.Visible), CStr(Not filo.Join(1000))}
                Quit()
            End Sub)
        Return esito
    End Function

    ''' <summary>
    ''' The boxes shown, whether fTabAnagrafica still shows and its name, after a refused save.
    ''' </summary>
    Public Function RefusedInsert(ByVal nome As String) As String()
        Dim esito As String() = Nothing
        Run(Sub(m)
                OnForm("fGesDocum", Sub(g)
                                        OnForm("fTabAnagrafica", Sub(a)
                                                                     Fill(a, "RAGIONESOCIALE", nome)
                                                                     Answer(DialogResult.OK)
                                                                     Click(a, "BSALVA")
                                                                     esito = {CStr(mostrati), CStr(a.Visible), Inner(Of TextBox)(a, "RAGIONESOCIALE").Text}
                                                                     Quit()
                                                                 End Sub)
                                        Click(g, "BNUOVO")
                                    End Sub)
                Anagrafico(m)
            End Sub)
        Return esito
    End Function

    ''' <summary>
    ''' PersFisica and Citta of the customer after its insert and after its update, the rows left
    ''' after its delete, its ID and the job file the delete wrote into FILEIN.
    ''' </summary>
    Public Function Register(ByVal nome As String) As String()
        Dim esito As New List(Of String)
        Dim letto As Func(Of String) = Function() String.Join("|", TestDb.Row("DB", "select PersFisica, Citta from TabAnagrafica where RagioneSociale= @Par1 ", nome))
        Run(Sub(m)
                OnForm("fGesDocum", Sub(g)
                                        OnForm("fTabAnagrafica", Sub(a)
                                                                     Fill(a, "RAGIONESOCIALE", nome)
                                                                     Fill(a, "PF", "N")
                                                                     Fill(a, "CITTA", "Verona")
                                                                     Click(a, "BSALVA")
                                                                 End Sub)
                                        Click(g, "BNUOVO")
                                        esito.Add(letto())
                                        OnForm("fTabAnagrafica", Sub(a)
                                                                     Fill(a, "CITTA", "Padova")
                                                                     Click(a, "BSALVA")
                                                                 End Sub)
                                        Click(g, "BMODIFICA")
                                        esito.Add(letto())
                                        Dim id As Object = Grid(g, "GRIGLIA").Get_SelectedItem("ID")
                                        Answer(DialogResult.Yes)
                                        Click(g, "BCANCELLA")
                                        esito.AddRange({CStr(Archive.Sql("select count( *) from TabAnagrafica where RagioneSociale= @Par1 ", nome)), CStr(id)})
                                        esito.Add(File.ReadAllText(Directory.GetFiles(Archive.FileIn, "*.job").Single()))
                                        Quit()
                                    End Sub)
                Anagrafico(m)
            End Sub)
        Return esito.ToArray()
    End Function

    ''' <summary>
    ''' The job files that the store wrote into FILEIN, after a first save from a missing file.
    ''' </summary>
    Public Function StoreOne(ByVal cliente As Integer, ByVal documento As String, ByVal categoria As String, ByVal note As String) As String()
        Run(Sub(m)
                OnForm("fGesDocumenti", Sub(d) Click(d, "BARCHIVIA"))
                OnForm("fGesSingleDoc", Sub(s)
                                            Fill(s, "PERCORSOORIGINALE", documento & ".manca")
                                            Fill(s, "CATEGORIA", categoria)
                                            Fill(s, "ANNOTAZIONI", note)
                                            Answer(DialogResult.OK)
                                            Click(s, "BSALVA")
                                            Fill(s, "PERCORSOORIGINALE", documento)
                                            Click(s, "BSALVA")
                                            Quit()
                                        End Sub)
                Documents(m, cliente)
            End Sub)
        Return Directory.GetFiles(Archive.FileIn, "*.job").Select(Function(j) File.ReadAllText(j)).ToArray()
    End Function

    ''' <summary>
    ''' Title, customer and category of each SAVE job written into FILEIN, in title order; the
    ''' category is picked with a double-click in the list of categories.
    ''' </summary>
    Public Function StoreMany(ByVal cliente As Integer, ByVal documenti As String(), ByVal categoria As String) As String()
        Run(Sub(m)
                OnForm("fGesDocumenti", Sub(d) Click(d, "BARCHIVIA2"))
                OnForm("fSalvaMultiDoc", Sub(s)
                                             For Each documento As String In documenti
                                                 OnForm("fChooseFile", Sub(c)
                                                                           Fill(c, "PERCORSOORGINALE", documento)
                                                                           Click(c, "BOK")
                                                                       End Sub)
                                                 Click(s, "BAGGIUNGI")
                                             Next
                                             Dim griglia As RTMDatagrid = Grid(s, "GRIGLIA")
                                             griglia.Set_Selected_Index("WHERE", New Object() {"Categoria", categoria})
                                             Fire(griglia.Controls.OfType(Of DataGridView).First(), "OnCellDoubleClick", New DataGridViewCellEventArgs(0, griglia.Get_SelectedIndex()))
                                             Click(s, "BSALVA")
                                             Quit()
                                         End Sub)
                Documents(m, cliente)
            End Sub)
        Return Directory.GetFiles(Archive.FileIn, "*.job").Select(Function(j) File.ReadAllLines(j)).
            Select(Function(r) r(1) & "|" & r(6) & "|" & r(7)).OrderBy(Function(r) r).ToArray()
    End Function

    ''' <summary>
    ''' The titles the customer's list shows; the document is moved from it to the list to retrieve,
    ''' as a drop moves it, then Richiama.
    ''' </summary>
    Public Function Retrieve(ByVal cliente As Integer, ByVal documento As Integer) As String()
        Dim titoli As String() = Nothing
        Run(Sub(m)
                OnForm("fGesDocumenti", Sub(d) Click(d, "BRICHIAMA"))
                OnForm("fDocumenti", Sub(f)
                                         Dim lista As ListView = Inner(Of ListView)(f, "LV")
                                         titoli = lista.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray()
                                         Dim voce As ListViewItem = lista.Items(CStr(documento))
                                         CType(ModGlobals.FindControl(f, "Container_LVRC"), RTMListView).AddNew(Inner(Of ListView)(f, "LVRC"), voce)
                                         lista.Items.Remove(voce)
                                         Click(f, "BRICHIAMA")
                                         Quit()
                                     End Sub)
                Documents(m, cliente)
            End Sub)
        Return titoli
    End Function

    ''' <summary>
    ''' Ticks every document of the customer with a click on its SiNo box, retrieves them into the
    ''' folder, then deletes them; returns the number of rows the grid showed.
    ''' </summary>
    Public Function RetrieveAndDeleteMany(ByVal cliente As Integer, ByVal cartella As String) As Integer
        Dim righe As Integer = 0
        Run(Sub(m)
                OnForm("fGesDocumenti", Sub(d) Click(d, "BRICHIAMA2"))
                OnForm("fCopia", Sub(c)
                                     Fill(c, "COPIAIN", cartella)
                                     Click(c, "BOK")
                                 End Sub)
                OnForm("fGesMultiDoc", Sub(f)
                                           righe = Grid(f, "GRIGLIA").RowsCount
                                           Dim tabella As DataGridView = Grid(f, "GRIGLIA").Controls.OfType(Of DataGridView).First()
                                           For r As Integer = 0 To righe - 1
                                               ' Button down and up on the box, as the message loop hands them over.
                                               Dim box As Rectangle = tabella.GetCellDisplayRectangle(0, r, False)
                                               Dim punto As New IntPtr((box.Y + box.Height \ 2) << 16 Or (box.X + box.Width \ 2))
                                               For Each messaggio As Integer In {&H201, &H202}
                                                   tabella.GetType().GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(tabella, {Message.Create(tabella.Handle, messaggio, New IntPtr(1), punto)})
                                               Next
                                           Next
                                           Grid(f, "GRIGLIA").Set_Selected_Index("TO", New Object() {0})
                                           If Not Directory.Exists(cartella) Then Answer(DialogResult.OK)
                                           Click(f, "BRICHIAMA")
                                           Answer(DialogResult.Yes)
                                           Click(f, "BELIMINA")
                                           Quit()
                                       End Sub)
                Documents(m, cliente)
            End Sub)
        Return righe
    End Function

    ''' <summary>
    ''' Starts documental as RTM6's Sub Main does, answers its logon with admin's user and password
    ''' (typed into the fields, then Return) and runs the job on the menu form. The application
    ''' reads dates as dd/MM/yyyy, as under an Italian locale.
    ''' </summary>
    Private Sub Run(ByVal job As Action(Of Form))
        TestDb.WriteConfiguration("DB")
        Dim cultura As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("it-IT")
        Try
            OnForm("FormLogon", Sub(f)
                                    Fill(f, "IUTENTE", "admin")
                                    Inner(Of TextBox)(f, "IPASSWORD").Text = "segreta"
                                    Press(Inner(Of TextBox)(f, "IPASSWORD"), Keys.Return)
                                End Sub)
            OnForm("FormMenu", job)
            ' Timer ticks run while a message loop waits; once Quit has closed the forms, a posted
            ' message lets each loop see that its form is closed.
            Dim sveglia As New Timer With {.Interval = 200, .Enabled = True}
            AddHandler sveglia.Tick, Sub() If uscita Then CType(ModGlobals.gFrmDesktop, Form).BeginInvoke(New MethodInvoker(AddressOf Quit))
            ModGlobals.InternalReflection.LoadAssemblyRTM("documental.dll", "documental")
            sveglia.Dispose()
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = cultura
        End Try
        If Not IsNothing(errore) Then Throw New Exception(errore.ToString())
    End Sub

    ''' <summary>
    ''' Closes every form that shows, with no confirmation, as after a confirmed closing.
    ''' </summary>
    Private Shared Sub Quit()
        Globale("chiuditutto", True)
        uscita = True
        For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Visible).ToList()
            f.Close()
        Next
    End Sub

    ''' <summary>
    ''' The register, from a double-click on the menu's Anagrafico.
    ''' </summary>
    Private Shared Sub Anagrafico(ByVal menu As Form)
        Dim albero As TreeView = Inner(Of TreeView)(menu, "OMENU")
        Fire(albero, "OnNodeMouseDoubleClick", New TreeNodeMouseClickEventArgs(albero.Nodes(0).Nodes(0), MouseButtons.Left, 2, 0, 0))
    End Sub

    ''' <summary>
    ''' The customer's documents, from the register's Documenti with the customer's row selected.
    ''' </summary>
    Private Shared Sub Documents(ByVal menu As Form, ByVal cliente As Integer)
        OnForm("fGesDocum", Sub(g)
                                Grid(g, "GRIGLIA").Set_Selected_Index("WHERE", New Object() {"ID", cliente})
                                Click(g, "BDOCUMENTI")
                            End Sub)
        Anagrafico(menu)
    End Sub

    ''' <summary>
    ''' Reads, or with a value sets, a variable of documental's module Globals_documental.
    ''' </summary>
    Private Shared Function Globale(ByVal nome As String, Optional ByVal valore As Object = Nothing) As Object
        Dim campo As FieldInfo = AppDomain.CurrentDomain.GetAssemblies().Single(Function(a) a.GetName().Name = "documental").GetType("Globals_documental").GetField(nome)
        If Not IsNothing(valore) Then campo.SetValue(Nothing, valore)
        Return campo.GetValue(Nothing)
    End Function

    ''' <summary>
    ''' Runs the action once the form of that name shows, from the message loop; a failure quits.
    ''' </summary>
    Private Shared Sub OnForm(ByVal nome As String, ByVal azione As Action(Of Form))
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               Dim f As Form = Application.OpenForms(nome)
                               If f Is Nothing OrElse Not f.Visible Then Exit Sub
                               t.Stop()
                               Try
                                   azione(f)
                               Catch ex As Exception
                                   errore = ex
                                   Quit()
                               End Try
                           End Sub
        t.Start()
    End Sub

    ''' <summary>
    ''' Answers the next message box.
    ''' </summary>
    Private Shared Sub Answer(ByVal risposta As DialogResult)
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               Dim box As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm")
                               If box Is Nothing Then Exit Sub
                               t.Stop()
                               mostrati += 1
                               box.DialogResult = risposta
                           End Sub
        t.Start()
    End Sub

    Private Shared Function Inner(Of T As Control)(ByVal f As Form, ByVal campo As String) As T
        Return ModGlobals.FindControl(f, "Container_" & campo).Controls.OfType(Of T).First()
    End Function

    Private Shared Function Grid(ByVal f As Form, ByVal campo As String) As RTMDatagrid
        Return ModGlobals.FindControl(f, "Container_" & campo)
    End Function

    ''' <summary>
    ''' Types the text into the field and leaves it, which writes it to the bound record.
    ''' </summary>
    Private Shared Sub Fill(ByVal f As Form, ByVal campo As String, ByVal testo As String)
        Dim tb As TextBox = Inner(Of TextBox)(f, campo)
        tb.Text = testo
        Fire(tb, "OnLeave", EventArgs.Empty)
    End Sub

    Private Shared Sub Click(ByVal f As Form, ByVal campo As String)
        Inner(Of Button)(f, campo).PerformClick()
    End Sub

    ''' <summary>
    ''' A key pressed in the control, as the message loop hands it over.
    ''' </summary>
    Private Shared Sub Press(ByVal c As Control, ByVal tasto As Keys)
        c.GetType().GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {Message.Create(c.Handle, &H100, New IntPtr(tasto), IntPtr.Zero)})
    End Sub

    ''' <summary>
    ''' Raises a control's event through its protected On… method.
    ''' </summary>
    Private Shared Sub Fire(ByVal c As Control, ByVal metodo As String, ByVal e As Object)
        c.GetType().GetMethod(metodo, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {e.GetType()}, Nothing).Invoke(c, {e})
    End Sub
End Class

''' <summary>
''' The archive the client and the server share, as Documental.INI names it beside the
''' applications: the database DB, FILEIN, FILEOUT, STORAGE and Temp.
''' </summary>
Public Module Archive
    Public ReadOnly Bin As String = AppDomain.CurrentDomain.BaseDirectory
    Public ReadOnly FileIn As String = Path.Combine(Bin, "FileIn")
    Public ReadOnly FileOut As String = Path.Combine(Bin, "FileOut")
    Public ReadOnly FileStorage As String = Path.Combine(Bin, "FileStorage")

    Public Sub Clear()
        For Each cartella As String In {FileIn, FileOut, Path.Combine(Bin, "Temp")}
            For Each f As String In Directory.GetFiles(cartella)
                File.Delete(f)
            Next
        Next
    End Sub

    Public Function Sql(ByVal testo As String, ByVal ParamArray valori() As Object) As Object
        Return TestDb.Scalar("DB", testo, valori)
    End Function

    ''' <summary>
    ''' The ID of the user admin (password segreta), added to TabUtenti the first time.
    ''' </summary>
    Public Function User() As Integer
        TestDb.StartDatabases("DB")
        If IsNothing(Sql("select ID from TabUtenti where iUtente= @Par1 ", "admin")) Then Sql("insert into TabUtenti( iUtente, iPassword) values( @Par1 , @Par2 )", "admin", "segreta")
        Return CInt(Sql("select ID from TabUtenti where iUtente= @Par1 ", "admin"))
    End Function

    Public Function Customer(ByVal nome As String) As Integer
        TestDb.StartDatabases("DB")
        Sql("insert into TabAnagrafica( PersFisica, RagioneSociale, DataNasc) values( @Par1 , @Par2 , @Par3 )", "N", nome, New Date(1800, 1, 1))
        Return CInt(Sql("select max( ID) from TabAnagrafica"))
    End Function

    ''' <summary>
    ''' A stored document as the server's SAVE leaves it: its row and its file under
    ''' STORAGE\customer\category\ID.
    ''' </summary>
    Public Function Document(ByVal cliente As Integer, ByVal categoria As Integer, ByVal titolo As String, ByVal testo As String) As Integer
        Sql("insert into TabDocumenti( Titolo, PercorsoOriginale, IDUtente, DataUltimaMod, Annotazioni, IDAnagrafico, IDCategoria) values( @Par1 , @Par2 , @Par3 , @Par4 , @Par5 , @Par6 , @Par7 )",
            titolo, "/tmp/" & titolo, "1", Format(Now, "dd/MM/yyyy"), "", cliente, categoria)
        Dim id As Integer = CInt(Sql("select max( ID) from TabDocumenti"))
        Dim cartella As String = Path.Combine(FileStorage, CStr(cliente), CStr(categoria))
        Directory.CreateDirectory(cartella)
        File.WriteAllText(Path.Combine(cartella, CStr(id)), testo)
        Return id
    End Function

    ''' <summary>
    ''' A new file of that name and text, in a folder of its own.
    ''' </summary>
    Public Function NewFile(ByVal nome As String, ByVal testo As String) As String
        Dim cartella As String = Path.Combine(Path.GetTempPath(), "docs_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(cartella)
        File.WriteAllText(Path.Combine(cartella, nome), testo)
        Return Path.Combine(cartella, nome)
    End Function

    ''' <summary>
    ''' Puts first on PATH an xdg-open that notes what it is asked to open; gives the notes' file.
    ''' </summary>
    Public Function FakeOpener() As String
        Dim cartella As String = Path.GetDirectoryName(NewFile("opened", ""))
        File.WriteAllText(Path.Combine(cartella, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$@"" >> """ & cartella & "/opened""" & vbLf)
        Process.Start("chmod", "+x """ & Path.Combine(cartella, "xdg-open") & """").WaitForExit()
        Environment.SetEnvironmentVariable("PATH", cartella & ":" & Environment.GetEnvironmentVariable("PATH"))
        Return Path.Combine(cartella, "opened")
    End Function

    Public Function WaitFor(ByVal condizione As Func(Of Boolean), Optional ByVal secondi As Integer = 40) As Boolean
        Dim fine As Date = Now.AddSeconds(secondi)
        While Not condizione() AndAlso Now < fine
            Threading.Thread.Sleep(250)
        End While
        Return condizione()
    End Function
End Module

''' <summary>
''' serverside.dll started as the README starts it (mono RTM6.exe serverside.dll, from the folder of
''' the applications), stopped by a STOP job when disposed.
''' </summary>
Public Class ServerProcess
    Implements IDisposable
    Public ReadOnly Server As Process
    Public ReadOnly Output As New StringBuilder

    Public Sub New()
        TestDb.WriteConfiguration("DB")
        Server = Process.Start(New ProcessStartInfo("mono", "RTM6.exe serverside.dll") With {
            .UseShellExecute = False, .WorkingDirectory = Archive.Bin, .RedirectStandardInput = True, .RedirectStandardOutput = True})
        Server.StandardInput.Close()
        AddHandler Server.OutputDataReceived, Sub(s, e)
                                                  SyncLock Output
                                                      Output.AppendLine(e.Data)
                                                  End SyncLock
                                              End Sub
        Server.BeginOutputReadLine()
    End Sub

    ''' <summary>
    ''' Writes a STOP job into FILEIN; true when the server ended on it.
    ''' </summary>
    Public Function [Stop]() As Boolean
        File.WriteAllText(Path.Combine(Archive.FileIn, "stop.job"), "STOP")
        If Server.WaitForExit(30000) Then Return Server.ExitCode = 0
        Server.Kill()
        Return False
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Server.HasExited Then [Stop]()
    End Sub
End Class

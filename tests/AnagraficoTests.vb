Imports NUnit.Framework
Imports RTM6

''' <summary>
''' 001 anagrafico, started as `RTM6.exe anagrafico.dll` starts it, one job a fresh runtime: the job
''' opens its menu entry and works the form through its bound record and its FIELD_EVENT handlers
''' as the runtime's fields call them; the tests read the result back from DBDEMO.
''' </summary>
<TestFixture>
Public Class AnagraficoTests

    <Test>
    Public Sub StartOpensTheDesktopWithItsMenu()
        Dim notes As String() = TestDb.InFreshRuntime(Of AnagraficoJobs)("DBDEMO").Start()
        Assert.AreEqual({"MyDesktop True", "Principale: Anagrafico, Tipi Movimento, Movimenti"}, notes)
    End Sub

    <Test>
    Public Sub RegisterSavesRefusesADuplicateLoadsUpdatesAndDeletes()
        Dim code As String = NewCode("A")
        Dim notes As String() = TestDb.InFreshRuntime(Of AnagraficoJobs)("DBDEMO").Register(code)
        Assert.AreEqual({"turn after a new code: True", "box", "after duplicate: ''", "loaded: Rossi Anna 17/05/1980 True, code enabled False"}, notes)
        Assert.AreEqual("Maria", Query("select Nome from TabAnagrafica where Codice= @Par1 ", code))
        notes = TestDb.InFreshRuntime(Of AnagraficoJobs)("DBDEMO").DeleteRegistered(code)
        Assert.AreEqual({"box", "kept: Bianchi", "box", "box", "kept: Carla, code enabled False", "box", "cleared: '' code enabled True"}, notes)
        Assert.IsNull(Query("select Codice from TabAnagrafica where Codice= @Par1 ", code))
    End Sub

    <Test>
    Public Sub MovementTypesSaveRefuseADuplicateLoadAndDelete()
        Dim code As String = NewCode("M")
        Dim notes As String() = TestDb.InFreshRuntime(Of AnagraficoJobs)("DBDEMO").MovementTypes(code)
        Assert.AreEqual({"saved: Carico|+", "box", "kept: Scarico", "box", "after duplicate: ''", "loaded: Carico +", "box"}, notes)
        Assert.IsNull(Query("select CodiceMov from TabTipoMovimenti where CodiceMov= @Par1 ", code))
    End Sub

    <Test>
    Public Sub MovementsLookUpTheCodeSaveANumberedRowLoadAndDelete()
        Dim person As String = AddPerson("Verdi", "Luca")
        Dim type As String = AddType("Scarico")
        Dim notes As String() = TestDb.InFreshRuntime(Of AnagraficoJobs)("DBDEMO").Movements(person, type, 40)
        Assert.AreEqual({"looked up: Verdi Luca", "box", "kept: 0 7", "42", "loaded: 42 " & person & " Verdi Luca " & type & " Scarico 7", "box"}, notes)
        Assert.IsNull(Query("select Codice from TabMovimenti where Progressivo= @Par1 ", 42))
    End Sub

    <Test>
    Public Sub SearchFiltersThenPicksOnDoubleClick()
        Dim person As String = AddPerson("Zanardi", "Ugo")
        Dim notes As String() = TestDb.InFreshRuntime(Of AnagraficoJobs)("DBDEMO").Search("zanar")
        Assert.AreEqual({"filtered: " & person & " Zanardi Ugo", "picked: " & person & " Zanardi Ugo"}, notes)
    End Sub

    Private Shared Function NewCode(ByVal prefix As String) As String
        Return prefix & Guid.NewGuid.ToString("N").Substring(0, 8)
    End Function

    Private Shared Function AddPerson(ByVal cognome As String, ByVal nome As String) As String
        Dim code As String = NewCode("P")
        Query("insert into TabAnagrafica( Codice, Cognome, Nome, DataNasc, Valido) values( @Par1 , @Par2 , @Par3 , @Par4 , 1)", code, cognome, nome, New Date(1970, 1, 1))
        Return code
    End Function

    Private Shared Function AddType(ByVal descrizione As String) As String
        Dim code As String = NewCode("T")
        Query("insert into TabTipoMovimenti( CodiceMov, DesMovimento, TipoMov) values( @Par1 , @Par2 , '-')", code, descrizione)
        Return code
    End Function

    ''' <summary>
    ''' Runs the statement on DBDEMO with the values as @Par1, @Par2… and gives its first value.
    ''' </summary>
    Private Shared Function Query(ByVal sql As String, ByVal ParamArray values() As Object) As Object
        TestDb.StartDatabases("DBDEMO")
        Return TestDb.Scalar("DBDEMO", sql, values)
    End Function
End Class

''' <summary>
''' One job of anagrafico in a runtime of its own: the configuration is written, the DLL is started
''' through LoadAssemblyRTM, and once the menu is up the job's menu entry is opened as a double-click
''' on its node does. Any message box is answered Yes and noted as "box"; a job still running after a
''' minute is ended and noted as "timeout". EntryMain returns when the job has closed its form and
''' the desktop.
''' </summary>
Public Class AnagraficoJobs
    Inherits MarshalByRefObject

    Private ReadOnly notes As New List(Of String)

    Public Function Start() As String()
        Return Run(Nothing, Nothing, Nothing)
    End Function

    Public Function Register(ByVal code As String) As String()
        Return Run("Anagrafico", "FormAnag", Sub(f)
                                                 Dim rec As Object = f.cTabAnagrafica
                                                 rec.Codice = code : rec.Cognome = "Rossi" : rec.Nome = "Anna"
                                                 rec.DataNasc = New Date(1980, 5, 17) : rec.Valido = True
                                                 notes.Add("turn after a new code: " & TurnAfter(f, "CODICE_LEAVE"))
                                                 Raise(f, "BSALVA_CLICK")
                                                 rec.Codice = code
                                                 Raise(f, "CODICE_LEAVE")
                                                 notes.Add("after duplicate: '" & rec.Codice & "'")
                                                 Load(f, "Codice", code)
                                                 notes.Add("loaded: " & rec.Cognome & " " & rec.Nome & " " & Format(rec.DataNasc, "dd/MM/yyyy") & " " & rec.Valido &
                                                           ", code enabled " & Container(f, "Codice").Enabled)
                                                 rec.Nome = "Maria"
                                                 Raise(f, "BSALVA_CLICK")
                                             End Sub)
    End Function

    Public Function DeleteRegistered(ByVal code As String) As String()
        Return Run("Anagrafico", "FormAnag", Sub(f)
                                                 Dim rec As Object = f.cTabAnagrafica
                                                 rec.Codice = code : rec.Cognome = "Bianchi" : rec.DataNasc = New Date(1990, 1, 1)
                                                 Raise(f, "BSALVA_CLICK")
                                                 notes.Add("kept: " & rec.Cognome)
                                                 Load(f, "Codice", code)
                                                 rec.Nome = "Carla"
                                                 Offline(f, "BSALVA_CLICK")
                                                 notes.Add("kept: " & rec.Nome & ", code enabled " & Container(f, "Codice").Enabled)
                                                 Raise(f, "BCANCELLA_CLICK")
                                                 notes.Add("cleared: '" & f.cTabAnagrafica.Codice & "' code enabled " & Container(f, "Codice").Enabled)
                                             End Sub)
    End Function

    Public Function MovementTypes(ByVal code As String) As String()
        Return Run("Tipi Movimento", "FormTipoMov", Sub(f)
                                                        Dim rec As Object = f.cTabTipoMovimenti
                                                        rec.CodiceMov = code : rec.DesMovimento = "Carico" : rec.TipoMov = "+"
                                                        Raise(f, "BSALVA_CLICK")
                                                        Dim grid As Object = Container(f, "griglia")
                                                        notes.Add("saved: " & grid.Get_SelectedItem("DesMovimento") & "|" & grid.Get_SelectedItem("TipoMov"))
                                                        rec.CodiceMov = code : rec.DesMovimento = "Scarico"
                                                        Raise(f, "BSALVA_CLICK")
                                                        notes.Add("kept: " & rec.DesMovimento)
                                                        rec.CodiceMov = code
                                                        Raise(f, "CODICEMOV_LEAVE")
                                                        notes.Add("after duplicate: '" & rec.CodiceMov & "'")
                                                        Load(f, "CodiceMov", code)
                                                        notes.Add("loaded: " & rec.DesMovimento & " " & rec.TipoMov)
                                                        Raise(f, "BCANCELLA_CLICK")
                                                    End Sub)
    End Function

    ''' <summary>
    ''' The movement counter is first set to the last number given, as its keeper would set it (the
    ''' first call creates a counter that is not there yet, at 0).
    ''' </summary>
    Public Function Movements(ByVal person As String, ByVal type As String, ByVal lastNumber As Integer) As String()
        TestDb.StartRuntime()
        ModGlobals.InternalReflection.InitCounter("contatorediprova")
        ModGlobals.InternalReflection.InitCounter("contatorediprova", lastNumber)
        Return Run("Movimenti", "FormMovimenti", Sub(f)
                                                     Dim rec As Object = f.cTabMovimenti
                                                     rec.Codice = person
                                                     Raise(f, "CODICE_LEAVE")
                                                     notes.Add("looked up: " & rec.DesAnagrafico)
                                                     rec.CodiceMov = type : rec.Qta = "7"
                                                     Offline(f, "BSALVA_CLICK")
                                                     notes.Add("kept: " & rec.Progressivo & " " & rec.Qta)
                                                     Raise(f, "BSALVA_CLICK")
                                                     Dim progressivo As Object = Container(f, "griglia").Get_SelectedItem("Progressivo")
                                                     notes.Add(progressivo)
                                                     Load(f, "Progressivo", progressivo)
                                                     notes.Add("loaded: " & rec.Progressivo & " " & rec.Codice & " " & rec.DesAnagrafico & " " & rec.CodiceMov & " " & rec.DesMovimento & " " & rec.Qta)
                                                     Raise(f, "BCANCELLA_CLICK")
                                                 End Sub)
    End Function

    ''' <summary>
    ''' F8 on the movement's code opens the search dialog; the filter is typed and left, then the
    ''' first row is double-clicked.
    ''' </summary>
    Public Function Search(ByVal filter As String) As String()
        Return Run("Movimenti", "FormMovimenti", Sub(f)
                                                     WhenOpen("FormScelte", Sub(d)
                                                                                d.RecRicerca.parametro = filter
                                                                                Raise(d, "PARAMETRO_LEAVE")
                                                                                Dim grid As Object = Container(d, "griglia")
                                                                                grid.FocusField()
                                                                                notes.Add("filtered: " & String.Join(", ", Enumerable.Range(0, grid.RowsCount()).Select(Function(i) grid.Get_Item(i, "Codice") & " " & grid.Get_Item(i, "DesAnagrafico"))))
                                                                                grid.Set_Selected_Index("TO", {0})
                                                                                Raise(d, "GRIGLIA_CELLDOUBLECLICK")
                                                                            End Sub)
                                                     Container(f, "Codice").FocusField()
                                                     Raise(f, "CODICE_KEYDOWN", New KeyEventArgs(Keys.F8))
                                                     notes.Add("picked: " & f.cTabMovimenti.Codice & " " & f.cTabMovimenti.DesAnagrafico)
                                                 End Sub)
    End Function

    ''' <summary>
    ''' A double-click on the grid row whose column holds the value, after a click on the grid.
    ''' </summary>
    Private Sub Load(ByVal f As Object, ByVal column As String, ByVal value As Object)
        Dim grid As Object = Container(f, "griglia")
        grid.FocusField()
        grid.Set_Selected_Index("WHERE", {column, value})
        Raise(f, "GRIGLIA_CELLDOUBLECLICK")
    End Sub

    ''' <summary>
    ''' Runs the handler with turn tickets on, then tells whether a further turn of ticket 2 comes
    ''' within five seconds; tickets are off again afterwards.
    ''' </summary>
    Private Shared Function TurnAfter(ByVal f As Object, ByVal handler As String) As Boolean
        Dim r As ClsReflection = ModGlobals.InternalReflection
        r.RT_TicketSetState(True)
        Raise(f, handler)
        Dim turn As New Threading.Thread(Sub() r.RT_WaitForMyTurnTicketStacker(2)) With {.IsBackground = True}
        turn.Start()
        TurnAfter = turn.Join(5000)
        r.RT_TurnTicketStackerCompleted(2)
        r.RT_TicketSetState(False)
    End Function

    ''' <summary>
    ''' Runs the handler with DBDEMO closed and pointed at a port where no server listens, as when
    ''' the server is gone; then DBDEMO is pointed back at the stand-in.
    ''' </summary>
    Private Shared Sub Offline(ByVal f As Object, ByVal handler As String)
        Dim db As Object = f.GetType().DeclaringType.GetField("DBDEMO").GetValue(Nothing)
        db.Close()
        db.ConnectionString = "Data Source=127.0.0.1,1;Initial Catalog=DBDEMO;User ID=sa;Password=x"
        Raise(f, handler)
        db.ConnectionString = TestDb.ConnectionString("DBDEMO")
    End Sub

    Private Shared Function Container(ByVal f As Form, ByVal field As String) As Object
        Return ModGlobals.InternalReflection.GetObjectContainer(f.Name & "." & field)
    End Function

    Private Shared Sub Raise(ByVal f As Object, ByVal handler As String, Optional ByVal e As EventArgs = Nothing)
        ModGlobals.ExecuteEvent(f, handler, Nothing, If(e, EventArgs.Empty))
    End Sub

    ''' <summary>
    ''' Starts the application; the job runs in the form it opens from the menu entry, then the form
    ''' and the desktop are closed. With no entry the desktop and its menu are noted and closed.
    ''' </summary>
    Private Function Run(ByVal entry As String, ByVal formName As String, ByVal job As Action(Of Object)) As String()
        TestDb.WriteConfiguration("DBDEMO")
        Dim boxes As New Timer With {.Interval = 100}
        AddHandler boxes.Tick, Sub()
                                   For Each box As Form In Application.OpenForms.Cast(Of Form).Where(Function(b) b.GetType().Name = "MessageBoxForm").ToArray()
                                       notes.Add("box")
                                       box.DialogResult = DialogResult.Yes
                                   Next
                               End Sub
        boxes.Start()
        Dim watchdog As New Timer With {.Interval = 60000}
        AddHandler watchdog.Tick, Sub()
                                      notes.Add("timeout")
                                      Application.Exit()
                                  End Sub
        watchdog.Start()
        WhenOpen("FormMenu", Sub(menu)
                                 Dim desktop As Form = ModGlobals.gFrmDesktop
                                 If entry Is Nothing Then
                                     Dim tree As TreeView = ModGlobals.FindControl(menu, "oMenu")
                                     notes.Add(desktop.Name & " " & (desktop.IsMdiContainer AndAlso menu.MdiParent Is desktop))
                                     notes.Add(tree.Nodes(0).Text & ": " & String.Join(", ", tree.Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text)))
                                     desktop.Close()
                                     Return
                                 End If
                                 WhenOpen(formName, Sub(f)
                                                        job(f)
                                                        f.Close()
                                                    End Sub)
                                 menu.BeginInvoke(New MethodInvoker(Sub()
                                                                        Dim tree As TreeView = ModGlobals.FindControl(menu, "oMenu")
                                                                        Dim node As TreeNode = tree.Nodes(0).Nodes.Cast(Of TreeNode).First(Function(n) n.Text = entry)
                                                                        ModGlobals.ExecuteEvent(menu, "Menu___MENUENTRY1", tree, New TreeNodeMouseClickEventArgs(node, MouseButtons.Left, 2, 0, 0))
                                                                        desktop.Close()
                                                                    End Sub))
                             End Sub)
        ModGlobals.InternalReflection.LoadAssemblyRTM(IO.Path.Combine(ModGlobals.PATH_EXE, "anagrafico.dll"), "anagrafico")
        boxes.Stop()
        watchdog.Stop()
        Return notes.ToArray()
    End Function

    ''' <summary>
    ''' Runs the action once the form is open and its Load has ended; an error is noted and every
    ''' window closed, so a failed job does not hang.
    ''' </summary>
    Private Sub WhenOpen(ByVal formName As String, ByVal action As Action(Of Object))
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               Dim f As Form = Application.OpenForms(formName)
                               If f Is Nothing OrElse New StackTrace().GetFrames().Any(Function(s) s.GetMethod().Name = "OnLoad") Then Exit Sub
                               t.Stop()
                               Try
                                   action(f)
                               Catch ex As Exception
                                   notes.Add("error: " & ex.ToString())
                                   Application.Exit()
                               End Try
                           End Sub
        t.Start()
    End Sub
End Class

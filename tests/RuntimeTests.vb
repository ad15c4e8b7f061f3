Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports NUnit.Framework
Imports RTM6

''' <summary>
''' A form as the applications build them for InternalForm.NewForm: it is its own MyParent, holds
''' the bound-field collections, and takes the events of its fields in public members
''' FIELD_EVENT.
''' </summary>
Public Class RuntimeTestForm
    Inherits Form
    ''' <summary>
    ''' The form is its own MyParent, as the constructor sets.
    ''' </summary>
    Public MyParent As Object
    ''' <summary>
    ''' The test below keys this collection by the upper-case field name, holding the record that
    ''' feeds each field.
    ''' </summary>
    Public MyFillCollection As New Collection
    Public MyFillNameCollection As New Collection
    ''' <summary>
    ''' The tests read these members after an event. Each holds what the runtime passes for that
    ''' field's event, such as {switch, True} for ATTIVO_CLICK.
    ''' </summary>
    Public SRV_STRINGRECEIVED As Object
    Public CLI_CONNECT As Object
    Public ATTIVO_CLICK As Object
    Public CLI_DATARECEIVED As Object

    Public Sub New(ByVal nome As String)
        MyParent = Me
        Name = nome
    End Sub

    ''' <summary>
    ''' Writes the .frm text to a temporary file and builds this form from it with the runtime's
    ''' form processor.
    ''' </summary>
    Public Sub Build(ByVal frm As String)
        ' A unique file name keeps parallel or repeated builds from overwriting each other's
        ' definition.
        Dim percorso As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".frm")
        File.WriteAllText(percorso, frm)
        ' The same form can be built more than once, and each call adds its screens, as the panel
        ' and tab test shows.
        ModGlobals.InternalFormProcessor.NewForm(percorso, Me)
    End Sub

    ''' <summary>
    ''' Lets the form's events run until the condition holds or five seconds pass.
    ''' </summary>
    Public Function WaitFor(ByVal condizione As Func(Of Boolean)) As Boolean
        ' This polls every 20 ms and pumps messages, so timers and socket callbacks on the UI
        ' thread can run. A final check decides the result.
        Dim fine As Date = Now.AddSeconds(5)
        While Not condizione() AndAlso Now < fine
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Return condizione()
    End Function
End Class

''' <summary>
''' A record as the applications declare them: properties listed in __Fields.
''' </summary>
Public Class RuntimeTestRecord
    ''' <summary>
    ''' By default only Codice and Nome are listed, so Importo and Data take part only when __Fields
    ''' names them.
    ''' </summary>
    Public __Fields As String = "Codice|Nome"
    Public Property Codice As String
    Public Property Nome As String
    Public Property Importo As Integer
    Public Property Data As Date
End Class

''' <summary>
''' An application as RTM6.exe loads it (RTM6.exe Tests.dll DemoLimitApp): its form runs twelve
''' statements and notes each on the console.
''' </summary>
Public Class DemoLimitApp
    ''' <summary>
    ''' The member is typed Object, so the ExecuteNonQuery call below is late-bound.
    ''' </summary>
    Public InternalReflection As Object

    Public WriteOnly Property EntryMain As Object
        Set(ByVal value As Object)
            Dim f As New Form
            AddHandler f.Shown, Sub()
                                    For i As Integer = 1 To 12
                                        ' Each statement goes through the runtime's
                                        ' ExecuteNonQuery with an empty command on "DB". The test
                                        ' expects output to stop after statement 10.
                                        InternalReflection.ExecuteNonQuery("DB", New SqlClient.SqlCommand())
                                        Console.WriteLine("statement " & i)
                                    Next
                                End Sub
            ' ShowDialog blocks the setter until the form closes, or until the runtime ends the
            ' process.
            f.ShowDialog()
        End Set
    End Property
End Class

''' <summary>
''' A shown form holding a grid G with the given columns, taking some of its events in
''' public members.
''' </summary>
Public Class GridTestForm
    Inherits RuntimeTestForm
    ''' <summary>
    ''' These are the grid's events, named after the grid G, which the grid tests read back.
    ''' </summary>
    Public G_MOVE As Object
    Public G_ENTER As Object
    Public G_B_CELLVALUENEEDED As Object
    Public G_B_CELLVALUEPUSHED As Object
    Public Griglia As New RTMDatagrid
    ''' <summary>
    ''' The grid's first child control is taken as its DataGridView.
    ''' </summary>
    Public Vista As DataGridView = Griglia.Controls(0)

    Public Sub New(ByVal ParamArray colonne() As String)
        MyBase.New("Griglia")
        ' The view is named G so that the event members above match it.
        Vista.Name = "G"
        For Each c As String In colonne
            Vista.Columns.Add(c, c)
        Next
        Controls.Add(Griglia)
        ' The form is shown in the constructor, so the grid's handles exist before any test
        ' touches it.
        Show()
    End Sub
End Class

<TestFixture>
Public Class RuntimeTests
    <SetUp>
    Public Sub Start()
        TestDb.StartRuntime()
    End Sub

    <Test>
    Public Sub NewFormPlacesEachFieldAtItsSlotAndPassesASwitchClick()
        Using f As New RuntimeTestForm("Prova")
            ' The empty line between Nome and Salva counts as a screen row, so CONFERMA sits on
            ' row 2.
            f.Build("FIELD NOME TYPE TEXTBOX ;" & vbLf &
                    "FIELD CONFERMA TYPE BUTTON & TEXT ""Ok"" ;" & vbLf &
                    "FIELD ATTIVO TYPE SWITCH ;" & vbLf &
                    "SCREEN ""Anagrafica"" {" & vbLf &
                    "Nome: [NOME      ]" & vbLf &
                    vbLf &
                    "   Salva [CONFERMA ]" & vbLf &
                    "[ATTIVO]" & vbLf &
                    "}" & vbLf)
            Dim nome As Control = ModGlobals.FindControl(f, "Container_NOME")
            Dim conferma As Control = ModGlobals.FindControl(f, "Container_CONFERMA")
            ' The SCREEN title becomes the form's caption.
            Assert.AreEqual("Anagrafica", f.Text)
            ' Each character cell is 10 wide and each row 25 high, with a 5-pixel left offset.
            ' "Nome: " is 6 characters, so x is 65. "[NOME      ]" is 12 characters, so the width
            ' is 120.
            Assert.AreEqual(New Rectangle(6 * 10 + 5, 0, 12 * 10, 25), nome.Bounds)
            ' "   Salva " is 9 characters on row 2, which gives (95, 50).
            Assert.AreEqual(New Point(9 * 10 + 5, 2 * 25), conferma.Location)
            f.Show()
            Dim attivo As RTMSwitch = ModGlobals.FindControl(f, "Container_ATTIVO")
            ' The switch's picture is expected only once the form has been shown.
            Assert.IsNotNull(CType(ModGlobals.FindControl(f, "ATTIVO"), PictureBox).Image)
            attivo.ChangeState()
            ' ChangeState raises the click, and the runtime stores the switch and its new state in
            ' ATTIVO_CLICK.
            Assert.AreEqual({attivo, True}, f.ATTIVO_CLICK)
        End Using
    End Sub

    ''' <summary>
    ''' A definition passed as text is built as a file is; a button keeps the font its FONT gives.
    ''' </summary>
    <Test>
    Public Sub NewFormBuildsADefinitionGivenAsTextAndAButtonKeepsItsFont()
        Using f As New RuntimeTestForm("Testo")
            ModGlobals.InternalFormProcessor.NewForm("FIELD CONFERMA TYPE BUTTON & TEXT ""Ok"" & FONT ""Arial"" 12 REGULAR ;" & vbLf &
                                                     "SCREEN ""Testo"" {" & vbLf & "   [CONFERMA ]" & vbLf & "}" & vbLf, f)
            ' Three leading spaces give x = 3*10+5 = 35.
            Assert.AreEqual(New Point(3 * 10 + 5, 0), ModGlobals.FindControl(f, "Container_CONFERMA").Location)
            Dim bottone As Control = ModGlobals.FindControl(f, "CONFERMA")
            ' FONT "Arial" 12 REGULAR gives a 12-point font that is not bold.
            Assert.AreEqual({12.0F, False}, {bottone.Font.Size, bottone.Font.Bold})
        End Using
    End Sub

    <Test>
    Public Sub EvalComputesAFormulaWithAnAddedVariable()
        Dim r As ClsReflection = ModGlobals.InternalReflection
        Assert.IsTrue(r.AddVariable("prezzo", 12.5))
        ' 12.5*2 + 2.5 = 27.5.
        Assert.AreEqual(27.5, r.Eval("prezzo * 2 + 2.5"))
        r.RemoveVariable("prezzo")
        ' A date format that does not start with d gives a comma decimal separator.
        Dim formato As String = ModGlobals.DATEFORMAT
        ModGlobals.DATEFORMAT = "MM/dd/yyyy"
        Try
            ' A new ClsReflection is created while the format is changed. In this expression ";"
            ' separates arguments and "3,5" means 3.5, so Max(3, 3.5) gives 3.5.
            Dim virgola As New ClsReflection()
            virgola.AddVariable("testo", "abc")
            Assert.AreEqual(3.5, virgola.ExprContext.CompileDynamic("Max(testo.Length; 3,5)").Evaluate())
        Finally
            ' DATEFORMAT is global and is restored even if the evaluation fails.
            ModGlobals.DATEFORMAT = formato
        End Try
    End Sub

    <Test>
    Public Sub LetValueRecordCopiesFieldsMatchedIgnoringCase()
        Dim r As ClsReflection = ModGlobals.InternalReflection
        Dim origine As New RuntimeTestRecord With {.Codice = "A1", .Nome = "Anna"}
        ' The source lists its fields in mixed case, and the copy still fills the destination's
        ' Codice and Nome.
        origine.__Fields = "CODICE|nome"
        Dim destinazione As New RuntimeTestRecord
        r.Let_Value_Record(destinazione, origine)
        Assert.AreEqual({"A1", "Anna"}, {destinazione.Codice, destinazione.Nome})
        ' __Fields is a public field, not a property, and HasProperty still reports it.
        Assert.IsTrue(r.HasProperty(destinazione, "__Fields"))
    End Sub

    <Test>
    Public Sub FillUsingCopiesTheRowOfATextKey()
        Dim ds As New DataSet, t As DataTable = ds.Tables.Add()
        t.Columns.Add("Codice") : t.Columns.Add("Nome")
        t.Rows.Add("A1", "Anna") : t.Rows.Add("B2", "Bruno")
        Dim rec As Object = New RuntimeTestRecord With {.Codice = "B2"}
        ' Codice "B2" matches the second row, so Nome is filled with "Bruno".
        ModGlobals.InternalReflection.FillUsing(rec, ds)
        Assert.AreEqual("Bruno", rec.Nome)
    End Sub

    <Test>
    Public Sub RefreshFromClassSkipsDocuments()
        Using f As New RuntimeTestForm("Scheda")
            f.Build("FIELD NOME TYPE TEXTBOX ;" & vbLf & "SCREEN ""Scheda"" {" & vbLf & "[NOME]" & vbLf & "}" & vbLf)
            f.Show()
            Dim nome As TextBox = ModGlobals.FindControl(f, "Container_NOME").Controls.OfType(Of TextBox)().First()
            ' The flag is set by hand. If the refresh reloaded the field from the class, the flag
            ' would be cleared.
            nome.Modified = True
            ModGlobals.InternalReflection.RefreshFromClass(New Collection From {New clsDocuments With {.Name = "Scheda"}})
            ' A document entry named after the form leaves its fields untouched.
            Assert.IsTrue(nome.Modified)
        End Using
    End Sub

    <Test>
    Public Sub DecodeUtf8KeepsAccentedLetters()
        Assert.AreEqual("città è", ModGlobals.InternalReflection.DecodeUTF8("città è"))
    End Sub

    ''' <summary>
    ''' A form of a panel (screen Uno) and a tab control (screens Due and Tre), built by two NewForm calls:
    ''' the form checks and the query by example take every panel and page into account.
    ''' </summary>
    <Test>
    Public Sub FormChecksAndQbeTakeEveryPanelAndPage()
        Dim r As ClsReflection = ModGlobals.InternalReflection
        Dim rec As New RuntimeTestRecord With {.Codice = "", .Nome = "Anna"}
        Using f As New RuntimeTestForm("Schede")
            For Each campo As String In {"Codice", "Nome"}
                ' The same record is stored under both upper-case field names, together with its
                ' property name.
                f.MyFillCollection.Add(rec, UCase(campo))
                f.MyFillNameCollection.Add(campo, UCase(campo))
            Next
            ' The first build gives screen Uno, and the second adds Due and Tre on top of it.
            f.Build("FIELD CODICE TYPE TEXTBOX & QBE & NOTEMPTY ;" & vbLf & "SCREEN ""Uno"" {" & vbLf & "[CODICE  ]" & vbLf & "}" & vbLf)
            f.Build("FIELD NOME TYPE TEXTBOX & QBE ;" & vbLf & "FIELD NOTE TYPE TEXTBOX ;" & vbLf &
                    "SCREEN ""Due"" {" & vbLf & "[NOME    ]" & vbLf & "}" & vbLf & "SCREEN ""Tre"" {" & vbLf & "[NOTE    ]" & vbLf & "}" & vbLf)
            f.Show()
            Dim codice As RTMTextBox = ModGlobals.FindControl(f, "Container_CODICE"), nome As RTMTextBox = ModGlobals.FindControl(f, "Container_NOME")
            ' CODICE is NOTEMPTY and the record's Codice is "", so the form is not valid.
            Assert.IsFalse(r.IsFormValid("Schede"))
            ' NOTE sits on the page of screen Tre, so a change there still counts as a form
            ' change.
            ModGlobals.FindControl(f, "Container_NOTE").Controls.OfType(Of TextBox).First.Modified = True
            Assert.IsTrue(r.IsFormModified("Schede"))
            codice.HideShowQbe()
            Assert.IsTrue(r.IsQBE("Schede"))
            nome.HideShowQbe()
            ' QBEDB is registered as MSSQL, and the expected clause uses @ parameters named
            ' form_field.
            r.AddRemoveDatabase("QBEDB", "", "MSSQL|1")
            Dim cmd As Object = New SqlClient.SqlCommand
            ' Both QBE fields take part, joined by " And ", and the clause starts with a space.
            Assert.AreEqual(" CODICE = @Schede_CODICE And NOME = @Schede_NOME", r.GetQbe("Schede", cmd, "QBEDB"))
        End Using
    End Sub

    ''' <summary>
    ''' The eleventh statement ends the application and the RTM6 process, so it runs in its own.
    ''' </summary>
    <Test>
    Public Sub DemoLimitEndsTheApplicationAndTheProcess()
        ' RTM6.exe is given the test assembly and the class to load, and runs from the test folder
        ' where both are found.
        Dim psi As New ProcessStartInfo("mono", "RTM6.exe Tests.dll DemoLimitApp") With {.UseShellExecute = False, .WorkingDirectory = TestContext.CurrentContext.TestDirectory, .RedirectStandardOutput = True}
        Using p As Process = Process.Start(psi)
            ' Output is read asynchronously before waiting, so a full pipe cannot block the child.
            Dim uscita = p.StandardOutput.ReadToEndAsync()
            Dim finito As Boolean = p.WaitForExit(60000)
            ' A process still running after 60 seconds is killed, so it does not outlive the test.
            If Not finito Then p.Kill()
            Assert.IsTrue(finito)
            ' "Demo mode" follows statement 10 directly.
            StringAssert.Contains("statement 10" & Environment.NewLine & "Demo mode", uscita.Result)
            StringAssert.DoesNotContain("statement 11", uscita.Result)
        End Using
    End Sub

    <Test>
    Public Sub TcpServerAndClientFieldsPassAString()
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        ' Port 0 lets the system choose a free port. The listener is stopped so the form's server
        ' can bind that port.
        Dim porta As Integer = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Using f As New RuntimeTestForm("Rete")
            f.Build("FIELD SRV TYPE SERVER & PORT " & porta & " & AUTORUN ;" & vbLf &
                    "FIELD CLI TYPE CLIENT & IPADDRESS 127.0.0.1 & PORT " & porta & " & AUTORUN ;" & vbLf &
                    "SCREEN ""Rete"" {" & vbLf & "[SRV] [CLI]" & vbLf & "}" & vbLf)
            f.Show()
            ' CLI_CONNECT is filled when the client connects, and only then is sending meaningful.
            Assert.IsTrue(f.WaitFor(Function() f.CLI_CONNECT IsNot Nothing))
            CType(ModGlobals.FindControl(f, "CLI"), TCPControl).Client.SendString(7, "ciao")
            Assert.IsTrue(f.WaitFor(Function() f.SRV_STRINGRECEIVED IsNot Nothing))
            ' Element 0 is the server's connection, 1 the number sent and 2 the string.
            Assert.AreEqual({7, "ciao"}, {f.SRV_STRINGRECEIVED(1), f.SRV_STRINGRECEIVED(2)})
            ' A file sent by the server into the client's folder dalserver\ is written there.
            Dim documento As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".txt")
            File.WriteAllText(documento, "dal server")
            ' dalserver is relative, so it is created under the current directory, where the
            ' client is expected to write.
            Directory.CreateDirectory("dalserver")
            ' The reply goes back through the connection the server received the string on.
            CType(f.SRV_STRINGRECEIVED(0), tcpConnection).SendFile(8, documento, "dalserver\")
            Assert.IsTrue(f.WaitFor(Function() f.CLI_DATARECEIVED IsNot Nothing))
            Assert.AreEqual("dal server", File.ReadAllText(Path.Combine("dalserver", Path.GetFileName(documento))))
        End Using
    End Sub

    ''' <summary>
    ''' Runs a control's private member, as its event hands over to it.
    ''' </summary>
    Private Shared Sub Run(ByVal o As Object, ByVal metodo As String, ByVal ParamArray args() As Object)
        ' Non-public instance methods only are searched. A wrong name leaves GetMethod with
        ' Nothing, and the Invoke call then throws.
        o.GetType().GetMethod(metodo, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(o, args)
    End Sub

    <Test>
    Public Sub EmptyGridRefreshesCountsATableAndSkipsTheFocusTimer()
        Using f As New GridTestForm()
            ' On a grid with no columns the refresh must leave in_refresh false, or later
            ' refreshes would be held back.
            f.Griglia.RefreshAllGrid()
            Assert.IsFalse(f.Griglia.in_refresh)
            ' A focus-timer tick on the empty grid must not throw.
            Run(f.Griglia, "Timer1_Tick", Nothing, EventArgs.Empty)
            Dim t As New DataTable
            t.Columns.Add("A")
            t.Rows.Add("x")
            t.Rows.Add("y")
            ' For a table of two rows the result is 2.
            Assert.AreEqual(2, f.Griglia.ReColumns(t))
        End Using
    End Sub

    <Test>
    Public Sub UnboundGridIsTrimmedAtEveryReplace()
        Using f As New GridTestForm("A")
            f.Vista.Rows.Add(" a ")
            f.Vista.Rows(0).Cells(0).ValueType = GetType(String)
            ' The first replace trims " a ". The second is needed for " b " to become "b".
            f.Griglia.ReplaceDataGrid(f.Vista)
            f.Vista.Rows(0).Cells(0).Value = " b "
            f.Griglia.ReplaceDataGrid(f.Vista)
            Assert.AreEqual("b", f.Vista.Rows(0).Cells(0).Value)
        End Using
    End Sub

    ''' <summary>
    ''' Only cells (1,1) and (1,2) of a 3x3 grid are editable: from the read-only (0,1) the search
    ''' goes forward, from (2,1) backward, each across a row end.
    ''' </summary>
    <Test>
    Public Sub GridSearchWrapsToTheNextOrPreviousRow()
        Using f As New GridTestForm("A", "B", "C")
            For i As Integer = 0 To 2
                ' All three rows are made read-only, and then row 1 is reopened except its first
                ' cell.
                f.Vista.Rows(f.Vista.Rows.Add()).ReadOnly = True
            Next
            f.Vista.Rows(1).ReadOnly = False
            f.Vista.Rows(1).Cells(0).ReadOnly = True
            ' Each case is the start row and column, lastcol, and the expected row and column.
            ' (0,1) with lastcol 0 goes to (1,1), and (2,1) with lastcol 2 goes to (1,2).
            For Each prova In {({0, 1, 0, 1, 1}), ({2, 1, 2, 1, 2})}
                f.Vista.CurrentCell = f.Vista.Rows(prova(0)).Cells(prova(1))
                f.Griglia.lastcol = prova(2)
                f.Griglia.cercaprimalibera(prova(0), prova(1))
                Assert.AreEqual({prova(3), prova(4)}, {f.Vista.CurrentCell.RowIndex, f.Vista.CurrentCell.ColumnIndex})
            Next
        End Using
    End Sub

    <Test>
    Public Sub GridPassesPeriodKeyMoveEnterAndCellValuesToTheirHandlers()
        Using f As New GridTestForm("A", "B")
            f.Vista.Rows.Add()
            ' The attribute name joins the grid name and the column name with §. Its allowed
            ' characters include ".", so the period key is not suppressed.
            f.Griglia.collCells.Add(New ClsFormProcessor.FieldAttributes With {.Name = "G§A", .Allowed = "0123456789."})
            f.Vista.CurrentCell = f.Vista.Rows(0).Cells(0)
            Dim tasto As New KeyEventArgs(Keys.OemPeriod)
            Run(f.Griglia, "Cell_KeyDown", Nothing, tasto)
            Assert.IsFalse(tasto.SuppressKeyPress)
            ' Moving the view fills G_MOVE.
            f.Vista.Left += 5
            Assert.IsNotNull(f.G_MOVE)
            ' OnEnter is protected, so it is run by reflection.
            Run(f.Vista, "OnEnter", EventArgs.Empty)
            Assert.IsNotNull(f.G_ENTER)
            ' In virtual mode, reading a cell asks for its value and writing one pushes it, which
            ' fills the two handlers' members.
            f.Vista.VirtualMode = True
            Dim valore As Object = f.Vista.Rows(0).Cells(1).Value
            Assert.IsNotNull(f.G_B_CELLVALUENEEDED)
            f.Vista.Rows(0).Cells(1).Value = "x"
            Assert.IsNotNull(f.G_B_CELLVALUEPUSHED)
        End Using
    End Sub

    <Test>
    Public Sub ListViewRendersAgainWithNullTextAndImage()
        Using f As New RuntimeTestForm("Lista")
            Dim lv As New RTMListView With {.TextField = "Titolo", .ImageField = "Icona"}
            f.Controls.Add(lv)
            lv.Initialize(200, 200)
            lv.CollKeys.Add("ID")
            Dim ds As New DataSet
            ds.Tables.Add().Columns.Add("ID", GetType(Integer))
            ds.Tables(0).Columns.Add("Titolo")
            ds.Tables(0).Columns.Add("Icona")
            ' Row 1 has no icon and row 2 has no title, and an empty icon name is also given.
            ds.Tables(0).Rows.Add(1, "Uno", DBNull.Value)
            ds.Tables(0).Rows.Add(2, DBNull.Value, "")
            lv.RefreshDataSource(ds)
            ' A second refresh with the same data still leaves two keys, not four.
            lv.RefreshDataSource(ds)
            Assert.AreEqual(2, lv.GetKeys().Count)
            ' A null title shows as an empty item text.
            Assert.AreEqual("", CType(lv.Controls(0), ListView).Items(1).Text)
        End Using
    End Sub

    ''' <summary>
    ''' An icon under an only child, before an iconless subtree, and after one.
    ''' </summary>
    <Test>
    Public Sub TreeAutoIconFindsAnIconAnywhereAndKeepsTheList()
        Dim t As New RTMTreeView
        Dim il As New ImageList
        il.Images.Add(New Bitmap(16, 16))
        ' Three layouts are tried, where -1 means no icon. In the first the icon is under an only
        ' child. In the second it is in the first root and the second root has no icon. In the
        ' third an iconless root comes before one with an icon.
        For Each radici In {({Nodo(-1, Nodo(0))}), ({Nodo(-1, Nodo(-1), Nodo(0)), Nodo(-1, Nodo(-1), Nodo(-1))}), ({Nodo(-1, Nodo(-1), Nodo(-1)), Nodo(0)})}
            t.ClearNodes()
            ' The list is set again after each clear, and every layout must still find an icon and
            ' keep that list on the inner TreeView.
            t.ImgList(il)
            For Each n As TreeNode In radici
                t.AddNode(n)
            Next
            Assert.IsTrue(t.AutoIcon(Nothing))
            Assert.AreSame(il, CType(t.Controls(0), TreeView).ImageList)
        Next
    End Sub

    Private Shared Function Nodo(ByVal icona As Integer, ByVal ParamArray figli() As TreeNode) As TreeNode
        Return New TreeNode("n", figli) With {.ImageIndex = icona}
    End Function

    <Test>
    Public Sub DocumentOfTextCountsItsLength()
        ' 12 is the length of "testo libero", the second element. The first element, "nota", does
        ' not add to it.
        Assert.AreEqual(12, New clsDocuments({"nota", "testo libero"}).BytesLength())
    End Sub
End Class

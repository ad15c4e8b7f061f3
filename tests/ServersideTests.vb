Imports System.IO
Imports NUnit.Framework

''' <summary>
''' The server's jobs (008 serverside). Its loop runs until a STOP job, which ends the program, so
''' each job runs in a server of its own, started as the README starts it; the job files are the
''' ones the client writes, and the results are read back from the database and the folders.
''' </summary>
<TestFixture>
Public Class ServersideTests

    <SetUp>
    Public Sub EmptyExchangeFolders()
        TestDb.StartDatabases("DB")
        Archive.Clear()
    End Sub

    ''' <summary>
    ''' A SAVE job in FILEIN beside its document: a row in TabDocumenti, the file under
    ''' STORAGE\customer\category\ID, FILEIN left empty.
    ''' </summary>
    <Test>
    Public Sub SaveStoresTheDocumentUnderItsNewID()
        Dim cliente As Integer = Archive.Customer("Save srl")
        File.WriteAllText(Path.Combine(Archive.FileIn, "preventivo.txt"), "preventivo 1")
        File.WriteAllText(Path.Combine(Archive.FileIn, "1.job"), String.Join(vbCrLf, {"0", "preventivo.txt", "/tmp/preventivo.txt", "1", "15/12/2024", "nota", CStr(cliente), "3"}))
        Using s As New ServerProcess()
            Assert.IsTrue(Archive.WaitFor(Function() Directory.GetFiles(Archive.FileIn).Length = 0), s.Output.ToString())
        End Using
        Dim riga As Object() = TestDb.Row("DB", "select ID, Titolo, PercorsoOriginale, IDUtente, DataUltimaMod, Annotazioni, IDCategoria from TabDocumenti where IDAnagrafico= @Par1 ", cliente)
        Assert.AreEqual({"preventivo.txt", "/tmp/preventivo.txt", "1", "15/12/2024", "nota", 3}, riga.Skip(1))
        Assert.AreEqual("preventivo 1", File.ReadAllText(Path.Combine(Archive.FileStorage, CStr(cliente), "3", CStr(riga(0)))))
    End Sub

    ''' <summary>
    ''' A LOAD job (the document's ID) in FILEOUT: the document under its title in FILEOUT, and the
    ''' answer job.done naming it.
    ''' </summary>
    <Test>
    Public Sub LoadPutsTheDocumentInFileOutAndAnswers()
        Dim cliente As Integer = Archive.Customer("Load srl")
        Dim id As Integer = Archive.Document(cliente, 4, "listino.txt", "listino 1")
        File.WriteAllText(Path.Combine(Archive.FileOut, "2.job"), CStr(id))
        Using s As New ServerProcess()
            Assert.IsTrue(Archive.WaitFor(Function() File.Exists(Path.Combine(Archive.FileOut, "2.job.done"))), s.Output.ToString())
        End Using
        Assert.AreEqual({"LOADED", "listino.txt"}, File.ReadAllLines(Path.Combine(Archive.FileOut, "2.job.done")))
        Assert.AreEqual("listino 1", File.ReadAllText(Path.Combine(Archive.FileOut, "listino.txt")))
    End Sub

    <Test>
    Public Sub DeleteRemovesTheDocumentAndItsRow()
        Dim cliente As Integer = Archive.Customer("Delete srl")
        Dim id As Integer = Archive.Document(cliente, 5, "ordine.txt", "ordine 1")
        File.WriteAllText(Path.Combine(Archive.FileOut, "3.job"), id & vbCrLf & "DELETE")
        Using s As New ServerProcess()
            Assert.IsTrue(Archive.WaitFor(Function() File.Exists(Path.Combine(Archive.FileOut, "3.job.done"))), s.Output.ToString())
        End Using
        Assert.AreEqual({"DELETED", "ordine.txt"}, File.ReadAllLines(Path.Combine(Archive.FileOut, "3.job.done")))
        Assert.IsNull(Archive.Sql("select ID from TabDocumenti where ID= @Par1 ", id))
        Assert.IsFalse(File.Exists(Path.Combine(Archive.FileStorage, CStr(cliente), "5", CStr(id))))
    End Sub

    ''' <summary>
    ''' Also for a customer with no documents, hence no folder in STORAGE: its job is answered too.
    ''' </summary>
    <Test>
    Public Sub DeleteAllRemovesEveryDocumentOfTheCustomer()
        Dim cliente As Integer = Archive.Customer("DeleteAll srl")
        Archive.Document(cliente, 6, "a.txt", "a")
        Archive.Document(cliente, 7, "b.txt", "b")
        Dim senza As Integer = Archive.Customer("DeleteAll senza documenti srl")
        If Directory.Exists(Path.Combine(Archive.FileStorage, CStr(senza))) Then Directory.Delete(Path.Combine(Archive.FileStorage, CStr(senza)), True)
        File.WriteAllText(Path.Combine(Archive.FileIn, "4.job"), cliente & vbCrLf & "DELETEALL")
        File.WriteAllText(Path.Combine(Archive.FileIn, "5.job"), senza & vbCrLf & "DELETEALL")
        Using s As New ServerProcess()
            Assert.IsTrue(Archive.WaitFor(Function() File.Exists(Path.Combine(Archive.FileIn, "4.job.done")) AndAlso File.Exists(Path.Combine(Archive.FileIn, "5.job.done"))), s.Output.ToString())
        End Using
        Assert.AreEqual({"DELETED ALL", CStr(cliente)}, File.ReadAllLines(Path.Combine(Archive.FileIn, "4.job.done")))
        Assert.AreEqual({"DELETED ALL", CStr(senza)}, File.ReadAllLines(Path.Combine(Archive.FileIn, "5.job.done")))
        Assert.AreEqual(0, Archive.Sql("select count( *) from TabDocumenti where IDAnagrafico= @Par1 ", cliente))
        Assert.IsFalse(Directory.Exists(Path.Combine(Archive.FileStorage, CStr(cliente))))
    End Sub

    ''' <summary>
    ''' A statement the database refuses (here by a trigger), or a database out of reach: the job
    ''' stays for the next poll, with no stored file overwritten and no answer.
    ''' </summary>
    <Test>
    Public Sub RefusedStatementLeavesTheJobForTheNextPoll()
        Archive.Sql("create trigger if not exists Rifiuta before insert on TabDocumenti when NEW.Titolo= 'rifiutato.txt' begin select raise( ABORT, 'rifiutato') ; end")
        Archive.Sql("create trigger if not exists Trattieni before delete on TabDocumenti when OLD.Titolo= 'trattenuto.txt' begin select raise( ABORT, 'trattenuto') ; end")
        Dim cliente As Integer = Archive.Customer("Rifiuti srl")
        Dim id As Integer = Archive.Document(cliente, 3, "trattenuto.txt", "vecchio")
        File.WriteAllText(Path.Combine(Archive.FileIn, "rifiutato.txt"), "nuovo")
        Dim jobs As String() = {Path.Combine(Archive.FileIn, "6.job"), Path.Combine(Archive.FileOut, "7.job"), Path.Combine(Archive.FileIn, "8.job"), Path.Combine(Archive.FileOut, "9.job"), Path.Combine(Archive.FileOut, "10.job")}
        File.WriteAllText(jobs(0), String.Join(vbCrLf, {"0", "rifiutato.txt", "/tmp/rifiutato.txt", "1", "15/12/2024", "nota", CStr(cliente), "3"}))
        File.WriteAllText(jobs(1), id & vbCrLf & "DELETE")
        File.WriteAllText(jobs(2), cliente & vbCrLf & "DELETEALL")
        File.WriteAllText(jobs(3), CStr(id))
        File.WriteAllText(jobs(4), id & vbCrLf & "DELETE")
        StringAssert.Contains("rifiutato", TestDb.InFreshRuntime(Of ServersideJob)("DB").Process(jobs(0)))
        Assert.AreEqual("vecchio", File.ReadAllText(Path.Combine(Archive.FileStorage, CStr(cliente), "3", CStr(id))))
        StringAssert.Contains("trattenuto", TestDb.InFreshRuntime(Of ServersideJob)("DB").Process(jobs(1)))
        StringAssert.Contains("trattenuto", TestDb.InFreshRuntime(Of ServersideJob)("DB").Process(jobs(2)))
        For Each job As String In jobs.Skip(3)
            Dim fuori As ServersideJob = TestDb.InFreshRuntime(Of ServersideJob)("DB")
            fuori.Unreachable()
            fuori.Process(job)
        Next
        Assert.IsTrue(jobs.All(AddressOf File.Exists))
    End Sub

    ''' <summary>
    ''' A null result and an error of the scalar query, each with turn tickets on: the turn ends, and
    ''' the error reaches the caller.
    ''' </summary>
    <Test>
    Public Sub ScalarQueryEndsItsTurnAndRaisesItsError()
        Assert.AreEqual({Nothing, "False"}, TestDb.InFreshRuntime(Of ServersideJob)("DB").Scalar("select max( ID) from TabDocumenti where ID= 0"))
        Dim esito As String() = TestDb.InFreshRuntime(Of ServersideJob)("DB").Scalar("select max( ID) from TabNessuna")
        StringAssert.Contains("TabNessuna", esito(0))
        Assert.AreEqual("False", esito(1))
    End Sub

    <Test>
    Public Sub StopEndsTheServer()
        Dim s As New ServerProcess()
        Assert.IsTrue(s.Stop(), s.Output.ToString())
        Assert.IsFalse(File.Exists(Path.Combine(Archive.FileIn, "stop.job")))
    End Sub
End Class

''' <summary>
''' serverside.dll in a fresh runtime, set up as its EntryMain sets it up (the runtime, the database
''' DB, the archive's folders) but without its polling; a message box it shows is answered OK.
''' </summary>
Public Class ServersideJob
    Inherits MarshalByRefObject
    Private ReadOnly server As Type

    Public Sub New()
        TestDb.StartDatabases("DB")
        Dim dll As Reflection.Assembly = Reflection.Assembly.LoadFrom(Path.Combine(RTM6.ModGlobals.PATH_EXE, "serverside.dll"))
        server = dll.GetType("serverside")
        server.GetField("InternalReflection").SetValue(Nothing, RTM6.ModGlobals.InternalReflection)
        server.GetField("DB").SetValue(Nothing, New SqlClient.SqlConnection(TestDb.ConnectionString("DB")))
        dll.GetType("Globals_documental").GetField("gInternalReflection").SetValue(Nothing, RTM6.ModGlobals.InternalReflection)
        Dim ini As Object = dll.GetType("Globals_documental").GetField("RecINI").GetValue(Nothing)
        ini.FileIn = Archive.FileIn : ini.FileOut = Archive.FileOut : ini.StorageFolder = Archive.FileStorage
    End Sub

    ''' <summary>
    ''' DB on a port where no server listens.
    ''' </summary>
    Public Sub Unreachable()
        server.GetField("DB").SetValue(Nothing, New SqlClient.SqlConnection("Data Source=127.0.0.1,1;Initial Catalog=DB;User ID=sa;Password=x"))
    End Sub

    ''' <summary>
    ''' ProcessJob on the job file, as the watcher of its folder calls it; the error it raises, if any.
    ''' </summary>
    Public Function Process(ByVal job As String) As String
        Return Run("ProcessJob", {If(job.StartsWith(Archive.FileOut), "LOAD", "SAVE"), job, 1, 0})
    End Function

    ''' <summary>
    ''' __ISqlOperator1 on the query with turn tickets on: its result or error, and whether a turn is
    ''' still held.
    ''' </summary>
    Public Function Scalar(ByVal sql As String) As String()
        RTM6.ModGlobals.InternalReflection.RT_TicketSetState(True)
        Return {Run("__ISqlOperator1", {"", sql, New Object() {}}), CStr(RTM6.ModGlobals.InternalReflection.RT_IsLockActive())}
    End Function

    Private Function Run(ByVal metodo As String, ByVal argomenti As Object()) As String
        Dim t As New Windows.Forms.Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               For Each box As Windows.Forms.Form In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).Where(Function(f) f.Modal).ToArray()
                                   box.DialogResult = Windows.Forms.DialogResult.OK
                               Next
                           End Sub
        t.Start()
        Try
            Return CStr(server.GetMethod(metodo).Invoke(Nothing, argomenti))
        Catch ex As Reflection.TargetInvocationException
            Return ex.InnerException.Message
        Finally
            t.Dispose()
            RTM6.ModStacker.StopThreadTicket()
        End Try
    End Function
End Class

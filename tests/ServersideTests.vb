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

    <Test>
    Public Sub StopEndsTheServer()
        Dim s As New ServerProcess()
        Assert.IsTrue(s.Stop(), s.Output.ToString())
        Assert.IsFalse(File.Exists(Path.Combine(Archive.FileIn, "stop.job")))
    End Sub
End Class

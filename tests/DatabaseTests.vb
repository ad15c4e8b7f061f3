Imports System.Data.SqlClient
Imports NUnit.Framework
Imports RTM6

''' <summary>
''' Both tests call TestDb.StartDatabases for DBDEMO before using it; the first drives ClsReflection
''' and the second drives ClsDataBase.
''' </summary>
<TestFixture>
Public Class DatabaseTests
    ''' <summary>
    ''' The configuration goes through the runtime's encrypted file, then DBDEMO is reached
    ''' through ClsReflection as the applications reach it.
    ''' </summary>
    <Test>
    Public Sub ConfigurationAndStatementsThroughTheRuntime()
        Dim lines As String = TestDb.StartDatabases("DBDEMO")
        Dim r As ClsReflection = ModGlobals.InternalReflection
        IO.Directory.CreateDirectory(ModGlobals.PATH_DBS & "\Config")
        ' The same key is passed to ReadDatabases below, so the file written next is read back
        ' with it.
        ModGlobals.SQL_DECRYPT_PASSWORD = TestDb.Key
        ModGlobals.WriteEncryptedFile(ModGlobals.PATH_DBS & "\Config\DatabaseConnections", lines)
        For Each riga As String In r.ReadDatabases(TestDb.Key)
            ' Blank lines are skipped so that every line that is split has fields; a line with
            ' fewer than four fields would fail at s(3).
            If Trim(riga) = "" Then Continue For
            Dim s() As String = Split(riga, "|")
            ' Fields are reordered: "a|dbdemo|b|c" registers ("DBDEMO", "b", "c|a").
            r.AddRemoveDatabase(UCase(s(1)), s(2), s(3) & "|" & s(0))
        Next
        ' The lookup by name works only because the loop above registered the database.
        Dim db As Object = r.GetIConnection("DBDEMO", r.GetDbStringConnection("DBDEMO"))
        Assert.IsInstanceOf(Of SqlConnection)(db)
        db.Open()

        Dim ins As Object = db.CreateCommand
        ins.CommandText = "insert into TabAnagrafica( Codice, Cognome, Nome, DataNasc, Valido) values( @Par1 , @Par2 , @Par3 , @Par4 , @Par5 )"
        r.AddParameter(ins, "@Par1", "DB1", "Microsoft")
        r.AddParameter(ins, "@Par2", "Rossi", "Microsoft")
        r.AddParameter(ins, "@Par3", "Anna", "Microsoft")
        r.AddParameter(ins, "@Par4", New Date(1980, 5, 17), "Microsoft")
        r.AddParameter(ins, "@Par5", True, "Microsoft")
        Assert.AreEqual(1, r.ExecuteNonQuery("DBDEMO", ins))

        Dim sel As Object = db.CreateCommand
        ' DesAnagrafico joins Cognome, a space and Nome, so "Rossi" and "Anna" give "Rossi Anna",
        ' as checked below.
        sel.CommandText = "Select *, Cognome+ ' '+ Nome as DesAnagrafico From TabAnagrafica Where Codice= @Par1 "
        r.AddParameter(sel, "@Par1", "DB1", "Microsoft")
        Dim ds As New DataSet
        r.ExecuteQuery("DBDEMO", sel, ds)
        Dim row As DataRow = ds.Tables(0).Rows(0)
        Assert.AreEqual("Rossi Anna", row("DesAnagrafico"))
        Assert.AreEqual(New Date(1980, 5, 17), row("DataNasc"))
        Assert.AreEqual(True, row("Valido"))

        Dim cnt As Object = db.CreateCommand
        cnt.CommandText = "select count( *) from TabAnagrafica where Codice= @Par1 "
        r.AddParameter(cnt, "@Par1", "DB1", "Microsoft")
        Dim affected As Integer
        ' affected is filled by reference; only the scalar count is checked.
        Assert.AreEqual(1, CInt(r.ExecuteScalar("DBDEMO", cnt, affected)))
        ' A commit with no transaction begun reaches the caller.
        Assert.Catch(Sub() r.CommitTransaction("DBDEMO", db))
        ' The connection is closed only when every assertion above has passed.
        db.Close()
    End Sub

    ''' <summary>
    ''' A statement that fails gives no DataSet, as an unknown database name does, once its error
    ''' is shown.
    ''' </summary>
    <Test>
    Public Sub CursorSQLGivesNothingWhenTheStatementFails()
        TestDb.StartDatabases("DBDEMO")
        Dim db As New ClsDataBase
        db.Open("MSSQL", "DBDEMO", TestDb.ConnectionString("DBDEMO"), "Microsoft")
        ' ds starts as Nothing, so IsNothing(ds) shows that CursorSQL filled nothing.
        Dim ds As DataSet = Nothing, mostrato As Boolean = False
        ' The answer is arranged before CursorSQL runs, because the error box appears during that
        ' call.
        DrBrdTests.AnswerMessageBox(DialogResult.OK, Sub() mostrato = True)
        db.CursorSQL("DBDEMO", "select * from Nessuna", ds)
        ' Comparing both flags as one array reports both in a single failure.
        Assert.AreEqual({True, True}, {mostrato, IsNothing(ds)})
    End Sub
End Class

Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports RTM6

''' <summary>
''' Test helper: starts the runtime as its Sub Main does, and the SQL Server stand-in once for the
''' whole run, on a free port of 127.0.0.1 with its databases in a new temporary folder.
''' </summary>
Public Module TestDb
    Public Const Key As String = "prova"
    Private Server As Process
    Public Port As Integer

    Public Sub StartRuntime()
        If IsNothing(ModGlobals.InternalReflection) Then ModGlobals.InitRuntime()
    End Sub

    Public Function ConnectionString(ByVal dbname As String) As String
        Return "Data Source=127.0.0.1," & Port & ";Initial Catalog=" & dbname & ";User ID=sa;Password=x"
    End Function

    ''' <summary>
    ''' Starts the stand-in, creates each database from its schema file (NAME.sql beside the
    ''' applications) and returns the configuration lines (TYPE|NAME|connection|BRAND|).
    ''' </summary>
    Public Function StartDatabases(ByVal ParamArray names() As String) As String
        StartRuntime()
        If Not IsNothing(AppDomain.CurrentDomain.GetData("SqlPort")) Then
            Port = AppDomain.CurrentDomain.GetData("SqlPort")
        ElseIf IsNothing(Server) Then
            Dim l As New TcpListener(IPAddress.Loopback, 0)
            l.Start()
            Port = CType(l.LocalEndpoint, IPEndPoint).Port
            l.Stop()
            Dim folder As String = Path.Combine(Path.GetTempPath(), "rtmdb_" & Guid.NewGuid.ToString("N"))
            Directory.CreateDirectory(folder)
            Server = Process.Start(New ProcessStartInfo("mono", "SqlServer.exe " & Port & " """ & folder & """") With {.UseShellExecute = False, .WorkingDirectory = ModGlobals.PATH_EXE, .RedirectStandardOutput = True, .RedirectStandardError = True})
            Server.BeginOutputReadLine()
            Server.BeginErrorReadLine()
            For i As Integer = 1 To 100
                Try
                    Using c As New TcpClient("127.0.0.1", Port)
                    End Using
                    Exit For
                Catch
                    Threading.Thread.Sleep(100)
                End Try
            Next
        End If
        Dim lines As String = ""
        For Each n As String In names
            Using c As New SqlClient.SqlConnection(ConnectionString(n))
                c.Open()
                Dim cmd = c.CreateCommand()
                cmd.CommandText = "SELECT COUNT(*) FROM sqlite_master"
                If CInt(cmd.ExecuteScalar()) = 0 Then
                    cmd.CommandText = File.ReadAllText(Path.Combine(ModGlobals.PATH_EXE, n & ".sql"))
                    cmd.ExecuteNonQuery()
                End If
            End Using
            lines &= "MSSQL|" & n & "|" & ConnectionString(n) & "|Microsoft|" & vbCrLf
        Next
        Return lines
    End Function

    ''' <summary>
    ''' Writes the runtime's database configuration for the databases, with the applications' key.
    ''' </summary>
    Public Sub WriteConfiguration(ByVal ParamArray names() As String)
        Dim lines As String = StartDatabases(names)
        Directory.CreateDirectory(ModGlobals.PATH_DBS & "\Config")
        ModGlobals.SQL_DECRYPT_PASSWORD = Key
        ModGlobals.WriteEncryptedFile(ModGlobals.PATH_DBS & "\Config\DatabaseConnections", lines)
    End Sub

    ''' <summary>
    ''' Creates T in a new application domain, a runtime of its own as a new start of RTM6 gives
    ''' (each start runs within the demo limit of ten statements), served by this run's stand-in.
    ''' </summary>
    Public Function InFreshRuntime(Of T As MarshalByRefObject)(ByVal ParamArray databases() As String) As T
        StartDatabases(databases)
        Dim d As AppDomain = AppDomain.CreateDomain("RTM6_" & Guid.NewGuid.ToString("N"), Nothing, AppDomain.CurrentDomain.SetupInformation)
        d.SetData("SqlPort", Port)
        Return CType(d.CreateInstanceAndUnwrap(GetType(T).Assembly.FullName, GetType(T).FullName), T)
    End Function

    ''' <summary>
    ''' Runs the statement on the database, straight through SqlClient, with the values as @Par1,
    ''' @Par2…; gives the values of the first row (none when there is no row).
    ''' </summary>
    Public Function Row(ByVal dbname As String, ByVal sql As String, ByVal ParamArray values() As Object) As Object()
        Using c As New SqlClient.SqlConnection(ConnectionString(dbname))
            c.Open()
            Dim cmd As SqlClient.SqlCommand = c.CreateCommand()
            cmd.CommandText = sql
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@Par" & (i + 1), values(i))
            Next
            Using r As SqlClient.SqlDataReader = cmd.ExecuteReader()
                If Not r.Read() Then Return {}
                Dim riga(r.FieldCount - 1) As Object
                r.GetValues(riga)
                Return riga
            End Using
        End Using
    End Function

    ''' <summary>
    ''' The first value of the statement's first row, Nothing when there is no row.
    ''' </summary>
    Public Function Scalar(ByVal dbname As String, ByVal sql As String, ByVal ParamArray values() As Object) As Object
        Dim riga As Object() = Row(dbname, sql, values)
        Return If(riga.Length = 0, Nothing, riga(0))
    End Function

    Public Sub StopServer()
        If Not IsNothing(Server) AndAlso Not Server.HasExited Then Server.Kill()
        Server = Nothing
    End Sub
End Module

<NUnit.Framework.SetUpFixture>
Public Class TestRun
    <NUnit.Framework.OneTimeTearDown>
    Public Sub StopStandIns()
        TestDb.StopServer()
    End Sub
End Class

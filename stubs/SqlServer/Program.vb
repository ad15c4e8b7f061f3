' Stand-in for SQL Server for this project's runtime: a TDS listener that hands the statements to SQLite.
' Usage: mono SqlServer.exe <port> <folder>. It listens on 127.0.0.1:<port>, one thread per client, and
' keeps each database in <folder>/<NAME>.db, created on first use.
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Mono.Data.Sqlite

Public Module Program
    Public Folder As String

    Public Sub Main(ByVal args As String())
        Folder = args(1)
        Directory.CreateDirectory(Folder)
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("SqlServer: listening on 127.0.0.1:" & args(0) & ", databases in " & Folder)
        Do
            Dim session As New Session(listener.AcceptTcpClient())
            Dim worker As New Thread(AddressOf session.Run)
            worker.IsBackground = True
            worker.Start()
        Loop
    End Sub
End Module

''' <summary>One client connection: answers its TDS messages and runs its statements on its own SQLite
''' connection to the database named at login or by USE.</summary>
Public Class Session
    Private ReadOnly Client As TcpClient
    Private Db As SqliteConnection
    Private DbName As String = "master"
    Private TranId As Long
    Private InTran As Boolean

    Public Sub New(ByVal client As TcpClient)
        Me.Client = client
    End Sub

    Public Sub Run()
        Try
            Using Client
                Dim s = Client.GetStream()
                Do
                    Dim msg = TdsMessage.Read(s)
                    If msg Is Nothing Then Exit Do
                    Dim r As New TdsReader(msg.Data)
                    Dim w As New TdsWriter
                    ' A pooled connection handed out again asks for a reset, which ends an open transaction.
                    If (msg.Status And 8) <> 0 AndAlso InTran Then RunSql("ROLLBACK") : InTran = False
                    Try
                        Select Case msg.Type
                            Case &H12 : w.PreLogin()
                            Case &H10 : Login(r, w)
                            Case &H1
                                r.SkipAllHeaders()
                                Execute(r.Unicode((r.Data.Length - r.Pos) \ 2), New List(Of SqliteParameter), w)
                            Case &H3 : Rpc(r, w)
                            Case &HE : Transaction(r, w)
                            Case &H6 : w.Done(&H20, 0, 0)
                        End Select
                    Catch ex As Exception
                        ' The tokens so far are dropped; SQLite's message reaches the client as an SqlException.
                        w = New TdsWriter
                        w.ErrorToken(ex.Message)
                        w.Done(2, 0, 0)
                    End Try
                    w.Send(s)
                Loop
            End Using
        Catch ex As IOException
        Finally
            If Db IsNot Nothing Then Db.Dispose()
        End Try
    End Sub

    Private Sub Login(ByVal r As TdsReader, ByVal w As TdsWriter)
        Dim name = r.LoginString(68)
        UseDatabase(If(name = "", "master", name), w)
        w.CollationChange()
        w.LoginAck()
        w.EnvChange(4, CStr(TdsWriter.PacketSize), CStr(TdsWriter.PacketSize))
        w.Done(0, 0, 0)
    End Sub

    Private Sub UseDatabase(ByVal name As String, ByVal w As TdsWriter)
        If Db IsNot Nothing Then Db.Dispose()
        Db = New SqliteConnection("Data Source=" & Path.Combine(Folder, UCase(name) & ".db"))
        Db.Open()
        w.EnvChange(1, name, DbName)
        DbName = name
    End Sub

    ''' <summary>sp_executesql: the statement, the parameter declarations (not needed), then the values.</summary>
    Private Sub Rpc(ByVal r As TdsReader, ByVal w As TdsWriter)
        r.SkipAllHeaders()
        Dim nameLength = r.U16()
        Dim proc = If(nameLength = &HFFFF, CStr(r.U16()), r.Unicode(nameLength))
        r.U16()
        If proc <> "10" AndAlso LCase(proc) <> "sp_executesql" Then Throw New NotSupportedException("Only sp_executesql is supported, not " & proc & ".")
        Dim sql As String = Nothing
        Dim index = 0
        Dim pars As New List(Of SqliteParameter)
        While r.Pos < r.Data.Length
            Dim name = r.Unicode(r.U8())
            r.U8()
            Dim value = r.TypedValue()
            If index = 0 Then sql = value
            If index > 1 Then pars.Add(New SqliteParameter(name, Bindable(value)))
            index += 1
        End While
        Execute(sql, pars, w)
    End Sub

    ''' <summary>SQLite has no decimal or date: decimals go as doubles, dates as sortable ISO text.</summary>
    Private Shared Function Bindable(ByVal value As Object) As Object
        If TypeOf value Is Decimal Then Return CDbl(value)
        If TypeOf value Is DateTime Then Return CDate(value).ToString("yyyy-MM-dd HH:mm:ss.FFF", Globalization.CultureInfo.InvariantCulture)
        Return value
    End Function

    ''' <summary>Transaction manager request: 5 begin, 7 commit, 8 rollback; the 8-byte descriptor goes
    ''' back in an ENVCHANGE.</summary>
    Private Sub Transaction(ByVal r As TdsReader, ByVal w As TdsWriter)
        r.SkipAllHeaders()
        Dim request = r.U16()
        Dim none As Byte() = {}
        Select Case request
            Case 5
                RunSql("BEGIN")
                InTran = True
                TranId += 1
                w.EnvChange(8, BitConverter.GetBytes(TranId), none)
            Case 7, 8
                RunSql(If(request = 7, "COMMIT", "ROLLBACK"))
                InTran = False
                w.EnvChange(If(request = 7, 9, 10), none, BitConverter.GetBytes(TranId))
        End Select
        w.Done(0, 0, 0)
    End Sub

    Private Sub RunSql(ByVal sql As String)
        Using cmd = Db.CreateCommand()
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>Runs a batch: SET is accepted and ignored, USE changes database, the rest goes to SQLite
    ''' translated, giving result sets or the count of rows changed.</summary>
    Private Sub Execute(ByVal sql As String, ByVal pars As List(Of SqliteParameter), ByVal w As TdsWriter)
        Dim setOrUse = Regex.Match(sql, "^\s*(SET|USE)\s+\[?([^\]\s;]*)", RegexOptions.IgnoreCase)
        If setOrUse.Success Then
            If UCase(setOrUse.Groups(1).Value) = "USE" Then UseDatabase(setOrUse.Groups(2).Value, w)
            w.Done(0, 0, 0)
            Return
        End If
        Dim sets = 0
        Using cmd = Db.CreateCommand()
            cmd.CommandText = TSql.Translate(sql)
            cmd.Parameters.AddRange(pars.ToArray)
            Using rd = cmd.ExecuteReader()
                Do
                    If rd.FieldCount > 0 Then
                        Dim n = rd.FieldCount
                        Dim names(n - 1) As String, types(n - 1) As Type, bigint(n - 1) As Boolean
                        For i = 0 To n - 1
                            names(i) = rd.GetName(i)
                            types(i) = rd.GetFieldType(i)
                            bigint(i) = UCase(rd.GetDataTypeName(i)).Contains("BIGINT")
                        Next
                        Dim rows As New List(Of Object())
                        While rd.Read()
                            Dim values(n - 1) As Object
                            rd.GetValues(values)
                            rows.Add(values)
                        End While
                        ' A column of no declared type takes the type of its first value.
                        For i = 0 To n - 1
                            Dim col = i
                            If types(i) Is GetType(Object) Then
                                Dim first = rows.Find(Function(v) Not IsDBNull(v(col)))
                                types(i) = If(first Is Nothing, GetType(String), first(i).GetType)
                            End If
                        Next
                        w.ResultSet(names, types, bigint, rows)
                        w.Done(&H11, &HC1, rows.Count)
                        sets += 1
                    End If
                Loop While rd.NextResult()
                If sets = 0 AndAlso Regex.IsMatch(cmd.CommandText, "^\s*(INSERT|UPDATE|DELETE)\b", RegexOptions.IgnoreCase) Then
                    w.Done(&H10, &HC3, rd.RecordsAffected)
                    Return
                End If
            End Using
        End Using
        w.Done(0, 0, 0)
    End Sub
End Class

' Keeps named integer counters in binary files, builds a registry of rules and their detail
' entries, and creates ADO.NET commands and connections for registered databases. InitCounter sets
' FolderCounters on first use and makes sure the counter file exists. GetNextNumber calls
' InitCounter with -1 before a locked read, increment and write, so a counter can be used without
' being initialised first. InsGetRule and InsRuleD fill CollRules with clsRule objects keyed by
' upper-case name. ForceDB registers a placeholder database. GetICommand and GetIConnection choose
' the provider from the second '|' field of the database's runtime type string.
Imports System.IO

Partial Public Class ClsReflection

    ''' <summary>
    ''' Pairs a Long ID with an untyped Value.
    ''' </summary>
    Public Class ClsReturns

        Private _ID As Long
        Public Property ID() As Long
            Get
                Return _ID
            End Get
            Set(ByVal value As Long)
                _ID = value
            End Set
        End Property
        Public Value As Object
    End Class

    ''' <summary>
    ''' Returns the value left in the counter file, or -1 on failure. Any negative valore becomes
    ''' -1, which only makes sure the file exists: a new file gets 0, and an existing one is just
    ''' opened and closed to check that it can be locked, which returns 0. A value of 0 or more is
    ''' written over the stored one, waiting for the lock if needed.
    ''' </summary>
    Public Function InitCounter(CounterName As String, Optional valore As Int32 = 0) As Int32
        Dim esito As Int32 = -1
        If valore < 0 Then
            valore = -1
        End If

        If FolderCounters = "" Then
            FolderCounters = GetRelativePath("FolderCounters")
        End If
        ' Every FileOpen below needs this folder, so a failure to create it ends the call with -1.
        If Not IO.Directory.Exists(FolderCounters) Then
            Try
                IO.Directory.CreateDirectory(FolderCounters)
            Catch
                esito = -1
                Return esito
            End Try
        End If
        Try
            ' A new counter file is written with valore (0 when it is -1) and returns it. If it
            ' cannot be created, -1 is returned instead of waiting for a lock.
            If Not System.IO.File.Exists(FolderCounters & "\" & CounterName) Then
                Try
                    FileOpen(99, FolderCounters & "\" & CounterName, OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockReadWrite)
                    FilePut(99, Math.Max(valore, 0), 1)
                    FileClose(99)
                    Return Math.Max(valore, 0)
                Catch ex As Exception
                    ' If the file now exists because another caller created it, execution falls
                    ' through to the retry loop below, which writes valore over it.
                    If Not System.IO.File.Exists(FolderCounters & "\" & CounterName) Then Return esito
                End Try
            Else
                If valore = -1 Then
                    Try
                        FileOpen(99, FolderCounters & "\" & CounterName, OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockReadWrite)
                        FileClose(99)
                        Return 0
                    Catch
                        Return -1
                    End Try
                End If
            End If
            ' Retries every 500 ms until the exclusive lock is obtained; there is no timeout, so
            ' the call waits for as long as the file stays locked elsewhere.
            While 1 = 1
                Try
                    'Apri in lock di lettura scrittura
                    FileOpen(99, FolderCounters & "\" & CounterName, OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockReadWrite)
                    ' Writes valore as a 4-byte Int32 at byte 1, the same position GetNextNumber
                    ' reads and rewrites.
                    FilePut(99, valore, 1)
                    FileClose(99)
                    esito = valore
                    Exit While
                Catch ex As Exception
                    Threading.Thread.Sleep(500)
                End Try
            End While
        Catch
        End Try
        Return esito
    End Function
    ''' <summary>
    ''' Returns the next value of the counter and stores it, or -1 if InitCounter cannot prepare the
    ''' file. Example: a file holding 41 makes this return 42 and leaves 42 stored; a counter just
    ''' created by InitCounter holds 0, so its first number is 1.
    ''' </summary>
    Public Function GetNextNumber(CounterName As String) As Int32
        Dim myresult As Int32 = -1


        If InitCounter(CounterName, -1) <> -1 Then

            Try


                While 1
                    Try
                        ' The file stays open with LockReadWrite from here until FileClose, so the
                        ' read, increment and write form one step that other openers must wait
                        ' for.
                        FileOpen(99, FolderCounters & "\" & CounterName, OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockReadWrite)

                        Exit While
                    Catch ex As Exception
                        Threading.Thread.Sleep(500)
                    End Try
                End While

                ' An empty file has nothing to read, so myresult keeps -1 and the number handed
                ' out becomes 0.
                myresult = -1
                'Aggiorno

                If Not EOF(99) Then
                    FileGet(99, myresult, 1)
                End If

                myresult += 1
                FilePut(99, myresult, 1)

                FileClose(99)

            Catch ex As Exception
                ' On an error the message is only printed, and whatever myresult held at that
                ' moment is returned.
                Console.WriteLine(ex.Message.ToString)
            End Try


        End If


        Return myresult
    End Function


    ''' <summary>
    ''' Assigns value to the variable passed by reference and returns the same value, so an
    ''' assignment can sit inside an expression.
    ''' </summary>
    Public Function MyGetSet(ByRef variabile As Object, value As Object) As Object
        Dim myresult = value
        variabile = value
        Return myresult
    End Function
    '------------------------------  crea oggetto obj check per run-time instance
    Public Function InsGetRule(NomeRule As String) As clsRule
        Dim myresult As clsRule
        ' Upper-casing makes a name in any letter case reach the same clsRule.
        NomeRule = UCase(NomeRule)
        ' Get-or-create: the first request for a name adds an empty clsRule, and later requests
        ' return that same instance.
        If Not CollRules.Contains(NomeRule) Then
            myresult = New clsRule
            CollRules.Add(myresult, NomeRule)
        Else
            myresult = CollRules(NomeRule)
        End If
        Return myresult
    End Function
    Public Sub InsRuleD(NomeRule As String, NomeRuleD As String, iRuleD As clsRuleD)
        NomeRuleD = UCase(NomeRuleD)
        ' Creates the parent rule if it is missing. The detail goes into that rule's own CollRules
        ' under the upper-cased detail name, and Collection.Add throws if that key is already
        ' present.
        Me.InsGetRule(NomeRule).CollRules.Add(iRuleD, NomeRuleD)
    End Sub

    '     -----------------------------------------------------------------------------------------------------------------------------------------------
    Public Function ParamsIfPresent(_myrecord As Object, myparam As String) As Object
        ' A parameter can be a field reference or a literal. Example: 'Total' yields the record's
        ' Total value, while '5' comes back as the string '5' when the record has no property of
        ' that name.
        If First.Commons.Property.DynaAccessUtils.HasProperty(_myrecord, myparam) Then
            Return First.Commons.Property.DynaAccessUtils.GetProperty(_myrecord, myparam)
        Else
            Return myparam
        End If
    End Function

    '     -----------------------------------------------------------------------------------------------------------------------------------------------
    Public Sub ForceDB(ldbname As String)
        'se non è stato registrato X via XML, lo force ( per i reports per es.. ) -- collego errore
        If CollDatabases.Contains(UCase(ldbname)) = False Then
            ' The placeholder has an empty connection string and brand 0, and it is also recorded
            ' in CollDatabasesForced under the same upper-case key.
            Dim ClsDB As New ClsDataBase.ClsConnection
            ClsDB.DbName = UCase(ldbname)
            ClsDB.StringConnection = ""
            ClsDB.DbBrand = 0
            CollDatabases.Add(ClsDB, UCase(ldbname))
            CollDatabasesForced.Add(UCase(ldbname), UCase(ldbname))

            '-- nuovo CollDatabasesRutime..
            'dbname;BRAND;
            InternalReflection.AddRemoveDatabase(ldbname, ClsDB.StringConnection, "Microsoft|MSSQL")

        End If
    End Sub

    '     -----------------------------------------------------------------------------------------------------------------------------------------------
    Public Function GetICommand(dbname As String) As Object
        Dim myresult As Object = Nothing
        'gestire dbcommand o odbccommand o oledbcommand..
        dbname = UCase(dbname)
        ' An unknown database is only logged, and Nothing is returned, so callers must check the
        ' result.
        If Not CollDatabasesRutime.Contains(dbname) Then
            ConsWrite("DATABASE NOT FOUND (cmd)!!!", 0)
        Else
            ' Only the part after the first '|' is used, so the type string must contain a '|'.
            ' Example: 'Microsoft|MSSQL' gives 'MSSQL', which matches neither OLEDB nor ODBC and
            ' so yields a SqlCommand.
            Dim lktype As String = UCase(Split(CollDatabasesRutimeType(dbname), "|")(1))
            Select Case lktype
                Case "OLEDB"
                    myresult = New System.Data.OleDb.OleDbCommand()
                Case "ODBC"
                    myresult = New System.Data.Odbc.OdbcCommand()
                Case Else
                    myresult = New System.Data.SqlClient.SqlCommand()
            End Select

        End If
        Return myresult
    End Function
    '     -----------------------------------------------------------------------------------------------------------------------------------------------
    Public Function GetIConnection(dbname As String, stringaconn As String) As Object
        Dim myresult As Object = Nothing
        'gestire dbconneciton o odbccommand o oledbcommand..
        dbname = UCase(dbname)
        If Not CollDatabasesRutime.Contains(dbname) Then
            ConsWrite("DATABASE NOT FOUND (c)!!!: " & dbname, 0)
        Else
            ' Makes the same provider choice as GetICommand, so a command and a connection built
            ' for one database name use the same provider.
            Dim lktype As String = UCase(Split(CollDatabasesRutimeType(dbname), "|")(1))
            Select Case lktype
                Case "OLEDB"
                    myresult = New System.Data.OleDb.OleDbConnection(stringaconn)
                Case "ODBC"
                    myresult = New System.Data.Odbc.OdbcConnection(stringaconn)
                Case Else
                    myresult = New System.Data.SqlClient.SqlConnection(stringaconn)
            End Select

        End If
        Return myresult
    End Function

End Class

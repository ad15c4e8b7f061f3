' Keeps a registry of named database connections in CollDatabases, keyed by the upper-cased name,
' and runs queries and schema lookups through them. Open builds a SqlClient, OleDb or Odbc
' connection, checks it by opening and closing it once, and only then registers it. For a
' registered name, CursorSQL fills a DataSet from a query, and GetField uses it to read a column's
' type and length from information_schema and map the type through GetTypesCollection. ParseSQL
' rewrites a statement into parameter placeholders plus generated code for each placeholder. A
' name must be registered by Open before the other methods can use it, and Open and Close report
' problems only through StrLastError.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data.Odbc

Public Class ClsDataBase
    ''' <summary>
    ''' Holds the message from the last Open or Close call; each of them clears it on entry, so an
    ''' empty value means that call reported no error.
    ''' </summary>
    Public StrLastError As String = ""
    ''' <summary>
    ''' Describes one registered database: its provider kind, its name, its connection string, its
    ''' brand text and the live connection object built from them.
    ''' </summary>
    Public Class ClsConnection
        Private _DbType As DbTypes = DbTypes.MsSQL
        Private _DbName As String = ""
        Private _StringConnection As String = ""
        ''' <summary>
        ''' Typed as Object, so the Open and Close calls below are late-bound and resolve at run
        ''' time against the SqlConnection, OleDbConnection or OdbcConnection that the outer Open
        ''' stores here.
        ''' </summary>
        Private _Connection As Object = Nothing
        ''' <summary>
        ''' Free text that GetField and ParseSQL compare, upper-cased, against POSTGRES and MYSQL;
        ''' any other value gets the SQL Server-style queries and type words.
        ''' </summary>
        Private _DbBrand As String = ""

        Public Enum DbTypes
            MsSQL = 0
            OleDb = 1
            Odbc = 2
        End Enum


        Public Property DbType() As DbTypes
            Get
                Return _DbType
            End Get
            Set(ByVal value As DbTypes)
                _DbType = value
            End Set
        End Property
        Public Property DbName() As String
            Get
                Return _DbName
            End Get
            Set(ByVal Value As String)
                _DbName = Value
            End Set
        End Property

        Public Property StringConnection() As String
            Get
                Return _StringConnection
            End Get
            Set(ByVal Value As String)
                _StringConnection = Value
            End Set
        End Property

        Public Property Connection() As Object
            Get
                Return _Connection
            End Get
            Set(ByVal Value As Object)
                _Connection = Value
            End Set
        End Property

        Public Property DbBrand() As String
            Get
                Return _DbBrand
            End Get
            Set(ByVal Value As String)
                _DbBrand = Value
            End Set
        End Property

        ''' <summary>
        ''' Returns the resulting ConnectionState as an Integer, so a successful open gives 1 (Open)
        ''' and a closed connection gives 0.
        ''' </summary>
        Public Function Open() As Integer
            Me._Connection.Open()
            Return Me._Connection.State
        End Function

        Public Sub Close()
            Me._Connection.close()
        End Sub

    End Class

    ''' <summary>
    ''' dbtype is matched upper-cased against MSSQL, OLEDB and ODBC to choose the provider, while
    ''' dbbrand is stored only for the SQL dialect choices made later.
    ''' </summary>
    Public Sub Open(ByVal dbtype As String, ByVal dbname As String, ByVal stringconnection As String, ByVal dbbrand As String)
        Dim nConn As ClsConnection

        Me.StrLastError = ""
        ' Because the key is upper-cased, "Sales" and "SALES" count as the same database and the
        ' second Open is refused.
        If CollDatabases.Contains(UCase(dbname)) Then
            Me.StrLastError = "Database " & dbname & " already opened."
            Exit Sub
        End If
        nConn = New ClsConnection
        nConn.DbName = dbname
        nConn.StringConnection = stringconnection
        nConn.DbBrand = dbbrand
        Select Case UCase(dbtype)
            Case "MSSQL"
                nConn.DbType = ClsConnection.DbTypes.MsSQL
                nConn.Connection = New SqlConnection(stringconnection)
            Case "OLEDB"
                nConn.DbType = ClsConnection.DbTypes.OleDb
                nConn.Connection = New OleDbConnection(stringconnection)
            Case "ODBC"
                nConn.DbType = ClsConnection.DbTypes.Odbc
                nConn.Connection = New OdbcConnection(stringconnection)
            Case Else
                Me.StrLastError = "Database " & dbtype & " type unknown."
        End Select
        ' The open/close round trip checks the connection string up front, and the connection is
        ' left closed afterwards; CursorSQL opens it again on demand.
        Try
            nConn.Connection.Open()
            nConn.Connection.Close()
            ' Registration happens only after a successful round trip, so a failing connection
            ' string leaves nothing registered and StrLastError holds the provider's message.
            CollDatabases.Add(nConn, UCase(dbname))
        Catch excSql As Exception
            Me.StrLastError = excSql.Message.ToString
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Closes the underlying connection but keeps the entry in CollDatabases, so CursorSQL can
    ''' still use the name and a second Open with the same name still reports it as already opened.
    ''' </summary>
    Public Sub Close(ByVal dbname As String)
        Dim nConn As ClsConnection

        dbname = UCase(dbname)
        Me.StrLastError = ""
        If Not CollDatabases.Contains(dbname) Then
            Me.StrLastError = "Database " & dbname & " not declared."
            Exit Sub
        End If
        nConn = CType(CollDatabases(dbname), ClsConnection)
        Try
            nConn.Connection.close()
        Catch excSql As Exception
            Me.StrLastError = excSql.Message.ToString
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Runs StrSql against the registered connection DataBaseName and hands back a new DataSet
    ''' through miods; an unknown name or a failing query leaves miods as Nothing.
    ''' </summary>
    Public Sub CursorSQL(ByVal DataBaseName As String, ByVal StrSql As String, ByRef miods As DataSet)
        Dim nConn As ClsConnection
        Dim boolOpened As Boolean = False
        Dim adp As SqlDataAdapter
        Dim com As SqlCommand
        Dim ioConn As SqlConnection
        Dim acom As OleDbCommand
        Dim aadp As OleDbDataAdapter
        Dim ioConna As OleDbConnection
        Dim Oadp As OdbcDataAdapter
        Dim Ocom As OdbcCommand
        Dim Ioconno As OdbcConnection

        ' SqlCount is only read here: once it exceeds 10 in demo mode, the whole application ends
        ' before the query runs.
        If DemoMode = True Then
            If SqlCount > 10 And DemoMode Then
                ConsWrite("Demo mode: max 10 Sql instructions. Generation aborted.", 0)
                InternalReflection.ApplicationTerminate()
            End If
        End If
        DataBaseName = UCase(DataBaseName)

        ' An unknown name returns Nothing without any message and without setting StrLastError.
        If Not CollDatabases.Contains(UCase(DataBaseName)) Then
            miods = Nothing
            Exit Sub
        End If
        nConn = CType(CollDatabases(DataBaseName), ClsConnection)
        boolOpened = False
        ' Each branch casts Connection to the concrete class that Open created for that DbType, so
        ' DbType and the stored connection object must stay in step.
        Select Case nConn.DbType
            Case ClsConnection.DbTypes.MsSQL
                ioConn = nConn.Connection
                ' An explicitly opened connection is closed again after the fill, while a
                ' connection that the caller left open stays open.
                If ioConn.State <> ConnectionState.Open Then
                    ioConn.Open()
                    boolOpened = True

                End If
                com = ioConn.CreateCommand
                com.CommandText = StrSql
                com.Connection = ioConn
                Try
                    adp = New SqlDataAdapter(com)
                    ' A fresh DataSet replaces whatever object the caller passed in by reference.
                    miods = New DataSet
                    adp.Fill(miods)
                    If boolOpened Then
                        ioConn.Close()
                    End If
                Catch exsql As Exception
                    ' Errors are shown to the user, and miods is Nothing as for an unknown name.
                    MsgBox(exsql.Message.ToString)
                    miods = Nothing
                    Exit Sub
                End Try
            Case ClsConnection.DbTypes.OleDb
                ioConna = nConn.Connection
                ' No explicit Open is made here; DataAdapter.Fill opens a closed connection itself
                ' and closes it again afterwards, so the connection returns to the state it had
                ' before the call.
                If ioConna.State <> ConnectionState.Open Then
                    boolOpened = True
                End If
                acom = ioConna.CreateCommand
                acom.CommandText = StrSql
                acom.Connection = ioConna
                Try
                    aadp = New OleDbDataAdapter(acom)
                    miods = New DataSet
                    aadp.Fill(miods)
                    If boolOpened Then
                        ioConna.Close()
                    End If
                Catch exsql As Exception
                    MsgBox(exsql.Message.ToString)
                    miods = Nothing
                    Exit Sub
                End Try
            Case ClsConnection.DbTypes.Odbc
                Ioconno = nConn.Connection
                If Ioconno.State <> ConnectionState.Open Then
                    boolOpened = True
                End If
                Ocom = Ioconno.CreateCommand
                Ocom.CommandText = StrSql
                Ocom.Connection = Ioconno
                Try
                    Oadp = New OdbcDataAdapter(Ocom)
                    miods = New DataSet
                    Oadp.Fill(miods)
                    If boolOpened Then
                        Ioconno.Close()
                    End If
                Catch exsql As Exception
                    MsgBox(exsql.Message.ToString)
                    miods = Nothing
                    Exit Sub
                End Try

            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' Returns the .NET type name for column FieldName of table RecordName and sets lunghezza to
    ''' its length. The result is "" when the lookup query fails and "Object" when no row or no type
    ''' mapping is found.
    ''' </summary>
    Public Function GetField(ByVal DatabaseNameAlias As String, ByVal RecordName As String, ByVal FieldName As String, ByRef lunghezza As Integer) As String
        Dim conn As ClsConnection = Nothing
        Dim nometipo As String
        Dim StrSql As String
        Dim ioDataSet As DataSet = Nothing

        ' A name that is not registered ends the application after writing the table, the field
        ' and the last entry of gSource_from to the console.
        Try
            conn = CType(CollDatabases(DatabaseNameAlias), ClsConnection)
        Catch excsql As Exception
            Console.WriteLine("SQL Error: '" & RecordName & "' -> '" & FieldName & "' generation aborted (" & gSource_from(gSource_from.Count - 1) & ").")
            InternalReflection.ApplicationTerminate()
        End Try

        nometipo = ""
        ' Each dialect query returns data_type at column index 3 and a computed
        ' character_maximum_length, which is what the shared row handling below reads.
        Select Case UCase(conn.DbBrand)
            Case "POSTGRES"
                ' Null parts count as 0 and the three are added together, so numeric(10,2) gives
                ' 0+2+10 = 12 and varchar(40) gives 40.
                StrSql = "SELECT table_schema,table_name, column_name, data_type, ordinal_position, column_default, is_nullable, " & _
                    "case when character_maximum_length isnull then 0 else character_maximum_length end + case when numeric_scale isnull then 0 else numeric_scale end + case when numeric_precision isnull then 0 else numeric_precision end as character_maximum_length " & _
                    "FROM information_schema.columns " & _
                    "WHERE table_catalog = '" & Replace(conn.DbName, "'", "''") & "' and table_name = '" & Replace(RecordName, "'", "''") & "' and column_name = '" & Replace(FieldName, "'", "''") & "'"
                CursorSQL(DatabaseNameAlias, StrSql, ioDataSet)
                If IsNothing(ioDataSet) Then
                    MsgBox("Verify: " & RecordName & "." & FieldName)
                Else
                    ' An empty result only shows a message: the type stays "Object" and lunghezza
                    ' keeps the caller's value.
                    If ioDataSet.Tables(0).Rows.Count = 0 Then
                        MsgBox("Verify: " & RecordName & "." & FieldName)
                    End If
                    nometipo = "Object"
                    For Each ioROw As DataRow In ioDataSet.Tables(0).Rows
                        ' Only the first row is read, because of the Exit For below.
                        lunghezza = ioROw("character_maximum_length")
                        ' GetTypesCollection is rebuilt on every call, and the first entry whose
                        ' SQLType equals data_type decides the result, so the order of entries
                        ' matters.
                        Dim query = From tipo As DatabaseDefinition In GetTypesCollection()
                                    Where tipo.SQLType = ioROw(3)
                                    Select tipo

                        For Each voce As DatabaseDefinition In query
                            nometipo = voce.NETType
                            Exit For

                        Next
                        Exit For
                    Next
                End If
                ioDataSet = Nothing

            Case "MYSQL"
                ' A numeric column has a NULL character_maximum_length, so the sum is NULL and
                ' gives 0; varchar(50) gives 50.
                StrSql = "SELECT table_schema,table_name, column_name, data_type, ordinal_position, column_default, is_nullable, ifnull(character_maximum_length+ IFnull(numeric_scale,0),0) as character_maximum_length " & _
                    "FROM information_schema.columns " & _
                    "WHERE table_schema = '" & Replace(conn.DbName, "'", "''") & "' and table_name = '" & Replace(RecordName, "'", "''") & "' and column_name = '" & Replace(FieldName, "'", "''") & "'"
                CursorSQL(DatabaseNameAlias, StrSql, ioDataSet)
                If IsNothing(ioDataSet) Then
                    MsgBox("Verify: " & RecordName & "." & FieldName)
                Else
                    If ioDataSet.Tables(0).Rows.Count = 0 Then
                        MsgBox("Verify: " & RecordName & "." & FieldName)
                    End If
                    nometipo = "Object"
                    For Each ioROw As DataRow In ioDataSet.Tables(0).Rows
                        lunghezza = ioROw("character_maximum_length")
                        Dim query = From tipo As DatabaseDefinition In GetTypesCollection()
                                    Where tipo.SQLType = ioROw(3)
                                    Select tipo

                        For Each voce As DatabaseDefinition In query
                            nometipo = voce.NETType
                            Exit For

                        Next
                        Exit For
                    Next
                End If
                ioDataSet = Nothing
            Case Else
                ' Unlike the other two dialects, this query does not filter on the database name.
                ' A missing length counts as 12 before the scale is added, so decimal(10,2) gives
                ' 12+2 = 14 and varchar(30) gives 30.
                StrSql = "SELECT 0 as object_id, TABLE_NAME as name, COLUMN_NAME as name, DATA_TYPE as name, ISNULL(CHARACTER_MAXIMUM_LENGTH,12) + ISNULL(NUMERIC_SCALE,0)" & _
                        " as character_maximum_length, isnull(NUMERIC_PRECISION,0) as precision, isnull(NUMERIC_SCALE, 0) as scale FROM information_schema.columns where table_name = '" & Replace(RecordName, "'", "''") & "' and COLUMN_NAME = '" & Replace(FieldName, "'", "''") & "'"
                CursorSQL(DatabaseNameAlias, StrSql, ioDataSet)
                If IsNothing(ioDataSet) Then
                    MsgBox("Verify: " & RecordName & "." & FieldName)
                Else
                    If ioDataSet.Tables(0).Rows.Count = 0 Then
                        MsgBox("Verify: " & RecordName & "." & FieldName)
                    End If
                    nometipo = "Object"
                    For Each ioROw As DataRow In ioDataSet.Tables(0).Rows
                        lunghezza = ioROw("character_maximum_length")
                        Dim query = From tipo As DatabaseDefinition In GetTypesCollection()
                                    Where tipo.SQLType = ioROw(3)
                                    Select tipo

                        For Each voce As DatabaseDefinition In query
                            nometipo = voce.NETType
                            Exit For

                        Next
                        Exit For
                    Next
                End If
                ioDataSet = Nothing
        End Select
        ' Any type name containing DATE, in any case, forces the length to 10 and overrides the
        ' value read from the schema.
        If InStr(UCase(nometipo), "DATE") > 0 Then
            lunghezza = 10

        End If

        Return nometipo
    End Function


    ''' <summary>
    ''' One mapping entry from a database column type name to the .NET type name that GetField
    ''' returns.
    ''' </summary>
    Public Class DatabaseDefinition
        Property SQLType As String
        Property NETType As String
    End Class

    ''' <summary>
    ''' Builds a new list of type mappings on every call. Type names from SQL Server, PostgreSQL and
    ''' MySQL share the one list, each SQL type name appears once, and the .NET names keep their
    ''' mixed case.
    ''' </summary>
    Public Function GetTypesCollection() As Microsoft.VisualBasic.Collection
        Dim ReturnCollection As New Microsoft.VisualBasic.Collection
        'SQL SERVER
        AddTypeAtCollection(ReturnCollection, "image", "image")
        'POSTGRESQL
        AddTypeAtCollection(ReturnCollection, "bytea", "Image")
        'MYSQL
        AddTypeAtCollection(ReturnCollection, "longblob", "Image")
        AddTypeAtCollection(ReturnCollection, "text", "text")
        AddTypeAtCollection(ReturnCollection, "uniqueidentifier", "Long")
        AddTypeAtCollection(ReturnCollection, "date", "date")
        AddTypeAtCollection(ReturnCollection, "time", "date") '2.49-2
        AddTypeAtCollection(ReturnCollection, "datetime2", "date")
        AddTypeAtCollection(ReturnCollection, "datetimeoffset", "date")
        AddTypeAtCollection(ReturnCollection, "tinyint", "integer")
        AddTypeAtCollection(ReturnCollection, "smallint", "integer")
        AddTypeAtCollection(ReturnCollection, "int", "integer")
        AddTypeAtCollection(ReturnCollection, "integer", "integer")
        AddTypeAtCollection(ReturnCollection, "smalldatetime", "date")
        AddTypeAtCollection(ReturnCollection, "real", "decimal")
        AddTypeAtCollection(ReturnCollection, "money", "decimal")
        AddTypeAtCollection(ReturnCollection, "datetime", "date")
        AddTypeAtCollection(ReturnCollection, "float", "decimal")
        AddTypeAtCollection(ReturnCollection, "sql_variant", "object")
        AddTypeAtCollection(ReturnCollection, "ntext", "string")
        AddTypeAtCollection(ReturnCollection, "bit", "boolean")
        AddTypeAtCollection(ReturnCollection, "decimal", "decimal")
        AddTypeAtCollection(ReturnCollection, "numeric", "decimal") '2.49-2
        AddTypeAtCollection(ReturnCollection, "smallmoney", "decimal")
        AddTypeAtCollection(ReturnCollection, "bigint", "Long")
        AddTypeAtCollection(ReturnCollection, "hierarchyid", "Long")
        AddTypeAtCollection(ReturnCollection, "geometry", "object")
        AddTypeAtCollection(ReturnCollection, "geography", "object")
        AddTypeAtCollection(ReturnCollection, "varbinary", "object")
        AddTypeAtCollection(ReturnCollection, "varchar", "string")
        AddTypeAtCollection(ReturnCollection, "varying", "string")
        AddTypeAtCollection(ReturnCollection, "character", "string")
        AddTypeAtCollection(ReturnCollection, "binary", "object")
        AddTypeAtCollection(ReturnCollection, "char", "string")
        AddTypeAtCollection(ReturnCollection, "timestamp", "object")
        AddTypeAtCollection(ReturnCollection, "nvarchar", "string")
        AddTypeAtCollection(ReturnCollection, "nchar", "string")
        AddTypeAtCollection(ReturnCollection, "xml", "string")
        AddTypeAtCollection(ReturnCollection, "sysname", "string")
        ' 16/01/2014
        'POSTGRES
        AddTypeAtCollection(ReturnCollection, "character varying", "string")
        AddTypeAtCollection(ReturnCollection, "boolean", "boolean")
        AddTypeAtCollection(ReturnCollection, "double precision", "decimal")

        Return ReturnCollection
    End Function

    ''' <summary>
    ''' Appends the mapping to the end of the collection, so the order of the calls above is the
    ''' order GetField searches in.
    ''' </summary>
    Private Sub AddTypeAtCollection(ByRef CollToAdd As Microsoft.VisualBasic.Collection, ByVal SQL_Type As String, ByVal SQL_Net As String)
        Dim NewItemDefinition As New DatabaseDefinition
        NewItemDefinition.NETType = SQL_Net
        NewItemDefinition.SQLType = SQL_Type
        CollToAdd.Add(NewItemDefinition)
    End Sub
    '   WRITTEN 2011/03/03
    '   VERSION 2.47-A
    '   from an input string return an array of string.
    Public Function ParseSQL(ByVal strSQLtoparse As String, ByVal dbname As String) As String()
        ' Element 0 collects the rewritten SQL text; each closing brace adds one more element
        ' holding the code generated for that placeholder.
        Dim myData() As String = New String(0) {}
        Dim blnTypeDefinitionOn As Boolean = False
        Dim strTypes As String = ""
        Dim lent As Integer = 0
        Dim objParsertype As New ClsParser
        Dim nextword As String

        ' The whole statement is split into words once, and the loop then reads them in order
        ' until the parser reports the last word.
        objParsertype.IIParse(strSQLtoparse)
        Dim nConn As ClsConnection = CType(CollDatabases(UCase(dbname)), ClsConnection)
        While Not objParsertype.IsLastWord
            nextword = objParsertype.GetNextWord
            Select Case nextword
                Case "{"
                    blnTypeDefinitionOn = True
                    Continue While
                ' Ends a braced expression: the collected words are parsed again, handed to
                ' ClsInterpreter, and its StrCode becomes the next array element, paired with a
                ' placeholder in the SQL text.
                Case "}"
                    blnTypeDefinitionOn = False
                    lent += 1
                    ' lent is both the new array index and the placeholder number, so the first
                    ' braced expression fills myData(1) and writes " @Par1 " into the SQL text.
                    ReDim Preserve myData(lent)
                    Dim parsertype As New ClsParser
                    parsertype.IIParse(strTypes)
                    Dim objInterpreter As New ClsInterpreter
                    objInterpreter.Parsed = parsertype
                    objInterpreter.GenerateComment = False
                    objInterpreter.Analyze(1, False) 'ex PubProcessIfExitLoop
                    myData(lent) = objInterpreter.StrCode
                    strTypes = ""
                    ' ODBC takes positional " ? " markers, while the other providers get named
                    ' markers numbered in order of appearance.
                    Select Case nConn.DbType
                        Case ClsConnection.DbTypes.Odbc
                            myData(0) &= " ? "
                        Case Else
                            myData(0) &= " @Par" & lent & " "
                    End Select

                    Continue While
                Case Else

            End Select
            Dim thisword As String = objParsertype.GetCurrentWord()
            ' The MINO type words are replaced with the connection brand's own type name, and this
            ' also happens inside braced expressions, before the words are collected.
            Select Case UCase(thisword)
                Case "MINOVARCHAR"
                    Select Case UCase(nConn.DbBrand)
                        Case "POSTGRES"
                            thisword = "character varying"
                        Case "MYSQL"
                            thisword = "VARCHAR"
                        Case Else
                            thisword = "varchar"
                    End Select
                Case "MINOINTEGER"
                    Select Case UCase(nConn.DbBrand)
                        Case "POSTGRES"
                            thisword = "integer"
                        Case "MYSQL"
                            thisword = "INT"
                        Case Else
                            thisword = "bigint"
                    End Select
                Case "MINODATE"
                    Select Case UCase(nConn.DbBrand)
                        Case "POSTGRES"
                            thisword = "date"
                        Case "MYSQL"
                            thisword = "DATE"
                        Case Else
                            thisword = "datetime"
                    End Select
                Case "MINODECIMAL"
                    Select Case UCase(nConn.DbBrand)
                        Case "POSTGRES"
                            thisword = "numeric"
                        Case "MYSQL"
                            thisword = "DECIMAL"
                        Case Else
                            thisword = "decimal"
                    End Select
                Case "MINOIMAGE"
                    Select Case UCase(nConn.DbBrand)
                        Case "POSTGRES"
                            thisword = "bytea"
                        Case "MYSQL"
                            thisword = "longblob"
                        Case Else
                            thisword = "image"
                    End Select
                Case Else
            End Select
            ' Words inside braces go only to strTypes, each with a leading space, and never appear
            ' in the SQL text.
            If blnTypeDefinitionOn Then
                strTypes &= " " & thisword
            Else
                ' A space goes before each word except the first, before closing brackets,
                ' operators, dots and commas, and after an opening square bracket, so that these
                ' keep their tight spacing.
                If myData(0) <> "" Then
                    Select Case thisword
                        Case "(", "]", ")", "-", "+", "/", "\", "%", ".", ",", "<", ">", "="
                        Case Else
                            If Not (objParsertype.ViewPreviousWord = "." And thisword = "[") AndAlso objParsertype.ViewPreviousWord <> "[" Then
                                myData(0) &= " "
                            End If

                    End Select
                End If

                ' EMPTYDATE is replaced by a fixed quoted date literal, so the SQL text never
                ' contains the keyword itself.
                Select Case UCase(thisword)
                    Case "EMPTYDATE"
                        thisword = "'01-01-1800'"
                End Select

                myData(0) &= thisword

            End If
        End While
        ' A statement with no braces returns a one-element array that holds only the respaced SQL
        ' text.
        Return (myData)
    End Function


End Class

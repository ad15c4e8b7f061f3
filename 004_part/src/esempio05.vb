' Setting EntryMain runs a fixed sequence against the TESTACCESS database: it registers databases
' listed by InternalReflection, inserts one Anagrafica row, then reads every row and loads the
' first one into an __Anagrafica instance that is printed to the console. InternalReflection must
' be assigned before EntryMain is set, because its value is copied into the module's
' gInternalReflection, which every __Anagrafica setter calls. Each SQL step is wrapped in ticket 2
' wait/complete calls and SetSQLState True/False, and it closes the connection only if it opened
' it.
Imports System.Data.OleDb

Public Class esempio05
    Public Shared __Gui
    Public sInDebug As New Boolean
    Public GPString As String = "112114111118097"
    Public Shared InternalReflection, InternalForm, IFile As Object
    Public Args As Object
    Public Shared TESTACCESS As OleDbConnection

    ''' <summary>
    ''' One Anagrafica record; each setter stores its value and then asks gInternalReflection to
    ''' refresh MyForms, so gInternalReflection must be non-Nothing before any property is assigned.
    ''' </summary>
    Public Class __Anagrafica
        Public MyForms As New Collection
        Public _Default_ID As Integer = 0
        Public _Default_Codice As String = ""
        Public _Default_Cognome As String = ""
        Public _Default_Nome As String = ""
        Public _Default_Note As String = ""

        Private _ID As Integer
        Public Property ID() As Integer
            Set(ByVal value As Integer)
                _ID = value
                gInternalReflection.RefreshFromClass(MyForms)
            End Set
            Get
                ID = _ID
            End Get
        End Property

        Private _Codice As String
        Public Property Codice() As String
            Set(ByVal value As String)
                _Codice = value
                gInternalReflection.RefreshFromClass(MyForms)
            End Set
            Get
                Codice = _Codice
            End Get
        End Property

        Private _Cognome As String
        Public Property Cognome() As String
            Set(ByVal value As String)
                _Cognome = value
                gInternalReflection.RefreshFromClass(MyForms)
            End Set
            Get
                Cognome = _Cognome
            End Get
        End Property

        Private _Nome As String
        Public Property Nome() As String
            Set(ByVal value As String)
                _Nome = value
                gInternalReflection.RefreshFromClass(MyForms)
            End Set
            Get
                Nome = _Nome
            End Get
        End Property

        Private _Note As String
        Public Property Note() As String
            Set(ByVal value As String)
                _Note = value
                gInternalReflection.RefreshFromClass(MyForms)
            End Set
            Get
                Note = _Note
            End Get
        End Property

        ''' <summary>
        ''' Pipe-separated property names, in the same order as the default fields.
        ''' </summary>
        Public __Fields As String = "ID|Codice|Cognome|Nome|Note"
        ''' <summary>
        ''' Writes the backing fields directly rather than through the setters, so the forms are
        ''' refreshed once instead of five times; the Nothing check lets an instance be built before
        ''' EntryMain has run.
        ''' </summary>
        Public Sub Initialize()
            _ID = _Default_ID
            _Codice = _Default_Codice
            _Cognome = _Default_Cognome
            _Nome = _Default_Nome
            _Note = _Default_Note

            If IsNothing(gInternalReflection) = False Then
                gInternalReflection.RefreshFromClass(MyForms)
            End If
        End Sub

        Public Sub New()
            Initialize()
        End Sub

        Public Sub InitClever()

        End Sub
    End Class

    ''' <summary>
    ''' The getter returns Nothing; assigning any value runs the whole sequence, and the value
    ''' itself is ignored.
    ''' </summary>
    Public Property EntryMain As Object
        Get
        End Get
        Set(ByVal value As Object)
            ' Must come before any __Anagrafica is created or assigned, because its setters go
            ' through this global.
            gInternalReflection = InternalReflection

            InDebug = sInDebug

            ' Blank entries are skipped; the others need at least four pipe-separated parts, so
            ' "a|b|c|d" registers ("B", "c", "d|a").
            For Each MyStringReturn In InternalReflection.ReadDatabases("prova")

                If Len(Trim(MyStringReturn)) = 0 Then

                Else
                    Dim MyParts As String() = Split(MyStringReturn, "|")
                    InternalReflection.AddRemoveDatabase(UCase(MyParts(1)), MyParts(2), MyParts(3) + "|" + MyParts(0))
                End If
            Next

            TESTACCESS = New OleDbConnection(InternalReflection.GetDbStringConnection("TESTACCESS"))

            ' Ticket 2 is held until RT_TurnTicketStackerCompleted(2) below; the select block
            ' repeats the same bracket.
            InternalReflection.RT_WaitForMyTurnTicketStacker(2)
            InternalReflection.AutoCloseNewSql("TESTACCESS")

            Dim MyRowsAffected As Integer = 0
            Dim MyRS As DataSet
            Dim MyCMD As OleDbCommand
            InternalReflection.SetSQLState(True)
            Try
                ' False means this block opened the connection and must close it, so a connection
                ' that was already open is left open.
                Dim MyStatus As Boolean = True

                If TESTACCESS.State <> ConnectionState.Open Then
                    TESTACCESS.Open()
                    MyStatus = False
                End If
                MyCMD = TESTACCESS.CreateCommand
                MyCMD.CommandText = "insert into Anagrafica( Codice, Cognome, Nome, [Note]) values( 2, 'Cognome2', 'Nome2', 'Nota2')"
                MyCMD.Connection = TESTACCESS

                InternalReflection.Setinaddparameter(True)
                InternalReflection.Setinaddparameter(False)

                ' The count returned here is only kept locally and is reset before the select.
                MyRowsAffected = InternalReflection.ExecuteNonQuery("TESTACCESS", MyCMD)

                If MyStatus = False Then
                    TESTACCESS.Close()
                End If
            Catch ex As Exception
                MsgBox(ex.Message.ToString)
            End Try

            InternalReflection.SetSQLState(False)
            InternalReflection.RT_TurnTicketStackerCompleted(2)


            ' Created after gInternalReflection is set, so Initialize's refresh runs.
            Dim MyAnagrafica As New __Anagrafica
            InternalReflection.RT_WaitForMyTurnTicketStacker(2)
            InternalReflection.AutoCloseNewSql("TESTACCESS")

            MyRowsAffected = 0
            InternalReflection.SetSQLState(True)
            Try
                Dim MyStatus As Boolean = True

                If TESTACCESS.State <> ConnectionState.Open Then
                    TESTACCESS.Open()
                    MyStatus = False
                End If
                MyCMD = TESTACCESS.CreateCommand
                MyCMD.CommandText = "Select * From Anagrafica"
                MyCMD.Connection = TESTACCESS

                InternalReflection.Setinaddparameter(True)
                InternalReflection.Setinaddparameter(False)

                MyRS = New DataSet
                RowsAffected = InternalReflection.ExecuteQuery("TESTACCESS", MyCMD, MyRS)

                ' The count is taken from the filled table instead of the ExecuteQuery return
                ' value: with 3 rows, both counters become 3 and only row 0 is copied into
                ' MyAnagrafica.
                RowsAffected = 0
                MyRowsAffected = 0
                ' Tables(0) relies on ExecuteQuery having added at least one table to MyRS.
                If MyRS.Tables(0).Rows.Count > 0 Then
                    RowsAffected = MyRS.Tables(0).Rows.Count
                    MyRowsAffected = MyRS.Tables(0).Rows.Count
                    InternalReflection.Let_Value_TableRow(MyAnagrafica, MyRS.Tables(0), 0)
                End If

                If MyStatus = False Then
                    TESTACCESS.Close()
                End If
            Catch ex As Exception
                MsgBox(ex.Message.ToString)
            End Try
            InternalReflection.SetSQLState(False)
            InternalReflection.RT_TurnTicketStackerCompleted(2)
            ' Runs even when the query failed or returned no rows, in which case the defaults (0
            ' and empty strings) are printed.
            Console.WriteLine("ID........: " & MyAnagrafica.ID & vbCrLf & "Codice....: " & MyAnagrafica.Codice & vbCrLf & "Cognome...: " & MyAnagrafica.Cognome & vbCrLf & "Nome......: " & MyAnagrafica.Nome & vbCrLf & "Note......: " & MyAnagrafica.Note & vbCrLf)

        End Set
    End Property
End Class

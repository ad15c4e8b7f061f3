' Runs a file-driven document store. Setting MyNew loads the INI plug-in into cINI, and setting
' EntryMain then reads standard input, registers the listed databases, opens DB, reads the folder
' paths into RecINI and starts two timer pollers; MyNew must be set first. One poller passes each
' *.job file in FileIn to ProcessJob as a save, and the other passes each in FileOut as a load.
' ProcessJob keeps TabDocumenti rows and the stored files under
' StorageFolder\IDAnagrafico\IDCategoria\ID in step, and answers load and delete jobs by rewriting
' the job file and renaming it to .done. Each database block waits for turn 2 and hands it back in
' a Finally.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Threading
Imports System.IO.File
Imports System.Timers
Imports System.Runtime.CompilerServices


Public Class serverside


    ''' <summary>
    ''' Handles one job file end to end. Its lines carry the operation's data, and its second line
    ''' can override Operazione. Errors are shown and then rethrown, so the calling watcher records
    ''' them and leaves the job where it is to be seen again.
    ''' </summary>
    Public Shared Sub ProcessJob(ByVal Operazione As String, ByVal FileName As String, _
                            Optional ByVal __SubroutineID As Integer = 1, _
                                                Optional ByVal __TicketID As Integer = 0)

        Console.WriteLine("Processing: " & FileName)

        ' An empty job file gives a zero-length array, so xData(0) raises IndexOutOfRangeException
        ' and the watcher's Catch records it.
        Dim xData As String() = ReadAllLines(FileName)

        ' A first line of STOP takes precedence over the job type: the job file is removed before
        ' ApplicationTerminate is called, so the same job is not picked up again later.
        If xData(0) = "STOP" Then
            Delete(FileName)
            InternalReflection.ApplicationTerminate()
        End If

        ' The operation passed in is only a default. Any job of two or more lines whose second
        ' line reads DELETE or DELETEALL is handled as that, whichever folder it came from, and
        ' its first line then holds the document ID or the owner ID.
        If UBound(xData) > 0 Then
            If xData(1) = "DELETE" Then
                Operazione = "DELETE"
            End If

            If xData(1) = "DELETEALL" Then
                Operazione = "DELETEALL"
            End If
        End If

        Select Case Operazione

            Case "SAVE"
                If Not IsInsideFolder(RecINI.FileIn, RecINI.FileIn & "\" & xData(1)) OrElse _
                   Not IsInsideFolder(RecINI.StorageFolder, RecINI.StorageFolder & "\" & xData(6) & "\" & xData(7)) Then
                    Throw New UnauthorizedAccessException("Path outside of its base folder: " & FileName)
                End If

                ' The string line is compared with a number, so VB converts it: "0" or "00" takes
                ' the insert branch, any other number is treated as an existing ID and only the
                ' file is copied, and text that is not numeric raises InvalidCastException.
                If xData(0) = 0 Then

                    Call InternalReflection.RT_WaitForMyTurnTicketStacker(2)
                    If True Then
                        InternalReflection.AutoCloseNewSql("DB")
                        Dim RowsAffected As Integer = 0
                        Call InternalReflection.SetSQLState(True)
                        Try
                            Dim AlreadyOpen As Boolean = True
                            If DB.State <> ConnectionState.Open Then
                                DB.Open()
                                AlreadyOpen = False
                            End If
                            AlreadyOpen = True
                            Dim Command = DB.CreateCommand()
                            Command.CommandText = "insert into TabDocumenti( Titolo, PercorsoOriginale, IDUtente, DataUltimaMod, Annotazioni, IDAnagrafico, IDCategoria) values( @Par1 , @Par2 , @Par3 , @Par4 , @Par5 , @Par6 , @Par7 )"
                            Command.Connection = DB

                            ' The AddParameter calls are made between Setinaddparameter(True) and
                            ' Setinaddparameter(False), the same pairing used by every query in
                            ' this class.
                            Call InternalReflection.Setinaddparameter(True)

                            Call InternalReflection.AddParameter(Command, "@Par1", xData(1), "Microsoft")
                            Call InternalReflection.AddParameter(Command, "@Par2", xData(2), "Microsoft")
                            Call InternalReflection.AddParameter(Command, "@Par3", xData(3), "Microsoft")
                            Call InternalReflection.AddParameter(Command, "@Par4", xData(4), "Microsoft")
                            Call InternalReflection.AddParameter(Command, "@Par5", xData(5), "Microsoft")
                            Call InternalReflection.AddParameter(Command, "@Par6", xData(6), "Microsoft")
                            Call InternalReflection.AddParameter(Command, "@Par7", xData(7), "Microsoft")

                            Call InternalReflection.Setinaddparameter(False)

                            RowsAffected = InternalReflection.ExecuteNonQuery("DB", Command)

                            If Not AlreadyOpen Then DB.Close()
                        Catch e As Exception
                            ' After the rethrow, the job file is neither deleted nor moved, so a
                            ' failed insert is tried again on the watcher's next tick.
                            MsgBox(e.Message.ToString)
                            Throw
                        Finally
                            ' Runs on success and on failure alike, so turn 2 is always handed
                            ' back and later database blocks, including the max(ID) query just
                            ' below, can take it.
                            Call InternalReflection.SetSQLState(False)
                            Call InternalReflection.RT_TurnTicketStackerCompleted(2)
                        End Try
                        'get id
                        xData(0) = __ISqlOperator1("", "select max( ID) from TabDocumenti", New Object() {})

                    End If
                End If

                ' This is checked only now because a new document's ID is known only after the
                ' insert. For example, a row with ID 57, owner 12 and category 3 is stored as
                ' StorageFolder\12\3\57, with the bare ID as its file name.
                If Not IsInsideFolder(RecINI.StorageFolder, RecINI.StorageFolder & "\" & xData(6) & "\" & xData(7) & "\" & xData(0)) Then
                    Throw New UnauthorizedAccessException("Path outside of its base folder: " & FileName)
                End If

                ' CreateDirectory also creates the missing owner folder, so the first document of
                ' a new owner needs no separate step.
                If Not System.IO.Directory.Exists(RecINI.StorageFolder & "\" & xData(6) & "\" & xData(7)) Then
                    System.IO.Directory.CreateDirectory(RecINI.StorageFolder & "\" & xData(6) & "\" & xData(7))
                End If

                Console.WriteLine(RecINI.FileIn & "\" & xData(1) & " -> " & RecINI.StorageFolder & "\" & xData(6) & "\" & xData(7) & "\" & xData(1))
                ' Overwrite is True, so a save whose first line names an existing ID replaces that
                ' stored content. The incoming file is deleted only after the copy has returned,
                ' so a failed copy leaves it in FileIn.
                System.IO.File.Copy(RecINI.FileIn & "\" & xData(1), RecINI.StorageFolder & "\" & xData(6) & "\" & xData(7) & "\" & xData(0), True)
                System.IO.File.Delete(RecINI.FileIn & "\" & xData(1))

                ' A save writes no answer file; removing the job is its only sign of completion.
                Delete(FileName)
            ' A load job's first line is the document ID. Titolo starts as "Not Found: " plus that
            ' line, so if no row matches, the answer carries that text instead of a title.
            Case "LOAD"
                Console.WriteLine("Finding server location...")
                Dim Document As New ___2TabDocumenti
                Call Document.Initialize()

                Document.Titolo = "Not Found: " & xData(0)

                Call InternalReflection.RT_WaitForMyTurnTicketStacker(2)
                If True Then
                    InternalReflection.AutoCloseNewSql("DB")
                    Dim iRowsAffected As Integer = 0
                    Call InternalReflection.SetSQLState(True)
                    Try
                        Dim AlreadyOpen As Boolean = True
                        If DB.State <> ConnectionState.Open Then
                            DB.Open()
                            AlreadyOpen = False
                        End If
                        AlreadyOpen = True
                        Dim GetDocumentCommand = DB.CreateCommand()
                        GetDocumentCommand.CommandText = "Select * From TabDocumenti where ID= @Par1 "
                        GetDocumentCommand.Connection = DB

                        Call InternalReflection.Setinaddparameter(True)

                        ' Val reads leading digits only, e.g. "42abc" gives 42 and "abc" gives 0,
                        ' so the query always receives a number.
                        Call InternalReflection.AddParameter(GetDocumentCommand, "@Par1", Val(xData(0)), "Microsoft")

                        Call InternalReflection.Setinaddparameter(False)
                        Dim QueryResult As New DataSet()

                        RowsAffected = InternalReflection.ExecuteQuery("DB", GetDocumentCommand, QueryResult)

                        RowsAffected = 0
                        iRowsAffected = 0
                        ' Only the first row is loaded into Document.
                        If QueryResult.Tables(0).Rows.Count > 0 Then
                            RowsAffected = QueryResult.Tables(0).Rows.Count
                            iRowsAffected = QueryResult.Tables(0).Rows.Count
                            InternalReflection.Let_Value_TableRow(Document, QueryResult.Tables(0), 0)
                        End If

                        If Not AlreadyOpen Then DB.Close()
                    Catch e As Exception
                        MsgBox(e.Message.ToString)
                        Throw
                    Finally
                        Call InternalReflection.SetSQLState(False)
                        Call InternalReflection.RT_TurnTicketStackerCompleted(2)
                    End Try

                    ' The stored file is copied only when a row was found, but the answer below is
                    ' written in both cases.
                    If iRowsAffected > 0 Then

                        ' Both the stored path and the output name are built from database values,
                        ' so a Titolo that climbs out of FileOut with .. is refused before any
                        ' copy.
                        If Not IsInsideFolder(RecINI.StorageFolder, RecINI.StorageFolder & "\" & Document.IDAnagrafico & "\" & Document.IDCategoria & "\" & Document.ID) OrElse _
                           Not IsInsideFolder(RecINI.FileOut, RecINI.FileOut & "\" & Document.Titolo) Then
                            Throw New UnauthorizedAccessException("Path outside of its base folder: " & FileName)
                        End If

                        Console.WriteLine(RecINI.StorageFolder & "\" & Document.IDAnagrafico & "\" & Document.IDCategoria & "\" & Document.ID & " -> " & RecINI.FileOut & "\" & Document.Titolo)

                        System.IO.File.Copy(RecINI.StorageFolder & "\" & Document.IDAnagrafico & "\" & Document.IDCategoria & "\" & Document.ID, RecINI.FileOut & "\" & Document.Titolo, True)
                    End If
                    ' The job file itself becomes the answer: "LOADED" on the first line and the
                    ' title on the second.
                    System.IO.File.WriteAllText(FileName, "LOADED" & vbCrLf & Document.Titolo)
                    '---- delete 
                    If System.IO.File.Exists(FileName & ".done") Then
                        System.IO.File.Delete(FileName & ".done")
                    End If
                    ' File.Move throws when the destination exists, which is why an older .done
                    ' answer is removed first. The new name no longer ends in .job, so the poller
                    ' does not pick it up again.
                    System.IO.File.Move(FileName, FileName & ".done")
                End If

            ' The row is read first because its owner and category are needed to find the stored
            ' file. The file is removed before the row; deleting a file that is already gone does
            ' not throw, so the row is still removed.
            Case "DELETE"

                Dim Document As New ___2TabDocumenti
                Call Document.Initialize()

                Document.Titolo = "Not Found: " & xData(0)

                Call InternalReflection.RT_WaitForMyTurnTicketStacker(2)
                If True Then
                    InternalReflection.AutoCloseNewSql("DB")
                    Dim iRowsAffected As Integer = 0
                    Call InternalReflection.SetSQLState(True)
                    Try
                        Dim AlreadyOpen As Boolean = True
                        If DB.State <> ConnectionState.Open Then
                            DB.Open()
                            AlreadyOpen = False
                        End If
                        AlreadyOpen = True
                        Dim GetDocumentCommand = DB.CreateCommand()
                        GetDocumentCommand.CommandText = "Select * From TabDocumenti where ID= @Par1 "
                        GetDocumentCommand.Connection = DB

                        Call InternalReflection.Setinaddparameter(True)

                        Call InternalReflection.AddParameter(GetDocumentCommand, "@Par1", Val(xData(0)), "Microsoft")

                        Call InternalReflection.Setinaddparameter(False)
                        Dim QueryResult As New DataSet()

                        RowsAffected = InternalReflection.ExecuteQuery("DB", GetDocumentCommand, QueryResult)

                        RowsAffected = 0
                        iRowsAffected = 0
                        If QueryResult.Tables(0).Rows.Count > 0 Then
                            RowsAffected = QueryResult.Tables(0).Rows.Count
                            iRowsAffected = QueryResult.Tables(0).Rows.Count
                            InternalReflection.Let_Value_TableRow(Document, QueryResult.Tables(0), 0)
                        End If

                        If Not AlreadyOpen Then DB.Close()
                    Catch e As Exception
                        MsgBox(e.Message.ToString)
                        Throw
                    Finally
                        Call InternalReflection.SetSQLState(False)
                        Call InternalReflection.RT_TurnTicketStackerCompleted(2)
                    End Try

                    If iRowsAffected > 0 Then
                        If Not IsInsideFolder(RecINI.StorageFolder, RecINI.StorageFolder & "\" & Document.IDAnagrafico & "\" & Document.IDCategoria & "\" & Document.ID) Then
                            Throw New UnauthorizedAccessException("Path outside of its base folder: " & FileName)
                        End If

                        Console.WriteLine("Deleting: " & RecINI.StorageFolder & "\" & Document.IDAnagrafico & "\" & Document.ID)

                        System.IO.File.Delete(RecINI.StorageFolder & "\" & Document.IDAnagrafico & "\" & Document.IDCategoria & "\" & Document.ID)
                        '-- delete from db
                        Call InternalReflection.RT_WaitForMyTurnTicketStacker(2)
                        If True Then
                            InternalReflection.AutoCloseNewSql("DB")
                            Dim RowsAffected As Integer = 0
                            Call InternalReflection.SetSQLState(True)
                            Try
                                Dim AlreadyOpen As Boolean = True
                                If DB.State <> ConnectionState.Open Then
                                    DB.Open()
                                    AlreadyOpen = False
                                End If
                                AlreadyOpen = True
                                Dim Command = DB.CreateCommand()
                                ' Uses the same Val(xData(0)) as the lookup, so the row deleted is
                                ' the one whose folder values built the path above.
                                Command.CommandText = "delete from TabDocumenti where ID= @Par1 "
                                Command.Connection = DB

                                Call InternalReflection.Setinaddparameter(True)

                                Call InternalReflection.AddParameter(Command, "@Par1", Val(xData(0)), "Microsoft")

                                Call InternalReflection.Setinaddparameter(False)

                                RowsAffected = InternalReflection.ExecuteNonQuery("DB", Command)

                                If Not AlreadyOpen Then DB.Close()
                            Catch e As Exception
                                MsgBox(e.Message.ToString)
                                Throw
                            Finally
                                Call InternalReflection.SetSQLState(False)
                                Call InternalReflection.RT_TurnTicketStackerCompleted(2)
                            End Try
                        End If
                    End If

                    ' The answer holds "DELETED" and the title, or "Not Found: " plus the ID when
                    ' no row matched, in which case nothing else was changed.
                    System.IO.File.WriteAllText(FileName, "DELETED" & vbCrLf & Document.Titolo)
                    '---- delete 
                    If System.IO.File.Exists(FileName & ".done") Then
                        System.IO.File.Delete(FileName & ".done")
                    End If
                    System.IO.File.Move(FileName, FileName & ".done")
                End If

            ' The first line is the owner ID. An empty line resolves to StorageFolder itself,
            ' which IsInsideFolder refuses, so the whole storage root can never be the target.
            Case "DELETEALL"

                If Not IsInsideFolder(RecINI.StorageFolder, RecINI.StorageFolder & "\" & xData(0)) Then
                    Throw New UnauthorizedAccessException("Path outside of its base folder: " & FileName)
                End If

                Console.WriteLine("Deleting (ALL): " & RecINI.StorageFolder & "\" & xData(0))

                ' This deletes recursively, if the owner has a folder. One with no documents has
                ' none, and its rows are deleted and its job answered all the same.
                If System.IO.Directory.Exists(RecINI.StorageFolder & "\" & xData(0)) Then System.IO.Directory.Delete(RecINI.StorageFolder & "\" & xData(0), True)
                Call InternalReflection.RT_WaitForMyTurnTicketStacker(2)
                If True Then
                    InternalReflection.AutoCloseNewSql("DB")
                    Dim RowsAffected As Integer = 0
                    Call InternalReflection.SetSQLState(True)
                    Try
                        Dim AlreadyOpen As Boolean = True
                        If DB.State <> ConnectionState.Open Then
                            DB.Open()
                            AlreadyOpen = False
                        End If
                        AlreadyOpen = True
                        Dim Command = DB.CreateCommand()
                        Command.CommandText = "delete from TabDocumenti where IDAnagrafico= @Par1 "
                        Command.Connection = DB

                        Call InternalReflection.Setinaddparameter(True)

                        ' Val turns the owner text into a number for the query, e.g. "12" gives
                        ' 12, while the folder path above uses the text as written.
                        Call InternalReflection.AddParameter(Command, "@Par1", Val(xData(0)), "Microsoft")

                        Call InternalReflection.Setinaddparameter(False)

                        RowsAffected = InternalReflection.ExecuteNonQuery("DB", Command)

                        If Not AlreadyOpen Then DB.Close()
                    Catch e As Exception
                        MsgBox(e.Message.ToString)
                        Throw
                    Finally
                        Call InternalReflection.SetSQLState(False)
                        Call InternalReflection.RT_TurnTicketStackerCompleted(2)
                    End Try
                End If


                ' The answer repeats the owner line under "DELETED ALL" and is renamed to .done
                ' like the other answers.
                System.IO.File.WriteAllText(FileName, "DELETED ALL" & vbCrLf & xData(0))
                '---- delete 
                If System.IO.File.Exists(FileName & ".done") Then
                    System.IO.File.Delete(FileName & ".done")
                End If
                System.IO.File.Move(FileName, FileName & ".done")
        End Select

    End Sub

    ''' <summary>
    ''' Holds the whole redirected standard input read by EntryMain; it stays "" when input comes
    ''' from a console.
    ''' </summary>
    Public StandardInput As String = ""
    ''' <summary>
    ''' Copied into InDebug at the start of EntryMain.
    ''' </summary>
    Public sInDebug As Boolean = False

    ''' <summary>
    ''' Shared and late-bound, so ProcessJob, __ISqlOperator1 and the nested watchers reach the same
    ''' objects. DB is assigned in EntryMain, and InternalReflection must already be set when
    ''' EntryMain runs.
    ''' </summary>
    Public Shared __Gui, InternalReflection, InternalForm, IFile, DB

    Public Args

    Public GPString As String = "112114111118097"

    ''' <summary>
    ''' Assigning any value loads the INI plug-in into cINI; the value itself is ignored and reading
    ''' the property gives Nothing. A load error is only shown and not rethrown.
    ''' </summary>
    Public Property MyNew

        Get
        End Get
        Set(ByVal value)
            Try
                cINI = InternalReflection.RefLoadAssemblyExt("PlugIns\INIPlugIn.dll", "INIPlugIn.IINIPlugIn")
            Catch e As Exception
                MsgBox(e.Message.ToString)
            End Try
        End Set

    End Property

    ''' <summary>
    ''' Assigning any value runs the whole server. The setter never returns, because the loop at its
    ''' end keeps the thread alive while the timers do the work.
    ''' </summary>
    Public Property EntryMain

        Get
        End Get
        Set(ByVal Value)

            ' Reading only when input is redirected avoids ReadToEnd blocking while it waits on a
            ' console.
            If System.Console.IsInputRedirected Then
                Using reader As New IO.StreamReader( _
                    System.Console.OpenStandardInput, System.Console.InputEncoding)

                    StandardInput = reader.ReadToEnd()
                End Using

            End If

            gInternalReflection = InternalReflection
            InDebug = sInDebug

            ' Blank entries are skipped, and every other entry needs at least four "|" fields. For
            ' example, "a|db|x|y" registers "DB" with "x" and "y|a", while an entry with fewer
            ' fields raises IndexOutOfRangeException.
            For Each DatabaseEntry In InternalReflection.ReadDatabases("prova")

                If Len(Trim(DatabaseEntry)) = 0 Then Continue For

                Dim EntryParts = Split(DatabaseEntry, "|")

                InternalReflection.AddRemoveDatabase(UCase(EntryParts(1)), EntryParts(2), EntryParts(3) & "|" & EntryParts(0))
            Next

            ' The connection is stored in the shared DB field under the name "DB", the name every
            ' query in this class passes to InternalReflection.
            DB = InternalReflection.GetIConnection("DB", InternalReflection.GetDbStringConnection("DB"))
            InternalReflection.DataBaseAutoClose("DB", DB, 12000)

            ' Each key replaces the RecINI value only when it is not empty, and each folder is
            ' created here so that Directory.GetFiles in the pollers does not fail on a missing
            ' path.
            If cINI.ReadINI("Documental.INI") Then
                If cINI.GetINI("PATH", "FILEIN") <> "" Then
                    RecINI.FileIn = cINI.GetINI("PATH", "FILEIN")
                    If Not System.IO.Directory.Exists(RecINI.FileIn) Then System.IO.Directory.CreateDirectory(RecINI.FileIn)
                End If

                If cINI.GetINI("PATH", "FILEOUT") <> "" Then
                    RecINI.FileOut = cINI.GetINI("PATH", "FILEOUT")
                    If Not System.IO.Directory.Exists(RecINI.FileOut) Then System.IO.Directory.CreateDirectory(RecINI.FileOut)
                End If

                If cINI.GetINI("PATH", "STORAGE") <> "" Then
                    RecINI.StorageFolder = cINI.GetINI("PATH", "STORAGE")
                    If Not System.IO.Directory.Exists(RecINI.StorageFolder) Then System.IO.Directory.CreateDirectory(RecINI.StorageFolder)
                End If

                If cINI.GetINI("GENERAL", "MAXRETRY") <> "" Then
                    RecINI.MaxRetry = cINI.GetINI("GENERAL", "MAXRETRY")
                End If

            End If
            Console.WriteLine("Start polling (IN): " & RecINI.FileIn)

            ' The watchers are built only after RecINI is loaded, because their IFolder
            ' initializers read it; ResetPolling reads it again and starts the timer.
            Dim cw As New serverside.ClsFolderWatcher3()
            cw.ResetPolling()
            Console.WriteLine("Start polling (OUT): " & RecINI.FileOut)
            Dim co As New serverside.ClsFolderWatcher4()
            co.ResetPolling()

            ' System.Timers.Timer raises Elapsed on thread-pool threads, so this thread only needs
            ' to stay alive.
            While True
                Thread.Sleep(20000)
            End While

        End Set

    End Property

    ''' <summary>
    ''' This runs a scalar query. ParamsValues is not bound to the command. A null or Nothing result
    ''' becomes a default chosen by __SqlType, and "" falls to Case Else, which gives Nothing. An
    ''' error reaches the caller, with the turn completed.
    ''' </summary>
    Public Shared Function __ISqlOperator1(ByVal __SqlType As String, ByVal __SqlInstr As String, ByVal ParamsValues() As Object) As Object

        ' Set before the turn is taken, so an error thrown inside the Try leaves no stale value.
        __ISqlOperator1 = Nothing

        Call InternalReflection.RT_WaitForMyTurnTicketStacker(2)
        Call InternalReflection.AutoCloseNewSql("DB")
        Dim RowsAffected As Integer = 0

        Call InternalReflection.SetSQLState(True)
        Try

            Dim AlreadyOpen As Boolean = True
            If DB.State <> ConnectionState.Open Then
                DB.Open()
                AlreadyOpen = False
            End If
            AlreadyOpen = True

            Dim Command = DB.CreateCommand()

            Command.CommandText = __SqlInstr
            Command.Connection = DB

            Call InternalReflection.Setinaddparameter(True)
            Call InternalReflection.Setinaddparameter(False)

            ' RowsAffected is passed to ExecuteScalar beside the command, and Get_Value is applied
            ' to the scalar before the null check below.
            __ISqlOperator1 = InternalReflection.Get_Value( _
               InternalReflection.ExecuteScalar("DB", Command, RowsAffected))
            If Not AlreadyOpen Then DB.Close()
        Finally
            Call InternalReflection.SetSQLState(False)
            Call InternalReflection.RT_TurnTicketStackerCompleted(2)
        End Try
        '-------- Store result
        If VarType(__ISqlOperator1) = VariantType.Null OrElse IsNothing(__ISqlOperator1) Then
            ' For example, max(ID) on an empty table gives a null, which becomes 0 for "INTEGER",
            ' "" for "STRING", and Nothing for the "" that SAVE passes.
            Select Case UCase(__SqlType)
                Case "INTEGER", "DECIMAL"
                    __ISqlOperator1 = 0
                Case "DATE", "DATETIME"
                    __ISqlOperator1 = New Date(1800, 1, 1)
                Case "STRING"
                    __ISqlOperator1 = ""
                Case "IMAGE"
                    __ISqlOperator1 = Nothing
                Case Else
                    __ISqlOperator1 = Nothing
            End Select
        End If

    End Function

    ''' <summary>
    ''' The trailing "\" on the base stops a sibling from passing: with base C:\Store, the target
    ''' C:\Store2\x fails the StartsWith test. GetFullPath resolves .., so C:\Store\a\..\..\x
    ''' becomes C:\x and fails. The length test rejects the base folder itself, and the comparison
    ''' ignores case.
    ''' </summary>
    Private Shared Function IsInsideFolder(ByVal BaseFolder As String, ByVal Target As String) As Boolean
        Dim Root As String = IO.Path.GetFullPath(BaseFolder & "\")
        Dim Full As String = IO.Path.GetFullPath(Target)
        Return Full.Length > Root.Length AndAlso Full.StartsWith(Root, StringComparison.OrdinalIgnoreCase)
    End Function

#Region "Routine ClsFolderWatcher "
    ''' <summary>
    ''' Polls FileIn for *.job files every 3000 ms and passes each one to ProcessJob as a save; a
    ''' job's own second line can still turn it into a delete.
    ''' </summary>
    Public Class ClsFolderWatcher3

        ''' <summary>
        ''' StopPolling only clears this flag. The timer is switched off at the next tick, or the
        ''' scan stops before its next file.
        ''' </summary>
        Public IsEnabled As Boolean = True
        Public IFileInfo As IO.FileInfo

        Public IMyName As String = ""
        Public ITimer As Timers.Timer = New Timers.Timer

        Public IEvery As Integer = 3000

        '---- Folder var
        Public IFolder As String = RecINI.FileIn

        Public IWaitAfter As Integer = 3000 '---  3 seconds
        ''' <summary>
        ''' False by default, so IsFileLocked stays False and every file found is processed; when
        ''' True, each file is first checked with FileInUse.
        ''' </summary>
        Public IIsFileLocked As Boolean = False
        Public IsFileLocked As Boolean = False

        Public IPatterns As String = "*.job"

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Re-enables the timer but adds no Elapsed handler, so ResetPolling must have run once
        ''' before this has any effect.
        ''' </summary>
        Public Sub StartPolling()
            Me.IsEnabled = True
            ITimer.Enabled = True
            IStatus = "OK|Started"
        End Sub

        Public Sub StopPolling()
            Me.IsEnabled = False
            IStatus = "OK|Stopping"
        End Sub

        ''' <summary>
        ''' Returns the part before "|", e.g. "ERR|Access denied" gives "ERR".
        ''' </summary>
        Public Function Status() As String
            If IStatus = "" Then Return "Unknown"

            Return Split(IStatus, "|")(0)
        End Function

        ''' <summary>
        ''' Takes the folder from RecINI again, sets the interval, starts the timer and attaches
        ''' TimerTick; VB accepts a handler with no parameters here.
        ''' </summary>
        Public Sub ResetPolling()
            IEvery = 3000
            IFolder = RecINI.FileIn

            IWaitAfter = 3000 '---  3 seconds

            IPatterns = "*.job"

            ITimer.Interval = 3000

            ITimer.Enabled = True

            AddHandler ITimer.Elapsed, AddressOf Me.TimerTick
        End Sub

        Public Files() As String
        Public Count As Integer = 0
        Public FileName As String = ""
        Public IStatus As String = "Ready|Initialized"

        ''' <summary>
        ''' The timer is off while a scan runs, so ticks do not overlap. Each file is preceded by an
        ''' IWaitAfter sleep, so four job files take at least 12 seconds before the next tick.
        ''' </summary>
        Public Sub TimerTick()
            If Me.IsEnabled = False Then
                ITimer.Enabled = False
                IStatus = "OK|Stopped"
                Exit Sub
            End If

            IStatus = "OK|Searching: " & IPatterns

            Try

                ITimer.Enabled = False
                ' The file list is taken once per tick; files arriving during the scan are found
                ' on the next one.
                Files = IO.Directory.GetFiles(IFolder, IPatterns)

                IFileInfo = Nothing

                Count = Files.Length

                For Each JobFile As String In Files

                    If Me.IIsFileLocked Then
                        Me.IsFileLocked = gInternalReflection.FileInUse(JobFile)
                    End If
                    '-- chech if Is In Use...

                    Call Thread.Sleep(IWaitAfter)

                    FileName = JobFile
                    IFileInfo = New IO.FileInfo(FileName)


                    IStatus = "OK|Found File: " & JobFile

                    ' The stop request is checked after the wait and before processing, so it
                    ' takes effect between files.
                    If Me.IsEnabled = False Then
                        IStatus = "OK|Stopping"
                        Exit Sub
                    End If

                    Console.WriteLine("Found job file (IN): " & FileName)

                    If Not IsFileLocked Then
                        ProcessJob("SAVE", FileName)
                    End If

                Next

            Catch ex As Exception
                ' The first failing job ends this scan, so the files after it wait for the next
                ' tick; a failed save keeps its job file and is tried again then.
                IStatus = "ERR|" & ex.Message.ToString
            End Try

            ' Re-enabled after errors as well, so polling continues after a failing job.
            ITimer.Enabled = True

        End Sub

    End Class
#End Region
    ''' <summary>
    ''' Same polling scheme as ClsFolderWatcher3, but it scans FileOut and passes each job to
    ''' ProcessJob as a load. Answered jobs are renamed to .done, so they drop out of the *.job
    ''' pattern.
    ''' </summary>
    Public Class ClsFolderWatcher4

        Public IsEnabled As Boolean = True
        Public IFileInfo As IO.FileInfo

        Public IMyName As String = ""
        Public ITimer As Timers.Timer = New Timers.Timer

        Public IEvery As Integer = 3000

        '---- Folder var
        Public IFolder As String = RecINI.FileOut

        Public IWaitAfter As Integer = 3000 '---  3 seconds
        Public IIsFileLocked As Boolean = False
        Public IsFileLocked As Boolean = False

        Public IPatterns As String = "*.job"

        Public Sub New()

        End Sub

        Public Sub StartPolling()
            Me.IsEnabled = True
            ITimer.Enabled = True
            IStatus = "OK|Started"

        End Sub

        Public Sub StopPolling()
            Me.IsEnabled = False
            IStatus = "OK|Stopping"
        End Sub

        Public Function Status() As String
            If IStatus = "" Then Return "Unknown"

            Return Split(IStatus, "|")(0)
        End Function

        Public Sub ResetPolling()
            IEvery = 3000
            ' Reads FileOut from RecINI, so EntryMain must have loaded the INI values before this
            ' runs.
            IFolder = RecINI.FileOut

            IWaitAfter = 3000 '---  3 seconds

            IPatterns = "*.job"

            ITimer.Interval = 3000

            ITimer.Enabled = True

            AddHandler ITimer.Elapsed, AddressOf Me.TimerTick
        End Sub

        Public Files() As String
        Public Count As Integer = 0
        Public FileName As String = ""
        Public IStatus As String = "Ready|Initialized"

        ''' <summary>
        ''' Works like ClsFolderWatcher3.TimerTick: the timer is off during the scan, and each file
        ''' is preceded by an IWaitAfter sleep.
        ''' </summary>
        Public Sub TimerTick()
            If Me.IsEnabled = False Then
                ITimer.Enabled = False
                IStatus = "OK|Stopped"
                Exit Sub
            End If

            IStatus = "OK|Searching: " & IPatterns

            Try

                ITimer.Enabled = False
                Files = IO.Directory.GetFiles(IFolder, IPatterns)

                IFileInfo = Nothing

                Count = Files.Length

                For Each JobFile As String In Files

                    If Me.IIsFileLocked Then
                        Me.IsFileLocked = gInternalReflection.FileInUse(JobFile)
                    End If
                    '-- chech if Is In Use...

                    Call Thread.Sleep(IWaitAfter)

                    FileName = JobFile
                    IFileInfo = New IO.FileInfo(FileName)


                    IStatus = "OK|Found File: " & JobFile

                    If Me.IsEnabled = False Then
                        IStatus = "OK|Stopping"
                        Exit Sub
                    End If

                    Console.WriteLine("Found job file (OUT): " & FileName)

                    ' A load that finds no row still writes its "Not Found" answer and renames the
                    ' job, so it is not picked up again.
                    If Not IsFileLocked Then
                        ProcessJob("LOAD", FileName)
                    End If

                Next

            Catch ex As Exception
                IStatus = "ERR|" & ex.Message.ToString
            End Try

            ' Re-enabled after errors, so a load that failed keeps its .job name and is retried on
            ' the next tick.
            ITimer.Enabled = True

        End Sub

    End Class

End Class

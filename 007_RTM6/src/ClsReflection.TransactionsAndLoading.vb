' Runs scalar SQL commands and manages one open transaction per database name across the
' SqlClient, OleDb and ODBC providers. It also loads external modules, converts images to and from
' bytes, and adds typed parameters to commands. Transactions live in three provider-specific
' collections keyed by the upper-cased database name. BeginTransaction adds the entry,
' ExecuteScalar attaches it to any command on that name, and CommitTransaction or
' RollBackTransaction finishes it and removes the key. Each provider branch is picked by a TypeOf
' test on the connection or command, so an object of any other type matches no branch.
' AddParameter converts images through the global InternalReflection instance, which SetIR must
' have set beforehand.
Imports RTM6.ModGlobals
Imports System.Data.OleDb
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Data.Odbc
Imports System.IO
Imports System.Xml.XPath
Imports System.Xml.XPath.XPathDocument
Imports System.Xml.Serialization
Imports CIlociEngine
Imports CIlociEngine.ExpressionParser
Imports System.Reflection
Imports CIlociEngine.Sandbox
Imports First.Commons.Property
Imports First.Commons.Reflection


Partial Public Class ClsReflection

  ' **************************************************************************************************
  'L'ExecuteScalar accetta una stringa che identifica il dbname e un object contenete il command, 
  'Inoltre ritorna il numero di righe modificate.
  'Questa funzione deve poter gestire sia oleDb, sia MSSql sia ODBC
  'Restituisce il valore ritornatoci da SQL.
  ' **************************************************************************************************
  Public Function ExecuteScalar(ByVal dbname As String, ByVal cmd As Object, ByRef RowsAffected As Integer) As Object

    ' In demo mode the eleventh SQL call ends the application.
    If DemoMode Then
      SqlCount += 1
      If SqlCount > 10 And DemoMode Then
        ConsWrite("Demo mode: max 10 Sql instructions. Generation aborted.", 0)
        ApplicationTerminate()
      End If
    End If

    ' Marks SQL work as in progress; the matching SetSQLState(False) at the end is reached only if
    ' no provider call throws.
    Call SetSQLState(True)

    ' Reset first so that a command whose connection matches no provider reports 0 rows and
    ' returns Nothing.
    RowsAffected = 0

    Dim ReturnValue As Object = Nothing

    ' Upper-cased to match the keys written by BeginTransaction, so "MainDb" and "MAINDB" share
    ' one transaction.
    dbname = UCase(dbname)

    ' cmd is late-bound, and its connection type picks the provider; a connection is only one
    ' type, so at most one of the three blocks runs.
    If TypeOf cmd.connection Is SqlConnection Then

      'Verifichiamo se la connessione è transazionale
      If TransactionMSSQL.Contains(dbname) Then
        ' SqlClient rejects a command on a connection with a pending local transaction unless the
        ' command's Transaction is set, so the stored transaction is attached here.
        DirectCast(cmd, SqlCommand).Transaction = TransactionMSSQL(dbname)
      End If

      If SQLTraceOut Then
        ConsWrite(DirectCast(cmd, SqlCommand).CommandText, 0)
      End If

      ReturnValue = DirectCast(cmd, SqlCommand).ExecuteScalar()

    End If

    If TypeOf cmd.connection Is OleDbConnection Then

      'Verifichiamo se la connessione è transazionale
      If TransactionOLEDB.Contains(dbname) Then
        DirectCast(cmd, OleDbCommand).Transaction = TransactionOLEDB(dbname)
      End If

      If SQLTraceOut Then
        ConsWrite(DirectCast(cmd, OleDbCommand).CommandText, 0)
      End If

      ReturnValue = DirectCast(cmd, OleDbCommand).ExecuteScalar()

    End If

    If TypeOf cmd.connection Is OdbcConnection Then

      'Verifichiamo se la connessione è transazionale
      If TransactionODBC.Contains(dbname) Then
        DirectCast(cmd, OdbcCommand).Transaction = TransactionODBC(dbname)
      End If

      If SQLTraceOut Then
        ConsWrite(DirectCast(cmd, OdbcCommand).CommandText, 0)
      End If

      ReturnValue = DirectCast(cmd, OdbcCommand).ExecuteScalar()

    End If

    ' RowsAffected is only 0 or 1. No rows gives Nothing and 0. A NULL first cell gives DBNull,
    ' which is not Nothing, so it still gives 1.
    If Not IsNothing(ReturnValue) Then RowsAffected = 1

    Call SetSQLState(False)

    Return ReturnValue

  End Function

  ' Inizio una transazione sul database specificato
  Public Sub BeginTransaction(ByVal dbname As String, ByVal dbase As Object)

    ' Upper-cased so that ExecuteScalar, CommitTransaction and RollBackTransaction find this key
    ' whatever case they are called with.
    dbname = UCase(dbname)

    Call SetSQLState(True)

    If TypeOf dbase Is SqlConnection Then
      ' Any state other than Open, such as Closed, causes the connection to be opened here with a
      ' warning, so a transaction can always start.
      If DirectCast(dbase, SqlConnection).State <> ConnectionState.Open Then
        DirectCast(dbase, SqlConnection).Open()
        ConsWrite("Warning: auto-opening database connection. Transaction begun. ", 0)
      End If
      ' Collection.Add throws on a duplicate key, so a second BeginTransaction on the same name
      ' fails until the first is committed or rolled back.
      TransactionMSSQL.Add(DirectCast(dbase, SqlConnection).BeginTransaction(), dbname)
    End If

    If TypeOf dbase Is OleDbConnection Then
      If DirectCast(dbase, OleDbConnection).State <> ConnectionState.Open Then
        DirectCast(dbase, OleDbConnection).Open()
        ConsWrite("Warning: auto-opening database connection. Transaction begun. ", 0)
      End If
      TransactionOLEDB.Add(DirectCast(dbase, OleDbConnection).BeginTransaction(), dbname)
    End If

    If TypeOf dbase Is OdbcConnection Then
      If DirectCast(dbase, OdbcConnection).State <> ConnectionState.Open Then
        DirectCast(dbase, OdbcConnection).Open()
        ConsWrite("Warning: auto-opening database connection. Transaction begun. ", 0)
      End If
      TransactionODBC.Add(DirectCast(dbase, OdbcConnection).BeginTransaction(), dbname)
    End If

  End Sub

  ' Ripristino una transazione sul database specificato
  Public Sub RollBackTransaction(ByVal dbname As String, ByVal dbase As Object)

    dbname = UCase(dbname)

    ' Errors such as a missing key or a failed Rollback are only logged here. If Rollback throws,
    ' Remove is skipped and the key stays registered.
    Try

      If TypeOf dbase Is SqlConnection Then
        DirectCast(TransactionMSSQL(dbname), SqlTransaction).Rollback()
        TransactionMSSQL.Remove(dbname)
      End If

      If TypeOf dbase Is OleDbConnection Then
        DirectCast(TransactionOLEDB(dbname), OleDbTransaction).Rollback()
        TransactionOLEDB.Remove(dbname)
      End If

      If TypeOf dbase Is OdbcConnection Then
        DirectCast(TransactionODBC(dbname), OdbcTransaction).Rollback()
        TransactionODBC.Remove(dbname)
      End If

    Catch err As Exception

      ConsWrite("RollBackTransaction: " & err.Message.ToString, 0)

    End Try

    ' Runs whether or not the rollback succeeded, because the exception is not rethrown.
    Call SetSQLState(False)

  End Sub

  ' Comfermo una transazione precedentemente iniziata
  Public Sub CommitTransaction(ByVal dbname As String, ByVal dbase As Object)

    dbname = UCase(dbname)

    Try

      ' A missing key or a failed Commit is logged and thrown to the caller; a failed Commit
      ' leaves the entry in place for RollBackTransaction.
      If TypeOf dbase Is SqlConnection Then
        DirectCast(TransactionMSSQL(dbname), SqlTransaction).Commit()
        TransactionMSSQL.Remove(dbname)
      End If

      If TypeOf dbase Is OleDbConnection Then
        DirectCast(TransactionOLEDB(dbname), OleDbTransaction).Commit()
        TransactionOLEDB.Remove(dbname)
      End If

      If TypeOf dbase Is OdbcConnection Then
        DirectCast(TransactionODBC(dbname), OdbcTransaction).Commit()
        TransactionODBC.Remove(dbname)
      End If

    Catch err As Exception

      ConsWrite("CommitTransaction: " & err.Message.ToString, 0)
      ' The SQL state is cleared before rethrowing, since the normal SetSQLState(False) below is
      ' skipped on this path.
      Call SetSQLState(False)
      Throw

    End Try

    Call SetSQLState(False)

  End Sub

  ''' <summary>
  ''' Resolves the path with GetRelativePath. If no file exists there, it loads by bare file name:
  ''' "C:\mods\Calc.dll" becomes "Calc.dll", and a path with no backslash is used whole.
  ''' </summary>
  Public Function RefLoadAssemblyExt(ByVal dllpath As String, ByVal VariableName As String) As Object
    dllpath = GetRelativePath(dllpath)
    Dim ReturnValue As Object
    If File.Exists(dllpath) Then
      ReturnValue = LoadAssemblyExt(dllpath, VariableName)
    Else
      ReturnValue = LoadAssemblyExt(Mid(dllpath, InStrRev(dllpath, "\") + 1), VariableName)
    End If
    ' Registry keys are lower-cased module names. On a duplicate the earlier module stays
    ' registered, but the newly loaded instance is still returned.
    If ModGlobals.CollDllRunning.Contains(LCase(VariableName)) Then
      ConsWrite("ADD Module " & VariableName & " Skipped: already present!", 0)
    Else
      ModGlobals.CollDllRunning.Add(ReturnValue, LCase(VariableName))
    End If
    ' A module exposing CollDllRunning is given the global registry, including itself and every
    ' module loaded before it.
    If HasProperty(ReturnValue, "CollDllRunning") Then
      ConsWrite("  |", 0)
      ConsWrite("  *------> Dll Running reference uploaded.", 0)
      ReturnValue.CollDllRunning = ModGlobals.CollDllRunning
    End If
    Return ReturnValue
  End Function

  Public Sub SetIR(ByVal oggetto As ClsReflection)
    ' AddParameter calls InternalReflection.ConvertImageToByteArray for image values, so this must
    ' run before any image parameter is added.
    ModGlobals.InternalReflection = oggetto
  End Sub

  Public Function LoadAssemblyRTM(ByVal dllpath As String, ByVal variablename As String) As Object

    'Carica Modulo
    Dim Result As Object = Nothing
    ' Any failure while loading, initializing or setting properties is only logged. Result may
    ' then be Nothing or a partly set up module.
    Try
      Result = RefLoadAssemblyExt(dllpath, variablename)
      InitializeDLL(Result)

      If HasProperty(Result, "MyNew") Then
        Result.MyNew = System.Environment.GetCommandLineArgs()
      End If
      ' Unlike MyNew, EntryMain is set without a HasProperty check, so a module lacking it raises
      ' a late-binding error that is caught and logged below.
      Result.EntryMain = IIf(IsNothing(System.Environment.GetCommandLineArgs()), New Object() {}, System.Environment.GetCommandLineArgs())
    Catch ex As Exception
      ConsWrite(ex.Message.ToString, 0)
    End Try

    Return Result
  End Function

  ''' <summary>
  ''' Returns a fresh ClsParser after running IIParse on the text; no parser state is kept between
  ''' calls.
  ''' </summary>
  Public Function IntParse(ByVal cosa As String) As ClsParser
    Dim par As New ClsParser
    par.IIParse(cosa)
    Return par
  End Function

  ''' <summary>
  ''' Forms are keyed by upper-cased Name, and an existing entry is removed first, so the last form
  ''' added under a name wins. Objects without MyForms are ignored.
  ''' </summary>
  Public Sub AddFormToClass(ByVal oggetto As Object, ByVal lform As Object)
    If HasProperty(oggetto, "MyForms") = True Then
      Dim mycoll As Collection
      mycoll = DynaAccessUtils.GetProperty(oggetto, "MyForms")
      If mycoll.Contains(UCase(lform.Name)) = True Then
        mycoll.Remove(UCase(lform.Name))
      End If
      mycoll.Add(lform, UCase(lform.Name))
    End If
  End Sub

  ' Aggiorna le property dei controllo da un database assegnato alla classe
  Public Sub RefreshFromClass(ByVal oggetto As Object)
    ' Enumerates oggetto and refreshes each element by name; clsDocuments elements are skipped
    ' because they are not refreshed as forms.
    If IsNothing(oggetto) = False Then
      For Each myelement As Object In oggetto
        If TypeOf myelement Is clsDocuments Then Continue For
        RefreshForm(myelement.name, 1, 2)
      Next
    End If
  End Sub

  Public Function HasProperty(ByVal oggetto As Object, ByVal proprieta As String) As Boolean
    Return DynaAccessUtils.HasProperty(oggetto, proprieta)
  End Function

  ''' <summary>
  ''' Encodes the image as JPEG whatever its source format; any failure, including a Nothing image,
  ''' returns Nothing.
  ''' </summary>
  Public Function ConvertImageToByteArray(ByVal imageToConvert As System.Drawing.Image) As Byte()

    Dim Result() As Byte = Nothing

    Try

      Using oStream As New MemoryStream()

        imageToConvert.Save(oStream, System.Drawing.Imaging.ImageFormat.Jpeg)

        Result = oStream.GetBuffer()

      End Using

    Catch ex As Exception

      Result = Nothing

    End Try

    Return Result

  End Function

  ' **************************************************************************************************
  'ConvertByteArrayToImage ritorna un oggetto IMAGE dando in Input l'immagine sotto forma di array di bytes
  'per ora è stata testata solo con i formati BMP e JPG 
  ' **************************************************************************************************
  Public Function ConvertByteArrayToImage(ByVal byteArrayIn As Byte()) As System.Drawing.Image

    ' A Nothing array throws on Length inside the Try, so the function returns Nothing instead of
    ' failing.
    Dim returnImage As Image = Nothing

    Try

      Using ms = New MemoryStream(byteArrayIn, 0, byteArrayIn.Length)
        ms.Write(byteArrayIn, 0, byteArrayIn.Length)
        returnImage = Image.FromStream(ms, True)

        ' Each call bumps the counter, so the third call writes "__var__3" under PATH_TMP. The
        ' image is then reloaded from that file, so the result does not depend on the stream
        ' closed by End Using.
        CntImgs += 1
        returnImage.Save(PATH_TMP & "\__var__" & CntImgs)
        returnImage = LoadImage(PATH_TMP & "\__var__" & CntImgs)

      End Using

    Catch ex As Exception

      returnImage = Nothing

    End Try

    Return returnImage

  End Function

  ' **************************************************************************************************
  ' Aggiunge un parametro ad un oggetto command
  ' **************************************************************************************************
  Public Sub AddParameter(ByVal MyCommand As Object, ByVal ParName As String, ByVal ParValue As Object, ByVal dbbrand As String)

    ' Value printing is wrapped in Try because ToString on a Nothing value would throw and stop
    ' the parameter from being added.
    If SQLTraceOut Then
      System.Console.WriteLine("Pameter: " & ParName)
      Try
        System.Console.WriteLine("Value: " & ParValue.ToString)
      Catch
      End Try
    End If

    If TypeOf MyCommand Is SqlCommand Then

      ' clsDocuments values are stored as their serialized string form, not as an object.
      If TypeOf ParValue Is clsDocuments Then

        Dim param As New SqlParameter
        param.ParameterName = ParName
        param.DbType = DbType.String
        param.Value = ModSerializeDeserialize.SerializeObject(ParValue)
        MyCommand.Parameters.Add(param)

      ElseIf (TypeOf ParValue Is String) AndAlso (Len(ParValue) = 18) AndAlso (Mid(ParValue, 1, 2) = "0x") Then

        ' A string of exactly 18 characters starting with "0x" (the prefix plus 16 hex digits, 8
        ' bytes) is sent as a Timestamp parameter via ConvertHexStringToByteArray.
        Dim MyParam As SqlParameter = MyCommand.Parameters.Add(ParName, SqlDbType.Timestamp)
        MyParam.Value = ConvertHexStringToByteArray(ParValue)

      ElseIf TypeOf ParValue Is System.Drawing.Image Then

        Dim param As New SqlParameter
        param.ParameterName = ParName
        param.DbType = DbType.Binary
        param.Value = InternalReflection.ConvertImageToByteArray(ParValue)
        MyCommand.Parameters.Add(param)

      Else

        ' Nothing is sent as DBNull.Value, so the parameter reaches the database as SQL NULL.
        If IsNothing(ParValue) Then
          MyCommand.Parameters.AddWithValue(ParName, DBNull.Value)
        Else
          MyCommand.Parameters.AddWithValue(ParName, ParValue)
        End If

      End If

    End If

    ' For OleDb only images get special handling; clsDocuments values and "0x" strings go through
    ' AddWithValue unchanged.
    If TypeOf MyCommand Is OleDbCommand Then
      If TypeOf ParValue Is System.Drawing.Image Then
        Dim param As New OleDbParameter
        param.ParameterName = ParName
        param.DbType = DbType.Binary
        param.Value = InternalReflection.ConvertImageToByteArray(ParValue)
        MyCommand.Parameters.Add(param)
      Else
        If IsNothing(ParValue) Then
          MyCommand.Parameters.AddWithValue(ParName, DBNull.Value)
        Else
          MyCommand.Parameters.AddWithValue(ParName, ParValue)
        End If
      End If
    End If

    If TypeOf MyCommand Is OdbcCommand Then

      If TypeOf ParValue Is System.Drawing.Image Then

        ' dbbrand is compared upper-cased, so "postgres" and "Postgres" both take the POSTGRES
        ' branch.
        Select Case UCase(dbbrand)

          Case "MYSQL"
            Dim param As New OdbcParameter
            param.ParameterName = ParName
            param.DbType = DbType.Binary
            param.Value = InternalReflection.ConvertImageToByteArray(ParValue)
            DirectCast(MyCommand, OdbcCommand).Parameters.Add(param)

          Case "POSTGRES"
            'PostgeSql neeeds a workaround
            Dim arrImage() As Byte = InternalReflection.ConvertImageToByteArray(ParValue)
            ' Unlike the other brands, the PostgreSQL parameter is declared with OdbcType.Binary
            ' and an explicit size equal to the byte count.
            Dim param As System.Data.Odbc.OdbcParameter = MyCommand.Parameters.add(ParName, OdbcType.Binary, arrImage.Length)
            param.value = arrImage

          ' Any other brand, including an empty one, gets the same handling as MYSQL.
          Case Else
            Dim param As New OdbcParameter
            param.ParameterName = ParName
            param.DbType = DbType.Binary
            param.Value = InternalReflection.ConvertImageToByteArray(ParValue)
            DirectCast(MyCommand, OdbcCommand).Parameters.Add(param)

        End Select

      Else

        If IsNothing(ParValue) Then
          MyCommand.Parameters.AddWithValue(ParName, DBNull.Value)
        Else
          MyCommand.Parameters.AddWithValue(ParName, ParValue)
        End If

      End If

    End If

  End Sub


End Class

' Runs a modal form for keeping the Anagrafica records of the TESTACCESS OLE DB database. Setting
' EntryMain is the entry point: it registers the databases, opens no connection but creates the
' shared one, builds the edit record cAnagrafica and the grid list ArrAnagrafica, attaches both to
' the form and shows it. Form events arrive as write-only properties whose setter receives an
' array holding the source and the event arguments. Each handler holds stacker ticket 1 for its
' whole run, and each database call holds ticket 2 inside it. AggiornaGriglia reloads the grid
' after load, save and delete.
Imports System.Data.OleDb

''' <summary>
''' Shared fields here are read by the nested record and form classes, so EntryMain must set them
''' before anything else runs.
''' </summary>
Public Class esempio06
Public Shared __Gui As Object
''' <summary>
''' Copied into InDebug when EntryMain is set.
''' </summary>
Public sInDebug as Boolean=False
Public GPString as String="112114111118097"
''' <summary>
''' Helper object used for every database, form and grid call; EntryMain also copies it into
''' gInternalReflection, which the record classes use.
''' </summary>
Public Shared InternalReflection As Object
Public Shared InternalForm As Object
Public Shared IFile As Object
''' <summary>
''' Single connection shared by every query; each query opens it only when it is not already open.
''' </summary>
Public Shared TESTACCESS As OleDbConnection
Public Args As Object


''' <summary>
''' Reading always returns Nothing; assigning any value runs the whole form, and the value itself is
''' never read.
''' </summary>
Public Property EntryMain() as Object
    Get
        Dim ret As Object = Nothing 
        return ret 
    End Get
    Set(Value as Object)
        ' Must come before the records are created, because their property setters call
        ' gInternalReflection without a Nothing check.
        gInternalReflection = InternalReflection
        InDebug = sInDebug
        
        ' Each entry is a pipe-separated string, and blank or all-space entries are skipped.
        For each _MyItem in InternalReflection.ReadDatabases("prova")
            if Len(trim(_MyItem))=0 then
            Else
                ' Needs at least four parts, otherwise the index throws and nothing here catches
                ' it. Example: "a|b|c|d" registers AddRemoveDatabase("B", "c", "d|a").
                Dim __parts() as String = Split(_MyItem,"|")
                InternalReflection.AddRemoveDatabase(UCase(__parts(1)),__parts(2),__parts(3) & "|" & __parts(0))

            End if
        Next
        ' The connection string is looked up by the name TESTACCESS, so that database has to be
        ' among those registered by the loop above.
        TESTACCESS = New OleDbConnection(InternalReflection.GetDbStringConnection("TESTACCESS"))
        
        ' cAnagrafica holds the edit fields, Note included; ArrAnagrafica holds the grid rows,
        ' which carry no Note.
        Dim cAnagrafica as New ___1cAnagrafica()
        Dim ArrAnagrafica as New ComponentModel.BindingList(Of ___2ArrAnagrafica)

        
        Dim _Esempio061 as _Esempio061 = New _Esempio061()
        _Esempio061.cAnagrafica= cAnagrafica
        _Esempio061.ArrAnagrafica = ArrAnagrafica
        
        ' Registering the form in MyForms lets each property assignment on cAnagrafica refresh
        ' this form.
        If InternalReflection.HasProperty(cAnagrafica,"MyForms") Then
            InternalReflection.AddFormToClass(cAnagrafica,_Esempio061)
        End if

        ' Each field adds two entries under the same upper-case key: the property name in
        ' MyFillNameCollection and the record object in MyFillCollection. Reusing a key throws
        ' ArgumentException.
        _Esempio061.MyFillNameCollection.Add("ID","ID")
        _Esempio061.MyFillCollection.Add(cAnagrafica,"ID")
        _Esempio061.MyFillNameCollection.Add("Codice","CODICE")
        _Esempio061.MyFillCollection.Add(cAnagrafica,"CODICE")
        _Esempio061.MyFillNameCollection.Add("Cognome","COGNOME")
        _Esempio061.MyFillCollection.Add(cAnagrafica,"COGNOME")
        _Esempio061.MyFillNameCollection.Add("Nome","NOME")
        _Esempio061.MyFillCollection.Add(cAnagrafica,"NOME")
        _Esempio061.MyFillNameCollection.Add("Note","NOTE")
        _Esempio061.MyFillCollection.Add(cAnagrafica,"NOTE")

        InternalForm.NewForm("Esempio06.frm",_Esempio061, )
  
        ' ShowDialog blocks, so the setter returns only once the form has closed; the Load handler
        ' fills the grid first.
        _Esempio061.ShowDialog()
        
    End Set
End Property


''' <summary>
''' Clears the list first, then appends one row per record, sorted by Cognome and then Nome. Errors
''' are shown in a message box, and the grid is still refreshed with whatever rows were added before
''' the error.
''' </summary>
Public Shared Sub AggiornaGriglia(Byref ArrAnagrafica As Object,Optional __SubroutineID as Integer = 1,Optional __TicketID as Integer = 0)
ArrAnagrafica.Clear()

Try
        ' Starts at -1 and is raised first thing in each pass, so it always equals __index.
        Dim __counter as Integer=-1

' No parameters are needed, and the result type "DATASET" matches none of the Null mappings in
' __ISqlOperator2.
Dim _DataSet As Object = __ISqlOperator2("DATASET", "Select * from Anagrafica order by Cognome, Nome", New Object() {})
' The last row index comes from the result's shape. For example, a DataSet with 3 rows gives 2,
' and the loop visits rows 0 to 2; an empty result gives -1, and the loop body never runs.
Dim __To_Row as Integer = 0 
If TypeOf(_DataSet) is ComponentModel.IBindingList Then
    __To_Row = _DataSet.Count - 1
Elseif TypeOf(_DataSet) is Array Then
    __To_Row = _DataSet.Length - 1
Else
     ' A Nothing result throws here; the Catch below shows the message, and the grid ends up
     ' empty.
     __To_Row = _DataSet.Tables(0).Rows.Count - 1
End If
Dim __index as Integer
For __index = 0  to __To_Row 
        __counter = __counter+1
Dim _RowObject As Object 
_RowObject = ArrAnagrafica
' BindingList.AddNew appends a new ___2ArrAnagrafica built by its parameterless constructor, and
' the item just appended becomes the copy target.
If TypeOf(_RowObject) is ComponentModel.IBindingList then
    _RowObject.AddNew()
    _RowObject = _RowObject(_RowObject.Count - 1)
End If
' The copy method is chosen by the source shape: a list or array is copied item by item, a
' Collection target is filled from the dataset row, and otherwise row __counter of the first table
' is copied.
If TypeOf(_DataSet) is ComponentModel.IBindingList Then
    InternalReflection.Let_Value_Record(_RowObject, _DataSet(__counter))
Elseif TypeOf(_DataSet) is Array Then
    InternalReflection.Let_Value_Record(_RowObject, _DataSet(__counter))
Elseif TypeOf(_RowObject) Is Collection Then
    InternalReflection.FillListWithDsRow(_RowObject,_DataSet,__counter)
Else
    InternalReflection.Let_Value_TableRow(_RowObject, _DataSet.Tables(0), __counter)
End If
Next

Catch ex As Exception
    MsgBox(ex.Message.tostring)
End Try

' Runs after the Try as well, so the grid is refreshed even when loading failed.
InternalReflection.GetObjectContainer("Esempio06.griglia").RefreshDataSource(ArrAnagrafica)
End Sub


''' <summary>
''' Inserts an empty row at __at_row and then calls InitClever on the list object. Any exception
''' from either call is swallowed with no message.
''' </summary>
Public Shared Sub __AddRowArrAnagrafica2(__ArrAnagrafica As Object, __at_row As Integer)
    Try
        __ArrAnagrafica.Insert(__at_row, New ___2ArrAnagrafica())
        __ArrAnagrafica.InitClever()
    Catch ex As Exception
    End Try
End Sub


''' <summary>
''' Runs a scalar query bound to exactly two parameters, taken from ParamsValues(0) and
''' ParamsValues(1). A shorter array throws inside the Try, so a message is shown and the result
''' stays Nothing.
''' </summary>
Public Shared Function __ISqlOperator1(__SqlType As String, __SqlInstr As String, ParamsValues As Object()) As Object
        Dim __Result As Object = Nothing
        ' The wait for ticket 2 must be matched by the completion below; because the Try catches
        ' every exception, both are always reached.
        InternalReflection.RT_WaitForMyTurnTicketStacker(2)  
InternalReflection.AutoCloseNewSql("TESTACCESS")
Dim __RowsAffected as Integer = 0 
InternalReflection.SetSQLState(True)
        Try
 ' __cConn is True when the connection was already open, and only a connection opened here is
 ' closed again.
 Dim __cConn as Boolean
                            __cConn= True
                            If TESTACCESS.State <> ConnectionState.Open Then
                                 TESTACCESS.Open()
                                __cConn= False
                            End If
                            Dim _aCom As OleDbCommand
                            _aCom = TESTACCESS.CreateCommand()
                            _aCom.CommandText = __SqlInstr
                            
                            _aCom.Connection = TESTACCESS

' The AddParameter calls are bracketed by Setinaddparameter(true) and Setinaddparameter(false).
InternalReflection.Setinaddparameter(true)
InternalReflection.AddParameter(_aCom,"@Par1",ParamsValues(0), "Microsoft")
InternalReflection.AddParameter(_aCom,"@Par2",ParamsValues(1), "Microsoft")
InternalReflection.Setinaddparameter(false)
__Result = InternalReflection.Get_Value(InternalReflection.ExecuteScalar("TESTACCESS",_aCom,__RowsAffected))
             If Not __cConn Then
                        TESTACCESS.Close()
             End If
        Catch ex As Exception
           MsgBox(ex.Message.tostring)
        End Try

InternalReflection.SetSQLState(False)
InternalReflection.RT_TurnTicketStackerCompleted(2)

        ' A database Null becomes a default chosen by the case-insensitive type name. For example,
        ' "date" gives 1 January 1800, "integer" gives 0, and an empty or unknown name gives
        ' Nothing.
        If VarType(__Result) = VariantType.Null Then
            Select Case UCase(__SqlType)
                Case "INTEGER", "DECIMAL"
                    __Result = 0
                Case "DATE", "DATETIME"
                    __Result = New DateTime(1800, 1, 1)
                Case "STRING"
                    __Result = ""
                Case "IMAGE"
                    __Result = Nothing
                Case Else
                    __Result = Nothing
            End Select
        End If
        Return __Result
End Function


''' <summary>
''' Same wrapper as __ISqlOperator1, but it adds no parameters, so ParamsValues is not read and the
''' SQL must be complete on its own. The result is filled by ExecuteQuery.
''' </summary>
Public Shared Function __ISqlOperator2(__SqlType As String, __SqlInstr As String, ParamsValues As Object()) As Object
        Dim __Result As Object = Nothing
        InternalReflection.RT_WaitForMyTurnTicketStacker(2)  
InternalReflection.AutoCloseNewSql("TESTACCESS")
Dim __RowsAffected as Integer = 0 
InternalReflection.SetSQLState(True)
        Try
 Dim __cConn as Boolean
                            __cConn= True
                            If TESTACCESS.State <> ConnectionState.Open Then
                                 TESTACCESS.Open()
                                __cConn= False
                            End If
                            Dim _aCom As OleDbCommand
                            _aCom = TESTACCESS.CreateCommand()
                            _aCom.CommandText = __SqlInstr
                            
                            _aCom.Connection = TESTACCESS

InternalReflection.Setinaddparameter(true)
InternalReflection.Setinaddparameter(false)
' __Result is passed to ExecuteQuery, and whatever it holds afterward is returned.
__RowsAffected = InternalReflection.ExecuteQuery("TESTACCESS",_aCom,__Result)
             If Not __cConn Then
                        TESTACCESS.Close()
             End If
        Catch ex As Exception
           MsgBox(ex.Message.tostring)
        End Try

InternalReflection.SetSQLState(False)
InternalReflection.RT_TurnTicketStackerCompleted(2)

        If VarType(__Result) = VariantType.Null Then
            Select Case UCase(__SqlType)
                Case "INTEGER", "DECIMAL"
                    __Result = 0
                Case "DATE", "DATETIME"
                    __Result = New DateTime(1800, 1, 1)
                Case "STRING"
                    __Result = ""
                Case "IMAGE"
                    __Result = Nothing
                Case Else
                    __Result = Nothing
            End Select
        End If
        Return __Result
End Function


''' <summary>
''' The edit record behind the form's fields. Each setter stores its value and then refreshes every
''' form in MyForms, so one assignment causes one refresh.
''' </summary>
Public Class ___1cAnagrafica
    Public MyForms As New Collection
    ''' <summary>
    ''' Initialize copies the _Default_ values into the record; an ID of 0 is what BOK_CLICK treats
    ''' as a new record.
    ''' </summary>
    Public _Default_ID As Integer = 0
    Public _Default_Codice As String = ""
    Public _Default_Cognome As String = ""
    Public _Default_Nome As String = ""
    Public _Default_Note As String = ""
    Private _ID As Integer
    Private _Codice As String
    Private _Cognome As String
    Private _Nome As String
    Private _Note As String
    ''' <summary>
    ''' Pipe-separated list of the record's property names.
    ''' </summary>
    Public __Fields As String = "ID|Codice|Cognome|Nome|Note"

    Public Property ID() As Integer
        Get
            Return _ID
        End Get
        Set(Value As Integer)
            _ID = Value
            gInternalReflection.RefreshFromClass(MyForms)
        End Set
    End Property

    Public Property Codice() As String
        Get
            Return _Codice
        End Get
        Set(Value As String)
            _Codice = Value
            gInternalReflection.RefreshFromClass(MyForms)
        End Set
    End Property

    Public Property Cognome() As String
        Get
            Return _Cognome
        End Get
        Set(Value As String)
            _Cognome = Value
            gInternalReflection.RefreshFromClass(MyForms)
        End Set
    End Property

    Public Property Nome() As String
        Get
            Return _Nome
        End Get
        Set(Value As String)
            _Nome = Value
            gInternalReflection.RefreshFromClass(MyForms)
        End Set
    End Property

    Public Property Note() As String
        Get
            Return _Note
        End Get
        Set(Value As String)
            _Note = Value
            gInternalReflection.RefreshFromClass(MyForms)
        End Set
    End Property

    ''' <summary>
    ''' Writes the backing fields directly, so a reset causes one refresh instead of five. The
    ''' Nothing check lets the constructor run before gInternalReflection has been set.
    ''' </summary>
    Public Sub Initialize()
        _ID = _Default_ID
        _Codice = _Default_Codice
        _Cognome = _Default_Cognome
        _Nome = _Default_Nome
        _Note = _Default_Note
        If Not IsNothing(gInternalReflection) Then
            gInternalReflection.RefreshFromClass(MyForms)
        End If
    End Sub

    ''' <summary>
    ''' Because the constructor calls Initialize, a fresh instance holds "" rather than Nothing, so
    ''' Codice.Trim in CODICE_LOSTFOCUS is safe to call on it.
    ''' </summary>
    Public Sub New()
        Initialize()
    End Sub

    Public Sub InitClever()
    End Sub
End Class

''' <summary>
''' Grid row type built by BindingList.AddNew. It follows the same pattern as ___1cAnagrafica but
''' has no Note.
''' </summary>
Public Class ___2ArrAnagrafica
    Public MyForms As New Collection
    Public _Default_ID As Integer = 0
    Public _Default_Codice As String = ""
    Public _Default_Cognome As String = ""
    Public _Default_Nome As String = ""
    Private _ID As Integer
    Private _Codice As String
    Private _Cognome As String
    Private _Nome As String
    Public __Fields As String = "ID|Codice|Cognome|Nome"

    Public Property ID() As Integer
        Get
            Return _ID
        End Get
        Set(Value As Integer)
            _ID = Value
            ' Unlike Initialize, this setter has no Nothing check, so rows must be filled only
            ' after EntryMain has set gInternalReflection.
            gInternalReflection.RefreshFromClass(MyForms)
        End Set
    End Property

    Public Property Codice() As String
        Get
            Return _Codice
        End Get
        Set(Value As String)
            _Codice = Value
            gInternalReflection.RefreshFromClass(MyForms)
        End Set
    End Property

    Public Property Cognome() As String
        Get
            Return _Cognome
        End Get
        Set(Value As String)
            _Cognome = Value
            gInternalReflection.RefreshFromClass(MyForms)
        End Set
    End Property

    Public Property Nome() As String
        Get
            Return _Nome
        End Get
        Set(Value As String)
            _Nome = Value
            gInternalReflection.RefreshFromClass(MyForms)
        End Set
    End Property

    Public Sub Initialize()
        _ID = _Default_ID
        _Codice = _Default_Codice
        _Cognome = _Default_Cognome
        _Nome = _Default_Nome
        If Not IsNothing(gInternalReflection) Then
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
''' Dialog whose event properties read and write cAnagrafica, reload ArrAnagrafica and run SQL on
''' TESTACCESS.
''' </summary>
Public Class _Esempio061
    Inherits Form

Public MyParent as Object
''' <summary>
''' EntryMain fills this together with MyFillNameCollection, under matching upper-case keys.
''' </summary>
Public MyFillCollection as Collection = New Collection
Public MyFillNameCollection as Collection = New Collection 
''' <summary>
''' Each item is aborted when the form closes.
''' </summary>
Public MyThreadsToKill as Collection = New Collection
Public __MyTimer As New Timer()
Public cAnagrafica As Object
Public ArrAnagrafica As Object

    ''' <summary>
    ''' Disables the timer on its first tick, so each enabling brings the form to the front only
    ''' once.
    ''' </summary>
    Public Sub __MyInterval()
        Me.TopMost = True
        __MyTimer.Enabled = False
        Me.BringToFront()
        Application.DoEvents()

    End Sub

    Public Sub New()
        MyBase.New()
        MyParent = Me
        Me.Name = "Esempio06"
        ' One tick per 1000 milliseconds while the timer is enabled.
        __MyTimer.Interval= 1000
        AddHandler __MyTimer.Tick, AddressOf Me.__MyInterval
    End Sub

    ''' <summary>
    ''' Errors are caught one thread at a time, so a failure on one thread does not stop the others
    ''' from being aborted.
    ''' </summary>
    Private Sub Auto_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim __ActualThreadToKill As Object
        For Each __ActualThreadToKill in Me.MyThreadsToKill
            Try
                __ActualThreadToKill.Abort()
            Catch
            End Try
        Next
    End Sub

    Private Sub Esempio06_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        AggiornaGriglia(ArrAnagrafica)
    End Sub

''' <summary>
''' Runs when the code field loses focus. It trims the code and, if the result is not empty, counts
''' other rows that have the same code.
''' </summary>
Public Property CODICE_LOSTFOCUS() as Object
    Get
        Dim ret As Object = Nothing 
        return ret 
    End Get
    Set(Value as Object)

        ' Value must be an array with at least two elements.
        Dim _Source as Object = Value(0)

        Dim _EventArgs as Object = Value(1)

    

        InternalReflection.RT_WaitForMyTurnTicketStacker(1)

        ' Assigning the trimmed code back refreshes the form through the setter.
        cAnagrafica.Codice = cAnagrafica.Codice.Trim()
        If cAnagrafica.Codice = "" Then
         Else
             Dim __QueryType as String = ""
             ' The ID condition keeps the record's own row out of the count. Example: editing ID 7
             ' with code A1 while row 3 also has A1 gives a count of 1, so the code is cleared.
             Dim __Query as String = "select count( *) from Anagrafica where Codice= @Par1  and ID <> @Par2 "
             ' OLE DB binds parameters by position, so the order of these elements must match the
             ' order of the placeholders.
             Dim __QueryParameters(0 to 1) As Object
             __QueryParameters(0) = cAnagrafica.Codice
             __QueryParameters(1) = cAnagrafica.ID
             If __ISqlOperator1(__QueryType,__Query,__QueryParameters) > 0 then
	       MsgBox("Codice Duplicato!!")
	       cAnagrafica.Codice = ""
               InternalReflection.GetObjectContainer("Esempio06.Codice").FocusField()
             End if
        End If
                                
        InternalReflection.RT_TurnTicketStackerCompleted(1)



End Set
End Property

''' <summary>
''' Does nothing if the form fails validation. An ID of 0 inserts a new row, and any other ID
''' updates the row with that ID; a successful save reloads the grid and clears the form.
''' </summary>
Public Property BOK_CLICK() as Object
    Get
        Dim ret As Object = Nothing 
        return ret 
    End Get
    Set(Value as Object)

        Dim _Source as Object = Value(0)

        Dim _EventArgs as Object = Value(1)
        Dim __SaveFailed as Boolean = False

    
    
        InternalReflection.RT_WaitForMyTurnTicketStacker(1)
        If Not InternalReflection.IsFormValid("Esempio06") Then
        else
        
        
        
        ' 0 is the default set by Initialize, so a cleared form always inserts.
        If cAnagrafica.ID = 0 then
        InternalReflection.RT_WaitForMyTurnTicketStacker(2)  
InternalReflection.AutoCloseNewSql("TESTACCESS")
Dim __RowsAffected as Integer = 0 
InternalReflection.SetSQLState(True)
        Try
 Dim __cConn as Boolean
                            __cConn= True
                            If TESTACCESS.State <> ConnectionState.Open Then
                                 TESTACCESS.Open()
                                __cConn= False
                            End If
                            Dim _aCom As OleDbCommand
                            _aCom = TESTACCESS.CreateCommand()
                            ' ID is not in the column list, so cAnagrafica.ID stays 0 after the
                            ' insert.
                            _aCom.CommandText = "insert into Anagrafica( Codice, Cognome, Nome, [Note]) values( @Par1 , @Par2 , @Par3 , @Par4 )"
                            
                            _aCom.Connection = TESTACCESS

InternalReflection.Setinaddparameter(true)
' OLE DB binds parameters by position, so they are added in the order of the placeholders in the
' SQL.
InternalReflection.AddParameter(_aCom,"@Par1",cAnagrafica.Codice, "Microsoft")
InternalReflection.AddParameter(_aCom,"@Par2",cAnagrafica.Cognome, "Microsoft")
InternalReflection.AddParameter(_aCom,"@Par3",cAnagrafica.Nome, "Microsoft")
InternalReflection.AddParameter(_aCom,"@Par4",cAnagrafica.Note, "Microsoft")
InternalReflection.Setinaddparameter(false)
__RowsAffected = InternalReflection.ExecuteNonQuery ("TESTACCESS",_aCom)
             If Not __cConn Then
                        TESTACCESS.Close()
             End If
        Catch ex As Exception
           MsgBox(ex.Message.tostring)
           ' Only this Catch marks the save as failed; the update branch has a matching one.
           __SaveFailed = True
        End Try

INternalReflection.SetSQLState(False)

            InternalReflection.RT_TurnTicketStackerCompleted(2)


     Else
        

        
        
        InternalReflection.RT_WaitForMyTurnTicketStacker(2)  
InternalReflection.AutoCloseNewSql("TESTACCESS")
Dim __RowsAffected as Integer = 0 
InternalReflection.SetSQLState(True)
        Try
 Dim __cConn as Boolean
                            __cConn= True
                            If TESTACCESS.State <> ConnectionState.Open Then
                                 TESTACCESS.Open()
                                __cConn= False
                            End If
                            Dim _aCom As OleDbCommand
                            _aCom = TESTACCESS.CreateCommand()
                            ' The row is chosen by @Par5, which is why the ID parameter is added
                            ' last.
                            _aCom.CommandText = "update Anagrafica set Codice= @Par1 , Cognome= @Par2 , Nome= @Par3 , [Note]= @Par4  Where ID= @Par5 "
                            
                            _aCom.Connection = TESTACCESS

InternalReflection.Setinaddparameter(true)
InternalReflection.AddParameter(_aCom,"@Par1",cAnagrafica.Codice, "Microsoft")
InternalReflection.AddParameter(_aCom,"@Par2",cAnagrafica.Cognome, "Microsoft")
InternalReflection.AddParameter(_aCom,"@Par3",cAnagrafica.Nome, "Microsoft")
InternalReflection.AddParameter(_aCom,"@Par4",cAnagrafica.Note, "Microsoft")
InternalReflection.AddParameter(_aCom,"@Par5",cAnagrafica.ID, "Microsoft")
InternalReflection.Setinaddparameter(false)
__RowsAffected = InternalReflection.ExecuteNonQuery ("TESTACCESS",_aCom)
             If Not __cConn Then
                        TESTACCESS.Close()
             End If
        Catch ex As Exception
           MsgBox(ex.Message.tostring)
           __SaveFailed = True
        End Try

INternalReflection.SetSQLState(False)

        InternalReflection.RT_TurnTicketStackerCompleted(2)
  End If
        ' A failed save keeps the entry on the form, with no reload and no reset.
        If __SaveFailed Then GoTo __Fine_OK
    AggiornaGriglia(ArrAnagrafica)
        ' The clear goes through the BPULISCI_CLICK setter, which reads only the first two
        ' elements of the array.
        Me.BPULISCI_CLICK = New Object() {Nothing, Nothing, Nothing}
__Fine_OK:
        End If
        ' Reached on every path, including a failed validation and a failed save, so ticket 1 is
        ' always released.
        InternalReflection.RT_TurnTicketStackerCompleted(1)
End Set
End Property


''' <summary>
''' Resets the record to its defaults, which causes one refresh, and puts focus back on the code
''' field.
''' </summary>
Public Property BPULISCI_CLICK() as Object
    Get
        Dim ret As Object = Nothing 
        return ret 
    End Get
    Set(Value as Object)

        Dim _Source as Object = Value(0)

        Dim _EventArgs as Object = Value(1)

    

        InternalReflection.RT_WaitForMyTurnTicketStacker(1)

        cAnagrafica.Initialize()

           InternalReflection.GetObjectContainer("Esempio06.Codice").FocusField()
        
        InternalReflection.RT_TurnTicketStackerCompleted(1)
End Set
End Property


''' <summary>
''' Deletes the selected grid row after a confirmation that shows its Codice, Cognome and Nome. With
''' no selection, nothing happens.
''' </summary>
Public Property BCANC_CLICK() as Object
    Get
        Dim ret As Object = Nothing 
        return ret 
    End Get
    Set(Value as Object)

        Dim _Source as Object = Value(0)

        Dim _EventArgs as Object = Value(1)

    

        InternalReflection.RT_WaitForMyTurnTicketStacker(1)

        
        ' -1 means no row is selected.
        If InternalReflection.GetObjectContainer("Esempio06.griglia").Get_SelectedIndex = -1 Then
'Seleziona il Record da Cancellare
Else
            If InternalReflection.Confirm("Confermi cancellazione di: " & InternalReflection.GetObjectContainer("Esempio06.griglia").Get_SelectedItem("Codice") & vbcrlf & InternalReflection.GetObjectContainer("Esempio06.griglia").Get_SelectedItem("Cognome") & vbcrlf & InternalReflection.GetObjectContainer("Esempio06.griglia").Get_SelectedItem("Nome") & vbcrlf) Then
                InternalReflection.RT_WaitForMyTurnTicketStacker(2)  
InternalReflection.AutoCloseNewSql("TESTACCESS")
Dim __RowsAffected as Integer = 0 
InternalReflection.SetSQLState(True)
        Try
 Dim __cConn as Boolean
                            __cConn= True
                            If TESTACCESS.State <> ConnectionState.Open Then
                                 TESTACCESS.Open()
                                __cConn= False
                            End If
                            Dim _aCom As OleDbCommand
                            _aCom = TESTACCESS.CreateCommand()
                            _aCom.CommandText = "delete from Anagrafica where ID= @Par1 "
                            
                            _aCom.Connection = TESTACCESS

InternalReflection.Setinaddparameter(true)
' The ID comes from the grid selection, not from cAnagrafica, so the edit fields are left as they
' are.
InternalReflection.AddParameter(_aCom,"@Par1",InternalReflection.GetObjectContainer("Esempio06.griglia").Get_SelectedItem("ID"), "Microsoft")
InternalReflection.Setinaddparameter(false)
__RowsAffected = InternalReflection.ExecuteNonQuery ("TESTACCESS",_aCom)
             If Not __cConn Then
                        TESTACCESS.Close()
             End If
        Catch ex As Exception
           MsgBox(ex.Message.tostring)
        End Try

INternalReflection.SetSQLState(False)

        InternalReflection.RT_TurnTicketStackerCompleted(2)
                 ' Runs even when the delete threw, because the Catch above handles the error, so
                 ' the grid always shows the table's current content.
                 AggiornaGriglia(ArrAnagrafica)
            End if

        End if            
       InternalReflection.RT_TurnTicketStackerCompleted(1)
End Set
End Property


''' <summary>
''' Loads the selected grid row's full record, including Note, into cAnagrafica.
''' </summary>
Public Property GRIGLIA_CELLDOUBLECLICK() as Object
    Get
        Dim ret As Object = Nothing 
        return ret 
    End Get
    Set(Value as Object)

        Dim _Source as Object = Value(0)

        Dim _EventArgs as Object = Value(1)

    
InternalReflection.RT_WaitForMyTurnTicketStacker(1)
InternalReflection.RT_WaitForMyTurnTicketStacker(2)  
InternalReflection.AutoCloseNewSql("TESTACCESS")
Dim __RowsAffected as Integer = 0 
InternalReflection.SetSQLState(True)
        Try
 Dim __cConn as Boolean
                            __cConn= True
                            If TESTACCESS.State <> ConnectionState.Open Then
                                 TESTACCESS.Open()
                                __cConn= False
                            End If
                            Dim _aCom As OleDbCommand
                            _aCom = TESTACCESS.CreateCommand()
                            _aCom.CommandText = "Select * From Anagrafica where ID= @Par1 "
                            
                            _aCom.Connection = TESTACCESS

InternalReflection.Setinaddparameter(true)
InternalReflection.AddParameter(_aCom,"@Par1",InternalReflection.GetObjectContainer("Esempio06.griglia").Get_SelectedItem("ID"), "Microsoft")
InternalReflection.Setinaddparameter(false)
Dim __DataSet as New DataSet
' The DataSet is filled by ExecuteQuery; if it holds no table, the Tables(0) access below throws
' and the Catch shows the message.
RowsAffected =InternalReflection.ExecuteQuery ("TESTACCESS", _aCom, __DataSet)

RowsAffected = 0 
__RowsAffected = 0
' When no row matches, cAnagrafica keeps its previous values.
If __DataSet.Tables(0).Rows.Count > 0 Then

                RowsAffected = __DataSet.Tables(0).Rows.Count 
                __RowsAffected = __DataSet.Tables(0).Rows.Count
                            ' Only the first row is copied, and the record's setters then refresh
                            ' the form.
                            InternalReflection.Let_Value_TableRow(cAnagrafica,__DataSet.Tables(0),0)
End If
             If Not __cConn Then
                        TESTACCESS.Close()
             End If
        Catch ex As Exception
           MsgBox(ex.Message.tostring)
        End Try

INternalReflection.SetSQLState(False)

        InternalReflection.RT_TurnTicketStackerCompleted(2)

        ' Ticket 2 is released before ticket 1, in the reverse order of how they were taken.
        InternalReflection.RT_TurnTicketStackerCompleted(1)
End Set
End Property

End Class

End Class

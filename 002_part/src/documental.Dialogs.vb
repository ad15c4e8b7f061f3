' Opens modal dialogs for a personal-data record and its documents. Each shared routine builds a
' form object and hands it the caller's identifier plus a fresh record object or binding list. It
' registers field name and key pairs so the form can link its controls to record members, loads
' the layout from a .frm path through InternalForm.NewForm, and then blocks on ShowDialog.
' CallAnagrafica alone reads data first: it queries TabAnagrafica by ID on the shared DB
' connection inside a ticket wait and an SQL-state bracket, then copies the first row into the
' record. Two functions read a result back after the dialog closes. The three shared Object fields
' are late-bound, so their members are resolved only at run time and each must be assigned before
' a routine that uses it runs.
Public Partial Class documental

    ''' <summary>
    ''' Every member called on this object is resolved at run time: ticket waits, SQL state,
    ''' parameter adding, query execution, row copying, property tests and form registration.
    ''' </summary>
    Public Shared InternalReflection As Object
    Public Shared InternalForm As Object
    ''' <summary>
    ''' The code compares State with ConnectionState.Open and calls Open, Close and CreateCommand on
    ''' it, so it must behave like an ADO.NET connection.
    ''' </summary>
    Public Shared DB As Object

    ''' <summary>
    ''' Returns whatever the dialog leaves in its CallAnagrafica property, which starts at 0 from
    ''' Ret. With quale at 0 or below no query runs and the form gets an empty record. For example,
    ''' quale = 0 opens a blank form, while quale = 12 first loads the row whose ID is 12.
    ''' </summary>
    Public Shared Function CallAnagrafica(ByVal quale As Integer, Optional ByVal __SubroutineID As Int32 = 6, Optional ByVal __TicketID As Integer = 0) As Integer
        Dim Ret As Integer = 0
        Ret = 0
        Dim MyForm As _fTabAnagrafica5
        Dim lTabAnagrafica As New ___1TabAnagrafica
        If quale > 0 Then
            ' Waits for ticket 2 before touching the database. The matching
            ' RT_TurnTicketStackerCompleted(2) sits after the Try block, and the Catch does not
            ' rethrow, so it is reached even when the query fails.
            InternalReflection.RT_WaitForMyTurnTicketStacker(2)
            InternalReflection.AutoCloseNewSql("DB")
            Dim RecordCount As Integer = 0
            InternalReflection.SetSQLState(True)
            Try
                'blocco
                Dim bWasOpen As Boolean = True
                ' Opens the connection only when it is not already open and records that in
                ' bWasOpen.
                If DB.State <> ConnectionState.Open Then
                    DB.Open()
                    bWasOpen = False
                End If
                'blocco
                bWasOpen = True
                Dim Cmd = DB.CreateCommand
                Cmd.CommandText = "Select * From TabAnagrafica where ID= @Par1 "
                Cmd.Connection = DB
                InternalReflection.Setinaddparameter(True)
                ' The ID travels as the named parameter @Par1 rather than being concatenated into
                ' the SQL text.
                InternalReflection.AddParameter(Cmd, "@Par1", quale, "Microsoft")
                InternalReflection.Setinaddparameter(False)
                Dim ds As New DataSet
                RowsAffected = InternalReflection.ExecuteQuery("DB", Cmd, ds)
                RowsAffected = 0
                RecordCount = 0
                ' Only the first row is copied into the record. With no matching rows the record
                ' keeps its newly constructed values and the form still opens.
                If ds.Tables(0).Rows.Count > 0 Then
                    RowsAffected = ds.Tables(0).Rows.Count
                    RecordCount = ds.Tables(0).Rows.Count
                    InternalReflection.Let_Value_TableRow(lTabAnagrafica, ds.Tables(0), 0)
                End If
                If bWasOpen = False Then DB.Close()
            Catch ex As Exception
                MsgBox(ex.Message.ToString)
            End Try
            InternalReflection.SetSQLState(False)
            InternalReflection.RT_TurnTicketStackerCompleted(2)
        End If
        MyForm = New _fTabAnagrafica5
        MyForm.CallAnagrafica = Ret
        MyForm.quale = quale
        MyForm.lTabAnagrafica = lTabAnagrafica
        ' The form is linked to the record only when the record type exposes a MyForms property,
        ' which is tested at run time.
        If InternalReflection.HasProperty(lTabAnagrafica, "MyForms") Then
            InternalReflection.AddFormToClass(lTabAnagrafica, MyForm)
        End If
        ' Each field is registered as a pair under one uppercase key. MyFillNameCollection maps
        ' that key to the member name, and MyFillCollection maps it to the object that owns the
        ' member.
        MyForm.MyFillNameCollection.Add("ID", "ID")
        MyForm.MyFillCollection.Add(lTabAnagrafica, "ID")
        MyForm.MyFillNameCollection.Add("PersFisica", "PF")
        MyForm.MyFillCollection.Add(lTabAnagrafica, "PF")
        MyForm.MyFillNameCollection.Add("PartIVA", "PI")
        MyForm.MyFillCollection.Add(lTabAnagrafica, "PI")
        MyForm.MyFillNameCollection.Add("CodFisc", "CODFISC")
        MyForm.MyFillCollection.Add(lTabAnagrafica, "CODFISC")
        MyForm.MyFillNameCollection.Add("RagioneSociale", "RAGIONESOCIALE")
        MyForm.MyFillCollection.Add(lTabAnagrafica, "RAGIONESOCIALE")
        MyForm.MyFillNameCollection.Add("Cognome", "COGNOME")
        MyForm.MyFillCollection.Add(lTabAnagrafica, "COGNOME")
        MyForm.MyFillNameCollection.Add("Nome", "NOME")
        MyForm.MyFillCollection.Add(lTabAnagrafica, "NOME")
        MyForm.MyFillNameCollection.Add("Sex", "SX")
        MyForm.MyFillCollection.Add(lTabAnagrafica, "SX")
        MyForm.MyFillNameCollection.Add("DataNasc", "DATANASC")
        MyForm.MyFillCollection.Add(lTabAnagrafica, "DATANASC")
        MyForm.MyFillNameCollection.Add("Indirizzo", "INDIRIZZO")
        MyForm.MyFillCollection.Add(lTabAnagrafica, "INDIRIZZO")
        MyForm.MyFillNameCollection.Add("Cap", "CAP")
        MyForm.MyFillCollection.Add(lTabAnagrafica, "CAP")
        MyForm.MyFillNameCollection.Add("Paese", "PAESE")
        MyForm.MyFillCollection.Add(lTabAnagrafica, "PAESE")
        MyForm.MyFillNameCollection.Add("Citta", "CITTA")
        MyForm.MyFillCollection.Add(lTabAnagrafica, "CITTA")
        MyForm.MyFillNameCollection.Add("Tel1", "TEL1")
        MyForm.MyFillCollection.Add(lTabAnagrafica, "TEL1")
        MyForm.MyFillNameCollection.Add("Tel2", "TEL2")
        MyForm.MyFillCollection.Add(lTabAnagrafica, "TEL2")
        MyForm.MyFillNameCollection.Add("TelCell", "TELCELL")
        MyForm.MyFillCollection.Add(lTabAnagrafica, "TELCELL")
        MyForm.MyFillNameCollection.Add("Fax", "FAX")
        MyForm.MyFillCollection.Add(lTabAnagrafica, "FAX")
        MyForm.MyFillNameCollection.Add("EMail", "EMAIL")
        MyForm.MyFillCollection.Add(lTabAnagrafica, "EMAIL")
        MyForm.MyFillNameCollection.Add("EMailPEC", "EMAILPEC")
        MyForm.MyFillCollection.Add(lTabAnagrafica, "EMAILPEC")
        MyForm.MyFillNameCollection.Add("Annotazioni", "ANNOTAZIONI")
        MyForm.MyFillCollection.Add(lTabAnagrafica, "ANNOTAZIONI")
        ' The layout is loaded only after all field pairs are registered. The last argument is
        ' left empty.
        InternalForm.NewForm("forms\fTabAnagrafica.frm", MyForm, )
        ' ShowDialog blocks until the user closes the form, so the return value is read only after
        ' editing ends.
        MyForm.ShowDialog()
        Ret = MyForm.CallAnagrafica
        Return Ret
    End Function

    ''' <summary>
    ''' Opens the document management dialog for one person's ID with no record binding and returns
    ''' nothing.
    ''' </summary>
    Public Shared Sub GesDocumenti(ByVal IDAnagrafico As Int32, Optional ByVal __SubroutineID As Int32 = 7, Optional ByVal __TicketID As Integer = 0)
        Dim MyForm As New _fGesDocumenti6
        MyForm.IDAnagrafico = IDAnagrafico
        InternalForm.NewForm("forms\GesDocumenti.frm", MyForm, )
        MyForm.ShowDialog()
    End Sub

    ''' <summary>
    ''' Same pattern as GesDocumenti but with the Documenti layout: only the ID is passed and
    ''' nothing is read back.
    ''' </summary>
    Public Shared Sub Richiama(ByVal IDAnagrafico As Int32, Optional ByVal __SubroutineID As Int32 = 8, Optional ByVal __TicketID As Integer = 0)
        Dim MyForm As New _fDocumenti7
        MyForm.IDAnagrafico = IDAnagrafico
        InternalForm.NewForm("forms\Documenti.frm", MyForm, )
        MyForm.ShowDialog()
    End Sub

    Public Shared Sub Archivia(ByVal IDAnagrafico As Int32, Optional ByVal __SubroutineID As Int32 = 9, Optional ByVal __TicketID As Integer = 0)
        ' Starts from a new document record whose title, original path, notes and category members
        ' are bound to the form. Nothing is read back after the dialog closes.
        Dim lTabDocumenti As New ___18lTabDocumenti
        Dim MyForm As New _fGesSingleDoc8
        MyForm.IDAnagrafico = IDAnagrafico
        MyForm.lTabDocumenti = lTabDocumenti
        If InternalReflection.HasProperty(lTabDocumenti, "MyForms") Then
            InternalReflection.AddFormToClass(lTabDocumenti, MyForm)
        End If
        MyForm.MyFillNameCollection.Add("Titolo", "TITOLO")
        MyForm.MyFillCollection.Add(lTabDocumenti, "TITOLO")
        MyForm.MyFillNameCollection.Add("PercorsoOriginale", "PERCORSOORIGINALE")
        MyForm.MyFillCollection.Add(lTabDocumenti, "PERCORSOORIGINALE")
        MyForm.MyFillNameCollection.Add("Annotazioni", "ANNOTAZIONI")
        MyForm.MyFillCollection.Add(lTabDocumenti, "ANNOTAZIONI")
        MyForm.MyFillNameCollection.Add("IDCategoria", "IDCATEGORIA")
        MyForm.MyFillCollection.Add(lTabDocumenti, "IDCATEGORIA")
        MyForm.MyFillNameCollection.Add("Categoria", "CATEGORIA")
        MyForm.MyFillCollection.Add(lTabDocumenti, "CATEGORIA")
        InternalForm.NewForm("forms\GesSingleDoc.frm", MyForm, )
        MyForm.ShowDialog()
    End Sub

    Public Shared Sub RichiamaMulti(ByVal IDAnagrafico As Int32, Optional ByVal __SubroutineID As Int32 = 11, Optional ByVal __TicketID As Integer = 0)
        ' The form receives an empty BindingList, which raises change notifications to bound
        ' controls as items are added or removed.
        Dim RecDocumenti As New System.ComponentModel.BindingList(Of ___20RecDocumenti)
        Dim MyForm As New _fGesMultiDoc9
        MyForm.IDAnagrafico = IDAnagrafico
        MyForm.RecDocumenti = RecDocumenti
        InternalForm.NewForm("forms\GesMultiDoc.frm", MyForm, )
        MyForm.ShowDialog()
    End Sub

    ''' <summary>
    ''' The caller's object is handed both to the form and to MyFillCollection under COPIAIN. The
    ''' ByRef parameter itself is never reassigned here.
    ''' </summary>
    Public Shared Sub ScegliCartellaCopia(ByRef RecInp As Object, Optional ByVal __SubroutineID As Int32 = 14, Optional ByVal __TicketID As Integer = 0)
        Dim MyForm As New _fCopia10
        MyForm.RecInp = RecInp
        If InternalReflection.HasProperty(RecInp, "MyForms") Then
            InternalReflection.AddFormToClass(RecInp, MyForm)
        End If
        MyForm.MyFillNameCollection.Add("CopiaIn", "COPIAIN")
        MyForm.MyFillCollection.Add(RecInp, "COPIAIN")
        InternalForm.NewForm("forms\fCopiaIn.frm", MyForm, )
        MyForm.ShowDialog()
    End Sub

    Public Shared Sub GestioneSalvaMulti(ByVal IDAnagrafico As Int32, Optional ByVal __SubroutineID As Int32 = 15, Optional ByVal __TicketID As Integer = 0)
        ' One document record, bound only for notes and category, is paired with an empty list of
        ' documents. Both are given to the same form.
        Dim lTabDocumenti As New ___26lTabDocumenti
        Dim ArrDocumenti As New System.ComponentModel.BindingList(Of ___27ArrDocumenti)
        Dim MyForm As New _fSalvaMultiDoc11
        MyForm.IDAnagrafico = IDAnagrafico
        MyForm.lTabDocumenti = lTabDocumenti
        MyForm.ArrDocumenti = ArrDocumenti
        If InternalReflection.HasProperty(lTabDocumenti, "MyForms") Then
            InternalReflection.AddFormToClass(lTabDocumenti, MyForm)
        End If
        MyForm.MyFillNameCollection.Add("Annotazioni", "ANNOTAZIONI")
        MyForm.MyFillCollection.Add(lTabDocumenti, "ANNOTAZIONI")
        MyForm.MyFillNameCollection.Add("IDCategoria", "IDCATEGORIA")
        MyForm.MyFillCollection.Add(lTabDocumenti, "IDCATEGORIA")
        MyForm.MyFillNameCollection.Add("Categoria", "CATEGORIA")
        MyForm.MyFillCollection.Add(lTabDocumenti, "CATEGORIA")
        InternalForm.NewForm("Forms\SalvaMultiDoc.frm", MyForm, )
        MyForm.ShowDialog()
    End Sub

    Public Shared Function GetSingleFile(Optional ByVal __SubroutineID As Int32 = 17, Optional ByVal __TicketID As Integer = 0) As String
        Dim Ret As String = Nothing
        Dim RecInp As New ___29RecInp
        Dim MyForm As New _fChooseFile12
        ' Ret is still Nothing here, so the form's GetSingleFile property starts empty.
        MyForm.GetSingleFile = Ret
        MyForm.RecInp = RecInp
        If InternalReflection.HasProperty(RecInp, "MyForms") Then
            InternalReflection.AddFormToClass(RecInp, MyForm)
        End If
        MyForm.MyFillNameCollection.Add("PercorsoOriginale", "PERCORSOORGINALE")
        MyForm.MyFillCollection.Add(RecInp, "PERCORSOORGINALE")
        InternalForm.NewForm("forms\ChooseFile.frm", MyForm, )
        MyForm.ShowDialog()
        ' The result is taken from the record's PercorsoOriginale member, not from the form's
        ' GetSingleFile property. If the dialog never set that member, the value the record was
        ' constructed with is returned.
        Ret = RecInp.PercorsoOriginale
        Return Ret
    End Function

End Class

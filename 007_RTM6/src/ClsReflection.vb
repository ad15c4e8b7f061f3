' Copies values between database results, property bags and business objects by reflection, and
' evaluates runtime formulas through a Flee expression context. Let_Value is the common write
' path: Let_Value_TableRow and both field-copying branches of Let_Value_Record send each field
' through it, so its document XML handling, its byte-array handling and the optional string filter
' apply to them all. Objects that expose a pipe-separated __Fields property decide which fields
' Let_Value_Record and GetDataSetFromRecordBinding copy. The constructor calls SetCiloci, so
' separators and imported types are set before any Eval. PushStack and GetFromStack share the
' Ritorni list under its SyncRoot lock.
#Region "Imports"

Imports System.Data
Imports System.Reflection
Imports Ciloci.Flee
Imports Ciloci.Flee.CalcEngine
Imports First.Commons

#End Region

Partial Public Class ClsReflection
#Region "Transactions"
    Public TransactionMSSQL As Collection = New Collection
    Public TransactionOLEDB As Collection = New Collection
    Public TransactionODBC As Collection = New Collection

#End Region

    ''' <summary>
    ''' Writes valore into property proprieta of oggetto. Serialized clsDocuments XML is
    ''' deserialized, and the property is set with the document's Name and DocumentData. A byte
    ''' array becomes an image, and any other value passes through AccentStringFilter. The exact
    ''' property name is tried first, then a case-insensitive scan. If neither matches, nothing is
    ''' written and no error is raised.
    ''' </summary>
    Public Sub Let_Value(ByRef oggetto As Object, proprieta As String, valore As Object)
        'controlli particolari sul valore
        If valore.ToString.StartsWith("?<?xml version=""1.0"" encoding=""utf-8""?><clsDocuments xmlns:xsi=") Or valore.ToString.StartsWith("<?xml version=""1.0"" encoding=""utf-8""?><clsDocuments xmlns:xsi=") Then
            ' Dropping the leading "?" lets DeserializeObject receive text that starts at the XML
            ' declaration, e.g. "?<?xml..." becomes "<?xml...".
            If Mid(valore, 1, 1) = "?" Then
                valore = Mid(valore, 2)
            End If
            Dim elDoc As clsDocuments
            elDoc = DeserializeObject(valore)
            ' Name and data travel together as one Object array in the value argument.
            [Property].DynaAccessUtils.SetProperty(oggetto, proprieta, New Object() {elDoc.Name, elDoc.DocumentData})
        Else
            If TypeOf valore Is Byte() Then
                ' The stream stays open, as the image reads from it for its whole lifetime.
                Dim ms As New System.IO.MemoryStream(DirectCast(valore, Byte()))
                valore = Image.FromStream(ms)
            End If
            If [Property].DynaAccessUtils.HasProperty(oggetto, proprieta) Then
                [Property].DynaAccessUtils.SetProperty(oggetto, proprieta, AccentStringFilter(valore))
            Else
                'only case insensitive found!
                'Search any Property Name (SLOW!)
                For Each PropName In [Property].DynaAccessUtils.GetPropertyNames(oggetto)
                    ' UCase comparison lets "custname" match a property "CustName"; Exit For keeps
                    ' the first match.
                    If UCase(PropName) = UCase(proprieta) Then
                        [Property].DynaAccessUtils.SetProperty(oggetto, PropName, AccentStringFilter(valore))
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirrors Let_Value's value handling for reads. Document XML is returned as the deserialized
    ''' object itself rather than split into name and data, an 8-byte array becomes hex text, and
    ''' any other byte array becomes an image.
    ''' </summary>
    Public Function Get_Value(valore) As Object
        'controlli particolari sul valore
        ' A scalar query with no row gives Nothing, which stays Nothing.
        If IsNothing(valore) Then Return Nothing
        If valore.ToString.StartsWith("?<?xml version=""1.0"" encoding=""utf-8""?><clsDocuments xmlns:xsi=") Or valore.ToString.StartsWith("<?xml version=""1.0"" encoding=""utf-8""?><clsDocuments xmlns:xsi=") Then
            If Mid(valore, 1, 1) = "?" Then
                valore = Mid(valore, 2)
            End If
            Return DeserializeObject(valore)
        Else
            If TypeOf valore Is Byte() Then
                ' Example: bytes 00 00 00 00 00 00 07 D1 give "00-00-00-00-00-00-07-D1" from
                ' BitConverter, and removing the dashes gives "0x00000000000007D1".
                If valore.length = 8 Then
                    valore = "0x" & Replace(BitConverter.ToString(valore), "-", "")
                Else
                    ' The stream stays open, as the image reads from it for its whole lifetime.
                    valore = Image.FromStream(New System.IO.MemoryStream(DirectCast(valore, Byte())))
                End If
            End If
            Return valore
        End If
    End Function

    ''' <summary>
    ''' Fills oggetto from row Row of lDataTable, matching each column name to a property through
    ''' Let_Value. Initialize is called late-bound first; if it throws, the message is shown and the
    ''' copy still goes ahead. VarType reports DBNull as vbNull, so null cells are skipped and keep
    ''' whatever Initialize left.
    ''' </summary>
    Public Sub Let_Value_TableRow(ByRef oggetto As Object, lDataTable As DataTable, Row As Integer)
        Dim n As Integer = 0
        Try
            oggetto.Initialize()
        Catch ex As Exception
            MsgBox(ex.Message.ToString)
        End Try
        For n = 0 To lDataTable.Columns.Count - 1
            Dim cella = lDataTable.Rows(Row).Item(n)
            If VarType(cella) <> vbNull Then
                If TypeOf cella Is Byte() Then
                    If cella.length = 8 Then
                        cella = "0x" & Replace(BitConverter.ToString(cella), "-", "")
                    Else
                        ' Other byte arrays are converted here, so Let_Value receives an image
                        ' rather than raw bytes.
                        cella = InternalReflection.ConvertByteArrayToImage(cella)
                    End If
                End If
                Let_Value(oggetto, lDataTable.Columns(n).ColumnName, cella)
            End If
        Next
    End Sub

    ''' <summary>
    ''' AccentStringFilter reads this flag, so the setting affects every later Let_Value call.
    ''' </summary>
    Public Sub SetForcedFilterString(forced As Boolean)
        ForcedFilterString = forced
    End Sub

    ''' <summary>
    ''' Returns bitmaps unchanged. While ForcedFilterString is False it returns every value
    ''' unchanged, and otherwise it returns non-strings unchanged. A string is encoded with the
    ''' ISO-8859-8 code page, and the resulting bytes are decoded back as UTF-8.
    ''' </summary>
    Public Function AccentStringFilter(accentedStr)
        ' elimina gli accenti dal testo passato

        If TypeOf accentedStr Is Bitmap Then
            Return accentedStr
        End If

        If ForcedFilterString = False Then
            Return accentedStr
        Else
            If TypeOf accentedStr Is String = False Then
                Return accentedStr
            End If
        End If

        Dim isoEncoding As System.Text.Encoding
        isoEncoding = System.Text.Encoding.GetEncoding("ISO-8859-8")
        Dim raw() As Byte
        raw = isoEncoding.GetBytes(accentedStr)
        Return System.Text.Encoding.UTF8.GetString(raw)
    End Function


    ''' <summary>
    ''' Replaces MiaLista's contents with row miariga of the first table, keyed by column name. Any
    ''' source that is not a DataSet shows a message and leaves the list untouched. Collection keys
    ''' ignore case, so when two columns differ only in case, only the first is added.
    ''' </summary>
    Public Sub FillListWithDsRow(ByRef MiaLista As Collection, miods As Object, miariga As Integer)
        If TypeOf miods Is DataSet = False Then
            MsgBox("Foreach with collection works only with a dataset source.")
            Exit Sub
        End If

        Dim Dr As DataRow = miods.Tables(0).Rows(miariga)
        MiaLista.Clear()
        For Each Dc As DataColumn In miods.Tables(0).Columns
            If Not MiaLista.Contains(Dc.ColumnName) Then
                Dim valore = Dr(Dc)
                ' Nulls get a default from the start of the column's type name: Int16/Int32/Int64
                ' and Decimal give 0, DateTime gives 1/1/1800, and Char gives "". String columns
                ' stay Nothing because "STRING" contains no CHAR, and so do types such as Double
                ' or Boolean.
                If VarType(valore) = vbNull Then
                    valore = Nothing
                    If Mid(Dc.DataType.Name.ToUpper, 1, 3) = "INT" Then valore = 0
                    If Mid(Dc.DataType.Name.ToUpper, 1, 3) = "DEC" Then valore = 0
                    If Mid(Dc.DataType.Name.ToUpper, 1, 3) = "DAT" Then valore = #1/1/1800#
                    If InStr(Dc.DataType.Name.ToUpper, "CHAR") > 0 Then valore = ""
                Else
                    ' "BYT" covers both Byte[] and Byte. If reading the length or the conversion
                    ' throws, an image conversion is tried once more. If that also fails, the
                    ' original value is stored.
                    If Mid(Dc.DataType.Name.ToUpper, 1, 3) = "BYT" Then
                        Try
                            If valore.length = 8 Then
                                valore = "0x" & Replace(BitConverter.ToString(valore), "-", "")
                            Else
                                valore = InternalReflection.ConvertByteArrayToImage(valore)
                            End If
                        Catch
                            Try
                                valore = InternalReflection.ConvertByteArrayToImage(valore)
                            Catch
                            End Try
                        End Try
                    End If
                End If
                MiaLista.Add(valore, Dc.ColumnName)
            End If

        Next

    End Sub

    ''' <summary>
    ''' Copies from oggettoorig to oggettodest in one of three ways. For a DataSet into an
    ''' IBindingList, one new item is added per row of the first table, and each field listed in
    ''' that item's __Fields is filled from the column of the same name. When both objects have
    ''' __Fields, each field in the destination's list is read from the source, matched
    ''' case-insensitively, and fields the source lacks are skipped. Otherwise the parameter is
    ''' simply reassigned.
    ''' </summary>
    Public Sub Let_Value_Record(oggettodest, oggettoorig)
        If TypeOf oggettodest Is ComponentModel.IBindingList And TypeOf oggettoorig Is DataSet Then
            If Not (IsNothing(oggettoorig)) Then
                For Each dr As DataRow In DirectCast(oggettoorig, DataSet).Tables(0).Rows
                    Dim t = DirectCast(oggettodest, ComponentModel.IBindingList).AddNew()
                    If [Property].DynaAccessUtils.HasProperty(t, "__Fields") = True Then
                        For Each campo In Split([Property].DynaAccessUtils.GetProperty(t, "__Fields"), "|")
                            If [Property].DynaAccessUtils.HasProperty(t, campo) Then
                                ' A listed field with no column of that name makes dr.Item throw,
                                ' and the exception leaves this method.
                                Let_Value(t, campo, dr.Item(campo))
                            End If
                        Next
                    End If
                Next
            End If
        Else

            If [Property].DynaAccessUtils.HasProperty(oggettoorig, "__Fields") = True And [Property].DynaAccessUtils.HasProperty(oggettodest, "__Fields") = True Then
                For Each campo In Split([Property].DynaAccessUtils.GetProperty(oggettodest, "__Fields"), "|")
                    Dim xcampo = campo
                    If [Property].DynaAccessUtils.HasProperty(oggettoorig, xcampo) = False Then ' associa anche senza corrispondenza di maiuscole e minuscole
                        Dim trovato As Boolean = False
                        ' Reusing xcampo as the loop variable leaves it holding the source's own
                        ' spelling of the name, which the read below then uses.
                        For Each xcampo In [Property].DynaAccessUtils.GetPropertyNames(oggettoorig)
                            If UCase(xcampo) = UCase(campo) Then
                                trovato = True
                                Exit For
                            End If
                        Next
                        If trovato = False Then
                            Continue For
                        End If
                    End If

                    Dim valore

                    valore = [Property].DynaAccessUtils.GetProperty(oggettoorig, xcampo) ' per disinibire i tipi primitivi (es decimali) -  potrebbe introdurre problemi se oggettoorig ha un valore che è un oggetto ?!?

                    ' A Nothing source value is replaced by a default chosen from the property
                    ' type's name, e.g. a String property gets DEFAULT_STRING.
                    If IsNothing(valore) Then
                        Dim tipo = [Property].DynaAccessUtils.GetPropertyType(oggettoorig, xcampo)
                        valore = GetDefaultValueFromString(tipo.NAME)
                    End If
                    ' Each field is written separately, so a failing assignment is logged through
                    ' ConsWrite and the remaining fields are still copied.
                    Try
                        Let_Value(oggettodest, campo, valore)
                    Catch ex As Exception
                        ConsWrite(ex.Message.ToString, 0)
                    End Try
                Next
            Else
                oggettodest = oggettoorig
            End If
        End If


    End Sub

    ''' <summary>
    ''' Builds a one-table DataSet from a sequence of objects. The first element's __Fields list
    ''' gives the columns, and then every element adds one row with those fields. Columns added by
    ''' name alone are String columns, so values are stored as text. An empty sequence gives a table
    ''' with no columns and no rows.
    ''' </summary>
    Public Function GetDataSetFromRecordBinding(oggettoorig) As DataSet
        Dim retDs As New DataSet
        retDs.Tables.Add()
        For Each t In oggettoorig
            If [Property].DynaAccessUtils.HasProperty(t, "__Fields") = True Then
                For Each campo In Split([Property].DynaAccessUtils.GetProperty(t, "__Fields"), "|")
                    retDs.Tables(0).Columns.Add(campo)
                Next
            End If
            ' Only the first element defines the columns, so a later element that lists an extra
            ' field makes the Item assignment below throw.
            Exit For
        Next
        For Each t In oggettoorig
            retDs.Tables(0).Rows.Add()
            Dim i As Integer = retDs.Tables(0).Rows.Count - 1
            If [Property].DynaAccessUtils.HasProperty(t, "__Fields") = True Then
                For Each campo In Split([Property].DynaAccessUtils.GetProperty(t, "__Fields"), "|")
                    retDs.Tables(0).Rows(i).Item(campo) = [Property].DynaAccessUtils.GetProperty(t, campo)
                Next
            End If
        Next
        Return retDs
    End Function

    Public Function GetNewClassReturns() As ClsReflection.ClsReturns
        Return New ClsReflection.ClsReturns
    End Function


    ''' <summary>
    ''' Taking the lock keeps additions consistent with concurrent GetFromStack removals.
    ''' </summary>
    Public Sub PushStack(value As ClsReflection.ClsReturns)
        SyncLock Ritorni.SyncRoot
            Ritorni.Add(value)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Scans from the newest entry down, so of several entries with the same ID, the one pushed
    ''' last is returned and removed, and each entry can be taken only once. Returns Nothing when no
    ''' entry has that ID.
    ''' </summary>
    Public Function GetFromStack(quale As Integer)
        Dim findTrn As ClsReflection.ClsReturns
        Dim retValue = Nothing
        SyncLock Ritorni.SyncRoot
            For x As Integer = Ritorni.Count - 1 To 0 Step -1
                findTrn = Ritorni(x)
                If findTrn.ID = quale Then
                    retValue = findTrn.Value
                    Ritorni.Remove(findTrn)
                    Exit For
                End If
            Next
        End SyncLock
        Return retValue
    End Function

    ''' <summary>
    ''' Maps a type name case-insensitively to a default constant. Any other name, e.g. "Boolean",
    ''' gets an empty string.
    ''' </summary>
    Public Function GetDefaultValueFromString(tipo As String)
        Dim valreturn As Object = ""
        Select Case UCase(tipo)
            Case "STRING"
                valreturn = DEFAULT_STRING
            Case "DATE", "DATETIME"
                valreturn = DEFAULT_DATE
            Case "LONG", "INTEGER", "DECIMAL"
                valreturn = DEFAULT_NUMBER
        End Select
        Return valreturn
    End Function


    Public Function Confirm(messaggio As String) As Boolean
        ' Only the Yes button gives True.
        Confirm = IIf(MsgBox(messaggio, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "") = MsgBoxResult.Yes, True, False)
    End Function

#Region "Evaluation"

    Public ExprContext As ExpressionContext = New ExpressionContext()
    Public Dex As IDynamicExpression
    Public MyFormStub As Form = New Form

    Public Function Eval(expression As String) As Object
        ' Backslashes are doubled before compiling, e.g. C:\temp becomes C:\\temp, so they are not
        ' read as the start of escape sequences.
        expression = Replace(expression, "\", "\\")
        ' Empty text returns "" without compiling, while a compile or evaluation error shows a
        ' message and returns Nothing, so callers can tell the two cases apart.
        If expression = "" Then
            Return ""
        Else
            Try
                ' Each call compiles afresh against the shared context, so variables set through
                ' AddVariable are visible; Dex holds only the latest compiled expression.
                Dex = ExprContext.CompileDynamic(expression)
                Eval = Dex.Evaluate()
            Catch ex As Exception
                MsgBox(ex.Message.ToString)
                Return Nothing
            End Try
        End If
    End Function

    Public Sub SetCiloci()
        ' If DATEFORMAT starts with "d", formulas use "." for decimals and "," between arguments;
        ' otherwise "," for decimals and ";" between arguments, as "." also names members.
        If Mid(DATEFORMAT, 1, 1) = "d" Then
            'if decimal separator is a dot, then the function argument separator is a comma
            ExprContext.ParserOptions.DecimalSeparator = "."c
            ExprContext.ParserOptions.FunctionArgumentSeparator = ","c
        Else
            'if it's a comma, the argument separator is a semicolon
            ExprContext.ParserOptions.DecimalSeparator = ","c
            ExprContext.ParserOptions.FunctionArgumentSeparator = ";"c
        End If
        ' The parser is rebuilt so that the separators chosen above take effect for later
        ' compilations.
        ExprContext.ParserOptions.RecreateParser()

        ' Imported types let formulas call their shared members without a prefix, e.g. Sqrt(16)
        ' from Math or Len(text) from Strings.
        ExprContext.Imports.AddType(GetType(Math))
        ExprContext.Imports.AddType(GetType(Strings))
        ExprContext.Imports.AddType(GetType(Information))
        ExprContext.Imports.AddType(GetType(DateAndTime))
        ExprContext.Imports.AddType(GetType(Conversion))
        ExprContext.Imports.AddType(GetType(ControlChars))
        ExprContext.Imports.AddType(GetType(VBMath))
        ExprContext.Imports.AddType(GetType(Interaction))
        ExprContext.Imports.AddType(GetType(Convert))
        'add .NET environment object
        ExprContext.Imports.AddType(GetType(Environment))
    End Sub

    ''' <summary>
    ''' Questa function gestisce le variabili locali giacche flee non può interagire con le variabili del chiamante
    ''' </summary>
    Public Function AddVariable(VarName As String, Value As Object) As Boolean
        Dim retvalue As Boolean = True
        Try
            ' Setting the value by name lets later formulas read it as VarName; any exception from
            ' the context is reported as False rather than thrown.
            ExprContext.Variables(VarName) = Value
        Catch ex As Exception
            retvalue = False
        End Try
        Return retvalue
    End Function

    Public Function RemoveVariable(VarName As String) As Boolean
        Dim retvalue As Boolean = True
        Try
            ' Any exception from the removal is turned into a False result.
            ExprContext.Variables.Remove(VarName)
        Catch ex As Exception
            retvalue = False
        End Try
        Return retvalue
    End Function

#End Region

    Public Sub New()
        SetCiloci()
    End Sub

    ''' <summary>
    ''' Compares fname, ignoring case, with the Name of each open form and stops at the first match.
    ''' </summary>
    Public Function FormExists(fname As String) As Boolean
        Dim retvalue As Boolean = False
        For Each frm As Form In Application.OpenForms
            If UCase(fname) = UCase(frm.Name) Then
                retvalue = True
                Exit For
            End If
        Next
        Return retvalue
    End Function

    ''' <summary>
    ''' Nome is either a form name, which returns that open form, or "Form.Part", which returns what
    ''' FindControl finds for "Container_Part" on that form. For example, "Orders.Header" looks for
    ''' Container_Header on the open form Orders. Text after a second dot is ignored. Only when no
    ''' form matches is a warning shown and Nothing returned.
    ''' </summary>
    Public Function GetObjectContainer(Nome As String) As Object
        Dim retValue As Object = Nothing
        Dim parti() As String = Split(Nome, ".")
        For Each frm As Form In Application.OpenForms
            If UBound(parti) = 0 AndAlso UCase(Nome) = UCase(frm.Name) Then
                retValue = frm
                Return retValue
            End If
            If UCase(frm.Name) = UCase(parti(0)) Then
                retValue = FindControl(frm, "Container_" & parti(1))
                Return retValue
            End If
        Next
        If IsNothing(retValue) Then
            MsgBox("Warning: Object '" & Nome & "' not found.", MsgBoxStyle.Exclamation)
        End If
        Return retValue
    End Function
End Class

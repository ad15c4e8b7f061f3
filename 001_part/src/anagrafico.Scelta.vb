' Lets the user pick an entry from a lookup dialog and runs the database queries behind it. Scelta
' builds a search record holding the lookup kind and the search text, hands it to a modal
' selection form, and returns whatever the form leaves in its return value. AggiornaCursoreScelta
' reads that same record to choose and run a LIKE query on the shared DBDEMO connection, then
' pushes the rows into the "FormScelte.griglia" grid. __ISqlOperator1 runs a one-parameter scalar
' query and turns a missing result into a default for the requested type. Every query is wrapped
' in paired SetSQLState and RT_WaitForMyTurnTicketStacker/RT_TurnTicketStackerCompleted calls with
' argument 2, so any new query should keep both pairs.
Partial Public Class anagrafico

    Public StandardInput As String = ""
    Public sInDebug As Boolean = False
    Public GPString As String = "112114111118097"
    Public Shared InternalReflection As Object
    Public Shared InternalForm As Object
    Public Shared DBDEMO As Object

    Public Sub New()
        Dim i As Integer = 0
    End Sub

    ''' <summary>
    ''' The result comes only from aForm.Ritorno once the modal dialog closes, so the caller blocks
    ''' until the user finishes choosing.
    ''' </summary>
    Public Shared Function Scelta(ByVal quale As String, ByVal descrizione As String, ByVal Ricerca As String, ByVal Codice1 As Integer, ByVal Codice2 As Integer, Optional ByVal __SubroutineID As Integer = 8, Optional ByVal __TicketID As Integer = 0) As Object
        Dim Risultato As Object = Nothing
        Dim RecRicerca As New ___9RecRicerca
        RecRicerca.quale = quale
        RecRicerca.parametro = Ricerca

        Dim aForm As New _FormScelte6
        aForm.Scelta = Risultato
        aForm.quale = quale
        aForm.descrizione = descrizione
        aForm.Ricerca = Ricerca
        aForm.Codice1 = Codice1
        aForm.Codice2 = Codice2

        aForm.RecRicerca = RecRicerca

        ' The form is linked to the record only when the record exposes a "MyForms" property.
        If InternalReflection.HasProperty(RecRicerca, "MyForms") Then InternalReflection.AddFormToClass(RecRicerca, aForm)

        ' The name "parametro" and the record itself are both added under the same key
        ' "PARAMETRO", which ties the record's field to the form's parameter.
        aForm.MyFillNameCollection.Add("parametro", "PARAMETRO") 'Resolve Parameters
        aForm.MyFillCollection.Add(RecRicerca, "PARAMETRO") 'Resolve Parameters

        ' The form is registered with its "Scelte.frm" layout before being shown. ShowDialog must
        ' come after this call.
        InternalForm.NewForm("Scelte.frm", aForm, )

        aForm.ShowDialog()

        Risultato = aForm.Ritorno

        Return Risultato
    End Function

    ''' <summary>
    ''' Uses RecRicerca.quale to pick the table and RecRicerca.parametro as the filter. A quale that
    ''' matches neither case runs no query and leaves the grid as it is.
    ''' </summary>
    Public Shared Sub AggiornaCursoreScelta(ByVal RecRicerca As Object, ByVal Codice1 As Integer, ByVal Codice2 As Integer, Optional ByVal __SubroutineID As Integer = 9, Optional ByVal __TicketID As Integer = 0)
        Dim Par1 As String = RecRicerca.parametro
        ' Text with no wildcard becomes a contains-match: "Rossi" becomes "%Rossi%". Text the user
        ' already wrote with a % is left as typed, so "Ros%" stays a prefix match.
        If InStr(Par1, "%") = 0 Then
            Par1 = "%" & Par1 & "%"
        End If

        Select Case RecRicerca.quale
            Case "Anagrafico"

                InternalReflection.RT_WaitForMyTurnTicketStacker(2)
                InternalReflection.AutoCloseNewSql("DBDEMO")
                Dim nRecords0 As Integer = 0
                Dim ds0 As New DataSet
                Dim cmd0 As Object
                InternalReflection.SetSQLState(True)
                Try
                    Dim wasOpen As Boolean = True
                    If DBDEMO.State <> ConnectionState.Open Then
                        DBDEMO.Open()
                        wasOpen = False
                    End If
                    wasOpen = True
                    cmd0 = DBDEMO.CreateCommand
                    With cmd0
                        ' The filter and the sort both use the same "Cognome Nome" expression that
                        ' is returned as DesAnagrafico, so matching and ordering follow the text
                        ' shown to the user.
                        .CommandText = "select Codice, Cognome+ ' '+ Nome as DesAnagrafico from TabAnagrafica where Cognome+ ' '+ Nome like @Par1  order by Cognome+ ' '+ Nome"
                        .Connection = DBDEMO
                    End With

                    InternalReflection.Setinaddparameter(True)
                    InternalReflection.AddParameter(cmd0, "@Par1", Par1, "Microsoft")
                    InternalReflection.Setinaddparameter(False)
                    nRecords0 = InternalReflection.ExecuteQuery("DBDEMO", cmd0, ds0)

                    If Not wasOpen Then
                        DBDEMO.Close()
                    End If

                Catch ex As Exception
                    ' A failed query is reported to the user, and execution goes on. The grid is
                    ' then refreshed with whatever ds0 holds, which may be empty.
                    MsgBox(ex.Message.ToString)

                End Try
                InternalReflection.SetSQLState(False)
                InternalReflection.RT_TurnTicketStackerCompleted(2)
                ' The grid refresh comes after the turn is released, so it also runs when the
                ' query failed.
                InternalReflection.GetObjectContainer("FormScelte.griglia").RefreshDataSource(ds0)
            Case "TipoMovimenti"

                InternalReflection.RT_WaitForMyTurnTicketStacker(2)
                InternalReflection.AutoCloseNewSql("DBDEMO")
                Dim nRecords1 As Integer = 0
                Dim ds1 As New DataSet
                Dim cmd1 As Object
                InternalReflection.SetSQLState(True)
                Try
                    Dim wasOpen As Boolean = True
                    If DBDEMO.State <> ConnectionState.Open Then
                        DBDEMO.Open()
                        wasOpen = False
                    End If
                    wasOpen = True
                    cmd1 = DBDEMO.CreateCommand
                    With cmd1
                        .CommandText = "select CodiceMov, DesMovimento from TabTipoMovimenti where DesMovimento like @Par1  order by DesMovimento"
                        .Connection = DBDEMO
                    End With

                    InternalReflection.Setinaddparameter(True)
                    InternalReflection.AddParameter(cmd1, "@Par1", Par1, "Microsoft")
                    InternalReflection.Setinaddparameter(False)
                    nRecords1 = InternalReflection.ExecuteQuery("DBDEMO", cmd1, ds1)

                    If Not wasOpen Then
                        DBDEMO.Close()
                    End If

                Catch ex As Exception
                    MsgBox(ex.Message.ToString)

                End Try
                InternalReflection.SetSQLState(False)
                InternalReflection.RT_TurnTicketStackerCompleted(2)
                InternalReflection.GetObjectContainer("FormScelte.griglia").RefreshDataSource(ds1)
        End Select
    End Sub

    Public Shared Function __ISqlOperator1(ByVal __SqlType As String, ByVal __SqlInstr As String, ByVal ParamsValues As Object()) As Object
        Dim __SqlOperator1 As Object = Nothing

        InternalReflection.RT_WaitForMyTurnTicketStacker(2)
        InternalReflection.AutoCloseNewSql("DBDEMO")
        Dim nRecords As Integer = 0
        InternalReflection.SetSQLState(True)
        Try
            Dim wasOpen As Boolean = True
            If DBDEMO.State <> ConnectionState.Open Then
                DBDEMO.Open()
                wasOpen = False
            End If
            wasOpen = True
            Dim cmd As Object
            cmd = DBDEMO.CreateCommand
            With cmd
                .CommandText = __SqlInstr
                .Connection = DBDEMO
            End With

            InternalReflection.Setinaddparameter(True)
            ' Only ParamsValues(0) is used. An empty array raises inside the Try and ends as the
            ' default value.
            InternalReflection.AddParameter(cmd, "@Par1", ParamsValues(0), "Microsoft")
            InternalReflection.Setinaddparameter(False)
            __SqlOperator1 = InternalReflection.Get_Value(InternalReflection.ExecuteScalar("DBDEMO", cmd, nRecords))

            If Not wasOpen Then
                DBDEMO.Close()
            End If
        Catch ex As Exception

        End Try
        InternalReflection.SetSQLState(False)
        InternalReflection.RT_TurnTicketStackerCompleted(2)
        ' Type names are compared after UCase, so "integer" gives 0, "date" gives a fixed sentinel
        ' date and "string" gives "". "IMAGE" and any unknown type return Nothing.
        If VarType(__SqlOperator1) = VariantType.Null OrElse IsNothing(__SqlOperator1) Then
            Select Case UCase(__SqlType)
                Case "INTEGER", "DECIMAL"
                    __SqlOperator1 = 0
                Case "DATE", "DATETIME"
                    __SqlOperator1 = New Date(1800, 1, 1)
                Case "STRING"
                    __SqlOperator1 = ""
                Case "IMAGE"
                    __SqlOperator1 = Nothing
                Case Else
                    __SqlOperator1 = Nothing
            End Select
        End If

        Return __SqlOperator1
    End Function

End Class

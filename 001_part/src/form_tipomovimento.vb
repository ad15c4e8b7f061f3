' Supports the FormTipoMov form. Double-clicking a grid row loads that row's TabTipoMovimenti
' record into cTabTipoMovimenti, locks the code field and moves focus to the description.
' AggiornaGriglia reloads the grid from the table. The double-click handler nests ticket 2 inside
' ticket 1, with the query bracketed by SetSQLState calls.
Partial Public Class anagrafico
Partial Public Class _FormTipoMov4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' This setter serves as the grid's double-click handler. Element 0 of value is the sender and
    ''' element 1 is the event args.
    ''' </summary>
    Public Property GRIGLIA_CELLDOUBLECLICK()
        Get

        End Get
        Set(ByVal value)
            Dim sender As Object
            Dim e As Object
            Dim Risultato As Integer

            sender = value(0)
            e = value(1)
            InternalReflection.RT_WaitForMyTurnTicketStacker(1)


            ' A SelectedIndex of -1 means no row is selected. The empty Then branch then skips the
            ' query, and only ticket 1 is taken and released.
            If InternalReflection.GetObjectContainer("FormTipoMov.griglia").Get_SelectedIndex = -1 Then
            Else
                InternalReflection.RT_WaitForMyTurnTicketStacker(2)

                InternalReflection.AutoCloseNewSql("DBDEMO")

                Risultato = 0

                Dim wasOpen As Boolean
                ' Every exception from opening or querying is caught and shown in a message box,
                ' so SetSQLState(False) and the ticket 2 completion still run.
                InternalReflection.SetSQLState(True)

                Try
                    wasOpen = True
                    If DBDEMO.State <> ConnectionState.Open Then
                        DBDEMO.Open()
                        wasOpen = False
                    End If

                    wasOpen = True
                    Dim Com As Object
                    Com = DBDEMO.CreateCommand
                    Com.CommandText = "Select * From TabTipoMovimenti where CodiceMov= @Par1 "
                    Com.Connection = DBDEMO
                    InternalReflection.Setinaddparameter(True)
                    ' The key is the CodiceMov column of the selected grid row, read at the moment
                    ' of the double-click.
                    InternalReflection.AddParameter(Com, "@Par1", InternalReflection.GetObjectContainer("FormTipoMov.griglia").Get_SelectedItem("CodiceMov"), "Microsoft")
                    InternalReflection.Setinaddparameter(False)
                    Dim DbMyTab As New DataSet
                    RowsAffected = InternalReflection.ExecuteQuery("DBDEMO", Com, DbMyTab)

                    RowsAffected = 0
                    Risultato = 0
                    ' Only row 0 is copied into cTabTipoMovimenti. If no row matches, that record
                    ' keeps its previous contents, because nothing resets it here.
                    If DbMyTab.Tables(0).Rows.Count > 0 Then
                        RowsAffected = DbMyTab.Tables(0).Rows.Count
                        Risultato = DbMyTab.Tables(0).Rows.Count
                        InternalReflection.Let_Value_TableRow(cTabTipoMovimenti, DbMyTab.Tables(0), 0)
                    End If          'If DbMyTab.Tables(0).Rows.Count > 0 Then
                    If Not wasOpen Then
                        DBDEMO.Close()
                    End If
                Catch Err As Exception
                    MsgBox(Err.Message.ToString)
                End Try
                InternalReflection.SetSQLState(False)

                InternalReflection.RT_TurnTicketStackerCompleted(2)
                ' Runs after ticket 2 is completed, whether or not the query succeeded. The
                ' CodiceMov field is disabled so the loaded key cannot be edited, and focus moves
                ' to DesMovimento.
                InternalReflection.GetObjectContainer("FormTipoMov.CodiceMov").Enabled = False
                InternalReflection.GetObjectContainer("FormTipoMov.DesMovimento").FocusField()
            End If

            InternalReflection.RT_TurnTicketStackerCompleted(1)
        End Set
    End Property
    ''' <summary>
    ''' The query has no parameters, so an empty object array is passed. The DATASET result of
    ''' __ISqlOperator4 becomes the grid's data source, with rows sorted by DesMovimento.
    ''' </summary>
    Public Sub AggiornaGriglia(Optional ByVal __SubroutineID As Integer = 5, Optional ByVal __TicketID As Integer = 0)
        InternalReflection.GetObjectContainer("FormTipoMov.griglia").RefreshDataSource(__ISqlOperator4("DATASET", "Select CodiceMov, DesMovimento, TipoMov from TabTipoMovimenti order by DesMovimento", New Object() {}))                                                                                         'Fine Mettere il dataset in una griglia
    End Sub
End Class
End Class

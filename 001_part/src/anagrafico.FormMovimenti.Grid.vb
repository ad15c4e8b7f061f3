' Lets a user pick a movement from the grid and load it for editing, and refills that grid from
' the database. A double-click on a row runs three queries in turn on the DBDEMO connection. The
' first loads the movement whose Progressivo matches the selected row into cTabMovimenti. The
' second and third use that record's Codice and CodiceMov to fetch the linked person and movement
' type, then fill the two description fields. This order matters, because the later lookups read
' values the first query wrote. AggiornaGriglia supplies the grid rows, including the Progressivo
' column the handler reads.
Partial Public Class anagrafico

	Partial Public Class _FormMovimenti5
		Inherits System.Windows.Forms.Form

		''' <summary>
		''' Late-bound record of the selected movement, filled from the first query. Its Codice and
		''' CodiceMov drive the two later lookups, and its DesAnagrafico and DesMovimento are
		''' written afterwards.
		''' </summary>
		Public cTabMovimenti As Object

		''' <summary>
		''' This setter serves as the double-click handler. The value holds the sender at index 0
		''' and the event args at index 1, and the getter always returns Nothing.
		''' </summary>
		Public Property GRIGLIA_CELLDOUBLECLICK() As Object
			Get
				Dim _ReturnValue = Nothing

				Return _ReturnValue
			End Get
			Set(ByVal value As Object)
				Dim sender = value(0)
				Dim e = value(1)
				Dim Sub_ReturnCode As Integer
				Dim WFMT_ReturnCode As Integer
				Dim WFMT_ReturnCodeB As Integer
				Dim WFMTcTabAna As Globals_anagrafico.___1gTabAnagrafica
				Dim WFMTcTabTipoMov As Globals_anagrafico.___2gTabTipoMovimenti
				Dim WFMTcSQLCmd
				Dim WFMTcDataSet As DataSet
				Dim WFMTcSQLCmdA
				Dim WFMTcDataSetA As DataSet
				Dim WFMTcSQLCmdB
				Dim WFMTcDataSetB As DataSet

				' Ticket 1 brackets the whole handler and is completed at the end whether or not a
				' row is selected, so each wait on 1 has a matching completion.
				Call InternalReflection.RT_WaitForMyTurnTicketStacker(1)

				' A SelectedIndex of -1 means no row is selected, so nothing is queried and only
				' ticket 1 is released.
				If InternalReflection.GetObjectContainer("FormMovimenti.griglia").Get_SelectedIndex = -1 Then
				Else
					' Each of the three queries is wrapped by waiting on ticket 2 and
					' SetSQLState(True) before it, and by SetSQLState(False) and completing ticket
					' 2 after it.
					Call InternalReflection.RT_WaitForMyTurnTicketStacker(2)
					Call InternalReflection.AutoCloseNewSql("DBDEMO")
					Sub_ReturnCode = 0
					Call InternalReflection.SetSQLState(True)
					Try
						Dim connState As Boolean

						connState = True

						If DBDEMO.State <> ConnectionState.Open Then
							DBDEMO.Open()
							connState = False
						End If
						connState = True
						WFMTcSQLCmd = DBDEMO.CreateCommand
						WFMTcSQLCmd.CommandText = "Select * From TabMovimenti where Progressivo= @Par1 "
						WFMTcSQLCmd.Connection = DBDEMO
						Call InternalReflection.Setinaddparameter(True)
						' The parameter value is read from the Progressivo column of the selected
						' grid item.
						Call InternalReflection.AddParameter(WFMTcSQLCmd, "@Par1", InternalReflection.GetObjectContainer("FormMovimenti.griglia").Get_SelectedItem("Progressivo"), "Microsoft")
						Call InternalReflection.Setinaddparameter(False)
						WFMTcDataSet = New DataSet
						RowsAffected = InternalReflection.ExecuteQuery("DBDEMO", WFMTcSQLCmd, WFMTcDataSet)
						'--- rtb ---
						RowsAffected = 0
						'--- endif ---
						Sub_ReturnCode = 0
						' With no match, cTabMovimenti is left as it was, so the later lookups run
						' on its earlier Codice and CodiceMov. With several matches, only row 0 is
						' copied.
						If WFMTcDataSet.Tables(0).Rows.Count > 0 Then
							'--- rtb ---
							RowsAffected = WFMTcDataSet.Tables(0).Rows.Count
							'--- endif ---
							Sub_ReturnCode = WFMTcDataSet.Tables(0).Rows.Count
							Call InternalReflection.Let_Value_TableRow(cTabMovimenti, WFMTcDataSet.Tables(0), 0)
						End If
						If Not connState Then
							DBDEMO.Close()
						End If
					Catch ex As Exception
						' The error is shown and swallowed, and execution carries on to the state
						' reset and ticket completion, so those stay paired even after a failure.
						MsgBox(ex.Message.ToString)
					End Try
					Call InternalReflection.SetSQLState(False)
					Call InternalReflection.RT_TurnTicketStackerCompleted(2)

					' A fresh instance for each double-click, so person data from an earlier
					' selection cannot carry over into this one.
					WFMTcTabAna = New Globals_anagrafico.___1gTabAnagrafica
					'--- dbi endif ---
					Call InternalReflection.RT_WaitForMyTurnTicketStacker(2)
					Call InternalReflection.AutoCloseNewSql("DBDEMO")
					WFMT_ReturnCode = 0
					Call InternalReflection.SetSQLState(True)
					Try
						Dim connState As Boolean

						connState = True

						If DBDEMO.State <> ConnectionState.Open Then
							DBDEMO.Open()
							connState = False
						End If
						connState = True
						WFMTcSQLCmdA = DBDEMO.CreateCommand
						WFMTcSQLCmdA.CommandText = "Select * From TabAnagrafica where Codice= @Par1 "
						WFMTcSQLCmdA.Connection = DBDEMO
						Call InternalReflection.Setinaddparameter(True)
						' Codice is read late-bound from the movement that the first query loaded.
						Call InternalReflection.AddParameter(WFMTcSQLCmdA, "@Par1", cTabMovimenti.Codice, "Microsoft")
						Call InternalReflection.Setinaddparameter(False)
						WFMTcDataSetA = New DataSet
						RowsAffected = InternalReflection.ExecuteQuery("DBDEMO", WFMTcSQLCmdA, WFMTcDataSetA)
						'--- rtb ---
						RowsAffected = 0
						'--- endif ---
						WFMT_ReturnCode = 0
						If WFMTcDataSetA.Tables(0).Rows.Count > 0 Then
							'--- rtb ---
							RowsAffected = WFMTcDataSetA.Tables(0).Rows.Count
							'--- endif ---
							WFMT_ReturnCode = WFMTcDataSetA.Tables(0).Rows.Count
							Call InternalReflection.Let_Value_TableRow(WFMTcTabAna, WFMTcDataSetA.Tables(0), 0)
						End If
						If Not connState Then
							DBDEMO.Close()
						End If
					Catch ex As Exception
						MsgBox(ex.Message.ToString)
					End Try
					Call InternalReflection.SetSQLState(False)
					Call InternalReflection.RT_TurnTicketStackerCompleted(2)
					' Surname comes first, separated by one space; for example, Cognome "Rossi"
					' and Nome "Mario" give "Rossi Mario".
					cTabMovimenti.DesAnagrafico = WFMTcTabAna.Cognome & " " & WFMTcTabAna.Nome
					' A fresh instance, like the person record, so an earlier movement type's
					' description is not reused.
					WFMTcTabTipoMov = New Globals_anagrafico.___2gTabTipoMovimenti
					'--- dbi endif ---
					Call InternalReflection.RT_WaitForMyTurnTicketStacker(2)
					Call InternalReflection.AutoCloseNewSql("DBDEMO")
					WFMT_ReturnCodeB = 0
					Call InternalReflection.SetSQLState(True)
					Try
						Dim connState As Boolean

						connState = True

						If DBDEMO.State <> ConnectionState.Open Then
							DBDEMO.Open()
							connState = False
						End If
						connState = True
						WFMTcSQLCmdB = DBDEMO.CreateCommand
						WFMTcSQLCmdB.CommandText = "Select * From TabTipoMovimenti where CodiceMov= @Par1 "
						WFMTcSQLCmdB.Connection = DBDEMO
						Call InternalReflection.Setinaddparameter(True)
						Call InternalReflection.AddParameter(WFMTcSQLCmdB, "@Par1", cTabMovimenti.CodiceMov, "Microsoft")
						Call InternalReflection.Setinaddparameter(False)
						WFMTcDataSetB = New DataSet
						RowsAffected = InternalReflection.ExecuteQuery("DBDEMO", WFMTcSQLCmdB, WFMTcDataSetB)
						'--- rtb ---
						RowsAffected = 0
						'--- endif ---
						WFMT_ReturnCodeB = 0
						If WFMTcDataSetB.Tables(0).Rows.Count > 0 Then
							'--- rtb ---
							RowsAffected = WFMTcDataSetB.Tables(0).Rows.Count
							'--- endif ---
							WFMT_ReturnCodeB = WFMTcDataSetB.Tables(0).Rows.Count
							Call InternalReflection.Let_Value_TableRow(WFMTcTabTipoMov, WFMTcDataSetB.Tables(0), 0)
						End If
						If Not connState Then
							DBDEMO.Close()
						End If
					Catch ex As Exception
						MsgBox(ex.Message.ToString)
					End Try
					Call InternalReflection.SetSQLState(False)
					Call InternalReflection.RT_TurnTicketStackerCompleted(2)
					' Copies the type description from the record loaded by the third query.
					cTabMovimenti.DesMovimento = WFMTcTabTipoMov.DesMovimento
					' Focus moves to the Codice field only after all three lookups have run.
					Call InternalReflection.GetObjectContainer("FormMovimenti.Codice").FocusField()
					'--- dbi endif ---
				End If

				Call InternalReflection.RT_TurnTicketStackerCompleted(1)

			End Set
		End Property

		''' <summary>
		''' Both joins are INNER, so movements that lack a matching person or movement type do not
		''' appear in the grid. The selected columns include Progressivo, which the double-click
		''' handler uses as its lookup key.
		''' </summary>
		Public Sub AggiornaGriglia(Optional ByVal __SubroutineID As Integer = 7, Optional ByVal __TicketID As Integer = Nothing)
			' ### wfm:AggiornaGriglia ###
			Call InternalReflection.GetObjectContainer("FormMovimenti.griglia").RefreshDataSource(__ISqlOperator5("DATASET", "SELECT TabMovimenti.Progressivo, TabMovimenti.DataMov, " & "TabMovimenti.CodiceMov, TabAnagrafica.Cognome, TabAnagrafica.Nome " & "FROM( TabMovimenti INNER JOIN TabTipoMovimenti ON " & "TabMovimenti.CodiceMov= TabTipoMovimenti.CodiceMov) " & "INNER JOIN TabAnagrafica ON " & "TabMovimenti.Codice= TabAnagrafica.Codice", New Object() {}))
		End Sub

	End Class

End Class

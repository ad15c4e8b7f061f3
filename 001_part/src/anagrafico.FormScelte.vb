' A pick-list form and its search record: on load, and whenever the filter field is left,
' AggiornaCursoreScelta runs with RecRicerca, Codice1 and Codice2. A grid double-click branches on
' RecRicerca.quale, reads the matching row from DBDEMO, copies it into a new record object stored
' in Ritorno, and closes the form. Property setters act as event handlers, and paired ticket calls
' wrap the handler and its database work. ___9RecRicerca holds quale and parametro, and each
' assignment refreshes the forms listed in MyForms.
Partial Public Class anagrafico

	Partial Public Class _FormScelte6
		Inherits System.Windows.Forms.Form

		''' <summary>
		''' The constructor points this at the form itself.
		''' </summary>
		Public MyParent As Object
		Public MyFillCollection As New Collection
		Public MyFillNameCollection As New Collection
		Public MyThreadsToKill As New Collection
		''' <summary>
		''' Each tick raises the form to the top and disables the timer, so it fires once until
		''' re-enabled.
		''' </summary>
		Public __MyTimer As New System.Windows.Forms.Timer
		Public Scelta As Object
		Public quale As Object
		Public descrizione As Object
		Public Ricerca As Object
		Public Codice1 As Integer
		Public Codice2 As Integer
		Public RecRicerca As Object
		''' <summary>
		''' Receives the record built in GRIGLIA_CELLDOUBLECLICK; if the query finds no row or
		''' fails, it is still assigned, holding only its constructor state.
		''' </summary>
		Public Ritorno As Object
		Public Sub __MyInterval()
			Me.TopMost = True
			Me.__MyTimer.Enabled = False
			Me.BringToFront()
			Application.DoEvents()
		End Sub
		Public Sub New()
			MyParent = Me
			Me.Name = "FormScelte"
			' One second, in milliseconds.
			Me.__MyTimer.Interval = 1000
			AddHandler __MyTimer.Tick, AddressOf __MyInterval
		End Sub

		Private Sub FormScelte_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
			AggiornaCursoreScelta(RecRicerca, Codice1, Codice2)
		End Sub

		''' <summary>
		''' Leaving the filter field refills the grid from the filter typed.
		''' </summary>
		Public Property PARAMETRO_LEAVE() As Object
			Get
			End Get
			Set(ByVal value As Object)
				' Ticket 1 brackets the whole refresh, so the wait and completion calls must stay
				' paired.
				InternalReflection.RT_WaitForMyTurnTicketStacker(1)
				AggiornaCursoreScelta(RecRicerca, Codice1, Codice2)
				InternalReflection.RT_TurnTicketStackerCompleted(1)
			End Set
		End Property

		Public Property GRIGLIA_CELLDOUBLECLICK() As Object
			Get
			End Get
			Set(ByVal value As Object)
				' The setter is used as an event handler: value carries sender at index 0 and the
				' event args at index 1, and the getter returns Nothing.
				Dim sender As Object = value(0)
				Dim e As Object = value(1)


				InternalReflection.RT_WaitForMyTurnTicketStacker(1)

				' Any other quale value leaves Ritorno unchanged, but the form is still closed
				' below.
				Select Case RecRicerca.quale

						'####################################################
					Case "Anagrafico"
						Dim rec1 As New ___1gTabAnagrafica

						Dim cmd1 As Object
						Dim passedRowsAffected As Integer


						InternalReflection.RT_WaitForMyTurnTicketStacker(2)
						InternalReflection.AutoCloseNewSql("DBDEMO")
						'======================================================

						passedRowsAffected = 0

						' Reset to False after the Try, which runs even on error because the Catch
						' swallows the exception.
						InternalReflection.SetSQLState(True)

						Try
							Dim wasOpen As Boolean = True
							If DBDEMO.State <> ConnectionState.Open Then
								DBDEMO.Open()
								wasOpen = False
							End If

							'=============================================================================
							Dim keepOpen As Boolean = True
							cmd1 = DBDEMO.CreateCommand
							' DesAnagrafico joins surname and name with one space, e.g. Cognome
							' "A" and Nome "B" give "A B"; @Par1 is the Codice of the selected
							' grid row.
							cmd1.CommandText = "Select *, Cognome+ ' '+ Nome as DesAnagrafico From TabAnagrafica Where Codice= @Par1 "
							cmd1.Connection = DBDEMO

							InternalReflection.Setinaddparameter(True)

							InternalReflection.AddParameter(cmd1, "@Par1", InternalReflection.GetObjectContainer("FormScelte.griglia").Get_SelectedItem("Codice"), "Microsoft")
							InternalReflection.Setinaddparameter(False)

							Dim rsTabAnagrafica As New DataSet()

							RowsAffected = InternalReflection.ExecuteQuery("DBDEMO", cmd1, rsTabAnagrafica)


							' The count returned by ExecuteQuery is discarded; RowsAffected ends
							' as the result's row count, or 0 when empty.
							RowsAffected = 0

							passedRowsAffected = 0
							If rsTabAnagrafica.Tables(0).Rows.Count > 0 Then
								RowsAffected = rsTabAnagrafica.Tables(0).Rows.Count
								passedRowsAffected = rsTabAnagrafica.Tables(0).Rows.Count

								' Only row 0 is copied into rec1, so extra matching rows are
								' ignored.
								InternalReflection.Let_Value_TableRow(rec1, rsTabAnagrafica.Tables(0), 0)
							End If

							If keepOpen = False Then DBDEMO.Close()
							'============================================================================

							'=================================================


						Catch ex As Exception   'errore trappola


							' The error is only shown, then flow continues to release ticket 2 and
							' return rec1.
							MsgBox(ex.Message.ToString)
						End Try

						InternalReflection.SetSQLState(False)
						InternalReflection.RT_TurnTicketStackerCompleted(2)
						'======================================================

						Ritorno = rec1

						'####################################################
					Case "TipoMovimenti"
						' Same flow as the Anagrafico branch, keyed on the grid's CodiceMov
						' column.
						Dim rec1 As New ___2gTabTipoMovimenti

						Dim cmd1 As Object
						Dim passedRowsAffected As Integer


						InternalReflection.RT_WaitForMyTurnTicketStacker(2)
						InternalReflection.AutoCloseNewSql("DBDEMO")
						'======================================================

						passedRowsAffected = 0

						InternalReflection.SetSQLState(True)

						Try
							Dim wasOpen As Boolean = True
							If DBDEMO.State <> ConnectionState.Open Then
								DBDEMO.Open()
								wasOpen = False
							End If

							'=============================================================================
							Dim keepOpen As Boolean = True
							cmd1 = DBDEMO.CreateCommand
							cmd1.CommandText = "Select * From TabTipoMovimenti Where CodiceMov= @Par1 "
							cmd1.Connection = DBDEMO

							InternalReflection.Setinaddparameter(True)

							InternalReflection.AddParameter(cmd1, "@Par1", InternalReflection.GetObjectContainer("FormScelte.griglia").Get_SelectedItem("CodiceMov"), "Microsoft")
							InternalReflection.Setinaddparameter(False)

							Dim rsTabTipoMovimenti As New DataSet()

							RowsAffected = InternalReflection.ExecuteQuery("DBDEMO", cmd1, rsTabTipoMovimenti)


							RowsAffected = 0

							passedRowsAffected = 0
							If rsTabTipoMovimenti.Tables(0).Rows.Count > 0 Then
								RowsAffected = rsTabTipoMovimenti.Tables(0).Rows.Count
								passedRowsAffected = rsTabTipoMovimenti.Tables(0).Rows.Count

								InternalReflection.Let_Value_TableRow(rec1, rsTabTipoMovimenti.Tables(0), 0)
							End If

							If keepOpen = False Then DBDEMO.Close()
							'============================================================================

							'=================================================


						Catch ex As Exception   'errore trappola


							MsgBox(ex.Message.ToString)
						End Try

						InternalReflection.SetSQLState(False)
						InternalReflection.RT_TurnTicketStackerCompleted(2)
						'======================================================


						Ritorno = rec1
				End Select

				' Closing happens after either branch, before ticket 1 is released.
				InternalReflection.GetObjectContainer("FormScelte").Close()
				InternalReflection.RT_TurnTicketStackerCompleted(1)
			End Set
		End Property

	End Class

	Public Class ___9RecRicerca
		Public MyForms As New Collection
		Public _Default_quale As String = ""
		Public _Default_parametro As String = ""
		Private _quale As String
		Private _parametro As String
		''' <summary>
		''' Pipe-separated names of the two record properties.
		''' </summary>
		Public __Fields As String = "quale|parametro"

		Public Property quale() As String
			Get
				Return _quale
			End Get
			Set(ByVal Value As String)
				_quale = Value
				' Every assignment triggers a refresh of the forms registered in MyForms, even
				' when the value is unchanged.
				gInternalReflection.RefreshFromClass(MyForms)
			End Set
		End Property
		Public Property parametro() As String
			Get
				Return _parametro
			End Get
			Set(ByVal Value As String)
				_parametro = Value
				gInternalReflection.RefreshFromClass(MyForms)
			End Set
		End Property

		Public Sub Initialize()
			_quale = _Default_quale
			_parametro = _Default_parametro
			' Unlike the setters, this checks gInternalReflection for Nothing, so construction
			' works before it exists.
			If Not IsNothing(gInternalReflection) Then gInternalReflection.RefreshFromClass(MyForms)
		End Sub
		Public Sub New()
			' Starting values are the _Default fields, both empty strings unless changed before
			' Initialize runs again.
			Initialize()
		End Sub
		Public Sub InitClever()

		End Sub
		Public Function RecordName() As String
			' Gives the fixed name "RecRicerca", not the class name.
			RecordName = "RecRicerca"
		End Function
	End Class

End Class

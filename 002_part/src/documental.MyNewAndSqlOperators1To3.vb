Imports Microsoft.Win32

Partial Public Class documental

	Public StandardInput As String = ""
#If DEBUG Then
	Public sInDebug As Boolean = True
#Else
	Public sInDebug As Boolean = False
#End If
	Public GPString As String = "112114111118097"

	Public Sub New()

		Dim iError As Integer = 0

	End Sub

	''' <summary>
	''' The getter always returns Nothing. Setting any value loads the INI plug-in into cINI and
	''' ignores the value itself.
	''' </summary>
	Public Property MyNew As Object
		Get

		End Get
		Set(ByVal Value As Object)

			Try

				cINI = InternalReflection.RefLoadAssemblyExt("PlugIns\INIPlugIn.dll", "INIPlugIn.IINIPlugIn")

			Catch e As Exception

				' A failed load only shows the message, and cINI keeps its previous value.
				MsgBox(e.Message.ToString)

			End Try

		End Set
	End Property

	''' <summary>
	''' Inserts a new empty row at __at_row, then calls InitClever on the list. Any exception is
	''' ignored, so the caller gets no sign that the row was not added.
	''' </summary>
	Public Shared Sub __AddRowRecDocumenti20(ByVal __RecDocumenti As Object, ByVal __at_row As Integer)

		Try

			__RecDocumenti.Insert(__at_row, New ___20RecDocumenti)

			__RecDocumenti.InitClever()

		Catch e As Exception

		End Try

	End Sub

	''' <summary>
	''' Same as __AddRowRecDocumenti20, using ___27ArrDocumenti rows.
	''' </summary>
	Public Shared Sub __AddRowArrDocumenti27(ByVal __ArrDocumenti As Object, ByVal __at_row As Integer)

		Try

			__ArrDocumenti.Insert(__at_row, New ___27ArrDocumenti)

			__ArrDocumenti.InitClever()

		Catch e As Exception

		End Try

	End Sub


	'Bloccare omonimia tra una variabile locale e una parametrica.
#Region "__ISqlOperator1"
	''' <summary>
	''' Runs __SqlInstr with no parameters bound; ParamsValues is never read.
	''' </summary>
	Public Shared Function __ISqlOperator1(ByVal __SqlType As String, ByVal __SqlInstr As String, ByVal ParamsValues As Object()) As Object

		Dim _Return As Object = Nothing

		InternalReflection.RT_WaitForMyTurnTicketStacker(2)

		InternalReflection.AutoCloseNewSql("DB")

		Dim iError As Integer = 0

		' The SQL state is set for the command and cleared after the Try, even when the command
		' throws.
		InternalReflection.SetSQLState(True)

		' Exceptions are shown and not rethrown, so _Return keeps whatever it held, usually Nothing,
		' and gets the default below.
		Try

			Dim ConnectionIsOpen As Boolean = True

			If DB.State <> ConnectionState.Open Then

				DB.Open()

				ConnectionIsOpen = False

			End If


			ConnectionIsOpen = True

			Dim CommandSql As Object = DB.CreateCommand

			CommandSql.CommandText = __SqlInstr
			CommandSql.Connection = DB

			'attenzione cominciare da 0 secondo VB ma da 1 secondo SqlANet
			'le parametriche peratione non venivano assegnate ai campi - non metteva il nome del campo metteva campo1 campo2 etc...
			'P.S. Controllo più veloce che "FOR NEXT"
			InternalReflection.SetInAddparameter(True)

			InternalReflection.SetInAddparameter(False)


			iError = InternalReflection.ExecuteQuery("DB", CommandSql, _Return)


			If Not ConnectionIsOpen Then

				DB.Close()

			End If


		Catch ex As Exception

			MsgBox(ex.Message.ToString)

		End Try

		InternalReflection.SetSQLState(False)

		InternalReflection.RT_TurnTicketStackerCompleted(2)

		' An empty result, a DBNull, or a command that threw all end up here, and become a typed
		' default instead, so numeric, date and string callers never get Nothing.
		If VarType(_Return) = VariantType.Null OrElse IsNothing(_Return) Then

			' The type name is upper-cased first, so any casing matches; "IMAGE" and unknown names
			' give Nothing.
			Select Case UCase(__SqlType)

				Case "INTEGER", "DECIMAL"

					_Return = 0

				Case "DATE", "DATETIME"

					' 1 January 1800 means "no date", so callers should compare against it rather
					' than test for Nothing.
					_Return = New DateTime(1800, 01, 01)

				Case "STRING"

					_Return = ""

				Case "IMAGE"

					_Return = Nothing

				Case Else

					_Return = Nothing

			End Select
		End If

		Return _Return


	End Function

	'Bloccare omonimia tra una variabile locale e una parametrica.
#End Region

#Region "__ISqlOperator2"
	''' <summary>
	''' Same flow as __ISqlOperator1, but it returns one scalar value.
	''' </summary>
	Public Shared Function __ISqlOperator2(ByVal __SqlType As String, ByVal __SqlInstr As String, ByVal ParamsValues As Object()) As Object

		Dim _Return As Object = Nothing

		InternalReflection.RT_WaitForMyTurnTicketStacker(2)

		InternalReflection.AutoCloseNewSql("DB")

		Dim iError As Integer = 0

		InternalReflection.SetSQLState(True)

		Try

			Dim ConnectionIsOpen As Boolean = True

			If DB.State <> ConnectionState.Open Then

				DB.Open()

				ConnectionIsOpen = False

			End If


			ConnectionIsOpen = True

			Dim CommandSql As Object = DB.CreateCommand

			CommandSql.CommandText = __SqlInstr
			CommandSql.Connection = DB

			'attenzione cominciare da 0 secondo VB ma da 1 secondo SqlANet
			'le parametriche peratione non venivano assegnate ai campi - non metteva il nome del campo metteva campo1 campo2 etc...
			'P.S. Controllo più veloce che "FOR NEXT"
			InternalReflection.SetInAddparameter(True)

			InternalReflection.SetInAddparameter(False)

			_Return = InternalReflection.Get_Value(InternalReflection.ExecuteScalar("DB", CommandSql, iError))

			If Not ConnectionIsOpen Then

				DB.Close()

			End If


		Catch ex As Exception

			MsgBox(ex.Message.ToString)

		End Try

		InternalReflection.SetSQLState(False)

		InternalReflection.RT_TurnTicketStackerCompleted(2)

		If VarType(_Return) = VariantType.Null OrElse IsNothing(_Return) Then

			Select Case UCase(__SqlType)

				Case "INTEGER", "DECIMAL"

					_Return = 0

				Case "DATE", "DATETIME"

					_Return = New DateTime(1800, 01, 01)

				Case "STRING"

					_Return = ""

				Case "IMAGE"

					_Return = Nothing

				Case Else

					_Return = Nothing

			End Select
		End If

		Return _Return


	End Function
#End Region

#Region "__ISqlOperator3"
	''' <summary>
	''' Same flow as __ISqlOperator1, with one bound parameter.
	''' </summary>
	Public Shared Function __ISqlOperator3(ByVal __SqlType As String, ByVal __SqlInstr As String, ByVal ParamsValues As Object()) As Object

		Dim _Return As Object = Nothing

		InternalReflection.RT_WaitForMyTurnTicketStacker(2)

		InternalReflection.AutoCloseNewSql("DB")

		Dim iError As Integer = 0

		InternalReflection.SetSQLState(True)

		Try

			Dim ConnectionIsOpen As Boolean = True

			If DB.State <> ConnectionState.Open Then

				DB.Open()

				ConnectionIsOpen = False

			End If


			ConnectionIsOpen = True

			Dim CommandSql As Object = DB.CreateCommand

			CommandSql.CommandText = __SqlInstr
			CommandSql.Connection = DB

			'attenzione cominciare da 0 secondo VB ma da 1 secondo SqlANet
			'le parametriche peratione non venivano assegnate ai campi - non metteva il nome del campo metteva campo1 campo2 etc...
			'P.S. Controllo più veloce che "FOR NEXT"
			InternalReflection.SetInAddparameter(True)

			' Only ParamsValues(0) is bound, as @Par1, so the array must hold at least one element
			' or the default is returned.
			InternalReflection.AddParameter(CommandSql, "@Par1", ParamsValues(0), "Microsoft")

			InternalReflection.SetInAddparameter(False)

			iError = InternalReflection.ExecuteQuery("DB", CommandSql, _Return)

			If Not ConnectionIsOpen Then

				DB.Close()

			End If



		Catch ex As Exception

			MsgBox(ex.Message.ToString)

		End Try

		InternalReflection.SetSQLState(False)

		InternalReflection.RT_TurnTicketStackerCompleted(2)

		If VarType(_Return) = VariantType.Null OrElse IsNothing(_Return) Then

			Select Case UCase(__SqlType)

				Case "INTEGER", "DECIMAL"

					_Return = 0

				Case "DATE", "DATETIME"

					_Return = New DateTime(1800, 01, 01)

				Case "STRING"

					_Return = ""

				Case "IMAGE"

					_Return = Nothing

				Case Else

					_Return = Nothing

			End Select
		End If

		Return _Return

	End Function
#End Region

End Class

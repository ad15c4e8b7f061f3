' Holds a parameterized scalar query helper, two record classes and the desktop and logon forms.
' The query helper waits for ticket stacker slot 2, opens DB when needed, binds one parameter,
' runs InternalReflection.ExecuteQuery and swaps a null result for a default chosen by type name.
' Each record property setter stores its value and then calls gInternalReflection.RefreshFromClass
' on the record's MyForms collection. When the desktop is first shown it calls ShowLogon. Both
' forms try to abort the items in MyThreadsToKill when closing, and both read the shared
' chiuditutto flag to decide whether closing ends the application.
Partial Public Class documental

    Public Shared Function __ISqlOperator10( _
    ByVal __SqlType As String, _
    ByVal __SqlInstr As String, _
    ByVal ParamsValues() As Object) As Object

        Dim vResult As Object = Nothing
        ' This wait is paired with RT_TurnTicketStackerCompleted(2) after the Try block, so calls
        ' that use slot 2 run one at a time.
        Call InternalReflection.RT_WaitForMyTurnTicketStacker(2)

        Call InternalReflection.AutoCloseNewSql("DB")
        Dim _Errore As Integer = 0

        Call InternalReflection.SetSQLState(True) 'this do for signaling other operators that the operator ExecuteQuery is used

        Try

            Dim Wasopen As Boolean = True

            If DB.State <> System.Data.ConnectionState.Open Then
                DB.Open()
                Wasopen = False
            End If

            ' Because Wasopen is forced to True, the Close after the query is never reached, so a
            ' connection opened here stays open for later calls.
            Wasopen = True 'DIREI CHE E' APERTA, PER COMODO

            Dim Command
            Command = DB.CreateCommand

            Command.CommandText = __SqlInstr
            Command.Connection = DB

            Call InternalReflection.Setinaddparameter(True)
            ' Only the first value is bound. An empty array throws here, the error is shown, and the
            ' caller gets the type default.
            Call InternalReflection.AddParameter(Command, "@Par1", ParamsValues(0), "Microsoft")

            Call InternalReflection.Setinaddparameter(False)

            _Errore = InternalReflection.ExecuteQuery("DB", Command, vResult)

            If Wasopen = False Then DB.Close() 'close connection
        Catch ex As Exception
            MsgBox(ex.Message.ToString)
        End Try
        ' The Catch shows every error and does not rethrow, so this line always runs and the SQL state set to True
        ' above is always cleared, even when the query throws.
        Call InternalReflection.SetSQLState(False)
        Call InternalReflection.RT_TurnTicketStackerCompleted(2)

        ' VarType vbNull catches a database null and IsNothing catches Nothing. UCase makes the
        ' type match case-insensitive, so a null result with type "date" becomes 1 January 1800. A
        ' result that is not null is returned unchanged.
        If VarType(vResult) = vbNull OrElse IsNothing(vResult) Then

            Select Case UCase(__SqlType)

                Case "INTEGER"
                    vResult = 0

                Case "DECIMAL"
                    vResult = 0

                Case "DATE"
                    vResult = New Date(1800, 1, 1)

                Case "DATETIME"
                    vResult = New Date(1800, 1, 1)

                Case "STRING"
                    vResult = ""

                ' IMAGE and unrecognized type names both leave the result as Nothing.
                Case "IMAGE"
                    vResult = Nothing

                Case Else
                    vResult = Nothing
            End Select
        End If

        Return vResult

    End Function

    ''' <summary>
    ''' A record with one property, CopiaIn. It starts at _Default_CopiaIn, "Temp", and any form in
    ''' MyForms is refreshed when the property changes.
    ''' </summary>
    Public Class ___22RecInp

        Public MyForms As New Collection

        'STANDARD PROPERTIES

        Public _Default_CopiaIn As String = "Temp"
        Private _CopiaIn As String


        Public Property CopiaIn() As String
            Get
                CopiaIn = _CopiaIn
            End Get


            Set(ByVal Value As String)

                _CopiaIn = Value

                Call gInternalReflection.RefreshFromClass(MyForms)

            End Set


        End Property

        Public Sub Initialize()

            ' Initialize writes the backing field, not the property, so the setter's refresh does
            ' not run here and the form refresh happens once, in the guarded call below.
            _CopiaIn = _Default_CopiaIn


            ' The guard lets the constructor finish while gInternalReflection is Nothing. The
            ' field still gets its default.
            If Not IsNothing(gInternalReflection) Then

                Call gInternalReflection.RefreshFromClass(MyForms)

            End If

        End Sub


        'STANDARD VARIABLES
        Public __Fields As String = "CopiaIn"


        Public Sub New()
            Call Me.Initialize()
        End Sub

        Public Overloads Sub InitClever()

        End Sub

        ''' <summary>
        ''' Returns the record name without the numeric prefix of the class name.
        ''' </summary>
        Public Function RecordName() As String
            RecordName = "RecInp"
        End Function

    End Class

    Public Class _MyDesktop1
        Inherits System.Windows.Forms.Form
        Public MyParent As Object
        Public MyFillCollection As New Collection
        Public MyFillNameCollection As New Collection


        Public MyThreadsToKill As New Collection

        Public __MyTimer As New Timer
        ''' <summary>
        ''' Disabling the timer on its first tick makes each enable produce one tick, 1000 ms later,
        ''' which sets TopMost and raises the form.
        ''' </summary>
        Public Sub __MyInterval()

            Me.TopMost = True
            Me.__MyTimer.Enabled = False
            Me.BringToFront()
            System.Windows.Forms.Application.DoEvents()

        End Sub

        Public Sub New()
            MyBase.New()
            Me.MyParent = Me
            Me.Name = "MyDesktop"
            Me.__MyTimer.Interval = 1000
            AddHandler Me.__MyTimer.Tick, AddressOf __MyInterval
        End Sub

        ''' <summary>
        ''' Each item is aborted late-bound, and its exception is swallowed so that one failing item
        ''' does not stop the rest of the loop.
        ''' </summary>
        Private Sub Auto_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
            Dim uThread As Object
            For Each uThread In Me.MyThreadsToKill
                Try
                    uThread.Abort()
                Catch ex As Exception

                End Try

            Next
        End Sub


        Private Sub MyDesktop_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

            ' Once chiuditutto is True, closing goes ahead without asking for confirmation again.
            If chiuditutto = True Then
                Exit Sub
            End If

            If documental.InternalReflection.Confirm("Confermi chiusura applicazione") Then

                chiuditutto = True
                documental.InternalReflection.ApplicationTerminate()

            Else
                ' When the user declines, cancelling the close keeps the desktop, and so the
                ' application, open.
                e.Cancel = True
            End If

        End Sub

        Private Sub MyDesktop_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
            Me.Text = Versione
            ' ShowLogon is called from Shown, so the logon starts only after the desktop has been
            ' displayed.
            Call documental.ShowLogon("", 1, 0) '<---doppie sessioni

        End Sub

    End Class

    ''' <summary>
    ''' A record with two properties, iUtente and iPassword, both defaulting to empty strings.
    ''' </summary>
    Public Class ___8RecUtenti
        Public MyForms As New Collection

        Public _Default_iUtente As String = ""
        Public _Default_iPassword As String = ""

        Private _iUtente As String


        Private _iPassword As String


        Public Property iUtente() As String
            Get
                iUtente = _iUtente
            End Get


            Set(ByVal Value As String)

                _iUtente = Value

                ' Every set refreshes the forms, so setting both properties refreshes them twice.
                Call gInternalReflection.RefreshFromClass(MyForms)

            End Set


        End Property

        Public Property iPassword() As String
            Get
                iPassword = _iPassword
            End Get


            Set(ByVal Value As String)

                _iPassword = Value

                Call gInternalReflection.RefreshFromClass(MyForms)

            End Set


        End Property

        Public Sub Initialize()

            _iUtente = _Default_iUtente
            _iPassword = _Default_iPassword


            If Not IsNothing(gInternalReflection) Then

                Call gInternalReflection.RefreshFromClass(MyForms)

            End If

        End Sub


        'STANDARD VARIABLES
        Public __Fields As String = "iUtente|iPassword"


        Public Sub New()
            Call Me.Initialize()
        End Sub


        Public Overloads Sub InitClever()

        End Sub

        Public Function RecordName() As String
            RecordName = "RecUtenti"
        End Function
    End Class

    Partial Public Class _FormLogon2
        Inherits System.Windows.Forms.Form

        Public MyParent As Object
        Public MyFillCollection As New Collection
        Public MyFillNameCollection As New Collection


        Public MyThreadsToKill As New Collection

        Public __MyTimer As New Timer
        ''' <summary>
        ''' Declared without a type, so it holds any Object.
        ''' </summary>
        Public UtenteProposto


        Public Sub __MyInterval()

            Me.TopMost = True
            Me.__MyTimer.Enabled = False
            Me.BringToFront()
            System.Windows.Forms.Application.DoEvents()

        End Sub

        Public Sub New()
            MyBase.New()
            Me.MyParent = Me
            Me.Name = "FormLogon"
            Me.__MyTimer.Interval = 1000
            AddHandler Me.__MyTimer.Tick, AddressOf __MyInterval
        End Sub

        Private Sub Auto_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
            Dim uThread As Object
            For Each uThread In Me.MyThreadsToKill
                Try
                    uThread.Abort()
                Catch ex As Exception

                End Try

            Next
        End Sub


        ''' <summary>
        ''' Unlike the desktop, the logon asks for no confirmation: if chiuditutto is already True,
        ''' closing it terminates the application.
        ''' </summary>
        Private Sub FormLogon_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
            If chiuditutto = True Then
                Call documental.InternalReflection.ApplicationTerminate()
            End If
        End Sub

        ''' <summary>
        ''' The getter always returns Nothing. Assigning the property runs the Escape-key action
        ''' instead of storing a value.
        ''' </summary>
        Public Property FORMLOGON_ESCKEY()
            Get
                Return Nothing
            End Get

            Set(ByVal Value)
                ' The assigned value must be indexable, with the sender at index 0 and the event
                ' arguments at index 1.
                Dim oSender As Object = Value(0)
                Dim e As Object = Value(1)

                Call InternalReflection.RT_WaitForMyTurnTicketStacker(1)

                ' The close is done through the container named "FormLogon", between the slot 1
                ' wait and its matching completion call.
                Call InternalReflection.GetObjectContainer("FormLogon").Close()

                Call InternalReflection.RT_TurnTicketStackerCompleted(1)
            End Set

        End Property

    End Class

End Class

' Holds module-wide settings plus three record classes, each with one shared instance in
' gTabAnagrafica, gTabTipoMovimenti and gTabMovimenti. Each record keeps its values in private
' backing fields, with a matching public _Default_ field for every property and a __Fields string
' listing the property names. Assigning any property stores the value and then calls
' RefreshFromClass on the late-bound gInternalReflection object, passing the record's MyForms
' collection. Initialize copies every default into the backing fields in one pass and refreshes
' only when gInternalReflection is set. Because the setters skip that check, gInternalReflection
' must be assigned before any property is set.
Imports System


Module Globals_anagrafico
    Public InDebug As Boolean = False
    Public Name As String = "anagrafico.dll"
    ''' <summary>
    ''' Declared As Object, so RefreshFromClass is resolved by late binding at run time. If the
    ''' object has no matching method, the call fails at run time rather than at compile time. While
    ''' this is Nothing, every property setter below throws, but Initialize does not.
    ''' </summary>
    Public gInternalReflection As Object
    Public chiuditutto As Boolean = True
    Public RowsAffected As Integer
    ''' <summary>
    ''' There is no constructor here, unlike the two classes below. Its backing fields keep their
    ''' type defaults (Nothing, False, the zero Date) until Initialize is called.
    ''' </summary>
    Public Class ___1gTabAnagrafica
        ''' <summary>
        ''' Passed unchanged to every RefreshFromClass call. Nothing in this class adds items to it.
        ''' </summary>
        Public MyForms As New Collection
        ''' <summary>
        ''' None of these defaults has an initializer. Initialize without first assigning them
        ''' resets strings to Nothing, DataNasc to the zero Date and Valido to False.
        ''' </summary>
        Public _Default_Codice As String
        Public _Default_Cognome As String
        Public _Default_Nome As String
        Public _Default_DesAnagrafico As String
        Public _Default_DataNasc As Date
        Public _Default_Indirizzo As String
        Public _Default_Telefono As String
        Public _Default_Appunti As String
        Public _Default_Valido As Boolean
        Private _Codice As String
        Private _Cognome As String
        Private _Nome As String
        Private _DesAnagrafico As String
        Private _DataNasc As Date
        Private _Indirizzo As String
        Private _Telefono As String
        Private _Appunti As String
        Private _Valido As Boolean

        ''' <summary>
        ''' Pipe-separated property names in the same order as the declarations and the assignments
        ''' in Initialize. Keep it in step when adding or renaming a property.
        ''' </summary>
        Public __Fields As String = "Codice|Cognome|Nome|DesAnagrafico|DataNasc|Indirizzo|Telefono|Appunti|Valido"

        Public Property Codice() As String
            Get
                Return _Codice
            End Get
            Set(ByVal Value As String)
                ' The field is written before the refresh, so RefreshFromClass already sees the
                ' new value. If the refresh throws, the new value has still been stored.
                _Codice = Value
                gInternalReflection.RefreshFromClass(MyForms)
            End Set
        End Property
        Public Property Cognome() As String
            Get
                Return _Cognome
            End Get
            Set(ByVal Value As String)
                _Cognome = Value
                gInternalReflection.RefreshFromClass(MyForms)
            End Set
        End Property
        Public Property Nome() As String
            Get
                Return _Nome
            End Get
            Set(ByVal Value As String)
                _Nome = Value
                gInternalReflection.RefreshFromClass(MyForms)
            End Set
        End Property
        Public Property DesAnagrafico() As String
            Get
                Return _DesAnagrafico
            End Get
            Set(ByVal Value As String)
                _DesAnagrafico = Value
                gInternalReflection.RefreshFromClass(MyForms)
            End Set
        End Property
        Public Property DataNasc() As Date
            Get
                Return _DataNasc
            End Get
            Set(ByVal Value As Date)
                _DataNasc = Value
                gInternalReflection.RefreshFromClass(MyForms)
            End Set
        End Property
        Public Property Indirizzo() As String
            Get
                Return _Indirizzo
            End Get
            Set(ByVal Value As String)
                _Indirizzo = Value
                gInternalReflection.RefreshFromClass(MyForms)
            End Set
        End Property
        Public Property Telefono() As String
            Get
                Return _Telefono
            End Get
            Set(ByVal Value As String)
                _Telefono = Value
                gInternalReflection.RefreshFromClass(MyForms)
            End Set
        End Property
        Public Property Appunti() As String
            Get
                Return _Appunti
            End Get
            Set(ByVal Value As String)
                _Appunti = Value
                gInternalReflection.RefreshFromClass(MyForms)
            End Set
        End Property
        Public Property Valido() As Boolean
            Get
                Return _Valido
            End Get
            Set(ByVal Value As Boolean)
                _Valido = Value
                gInternalReflection.RefreshFromClass(MyForms)
            End Set
        End Property

        ''' <summary>
        ''' Writes the backing fields directly instead of going through the properties. A reset
        ''' therefore triggers one refresh instead of nine, and it works even before
        ''' gInternalReflection exists.
        ''' </summary>
        Public Sub Initialize()
            _Codice = _Default_Codice
            _Cognome = _Default_Cognome
            _Nome = _Default_Nome
            _DesAnagrafico = _Default_DesAnagrafico
            _DataNasc = _Default_DataNasc
            _Indirizzo = _Default_Indirizzo
            _Telefono = _Default_Telefono
            _Appunti = _Default_Appunti
            _Valido = _Default_Valido
            If Not IsNothing(gInternalReflection) Then gInternalReflection.RefreshFromClass(MyForms)
        End Sub
        Public Sub InitClever()

        End Sub
        ''' <summary>
        ''' Returns the name of the module field that holds the shared instance, as a fixed string.
        ''' It stays the same whatever the instance's contents.
        ''' </summary>
        Public Function RecordName() As String
            RecordName = "gTabAnagrafica"
        End Function
    End Class
    ''' <summary>
    ''' Created when the module initializes. Because this class has no constructor calling
    ''' Initialize, the instance starts with unset fields.
    ''' </summary>
    Public gTabAnagrafica As New ___1gTabAnagrafica
    Public Class ___2gTabTipoMovimenti
        Public MyForms As New Microsoft.VisualBasic.Collection
        ''' <summary>
        ''' These defaults are empty strings, so after Initialize the fields hold "" rather than
        ''' Nothing.
        ''' </summary>
        Public _Default_CodiceMov As String = ""
        Public _Default_DesMovimento As String = ""
        Public _Default_TipoMov As String = ""
        Private _CodiceMov As String
        Private _DesMovimento As String
        Private _TipoMov As String


        ''' <summary>
        ''' Same convention as the other records: names in declaration order, separated by pipes.
        ''' </summary>
        Public __Fields As String = "CodiceMov|DesMovimento|TipoMov"

        Public Property CodiceMov() As String
            Get
                Return _CodiceMov
            End Get
            Set(ByVal Value As String)
                _CodiceMov = Value
                gInternalReflection.RefreshFromClass(MyForms)
            End Set
        End Property
        Public Property DesMovimento() As String
            Get
                Return _DesMovimento
            End Get
            Set(ByVal Value As String)
                _DesMovimento = Value
                gInternalReflection.RefreshFromClass(MyForms)
            End Set
        End Property
        Public Property TipoMov() As String
            Get
                Return _TipoMov
            End Get
            Set(ByVal Value As String)
                _TipoMov = Value
                gInternalReflection.RefreshFromClass(MyForms)
            End Set
        End Property

        Public Sub Initialize()
            _CodiceMov = _Default_CodiceMov
            _DesMovimento = _Default_DesMovimento
            _TipoMov = _Default_TipoMov
            If Not IsNothing(gInternalReflection) Then gInternalReflection.RefreshFromClass(MyForms)
        End Sub
        ''' <summary>
        ''' Field initializers run before this body, so Initialize copies the "" defaults. If
        ''' gInternalReflection is still Nothing at this point, the guarded refresh is simply
        ''' skipped.
        ''' </summary>
        Public Sub New()
            Initialize()
        End Sub
        Public Sub InitClever()

        End Sub
        Public Function RecordName() As String
            RecordName = "gTabTipoMovimenti"
        End Function
    End Class
    ''' <summary>
    ''' Unlike gTabAnagrafica, this instance is already reset to its defaults when it is created.
    ''' </summary>
    Public gTabTipoMovimenti As New ___2gTabTipoMovimenti
    Public Class ___3gTabMovimenti
        Public MyForms As New Microsoft.VisualBasic.Collection
        Public _Default_ID As Integer = 0
        Public _Default_Progressivo As Integer = 0
        Public _Default_Codice As String = ""
        Public _Default_DesAnagrafico As String = ""
        ''' <summary>
        ''' Today is evaluated once, when the instance is built. For the shared gTabMovimenti this
        ''' is the day the module was initialized. A later Initialize reuses that stored date, so a
        ''' program started one day and reset the next still gets the earlier day.
        ''' </summary>
        Public _Default_DataMov As Date = Today
        Public _Default_NumRiga As Integer = 0
        Public _Default_CodiceMov As String = ""
        Public _Default_DesMovimento As String = ""
        ''' <summary>
        ''' The quantity is held as text, so no numeric parsing or validation happens in this class.
        ''' </summary>
        Public _Default_Qta As String = ""
        Public _Default_Appunti As String = ""
        Private _ID As Integer
        Private _Progressivo As Integer
        Private _Codice As String
        Private _DesAnagrafico As String
        Private _DataMov As Date
        Private _NumRiga As Integer
        Private _CodiceMov As String
        Private _DesMovimento As String
        Private _Qta As String
        Private _Appunti As String


        ''' <summary>
        ''' Ten names, matching the ten properties and the ten assignments in Initialize.
        ''' </summary>
        Public __Fields As String = "ID|Progressivo|Codice|DesAnagrafico|DataMov|NumRiga|CodiceMov|DesMovimento|Qta|Appunti"

        Public Property ID() As Integer
            Get
                Return _ID
            End Get
            Set(ByVal Value As Integer)
                ' Stores first and refreshes second, like every other setter, and needs
                ' gInternalReflection to be non-Nothing.
                _ID = Value
                gInternalReflection.RefreshFromClass(MyForms)
            End Set
        End Property
        Public Property Progressivo() As Integer
            Get
                Return _Progressivo
            End Get
            Set(ByVal Value As Integer)
                _Progressivo = Value
                gInternalReflection.RefreshFromClass(MyForms)
            End Set
        End Property
        Public Property Codice() As String
            Get
                Return _Codice
            End Get
            Set(ByVal Value As String)
                _Codice = Value
                gInternalReflection.RefreshFromClass(MyForms)
            End Set
        End Property
        Public Property DesAnagrafico() As String
            Get
                Return _DesAnagrafico
            End Get
            Set(ByVal Value As String)
                _DesAnagrafico = Value
                gInternalReflection.RefreshFromClass(MyForms)
            End Set
        End Property
        Public Property DataMov() As Date
            Get
                Return _DataMov
            End Get
            Set(ByVal Value As Date)
                _DataMov = Value
                gInternalReflection.RefreshFromClass(MyForms)
            End Set
        End Property
        Public Property NumRiga() As Integer
            Get
                Return _NumRiga
            End Get
            Set(ByVal Value As Integer)
                _NumRiga = Value
                gInternalReflection.RefreshFromClass(MyForms)
            End Set
        End Property
        Public Property CodiceMov() As String
            Get
                Return _CodiceMov
            End Get
            Set(ByVal Value As String)
                _CodiceMov = Value
                gInternalReflection.RefreshFromClass(MyForms)
            End Set
        End Property
        Public Property DesMovimento() As String
            Get
                Return _DesMovimento
            End Get
            Set(ByVal Value As String)
                _DesMovimento = Value
                gInternalReflection.RefreshFromClass(MyForms)
            End Set
        End Property
        Public Property Qta() As String
            Get
                Return _Qta
            End Get
            Set(ByVal Value As String)
                _Qta = Value
                gInternalReflection.RefreshFromClass(MyForms)
            End Set
        End Property
        Public Property Appunti() As String
            Get
                Return _Appunti
            End Get
            Set(ByVal Value As String)
                _Appunti = Value
                gInternalReflection.RefreshFromClass(MyForms)
            End Set
        End Property

        Public Sub Initialize()
            _ID = _Default_ID
            _Progressivo = _Default_Progressivo
            _Codice = _Default_Codice
            _DesAnagrafico = _Default_DesAnagrafico
            ' Uses the captured _Default_DataMov, not the current day at the time of the call.
            _DataMov = _Default_DataMov
            _NumRiga = _Default_NumRiga
            _CodiceMov = _Default_CodiceMov
            _DesMovimento = _Default_DesMovimento
            _Qta = _Default_Qta
            _Appunti = _Default_Appunti
            ' Same guard as the other Initialize methods: a reset performed before
            ' gInternalReflection is assigned changes the fields without refreshing.
            If Not IsNothing(gInternalReflection) Then gInternalReflection.RefreshFromClass(MyForms)
        End Sub
        ''' <summary>
        ''' Field initializers, including the Today capture, have already run before Initialize is
        ''' called here.
        ''' </summary>
        Public Sub New()
            Initialize()
        End Sub
        Public Sub InitClever()

        End Sub
        ''' <summary>
        ''' Matches the name of the module field declared just below.
        ''' </summary>
        Public Function RecordName() As String
            RecordName = "gTabMovimenti"
        End Function
    End Class
    ''' <summary>
    ''' Built at module initialization, so its default movement date is that moment's Today.
    ''' </summary>
    Public gTabMovimenti As New ___3gTabMovimenti
End Module

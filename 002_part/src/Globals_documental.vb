' Holds one in-memory record object for each of five tables, plus one for configuration settings,
' as module-wide instances that other code reads and writes through properties. Each record class
' pairs public _Default_ fields with private backing fields. Initialize copies the defaults into
' the backing fields, and the constructors, where a class has one, fill the defaults and then call
' Initialize. Every property setter stores the value and then passes the record's MyForms
' collection to gInternalReflection.RefreshFromClass, so any single change asks the linked forms
' to refresh. The __Fields string names the properties with "|" between them, and RecordName gives
' each record's fixed name.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports VB = Microsoft.VisualBasic

''' <summary>
''' Members of a Module are shared, so every field here is a single program-wide instance. The
''' record objects at the bottom are created when the module's fields are first initialised.
''' </summary>
Module Globals_documental
    Public Name As String = "documental.dll"
    Public Versione As String = "EazyDocument v. 1.0"
    Public InDebug As Boolean = False
    'user defined types, MUST be in a BAS module
    'tabella "Anagrafica"
    Public Class ___1TabAnagrafica
        ''' <summary>
        ''' This class has no constructor. MyForms and __Fields are created with the record, and
        ''' DataNasc starts at 1 January 1800, the applications' empty date (SQL Server takes no
        ''' earlier date); the other _Default_ fields keep their type defaults (Nothing for strings,
        ''' 0 for ID) until a caller sets them, and Initialize only runs when a caller invokes it.
        ''' </summary>
        Public MyForms As New Collection 'dynamic linkage to the form that uses this record
        ''' <summary>
        ''' The _Default_ fields are public so callers can change what Initialize restores. A
        ''' changed default affects nothing until the next Initialize call, and the current property
        ''' values stay as they are.
        ''' </summary>
        Public _Default_ID As Integer
        Public _Default_PersFisica As String
        Public _Default_PartIVA As String
        Public _Default_CodFisc As String
        Public _Default_RagioneSociale As String
        Public _Default_Cognome As String
        Public _Default_Nome As String
        Public _Default_Sex As String
        Public _Default_DataNasc As Date = #1/1/1800#
        Public _Default_Indirizzo As String
        Public _Default_Cap As String
        Public _Default_Paese As String
        Public _Default_Citta As String
        Public _Default_Tel1 As String
        Public _Default_Tel2 As String
        Public _Default_TelCell As String
        Public _Default_Fax As String
        Public _Default_EMail As String
        Public _Default_EMailPEC As String
        Public _Default_Annotazioni As String
        ''' <summary>
        ''' Backing fields. The Get accessors read them directly and Initialize writes them
        ''' directly, so a reset does not go through the setters and their one refresh per field.
        ''' </summary>
        Private _ID As Integer
        Private _PersFisica As String
        Private _PartIVA As String
        Private _CodFisc As String
        Private _RagioneSociale As String
        Private _Cognome As String
        Private _Nome As String
        Private _Sex As String
        Private _DataNasc As Date = #1/1/1800#
        Private _Indirizzo As String
        Private _Cap As String
        Private _Paese As String
        Private _Citta As String
        Private _Tel1 As String
        Private _Tel2 As String
        Private _TelCell As String
        Private _Fax As String
        Private _EMail As String
        Private _EMailPEC As String
        Private _Annotazioni As String
        ''' <summary>
        ''' The property names in declaration order, separated by "|".
        ''' </summary>
        Public __Fields As String = "ID|PersFisica|PartIVA|CodFisc|RagioneSociale|Cognome|Nome|Sex|DataNasc|Indirizzo|Cap|Paese|Citta|Tel1|Tel2|TelCell|Fax|EMail|EMailPEC|Annotazioni" 'the list of edit or combo fields on a tableform in the form |-separated
        'properties... you can use one-liners
        Property ID() As Integer
            Get
                ID = _ID
            End Get
            Set(ByVal nVal As Integer)
                ' The value is stored before the refresh, so a form that reads the record during
                ' RefreshFromClass sees the new value. There is no check for an unchanged value,
                ' so assigning the same ID again still triggers a refresh. Unlike Initialize, the
                ' setters call gInternalReflection without a Nothing check, so it must be assigned
                ' before any property is set.
                _ID = nVal
                gInternalReflection.RefreshFromClass(Me.MyForms) 'dynamically ask to forms or modules to refresh
            End Set
        End Property
        Property PersFisica() As String
            Get
                PersFisica = _PersFisica
            End Get
            Set(ByVal nVal As String)
                _PersFisica = nVal
                gInternalReflection.RefreshFromClass(Me.MyForms)
            End Set
        End Property
        Property PartIVA() As String
            Get
                PartIVA = _PartIVA
            End Get
            Set(ByVal nVal As String)
                _PartIVA = nVal
                gInternalReflection.RefreshFromClass(Me.MyForms)
            End Set
        End Property
        Property CodFisc() As String
            Get
                CodFisc = _CodFisc
            End Get
            Set(ByVal nVal As String)
                _CodFisc = nVal
                gInternalReflection.RefreshFromClass(Me.MyForms)
            End Set
        End Property
        Property RagioneSociale() As String
            Get
                RagioneSociale = _RagioneSociale
            End Get
            Set(ByVal nVal As String)
                _RagioneSociale = nVal
                gInternalReflection.RefreshFromClass(Me.MyForms)
            End Set
        End Property
        Property Cognome() As String
            Get
                Cognome = _Cognome
            End Get
            Set(ByVal nVal As String)
                _Cognome = nVal
                gInternalReflection.RefreshFromClass(Me.MyForms)
            End Set
        End Property
        Property Nome() As String
            Get
                Nome = _Nome
            End Get
            Set(ByVal nVal As String)
                _Nome = nVal
                gInternalReflection.RefreshFromClass(Me.MyForms)
            End Set
        End Property
        Property Sex() As String
            Get
                Sex = _Sex
            End Get
            Set(ByVal nVal As String)
                _Sex = nVal
                gInternalReflection.RefreshFromClass(Me.MyForms)
            End Set
        End Property
        Property DataNasc() As Date
            Get
                DataNasc = _DataNasc
            End Get
            Set(ByVal nVal As Date)
                _DataNasc = nVal
                gInternalReflection.RefreshFromClass(Me.MyForms)
            End Set
        End Property
        Property Indirizzo() As String
            Get
                Indirizzo = _Indirizzo
            End Get
            Set(ByVal nVal As String)
                _Indirizzo = nVal
                gInternalReflection.RefreshFromClass(Me.MyForms)
            End Set
        End Property
        Property Cap() As String
            Get
                Cap = _Cap
            End Get
            Set(ByVal nVal As String)
                _Cap = nVal
                gInternalReflection.RefreshFromClass(Me.MyForms)
            End Set
        End Property
        Property Paese() As String
            Get
                Paese = _Paese
            End Get
            Set(ByVal nVal As String)
                _Paese = nVal
                gInternalReflection.RefreshFromClass(Me.MyForms)
            End Set
        End Property
        Property Citta() As String
            Get
                Citta = _Citta
            End Get
            Set(ByVal nVal As String)
                _Citta = nVal
                gInternalReflection.RefreshFromClass(Me.MyForms)
            End Set
        End Property
        Property Tel1() As String
            Get
                Tel1 = _Tel1
            End Get
            Set(ByVal nVal As String)
                _Tel1 = nVal
                gInternalReflection.RefreshFromClass(Me.MyForms)
            End Set
        End Property
        Property Tel2() As String
            Get
                Tel2 = _Tel2
            End Get
            Set(ByVal nVal As String)
                _Tel2 = nVal
                gInternalReflection.RefreshFromClass(Me.MyForms)
            End Set
        End Property
        Property TelCell() As String
            Get
                TelCell = _TelCell
            End Get
            Set(ByVal nVal As String)
                _TelCell = nVal
                gInternalReflection.RefreshFromClass(Me.MyForms)
            End Set
        End Property
        Property Fax() As String
            Get
                Fax = _Fax
            End Get
            Set(ByVal nVal As String)
                _Fax = nVal
                gInternalReflection.RefreshFromClass(Me.MyForms)
            End Set
        End Property
        Property EMail() As String
            Get
                EMail = _EMail
            End Get
            Set(ByVal nVal As String)
                _EMail = nVal
                gInternalReflection.RefreshFromClass(Me.MyForms)
            End Set
        End Property
        Property EMailPEC() As String
            Get
                EMailPEC = _EMailPEC
            End Get
            Set(ByVal nVal As String)
                _EMailPEC = nVal
                gInternalReflection.RefreshFromClass(Me.MyForms)
            End Set
        End Property
        Property Annotazioni() As String
            Get
                Annotazioni = _Annotazioni
            End Get
            Set(ByVal nVal As String)
                _Annotazioni = nVal
                gInternalReflection.RefreshFromClass(Me.MyForms)
            End Set
        End Property
        ''' <summary>
        ''' Writes the backing fields straight from the defaults instead of through the properties,
        ''' so the linked forms get one refresh for the whole record rather than twenty. Example:
        ''' after Cognome = "A" with _Default_Cognome never assigned, Initialize makes Cognome
        ''' Nothing again and refreshes once. MyForms itself is left untouched.
        ''' </summary>
        Public Sub Initialize()
            _ID = _Default_ID
            _PersFisica = _Default_PersFisica
            _PartIVA = _Default_PartIVA
            _CodFisc = _Default_CodFisc
            _RagioneSociale = _Default_RagioneSociale
            _Cognome = _Default_Cognome
            _Nome = _Default_Nome
            _Sex = _Default_Sex
            _DataNasc = _Default_DataNasc
            _Indirizzo = _Default_Indirizzo
            _Cap = _Default_Cap
            _Paese = _Default_Paese
            _Citta = _Default_Citta
            _Tel1 = _Default_Tel1
            _Tel2 = _Default_Tel2
            _TelCell = _Default_TelCell
            _Fax = _Default_Fax
            _EMail = _Default_EMail
            _EMailPEC = _Default_EMailPEC
            _Annotazioni = _Default_Annotazioni
            ' Guarded because Initialize can run before any refresh target exists. The
            ' constructors of the other record classes call it during module start-up, while
            ' gInternalReflection is still Nothing. Here the guard lets a caller reset the record
            ' at that stage without an error.
            If Not IsNothing(gInternalReflection) Then
                gInternalReflection.RefreshFromClass(Me.MyForms)
            End If
        End Sub
        Public Sub InitClever()
        End Sub
        ''' <summary>
        ''' Returns a fixed string that matches the module field holding the instance
        ''' (TabAnagrafica) and the class name without its ___1 prefix.
        ''' </summary>
        Public Function RecordName() As String
            RecordName = "TabAnagrafica"
        End Function
    End Class
    'tabella "Documenti"
    Public Class ___2TabDocumenti
        ''' <summary>
        ''' Declared without New. The constructor creates it, so MyForms is not Nothing on an
        ''' instance built with New.
        ''' </summary>
        Public MyForms As Collection 'dynamic linkage to the form that uses this record
        Public _Default_ID As Integer
        Public _Default_Titolo As String
        Public _Default_PercorsoOriginale As String
        Public _Default_IDUtente As String
        ''' <summary>
        ''' Kept as a String, unlike the Date fields in TabAnagrafica and TabBlocchi. Its default is
        ''' therefore the empty string, and setting it performs no date conversion.
        ''' </summary>
        Public _Default_DataUltimaMod As String
        Public _Default_Annotazioni As String
        Public _Default_IDAnagrafico As Integer
        Public _Default_IDCategoria As Integer
        Private _ID As Integer
        Private _Titolo As String
        Private _PercorsoOriginale As String
        Private _IDUtente As String
        Private _DataUltimaMod As String
        Private _Annotazioni As String
        Private _IDAnagrafico As Integer
        Private _IDCategoria As Integer
        ''' <summary>
        ''' Filled by the constructor rather than at declaration. Its entries must keep the same
        ''' spelling and order as the properties below, so update it whenever a property is added or
        ''' renamed.
        ''' </summary>
        Public __Fields As String 'the list of edit or combo fields on a tableform in the form | separated
        'properties... you can use one-liners
        Property ID() As Integer
            Get
                ID = _ID
            End Get
            Set(ByVal nVal As Integer)
                _ID = nVal
                gInternalReflection.RefreshFromClass(Me.MyForms) 'dynamically ask to forms or modules to refresh
            End Set
        End Property
        Property Titolo() As String
            Get
                Titolo = _Titolo
            End Get
            Set(ByVal nVal As String)
                _Titolo = nVal
                gInternalReflection.RefreshFromClass(Me.MyForms)
            End Set
        End Property
        Property PercorsoOriginale() As String
            Get
                PercorsoOriginale = _PercorsoOriginale
            End Get
            Set(ByVal nVal As String)
                _PercorsoOriginale = nVal
                gInternalReflection.RefreshFromClass(Me.MyForms)
            End Set
        End Property
        Property IDUtente() As String
            Get
                IDUtente = _IDUtente
            End Get
            Set(ByVal nVal As String)
                _IDUtente = nVal
                gInternalReflection.RefreshFromClass(Me.MyForms)
            End Set
        End Property
        Property DataUltimaMod() As String
            Get
                DataUltimaMod = _DataUltimaMod
            End Get
            Set(ByVal nVal As String)
                _DataUltimaMod = nVal
                gInternalReflection.RefreshFromClass(Me.MyForms)
            End Set
        End Property
        Property Annotazioni() As String
            Get
                Annotazioni = _Annotazioni
            End Get
            Set(ByVal nVal As String)
                _Annotazioni = nVal
                gInternalReflection.RefreshFromClass(Me.MyForms)
            End Set
        End Property
        Property IDAnagrafico() As Integer
            Get
                IDAnagrafico = _IDAnagrafico
            End Get
            Set(ByVal nVal As Integer)
                _IDAnagrafico = nVal
                gInternalReflection.RefreshFromClass(Me.MyForms)
            End Set
        End Property
        Property IDCategoria() As Integer
            Get
                IDCategoria = _IDCategoria
            End Get
            Set(ByVal nVal As Integer)
                _IDCategoria = nVal
                gInternalReflection.RefreshFromClass(Me.MyForms)
            End Set
        End Property

        ''' <summary>
        ''' Copies the eight defaults and then refreshes once. MyForms must already exist before the
        ''' refresh is requested, and the constructor makes sure of this by creating it first.
        ''' </summary>
        Public Sub Initialize()
            _ID = _Default_ID
            _Titolo = _Default_Titolo
            _PercorsoOriginale = _Default_PercorsoOriginale
            _IDUtente = _Default_IDUtente
            _DataUltimaMod = _Default_DataUltimaMod
            _Annotazioni = _Default_Annotazioni
            _IDAnagrafico = _Default_IDAnagrafico
            _IDCategoria = _Default_IDCategoria
            If Not IsNothing(gInternalReflection) Then
                gInternalReflection.RefreshFromClass(Me.MyForms)
            End If
        End Sub
        ''' <summary>
        ''' MyForms and the defaults are set before Initialize runs, because Initialize copies the
        ''' defaults and hands MyForms on. If Initialize ran first, it would copy Nothing into the
        ''' string fields. As written, a new record reads ID 0 and empty strings, not Nothing.
        ''' </summary>
        Public Sub New()
            MyForms = New Collection
            _Default_ID = 0
            _Default_Titolo = ""
            _Default_PercorsoOriginale = ""
            _Default_IDUtente = ""
            _Default_DataUltimaMod = ""
            _Default_Annotazioni = ""
            _Default_IDAnagrafico = 0
            _Default_IDCategoria = 0
            ' Lists the eight properties in declaration order. Code that splits on "|" gets eight
            ' names, the first being ID.
            __Fields = "ID|Titolo|PercorsoOriginale|IDUtente|DataUltimaMod|Annotazioni|IDAnagrafico|IDCategoria"
            Initialize()
        End Sub

        Public Sub InitClever()
        End Sub
        Public Function RecordName() As String
            RecordName = "TabDocumenti"
        End Function
    End Class

    'tabella "Blocchi"
    Public Class ___3TabBlocchi
        ''' <summary>
        ''' This class has no constructor. MyForms and __Fields are created with the record; the
        ''' _Default_ fields keep their type defaults (Nothing, 0, Date.MinValue for DataBlocco)
        ''' until a caller sets them.
        ''' </summary>
        Public MyForms As New Collection 'dynamic linkage to the form that uses this record
        Public _Default_ID As Integer
        Public _Default_IDUtente As Integer
        Public _Default_IDDocumento As Integer
        Public _Default_DataBlocco As Date
        Public _Default_CodiceBlocco As String
        Private _ID As Integer
        Private _IDUtente As Integer
        Private _IDDocumento As Integer
        Private _DataBlocco As Date
        Private _CodiceBlocco As String
        Public __Fields As String = "ID|IDUtente|IDDocumento|DataBlocco|CodiceBlocco" 'the list of edit or combo fields on a tableform in the form | separated
        'properties... you can use one-liners
        Property ID() As Integer
            Get
                ID = _ID
            End Get
            Set(ByVal nVal As Integer)
                _ID = nVal
                gInternalReflection.RefreshFromClass(Me.MyForms) 'dynamically ask to forms or modules to refresh
            End Set
        End Property
        Property IDUtente() As Integer
            Get
                IDUtente = _IDUtente
            End Get
            Set(ByVal nVal As Integer)
                _IDUtente = nVal
                gInternalReflection.RefreshFromClass(Me.MyForms)
            End Set
        End Property
        Property IDDocumento() As Integer
            Get
                IDDocumento = _IDDocumento
            End Get
            Set(ByVal nVal As Integer)
                _IDDocumento = nVal
                gInternalReflection.RefreshFromClass(Me.MyForms)
            End Set
        End Property
        Property DataBlocco() As Date
            Get
                DataBlocco = _DataBlocco
            End Get
            Set(ByVal nVal As Date)
                _DataBlocco = nVal
                gInternalReflection.RefreshFromClass(Me.MyForms)
            End Set
        End Property
        Property CodiceBlocco() As String
            Get
                CodiceBlocco = _CodiceBlocco
            End Get
            Set(ByVal nVal As String)
                _CodiceBlocco = nVal
                gInternalReflection.RefreshFromClass(Me.MyForms)
            End Set
        End Property

        ''' <summary>
        ''' DataBlocco's default is Date.MinValue, not the 1 January 1800 used by TabAnagrafica. So
        ''' after Initialize on an untouched record, DataBlocco reads Date.MinValue.
        ''' </summary>
        Public Sub Initialize()
            _ID = _Default_ID
            _IDUtente = _Default_IDUtente
            _IDDocumento = _Default_IDDocumento
            _DataBlocco = _Default_DataBlocco
            _CodiceBlocco = _Default_CodiceBlocco
            If Not IsNothing(gInternalReflection) Then
                gInternalReflection.RefreshFromClass(Me.MyForms)
            End If
        End Sub
        Public Sub InitClever()
        End Sub
        Public Function RecordName() As String
            RecordName = "TabBlocchi"
        End Function
    End Class

    ''' <summary>
    ''' Follows the same pattern as ___2TabDocumenti: the constructor creates MyForms, sets
    ''' empty-string defaults, fills __Fields and calls Initialize straight away.
    ''' </summary>
    Public Class ___4TabUtenti
        Public MyForms As Collection 'dynamic linkage to the form that uses this record
        Public _Default_ID As Integer
        Public _Default_iUtente As String
        Public _Default_iPassword As String
        Private _ID As Integer
        Private _iUtente As String
        Private _iPassword As String
        Public __Fields As String 'the list of edit or combo fields on a tableform in the form | separated
        'properties... you can use one-liners
        Property ID() As Integer
            Get
                ID = _ID
            End Get
            Set(ByVal nVal As Integer)
                _ID = nVal
                gInternalReflection.RefreshFromClass(Me.MyForms) 'dynamically ask to forms or modules to refresh
            End Set
        End Property
        Property iUtente() As String
            Get
                iUtente = _iUtente
            End Get
            Set(ByVal nVal As String)
                _iUtente = nVal
                gInternalReflection.RefreshFromClass(Me.MyForms)
            End Set
        End Property
        Property iPassword() As String
            Get
                iPassword = _iPassword
            End Get
            Set(ByVal nVal As String)
                _iPassword = nVal
                gInternalReflection.RefreshFromClass(Me.MyForms)
            End Set
        End Property

        Public Sub Initialize()
            _ID = _Default_ID
            _iUtente = _Default_iUtente
            _iPassword = _Default_iPassword
            If Not IsNothing(gInternalReflection) Then
                gInternalReflection.RefreshFromClass(Me.MyForms)
            End If
        End Sub
        ''' <summary>
        ''' Because the defaults are empty strings and Initialize runs here, iUtente and iPassword
        ''' read "" right after construction rather than Nothing.
        ''' </summary>
        Public Sub New()
            MyForms = New Collection
            _Default_ID = 0
            _Default_iUtente = ""
            _Default_iPassword = ""
            __Fields = "ID|iUtente|iPassword"
            Initialize()
        End Sub
        Public Sub InitClever()
        End Sub
        Public Function RecordName() As String
            RecordName = "TabUtenti"
        End Function
    End Class

    ''' <summary>
    ''' Two-field record built on the same constructor pattern. Its __Fields string holds just ID
    ''' and Categoria, split by one "|".
    ''' </summary>
    Public Class ___5TabCategorie
        Public MyForms As Collection 'dynamic linkage to the form that uses this record
        Public _Default_ID As Integer
        Public _Default_Categoria As String
        Private _ID As Integer
        Private _Categoria As String
        Public __Fields As String 'the list of edit or combo fields on a tableform in the form | separated
        'properties... you can use one-liners
        Property ID() As Integer
            Get
                ID = _ID
            End Get
            Set(ByVal nVal As Integer)
                _ID = nVal
                gInternalReflection.RefreshFromClass(Me.MyForms) 'dynamically ask to forms or modules to refresh
            End Set
        End Property
        Property Categoria() As String
            Get
                Categoria = _Categoria
            End Get
            Set(ByVal nVal As String)
                _Categoria = nVal
                gInternalReflection.RefreshFromClass(Me.MyForms)
            End Set
        End Property

        Public Sub Initialize()
            _ID = _Default_ID
            _Categoria = _Default_Categoria
            If Not IsNothing(gInternalReflection) Then
                gInternalReflection.RefreshFromClass(Me.MyForms)
            End If
        End Sub
        ''' <summary>
        ''' Defaults go in before Initialize so that a new record reads ID 0 and Categoria "". The
        ''' refresh inside Initialize is skipped while gInternalReflection is Nothing.
        ''' </summary>
        Public Sub New()
            MyForms = New Collection
            _Default_ID = 0
            _Default_Categoria = ""
            __Fields = "ID|Categoria"
            Initialize()
        End Sub
        Public Sub InitClever()
        End Sub
        Public Function RecordName() As String
            RecordName = "TabCategorie"
        End Function
    End Class

    ''' <summary>
    ''' Holds configuration values rather than a table row: three folder paths and a retry count,
    ''' with non-empty defaults set in the constructor. Unlike the table records it has no ID
    ''' property, and __Fields lists only its four settings.
    ''' </summary>
    Public Class ___6RecINI
        Public MyForms As Collection 'dynamic linkage to the form that uses this record
        Public _Default_FileIn As String
        Public _Default_FileOut As String
        Public _Default_StorageFolder As String
        Public _Default_MaxRetry As Integer
        Private _FileIn As String
        Private _FileOut As String
        Private _StorageFolder As String
        Private _MaxRetry As Integer
        Public __Fields As String 'the list of edit or combo fields on a tableform in the form |-separated
        'properties... you can use one-liners
        Property FileIn() As String
            Get
                FileIn = _FileIn
            End Get
            Set(ByVal nVal As String)
                _FileIn = nVal
                gInternalReflection.RefreshFromClass(Me.MyForms) 'dynamically ask to forms or modules to refresh
            End Set
        End Property
        Property FileOut() As String
            Get
                FileOut = _FileOut
            End Get
            Set(ByVal nVal As String)
                _FileOut = nVal
                gInternalReflection.RefreshFromClass(Me.MyForms)
            End Set
        End Property
        Property StorageFolder() As String
            Get
                StorageFolder = _StorageFolder
            End Get
            Set(ByVal nVal As String)
                _StorageFolder = nVal
                gInternalReflection.RefreshFromClass(Me.MyForms)
            End Set
        End Property
        Property MaxRetry() As Integer
            Get
                MaxRetry = _MaxRetry
            End Get
            Set(ByVal nVal As Integer)
                _MaxRetry = nVal
                gInternalReflection.RefreshFromClass(Me.MyForms)
            End Set
        End Property
        ''' <summary>
        ''' Resets all four settings to their defaults, discarding any values a caller set through
        ''' the properties, and then asks the linked forms to refresh once.
        ''' </summary>
        Public Sub Initialize()
            _FileIn = _Default_FileIn
            _FileOut = _Default_FileOut
            _StorageFolder = _Default_StorageFolder
            _MaxRetry = _Default_MaxRetry
            If Not IsNothing(gInternalReflection) Then
                gInternalReflection.RefreshFromClass(Me.MyForms)
            End If
        End Sub
        ''' <summary>
        ''' Worked example: a new RecINI reads MaxRetry 20 and the three default paths. After
        ''' MaxRetry = 5 (one refresh), calling Initialize brings MaxRetry back to 20 with one more
        ''' refresh.
        ''' </summary>
        Public Sub New()
            MyForms = New Collection
            _Default_FileIn = "\\192.168.10.37\Testst\FileIn"
            _Default_FileOut = "\\192.168.10.37\Testst\FileOut"
            _Default_StorageFolder = "\\192.168.10.37\Testst\FileStorage"
            _Default_MaxRetry = 20
            __Fields = "FileIn|FileOut|StorageFolder|MaxRetry"
            Initialize()
        End Sub
        Public Sub InitClever()
        End Sub
        Public Function RecordName() As String
            RecordName = "RecINI"
        End Function
    End Class


    ''' <summary>
    ''' Declared without a type, so it is Object. With Option Strict Off, every RefreshFromClass
    ''' call on it is bound at run time, which means any object with a RefreshFromClass method that
    ''' accepts a Collection will work. It stays Nothing until some code assigns it, and every
    ''' property setter above depends on it being set.
    ''' </summary>
    Public gInternalReflection
    Public RowsAffected As Integer
    ''' <summary>
    ''' These instances are created in declaration order when the module's fields are first
    ''' initialised. At that point gInternalReflection is still Nothing, which the guard in
    ''' Initialize allows for. TabAnagrafica and TabBlocchi run no Initialize here, because neither
    ''' class has a constructor, so their properties start at their field initialisers and type
    ''' defaults.
    ''' </summary>
    Public TabAnagrafica As New ___1TabAnagrafica
    Public TabDocumenti As New ___2TabDocumenti
    Public TabBlocchi As New ___3TabBlocchi
    Public TabUtenti As New ___4TabUtenti
    Public TabCategorie As New ___5TabCategorie
    Public RecINI As New ___6RecINI
    Public cINI

    Public gconta As Integer = 0
    Public chiuditutto As Boolean = True

End Module

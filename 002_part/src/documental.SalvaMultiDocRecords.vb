' Two record types, one with annotation and category fields and one with a document title and
' source path, each keeping a private value and a public default per field. Every property setter
' stores the value and then calls gInternalReflection.RefreshFromClass with the instance's MyForms
' collection, so bound forms pick up the change. Initialize, run by the constructor, copies each
' default into its backing field directly, bypassing the setters, and refreshes once, only when
' gInternalReflection is set. __Fields names the fields pipe-separated in declaration order, and
' RecordName returns the record's name.
Partial Public Class documental
    Public Class ___26lTabDocumenti
        Public MyForms As New Collection
        Public Sub Initialize()
            ' Assigning the backing fields rather than the properties avoids one refresh per
            ' field; changing a _Default_ value before calling Initialize again resets the record
            ' to that value.
            _Annotazioni = _Default_Annotazioni
            _IDCategoria = _Default_IDCategoria
            _Categoria = _Default_Categoria

            If IsNothing(gInternalReflection) = False Then
                gInternalReflection.RefreshFromClass(MyForms)
            End If
        End Sub

        Public _Default_Annotazioni As String = ""
        Private _Annotazioni As String
        Public Property Annotazioni() As String
            Get
                Return _Annotazioni
            End Get
            Set(ByVal Value As String)
                _Annotazioni = Value

                gInternalReflection.RefreshFromClass(MyForms)
            End Set
        End Property

        Public _Default_IDCategoria As Integer = 0
        Private _IDCategoria As Integer
        Public Property IDCategoria() As Integer
            Get
                Return _IDCategoria
            End Get
            Set(ByVal Value As Integer)
                _IDCategoria = Value

                gInternalReflection.RefreshFromClass(MyForms)
            End Set
        End Property

        Public _Default_Categoria As String = ""
        Private _Categoria As String
        Public Property Categoria() As String
            Get
                Return _Categoria
            End Get
            Set(ByVal Value As String)
                _Categoria = Value

                gInternalReflection.RefreshFromClass(MyForms)
            End Set
        End Property

        ''' <summary>
        ''' Field names are separated by "|" and must be kept in step with the properties when one
        ''' is added or renamed.
        ''' </summary>
        Public __Fields As String = "Annotazioni|IDCategoria|Categoria"
        Public Sub New()
            MyBase.New()

            Initialize()
        End Sub

        Public Sub InitClever()
        End Sub

        Public Function RecordName() As String
            Return "lTabDocumenti"
        End Function
    End Class


    Public Class ___27ArrDocumenti
        Public MyForms As New Collection
        Public Sub Initialize()
            ' Both fields start as empty strings from their defaults, so a new entry has no title
            ' or path until they are set.
            _Titolo = _Default_Titolo
            _PercorsoOriginale = _Default_PercorsoOriginale

            If IsNothing(gInternalReflection) = False Then
                gInternalReflection.RefreshFromClass(MyForms)
            End If
        End Sub

        Public _Default_Titolo As String = ""
        Private _Titolo As String
        Public Property Titolo() As String
            Get
                Return _Titolo
            End Get
            Set(ByVal Value As String)
                _Titolo = Value

                ' The refresh runs on every assignment, even when the same value is assigned
                ' again, since there is no equality check.
                gInternalReflection.RefreshFromClass(MyForms)
            End Set
        End Property

        Public _Default_PercorsoOriginale As String = ""
        Private _PercorsoOriginale As String
        Public Property PercorsoOriginale() As String
            Get
                Return _PercorsoOriginale
            End Get
            Set(ByVal Value As String)
                _PercorsoOriginale = Value

                gInternalReflection.RefreshFromClass(MyForms)
            End Set
        End Property

        Public __Fields As String = "Titolo|PercorsoOriginale"
        Public Sub New()
            MyBase.New()

            Initialize()
        End Sub

        Public Sub InitClever()
        End Sub

        Public Function RecordName() As String
            Return "ArrDocumenti"
        End Function
    End Class
End Class

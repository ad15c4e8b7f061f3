''' <summary>
''' Describes one item by name, order, a type label, an untyped ObjectClass payload and a Written
''' flag, all plain read/write properties. Text fields start empty, Order starts at 0 and Written
''' starts at False.
''' </summary>
Public Class ClsGenDraw
    Private _Name As String = ""
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property
    ''' <summary>
    ''' Nothing here checks order or uniqueness, so two items may share the same Order.
    ''' </summary>
    Private _Order As Integer = 0
    Public Property Order() As Integer
        Get
            Return _Order
        End Get
        Set(ByVal value As Integer)
            _Order = value
        End Set
    End Property
    Private _ObjectType As String = ""
    Public Property ObjectType() As String
        Get
            Return _ObjectType
        End Get
        Set(ByVal value As String)
            _ObjectType = value
        End Set
    End Property
    ''' <summary>
    ''' Typed as Object, so nothing ties its contents to the ObjectType text, and users must cast or
    ''' late-bind it.
    ''' </summary>
    Private _ObjectClass As Object
    Public Property ObjectClass() As Object
        Get
            Return _ObjectClass
        End Get
        Set(ByVal value As Object)
            _ObjectClass = value
        End Set
    End Property
    Private _Written As Boolean = False
    Public Property Written() As Boolean
        Get
            Return _Written
        End Get
        Set(ByVal value As Boolean)
            _Written = value
        End Set
    End Property
End Class

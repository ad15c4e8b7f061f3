''' <summary>
''' Holds a Pen and two integer coordinate pairs, X/Y and X1/Y1, as plain read/write properties with
''' no checks or drawing of its own.
''' </summary>
Public Class ClsDrawLine
    ''' <summary>
    ''' Starts as Nothing, and the setter keeps the Pen reference it is given, so disposing that Pen
    ''' elsewhere affects this object too.
    ''' </summary>
    Private _DrawPen As Pen
    Public Property DrawPen() As Pen
        Get
            Return _DrawPen
        End Get
        Set(ByVal value As Pen)
            _DrawPen = value
        End Set
    End Property
    ''' <summary>
    ''' Coordinates that are never set stay 0.
    ''' </summary>
    Private _X As Integer
    Public Property X() As Integer
        Get
            Return _X
        End Get
        Set(ByVal value As Integer)
            _X = value
        End Set
    End Property
    Private _Y As Integer
    Public Property Y() As Integer
        Get
            Return _Y
        End Get
        Set(ByVal value As Integer)
            _Y = value
        End Set
    End Property
    Private _X1 As Integer
    Public Property X1() As Integer
        Get
            Return _X1
        End Get
        Set(ByVal value As Integer)
            _X1 = value
        End Set
    End Property
    Private _Y1 As Integer
    Public Property Y1() As Integer
        Get
            Return _Y1
        End Get
        Set(ByVal value As Integer)
            _Y1 = value
        End Set
    End Property
End Class

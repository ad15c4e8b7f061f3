''' <summary>
''' Holds the settings for one rectangle: a pen, a solid brush, a start corner (X, Y), an end corner
''' and a fill value that starts at 0. X1 and Y1 are asymmetric, because they are set as end-corner
''' coordinates but read back as inclusive width and height measured from X and Y, so their reads
''' depend on X and Y as they stand at read time.
''' </summary>
Public Class ClsDrawRectangle
    Private _DrawPen As Pen
    Private _DrawBrush As SolidBrush
    Private _X As Integer
    Private _Y As Integer
    Private _X1 As Integer
    Private _Y1 As Integer
    Private _Fill As Integer = 0

    Public Property DrawPen() As Pen
        Set(ByVal value As Pen)
            _DrawPen = value
        End Set
        Get
            Return _DrawPen
        End Get
    End Property

    Public Property DrawBrush() As SolidBrush
        Set(ByVal value As SolidBrush)
            _DrawBrush = value
        End Set
        Get
            Return _DrawBrush
        End Get
    End Property

    '> Coordenadas
    Public Property X() As Integer
        Set(ByVal value As Integer)
            _X = value
        End Set
        Get
            Return _X
        End Get
    End Property

    Public Property Y() As Integer
        Set(ByVal value As Integer)
            _Y = value
        End Set
        Get
            Return _Y
        End Get
    End Property

    Public Property X1() As Integer
        Set(ByVal value As Integer)
            _X1 = value
        End Set
        Get
            ' Inclusive span: with X = 10 and X1 set to 19, this returns 19 - 10 + 1 = 10, and an
            ' end equal to the start gives 1.
            Return _X1 - _X + 1
        End Get
    End Property

    Public Property Y1() As Integer
        Set(ByVal value As Integer)
            _Y1 = value
        End Set
        Get
            ' Same inclusive span as X1, measured from Y.
            Return _Y1 - _Y + 1
        End Get
    End Property

    Public Property Fill() As Integer
        Set(ByVal value As Integer)
            _Fill = value
        End Set
        Get
            Return _Fill
        End Get
    End Property

End Class

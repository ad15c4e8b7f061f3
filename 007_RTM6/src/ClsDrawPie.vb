''' <summary>
''' A pie slice of the ellipse inside the rectangle from (X, Y) to the corner (X1, Y1), from
''' StartAngle through SweepAngle degrees clockwise, outlined or filled as ClsDrawRectangle is.
''' </summary>
Public Class ClsDrawPie
    Inherits ClsDrawRectangle
    Private _StartAngle As Single
    Public Property StartAngle() As Single
        Get
            Return _StartAngle
        End Get
        Set(ByVal value As Single)
            _StartAngle = value
        End Set
    End Property
    Private _SweepAngle As Single
    Public Property SweepAngle() As Single
        Get
            Return _SweepAngle
        End Get
        Set(ByVal value As Single)
            _SweepAngle = value
        End Set
    End Property
End Class

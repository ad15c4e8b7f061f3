''' <summary>
''' An ellipse inside the rectangle from (X, Y) to the corner (X1, Y1), outlined or filled as
''' ClsDrawRectangle is: X1 and Y1 read back as width and height.
''' </summary>
Public Class ClsDrawEllipse
    Inherits ClsDrawRectangle
End Class

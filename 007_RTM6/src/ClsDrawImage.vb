''' <summary>
''' Image drawn into the rectangle from (X, Y) to the corner (X1, Y1), which read back as width
''' and height as in ClsDrawRectangle; its pen, brush and Fill are not used. The image is kept by
''' reference.
''' </summary>
Public Class ClsDrawImage
    Inherits ClsDrawRectangle
    Private _Image As Image
    Public Property Image() As Image
        Get
            Return _Image
        End Get
        Set(ByVal value As Image)
            _Image = value
        End Set
    End Property
End Class
